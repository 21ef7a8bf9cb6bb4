' Turns a set of invoice lines into the form's Ins list of Invoice objects, and separately maps
' one database row onto an Invoice. BuildTheInvoices walks the lines once and opens a new invoice
' each time the invoice group changes. Along the way it sets aside lines that cannot be invoiced
' and lines whose type defers them. The deferred lines are then grouped in a second pass. The
' lines that cannot be invoiced go into one catch-all invoice placed first. Each grouped invoice
' gets SetMyTotals and SetMyOrderNumbers before it is added, and both methods report failures
' through ctErrorBox instead of throwing.
Imports System.ComponentModel
Imports nordaTec
Imports DevExpress.XtraBars.Docking2010
Imports DevExpress.XtraBars.Ribbon
Imports DevExpress.XtraEditors
Imports DevExpress.XtraGrid.Views.Grid
Imports ctxDBS
Imports telriNex
Imports dalneRio
Imports ctxCore
Imports ctxReportingCore
Imports DevExpress.RichEdit.Import.Doc
Partial Public Class Form1
    Inherits DevExpress.XtraBars.Ribbon.RibbonForm

    ''' <summary>
    ''' Rebuilds Ins from nLns, or from BuildTheLines when nLns is Nothing. Grouping relies on the
    ''' input order, because only adjacent lines with the same InvoiceGroup share an invoice.
    ''' </summary>
    Private Sub BuildTheInvoices(ByVal nLns As InvoiceLines)
        Try
            ' Cleared first so the flag reflects only this run. It is set again further down only
            ' when unassignable lines turn up.
            HasInvalidItems = False
            Dim myLines As InvoiceLines
            If nLns Is Nothing Then
                myLines = BuildTheLines()
            Else
                myLines = nLns
            End If
            ' A fresh list replaces the previous invoices. If an exception occurs, Ins keeps only
            ' the invoices added before the failure.
            Ins = New BindingList(Of Invoice)
            ' A placeholder group name, so the first grouped line opens a new invoice unless its
            ' own group happens to equal this text.
            Dim strLastGroup As String = "SHITYBOLLOX"
            Dim LastInv As Invoice = Nothing
            Dim UnInvoicedLines As InvoiceLines = Nothing
            Dim UnapprovedLines As InvoiceLines = Nothing
            Dim UnapprovedLineCount As Integer = 0
            ' Each line takes one route. CompanyId of zero or less, an empty InvoiceGroup, or a
            ' negative Net sends it to UnInvoicedLines. Otherwise LineType below 2 groups it now,
            ' and any other LineType defers it to UnapprovedLines.
            For Each piLn As InvoiceLine In myLines.Lines
                If piLn.CompanyId > 0 Then
                    If piLn.InvoiceGroup.Length > 0 Then
                        ' A negative Net is set aside as uninvoiceable even when the company and
                        ' group are valid.
                        If piLn.Net < 0 Then
                            If UnInvoicedLines Is Nothing Then
                                UnInvoicedLines = New InvoiceLines
                                UnInvoicedLines.Lines.Add(piLn)
                            Else
                                UnInvoicedLines.Lines.Add(piLn)
                            End If
                        Else
                            If piLn.LineType < 2 Then
                                ' A change of group closes the current invoice. For example,
                                ' approved groups A, A, B, A give three invoices: A with two
                                ' lines, then B, then a second A.
                                If Not piLn.InvoiceGroup = strLastGroup Then
                                    If Not LastInv Is Nothing Then
                                        ' Totals and order numbers are computed only once the
                                        ' invoice's line set is complete, just before it is added
                                        ' to Ins.
                                        LastInv.SetMyTotals()
                                        LastInv.SetMyOrderNumbers()
                                        Ins.Add(LastInv)
                                    End If
                                    ' The header fields come from the first line of the group.
                                    ' Later lines in the same group do not change them.
                                    LastInv = New Invoice
                                    LastInv.AccRef = piLn.AccRef
                                    LastInv.AccName = piLn.CustName
                                    LastInv.CompanyId = piLn.CompanyId
                                    LastInv.ctStaff = CentralApp.Manager.AppUser.UserName
                                    LastInv.Objective = piLn.Objective
                                    LastInv.Subjective = piLn.Subjective
                                    LastInv.Lines = New BindingList(Of InvoiceLine)
                                    strLastGroup = piLn.InvoiceGroup
                                    LastInv.Lines.Add(piLn)
                                Else
                                    ' LastInv is set here, because strLastGroup only moves off the
                                    ' placeholder in the branch that creates an invoice.
                                    LastInv.Lines.Add(piLn)
                                End If
                            Else
                                ' strLastGroup is left alone, so a deferred line in the middle of
                                ' a run does not split it. For example, A(type 1), A(type 3),
                                ' A(type 1) gives one approved invoice with two lines.
                                UnapprovedLineCount += 1
                                If UnapprovedLines Is Nothing Then
                                    UnapprovedLines = New InvoiceLines
                                End If
                                UnapprovedLines.Lines.Add(piLn)
                            End If
                        End If
                    Else
                        ' A line with an empty InvoiceGroup has no invoice to join.
                        If UnInvoicedLines Is Nothing Then
                            UnInvoicedLines = New InvoiceLines
                            UnInvoicedLines.Lines.Add(piLn)
                        Else
                            UnInvoicedLines.Lines.Add(piLn)
                        End If
                    End If
                Else
                    ' A CompanyId of zero or less means the line has no account to invoice.
                    If UnInvoicedLines Is Nothing Then
                        UnInvoicedLines = New InvoiceLines
                        UnInvoicedLines.Lines.Add(piLn)
                    Else
                        UnInvoicedLines.Lines.Add(piLn)
                    End If
                End If
            Next


            ' The loop only closes an invoice when the next group starts, so the last open invoice
            ' is finished here.
            If Not LastInv Is Nothing Then
                If Not LastInv.Lines Is Nothing Then
                    If LastInv.Lines.Count > 0 Then
                        LastInv.SetMyTotals()
                        LastInv.SetMyOrderNumbers()
                        Ins.Add(LastInv)
                    End If
                End If
            End If

            ' A positive count guarantees that UnapprovedLines was created, so the loop below
            ' cannot see Nothing.
            If UnapprovedLineCount > 0 Then
                ' The reset makes the first deferred line open its own invoice, even when its
                ' group matches the last approved group.
                strLastGroup = "SHITYBOLLOX"
                LastInv = Nothing

                For Each piLn As InvoiceLine In UnapprovedLines.Lines
                    If Not piLn.InvoiceGroup = strLastGroup Then
                        If Not LastInv Is Nothing Then
                            LastInv.SetMyTotals()
                            LastInv.SetMyOrderNumbers()
                            Ins.Add(LastInv)
                        End If
                        LastInv = New Invoice
                        LastInv.AccRef = piLn.AccRef
                        LastInv.AccName = piLn.CustName
                        LastInv.CompanyId = piLn.CompanyId
                        LastInv.ctStaff = CentralApp.Manager.AppUser.UserName
                        LastInv.Objective = piLn.Objective
                        LastInv.Subjective = piLn.Subjective
                        ' Type 2 separates these invoices from the approved ones built above,
                        ' which keep the Invoice default.
                        LastInv.InvoiceType = 2
                        LastInv.Lines = New BindingList(Of InvoiceLine)
                        strLastGroup = piLn.InvoiceGroup
                        LastInv.Lines.Add(piLn)
                    Else
                        LastInv.Lines.Add(piLn)
                    End If
                Next


                If Not LastInv Is Nothing Then
                    If Not LastInv.Lines Is Nothing Then
                        If LastInv.Lines.Count > 0 Then
                            LastInv.SetMyTotals()
                            LastInv.SetMyOrderNumbers()
                            Ins.Add(LastInv)
                        End If
                    End If
                End If

                Dim ins2 = Ins.OrderBy(Function(x) x.AccRef)
            End If

            ' All unassignable lines, whatever their group or company, are gathered into a single
            ' invoice.
            If Not UnInvoicedLines Is Nothing Then
                If UnInvoicedLines.Lines.Count > 0 Then
                    HasInvalidItems = True
                    LastInv = New Invoice
                    LastInv.AccRef = "NoAccount"
                    LastInv.AccName = "Items with No Account"
                    ' CompanyId 0 and the fixed AccRef mark this as the catch-all invoice rather
                    ' than a real account.
                    LastInv.CompanyId = 0
                    LastInv.ctStaff = CentralApp.Manager.AppUser.UserName
                    LastInv.Objective = ""
                    LastInv.Subjective = ""
                    LastInv.Lines = New BindingList(Of InvoiceLine)
                    For Each item In UnInvoicedLines.Lines
                        LastInv.Lines.Add(item)
                    Next
                    ' Only totals are set for this invoice. SetMyOrderNumbers is not called on it.
                    LastInv.SetMyTotals()
                    ' Inserted at index 0, so it comes before every grouped invoice in Ins.
                    Ins.Insert(0, LastInv)
                End If
            End If

        Catch ex As Exception
            ' Errors are shown modally and not rethrown, so callers continue with whatever Ins
            ' holds.
            ctErrorBox(ex.Message & " in BuildTheInvoices", MsgBoxStyle.ApplicationModal, "valroLia Error")
        End Try
    End Sub

    ''' <summary>
    ''' Copies each column of rw into a new Invoice. A DBNull value becomes 0 for numbers, an empty
    ''' string for text, and Now() for dates.
    ''' </summary>
    Private Function BuildInvoiceFromDataRow(ByRef rw As DataRow) As Invoice
        Try
            ' A missing row yields Nothing with no error box, the same result a failed conversion
            ' gives below.
            If rw Is Nothing Then
                Return Nothing
            End If

            Dim piInv As New Invoice()

            With rw
                ' Every field uses the same pattern: a non-null value is converted with CInt,
                ' CStr, CDec or CDate, and a value that cannot convert throws into the Catch.
                If Not IsDBNull(.Item("InvoiceKey")) Then
                    piInv.InvoiceKey = CInt(.Item("InvoiceKey"))
                Else
                    piInv.InvoiceKey = 0
                End If
                If Not IsDBNull(.Item("AccRef")) Then
                    piInv.AccRef = CStr(.Item("AccRef"))
                Else
                    piInv.AccRef = ""
                End If
                If Not IsDBNull(.Item("CompanyId")) Then
                    piInv.CompanyId = CInt(.Item("CompanyId"))
                Else
                    piInv.CompanyId = 0
                End If

                ' Because null dates fall back to Now(), a blank date in the row cannot be told
                ' apart from one stamped at load time.
                If Not IsDBNull(.Item("InvoiceDate")) Then
                    piInv.InvoiceDate = CDate(.Item("InvoiceDate"))
                Else
                    piInv.InvoiceDate = Now()
                End If

                If Not IsDBNull(.Item("InvoiceNumber")) Then
                    piInv.InvoiceNumber = CInt(.Item("InvoiceNumber"))
                Else
                    piInv.InvoiceNumber = 0
                End If

                If Not IsDBNull(.Item("InvoiceRef")) Then
                    piInv.InvoiceRef = CStr(.Item("InvoiceRef"))
                Else
                    piInv.InvoiceRef = ""
                End If

                If Not IsDBNull(.Item("InvoiceNet")) Then
                    piInv.InvoiceNet = CDec(.Item("InvoiceNet"))
                Else
                    piInv.InvoiceNet = 0
                End If
                If Not IsDBNull(.Item("InvoiceVAT")) Then
                    piInv.InvoiceVAT = CDec(.Item("InvoiceVAT"))
                Else
                    piInv.InvoiceVAT = 0
                End If
                If Not IsDBNull(.Item("InvoiceGross")) Then
                    piInv.InvoiceGross = CDec(.Item("InvoiceGross"))
                Else
                    piInv.InvoiceGross = 0
                End If
                If Not IsDBNull(.Item("InvoiceGrossPaid")) Then
                    piInv.InvoiceGrossPaid = CDec(.Item("InvoiceGrossPaid"))
                Else
                    piInv.InvoiceGrossPaid = 0
                End If
                If Not IsDBNull(.Item("InvoiceType")) Then
                    piInv.InvoiceType = CInt(.Item("InvoiceType"))
                Else
                    piInv.InvoiceType = 0
                End If
                If Not IsDBNull(.Item("Batch")) Then
                    piInv.Batch = CInt(.Item("Batch"))
                Else
                    piInv.Batch = 0
                End If

                ' BatchDate, ConfirmedDate, IssuedDate and PaidInFullDate all default to the
                ' current time when they are null.
                If Not IsDBNull(.Item("BatchDate")) Then
                    piInv.BatchDate = CDate(.Item("BatchDate"))
                Else
                    piInv.BatchDate = Now()
                End If
                If Not IsDBNull(.Item("ConfirmedDate")) Then
                    piInv.ConfirmedDate = CDate(.Item("ConfirmedDate"))
                Else
                    piInv.ConfirmedDate = Now()
                End If
                If Not IsDBNull(.Item("IssuedDate")) Then
                    piInv.IssuedDate = CDate(.Item("IssuedDate"))
                Else
                    piInv.IssuedDate = Now()
                End If
                If Not IsDBNull(.Item("PaidInFullDate")) Then
                    piInv.PaidInFullDate = CDate(.Item("PaidInFullDate"))
                Else
                    piInv.PaidInFullDate = Now()
                End If
                If Not IsDBNull(.Item("InvoiceStatus")) Then
                    piInv.InvoiceStatus = CInt(.Item("InvoiceStatus"))
                Else
                    piInv.InvoiceStatus = 0
                End If
                If Not IsDBNull(.Item("InvoiceText1")) Then
                    piInv.InvoiceText1 = CStr(.Item("InvoiceText1"))
                Else
                    piInv.InvoiceText1 = ""
                End If
                If Not IsDBNull(.Item("InvoiceText2")) Then
                    piInv.InvoiceText2 = CStr(.Item("InvoiceText2"))
                Else
                    piInv.InvoiceText2 = ""
                End If
                If Not IsDBNull(.Item("InvoiceText3")) Then
                    piInv.InvoiceText3 = CStr(.Item("InvoiceText3"))
                Else
                    piInv.InvoiceText3 = ""
                End If
                If Not IsDBNull(.Item("InvoiceTitle")) Then
                    piInv.InvoiceTitle = CStr(.Item("InvoiceTitle"))
                Else
                    piInv.InvoiceTitle = ""
                End If
                If Not IsDBNull(.Item("Objective")) Then
                    piInv.Objective = CStr(.Item("Objective"))
                Else
                    piInv.Objective = ""
                End If

                If Not IsDBNull(.Item("Subjective")) Then
                    piInv.Subjective = CStr(.Item("Subjective"))
                Else
                    piInv.Subjective = ""
                End If
                If Not IsDBNull(.Item("ctRules")) Then
                    piInv.ctRules = CStr(.Item("ctRules"))
                Else
                    piInv.ctRules = ""
                End If

                If Not IsDBNull(.Item("ctIcon")) Then
                    piInv.ctIcon = CInt(.Item("ctIcon"))
                Else
                    piInv.ctIcon = 0
                End If

                ' CtId is read as text even though the neighbouring key-like fields are read as
                ' integers.
                If Not IsDBNull(.Item("CtId")) Then
                    piInv.CtId = CStr(.Item("CtId"))
                Else
                    piInv.CtId = ""
                End If
                If Not IsDBNull(.Item("LastEdit")) Then
                    piInv.LastEdit = CDate(.Item("LastEdit"))
                Else
                    piInv.LastEdit = Now()
                End If

                If Not IsDBNull(.Item("DateCreated")) Then
                    piInv.DateCreated = CDate(.Item("DateCreated"))
                Else
                    piInv.DateCreated = Now()
                End If
                If Not IsDBNull(.Item("ctStatus")) Then
                    piInv.ctStatus = CInt(.Item("ctStatus"))
                Else
                    piInv.ctStatus = 0
                End If
                ' OrderNumber and CustomerOrderNumber are the only columns checked for existence.
                ' When the column is absent or null, the property keeps whatever value Invoice
                ' gives it.
                If .Table.Columns.Contains("OrderNumber") Then
                    If Not IsDBNull(.Item("OrderNumber")) Then
                        piInv.OrderNumber = CStr(.Item("OrderNumber"))
                    End If
                End If
                If .Table.Columns.Contains("CustomerOrderNumber") Then
                    If Not IsDBNull(.Item("CustomerOrderNumber")) Then
                        piInv.CustomerOrderNumber = CStr(.Item("CustomerOrderNumber"))
                    End If
                End If
                ' All the other columns must exist. DataRow.Item throws for an unknown column
                ' name, which lands in the Catch and returns Nothing.
                If Not IsDBNull(.Item("ctStaff")) Then
                    piInv.ctStaff = CStr(.Item("ctStaff"))
                Else
                    piInv.ctStaff = ""
                End If
                If Not IsDBNull(.Item("ctReason")) Then
                    piInv.ctReason = CStr(.Item("ctReason"))
                Else
                    piInv.ctReason = ""
                End If

                If Not IsDBNull(.Item("Score")) Then
                    piInv.Score = CInt(.Item("Score"))
                Else
                    piInv.Score = 0
                End If

            End With
            Return piInv
        Catch ex As Exception
            ' Callers get Nothing after the error box, so they must check the result before using
            ' it.
            ctErrorBox(ex.Message & " in BuildInvoiceFromDataRow", MsgBoxStyle.ApplicationModal, "valroLia Error")
            Return Nothing
        End Try

    End Function

End Class
