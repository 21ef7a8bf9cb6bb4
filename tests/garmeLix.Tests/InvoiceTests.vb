Imports System.ComponentModel

Public Class InvoiceTests

    ''' <summary>
    ''' Gross is Net plus VAT here. In the tests below, lineType 2 marks a credit line and status 50
    ''' a cancelled one.
    ''' </summary>
    Private Shared Function Line(net As Decimal, vat As Decimal, Optional lineType As Integer = 0, Optional status As Integer = 0) As InvoiceLine
        Return New InvoiceLine With {.Net = net, .VAT = vat, .Gross = net + vat, .LineType = lineType, .ctStatus = status}
    End Function

    Private Shared Function WithLines(ParamArray lines As InvoiceLine()) As Invoice
        Return New Invoice With {.Lines = New BindingList(Of InvoiceLine)(lines.ToList())}
    End Function

    <Fact>
    Public Sub SetMyTotals_SumsActiveLinesAndLeavesCancelledOnesOut()
        ' The third line has status 50, so its 999 net and 1 VAT stay out: net is 100 + 50, VAT is
        ' 20 + 10, and two lines are active.
        Dim inv = WithLines(Line(100D, 20D), Line(50D, 10D), Line(999D, 1D, status:=50))

        inv.SetMyTotals()

        Assert.Equal(150D, inv.InvoiceNet)
        Assert.Equal(30D, inv.InvoiceVAT)
        Assert.Equal(180D, inv.InvoiceGross)
        Assert.Equal(2, inv.ActiveLineCount)
    End Sub

    <Fact>
    Public Sub SetMyTotalsAutoCredit_TurnsCreditLinesNegative()
        ' The credit line's own gross is made negative, so the totals are 100 − 20 = 80 net and
        ' 120 − 24 = 96 gross; being positive, the invoice stays type 0.
        Dim credit = Line(20D, 4D, lineType:=2)
        Dim inv = WithLines(Line(100D, 20D), credit)

        inv.SetMyTotalsAutoCredit()

        Assert.Equal(-24D, credit.Gross)
        Assert.Equal(80D, inv.InvoiceNet)
        Assert.Equal(96D, inv.InvoiceGross)
        Assert.Equal(0, inv.InvoiceType)
    End Sub

    <Fact>
    Public Sub SetMyTotalsAutoCredit_BelowZeroBecomesCreditNote()
        ' Net 100 less the 150 credit gives −50, so the invoice turns into a credit note (type 2).
        ' Its lines' signs flip (the normal line becomes −100), the stored gross reads 50, and
        ' DisplayGross shows −50.
        Dim normal = Line(100D, 0D)
        Dim inv = WithLines(normal, Line(150D, 0D, lineType:=2))

        inv.SetMyTotalsAutoCredit()

        Assert.Equal(2, inv.InvoiceType)
        Assert.Equal(50D, inv.InvoiceGross)
        Assert.Equal(-100D, normal.Gross)
        Assert.Equal(-50.0, inv.DisplayGross)
    End Sub

    <Fact>
    Public Sub SetMyOrderNumbers_TakesFirstNonBlankOfActiveLines()
        ' Each number is taken separately from the first active line where it is not blank: a is
        ' cancelled, b gives the customer order number, and c gives the order number.
        Dim a = Line(1D, 0D, status:=50)
        a.OrderNumber = "CANCELLED"
        Dim b = Line(1D, 0D)
        b.CustomerOrderNumber = "PO-7"
        Dim c = Line(1D, 0D)
        c.OrderNumber = "ORD-2"
        c.CustomerOrderNumber = "PO-9"
        Dim inv = WithLines(a, b, c)

        inv.SetMyOrderNumbers()

        Assert.Equal("ORD-2", inv.OrderNumber)
        Assert.Equal("PO-7", inv.CustomerOrderNumber)
    End Sub

End Class
