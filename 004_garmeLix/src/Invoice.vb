' Holds one invoice or credit note with its lines, and works out header values from those lines.
' The totals, order-number and active-count members walk Lines and skip any line whose ctStatus is
' at or above Constants.cStatus50Locked, while UpdateLinesWithKeys changes every line.
' SetMyTotalsAutoCredit can rewrite line amounts and switch InvoiceType, but SetMyTotals only
' sums. InvoiceType controls display: 0 shows as an invoice, and 1 or more shows as a credit note
' with negated display amounts. The Set and Update methods return quietly when Lines is Nothing
' and swallow any exception.
Imports galretiaCore

Public Class Invoice
    Public Sub New()

    End Sub

    Public Property InvoiceKey As Integer = 0
    Public Property AccRef As String = ""
    Public Property CompanyId As Integer = 0
    ''' <summary>
    ''' Defaults to today's date with no time part, while the other date properties default to the
    ''' current date and time.
    ''' </summary>
    Public Property InvoiceDate As Date = Now().Date
    Public Property InvoiceNumber As Integer = 0
    Public Property InvoiceRef As String = ""
    Public Property InvoiceNet As Decimal = 0.0
    Public Property InvoiceVAT As Decimal = 0.0
    Public Property InvoiceGross As Decimal = 0.0
    Public Property InvoiceGrossPaid As Decimal = 0.0
    ''' <summary>
    ''' Read as 0 for an invoice and 1 or more for a credit note; SetMyTotalsAutoCredit sets it to 2
    ''' when it turns the document into a credit note.
    ''' </summary>
    Public Property InvoiceType As Integer = 0
    Public Property Batch As Integer = 0
    Public Property BatchDate As Date = Now()
    Public Property ConfirmedDate As Date = Now()
    Public Property IssuedDate As Date = Now()
    Public Property PaidInFullDate As Date = Now()
    Public Property InvoiceStatus As Integer = 0
    Public Property InvoiceText1 As String = ""
    Public Property InvoiceText2 As String = ""
    Public Property InvoiceText3 As String = ""
    Public Property InvoiceTitle As String = ""
    Public Property Objective As String = ""
    Public Property Subjective As String = ""
    Public Property ctRules As String = ""
    Public Property ctIcon As Integer = 0
    Public Property CtId As String = ""
    Public Property LastEdit As Date = Now()
    Public Property DateCreated As Date = Now()
    Public Property ctStatus As Integer = 0
    Public Property ctStaff As String = ""
    Public Property ctReason As String = ""
    Public Property Score As Integer = 0
    ''' <summary>
    ''' Starts as Nothing, and every member that reads it treats Nothing as having no lines.
    ''' </summary>
    Public Property Lines As ComponentModel.BindingList(Of InvoiceLine) = Nothing
    Public Property CompanyName As String = ""
    Public Property AccName As String = ""
    Public Property Customer As Customer = Nothing
    Public Property isSelected As Boolean = True
    Public Property HasValidCustomer As Boolean = True
    Public Property IsValidForAccounts As Boolean = True
    Public Property OrderNumber As String = ""
    Public Property CustomerOrderNumber As String = ""

    ''' <summary>
    ''' Negates the stored net for credit notes so they show as negative, e.g. InvoiceNet 100 with
    ''' InvoiceType 2 shows as -100.
    ''' </summary>
    ReadOnly Property DisplayNet As Double
        Get
            If InvoiceType >= 1 Then
                Return CDbl(InvoiceNet * -1)
            Else
                Return CDbl(InvoiceNet)
            End If
        End Get
    End Property

    ReadOnly Property DisplayGross As Double
        Get
            If InvoiceType >= 1 Then
                Return CDbl(InvoiceGross * -1)
            Else
                Return CDbl(InvoiceGross)
            End If
        End Get
    End Property

    ReadOnly Property DisplayVAT As Double
        Get
            If InvoiceType >= 1 Then
                Return CDbl(InvoiceVAT * -1)
            Else
                Return CDbl(InvoiceVAT)
            End If
        End Get
    End Property

    ReadOnly Property InvTypeName As String
        Get
            If InvoiceType >= 1 Then
                Return "Credit Note"
            Else
                Return "Invoice"
            End If
        End Get
    End Property


    ReadOnly Property ActiveLineCount As Integer
        Get
            'does not count deleted lines
            If Lines Is Nothing Then Return 0
            Dim iCount As Integer = 0
            For Each llLine In Lines
                ' Lines at or above the locked status are left out of the count.
                If llLine.ctStatus < Constants.cStatus50Locked Then
                    iCount += 1
                End If
            Next
            Return iCount
        End Get
    End Property

    ReadOnly Property InvTypeInit As String
        Get
            If InvoiceType >= 1 Then
                Return "C"
            Else
                Return "I"
            End If
        End Get
    End Property

    ''' <summary>
    ''' For each of the two order fields, takes the first non-blank value from the lines below the
    ''' locked status. It stops early once both are found.
    ''' </summary>
    Public Sub SetMyOrderNumbers()
        Dim hasCusOrder As Boolean
        Dim hasOrder As Boolean
        Dim llLine As InvoiceLine


        Try
            ' Both fields are cleared first, so they stay blank when no line has a value or when
            ' an exception cuts the loop short.
            Me.CustomerOrderNumber = ""
            Me.OrderNumber = ""
            hasCusOrder = False
            hasOrder = False
            If Lines Is Nothing Then Exit Sub
            If Lines.Count > 0 Then

                For Each llLine In Lines
                    If llLine.ctStatus < Constants.cStatus50Locked Then
                        If Not hasCusOrder Then
                            If Not String.IsNullOrWhiteSpace(llLine.CustomerOrderNumber) Then
                                Me.CustomerOrderNumber = llLine.CustomerOrderNumber
                                hasCusOrder = True
                            End If
                        End If
                        If Not hasOrder Then
                            If Not String.IsNullOrWhiteSpace(llLine.OrderNumber) Then
                                Me.OrderNumber = llLine.OrderNumber
                                hasOrder = True
                            End If
                        End If
                    End If
                    If hasCusOrder And hasOrder Then
                        Exit For
                    End If
                Next
            End If

        Catch ex As Exception

        End Try
    End Sub
    ''' <summary>
    ''' Changes the lines themselves as well as the header totals, so calling it again works on the
    ''' already-adjusted amounts.
    ''' </summary>
    Public Sub SetMyTotalsAutoCredit()
        'will convert to a credit note if gross is below 0)
        Dim llLine As InvoiceLine

        Try
            InvoiceNet = 0
            InvoiceGross = 0
            InvoiceVAT = 0
            If Lines Is Nothing Then Exit Sub
            If Lines.Count > 0 Then

                'get the total before we start fiddling with things
                For Each llLine In Lines
                    If llLine.ctStatus < Constants.cStatus50Locked Then

                        ' Lines of LineType 2 and above are added as negative amounts on an
                        ' invoice and as positive amounts on a credit note. A net of the other sign
                        ' is flipped on the line itself, along with its VAT and gross.
                        If llLine.LineType < 2 Then
                            InvoiceNet = InvoiceNet + llLine.Net
                            InvoiceVAT = InvoiceVAT + llLine.VAT
                            InvoiceGross = InvoiceGross + llLine.Gross
                        Else
                            ' On an invoice, a line with net 30 gives False <> False, so it is
                            ' flipped to -30. With an ordinary line of net 100, the invoice net
                            ' becomes 70.
                            If (llLine.Net < 0) <> (InvoiceType >= 1) Then
                                InvoiceNet = InvoiceNet + llLine.Net
                                InvoiceVAT = InvoiceVAT + llLine.VAT
                                InvoiceGross = InvoiceGross + llLine.Gross


                            Else
                                llLine.Net = llLine.Net * -1
                                llLine.VAT = llLine.VAT * -1
                                llLine.Gross = llLine.Gross * -1
                                InvoiceNet = InvoiceNet + llLine.Net
                                InvoiceVAT = InvoiceVAT + llLine.VAT
                                InvoiceGross = InvoiceGross + llLine.Gross

                            End If
                        End If

                    End If
                Next

                ' Only the gross sign decides this. For example, a single line with net -50 and
                ' gross -60 becomes net 50 and gross 60, and the document becomes InvoiceType 2.
                If InvoiceGross < 0 Then
                    'invert everything
                    InvoiceNet = 0
                    InvoiceVAT = 0
                    InvoiceGross = 0
                    ' Re-sums from zero after negating each counted line, so the header totals
                    ' match the flipped lines.
                    For Each llLine In Lines
                        If llLine.ctStatus < Constants.cStatus50Locked Then
                            llLine.Net = llLine.Net * -1
                            llLine.VAT = llLine.VAT * -1
                            llLine.Gross = llLine.Gross * -1

                            InvoiceNet = InvoiceNet + llLine.Net
                            InvoiceVAT = InvoiceVAT + llLine.VAT
                            InvoiceGross = InvoiceGross + llLine.Gross


                        End If
                    Next
                    Me.InvoiceType = 2
                End If

            End If
        Catch ex As Exception

        End Try
    End Sub
    ''' <summary>
    ''' Adds up the signed amounts of the lines below the locked status with no flipping.
    ''' InvoiceType and the lines are left unchanged.
    ''' </summary>
    Public Sub SetMyTotals()
        'ignore invoice type settings and just sum what you find

        Dim llLine As InvoiceLine
        Try
            InvoiceNet = 0
            InvoiceGross = 0
            InvoiceVAT = 0
            If Lines Is Nothing Then Exit Sub
            If Lines.Count > 0 Then

                For Each llLine In Lines
                    If llLine.ctStatus < Constants.cStatus50Locked Then
                        InvoiceNet = InvoiceNet + llLine.Net
                        InvoiceVAT = InvoiceVAT + llLine.VAT
                        InvoiceGross = InvoiceGross + llLine.Gross
                    End If
                Next

            End If

        Catch ex As Exception

        End Try
    End Sub


    ''' <summary>
    ''' Copies the header's InvoiceKey and InvoiceNumber onto every line, including locked ones. It
    ''' is only useful once those header values have been set.
    ''' </summary>
    Public Sub UpdateLinesWithKeys()
        Try
            If Lines Is Nothing Then Exit Sub
            If Lines.Count > 0 Then
                For Each llLine In Lines
                    llLine.InvoiceKey = InvoiceKey
                    llLine.InvoiceNumber = InvoiceNumber
                Next
            End If

        Catch ex As Exception

        End Try
    End Sub


End Class
