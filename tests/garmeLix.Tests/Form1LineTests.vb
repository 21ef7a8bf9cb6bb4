''' <summary>
''' Form1 turning the build-invoices records into invoice lines, on a Form1 made without its
''' constructor (which starts the sign-in).
''' </summary>
Public Class Form1LineTests

    ''' <summary>
    ''' Builds an empty table with the columns that BuildTheLines reads, typed as string, decimal,
    ''' integer, double and date, so the rows that AddRow fills have the types the lines expect.
    ''' </summary>
    Private Shared Function LinesTable() As DataTable
        Dim t As New DataTable("Lines")
        For Each c In {"Details", "AccRef", "Nominal", "Department", "Objective", "Subjective", "VATDesc", "InvoiceGroup"}
            t.Columns.Add(c, GetType(String))
        Next
        For Each c In {"Net", "VAT", "Gross"}
            t.Columns.Add(c, GetType(Decimal))
        Next
        For Each c In {"ExternalLink1", "ExternalLink2", "ExternalLink3", "CompanyId", "ItemStatus"}
            t.Columns.Add(c, GetType(Integer))
        Next
        t.Columns.Add("VATRate", GetType(Double))
        t.Columns.Add("LineDate", GetType(Date))
        Return t
    End Function

    ''' <summary>
    ''' Every column is first set to DBNull so unset fields stay null, then VAT is taken at 20%; for
    ''' example, net 10 gives VAT 2 and gross 12.
    ''' </summary>
    Private Shared Sub AddRow(t As DataTable, accRef As String, group As Object, net As Decimal, status As Integer)
        Dim r = t.NewRow()
        For Each c As DataColumn In t.Columns
            r(c) = DBNull.Value
        Next
        r("Details") = "Journeys for " & accRef
        r("AccRef") = accRef
        r("InvoiceGroup") = group
        r("Net") = net
        r("VAT") = net / 5D
        r("Gross") = net * 1.2D
        r("VATRate") = 20.0
        r("CompanyId") = 1
        r("ItemStatus") = status
        t.Rows.Add(r)
    End Sub

    <Fact>
    Public Sub BuildTheLines_GroupsByInvoiceGroupOrAccount()
        Dim t = LinesTable()
        AddRow(t, "BRIG01", DBNull.Value, 10D, 0)
        AddRow(t, "ALDE02", "", 20D, 0)
        ' The expected results show that a null or empty group takes the row's AccRef, that lines
        ' come ordered by group (ALDE02 before BRIG01), and that status 50 carries through to
        ' ctStatus.
        AddRow(t, "CRAW03", "ALDE02", 30D, 50)

        Dim frm = NewForm(Of Form1)()
        SetF(frm, "v3TempData", t)
        Dim result = CType(Run(frm, "BuildTheLines"), InvoiceLines)

        Assert.Equal({"ALDE02", "ALDE02", "BRIG01"}, result.Lines.Select(Function(l) l.InvoiceGroup).ToArray())
        Assert.Equal({"ALDE02", "CRAW03", "BRIG01"}, result.Lines.Select(Function(l) l.AccRef).ToArray())
        Assert.Equal(50, result.Lines(1).ctStatus)
        Assert.Equal(12D, result.Lines(2).Gross)
    End Sub

End Class
