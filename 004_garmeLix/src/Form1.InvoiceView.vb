' Builds, shows and checks invoices on the main form, and trial-posts them through the accounts
' session held in sg. BuildTheInvoicesCombined turns a flat set of invoice lines into the shared
' Ins list, grouping adjacent lines by InvoiceGroup and putting lines with no company or no group
' into one "NoAccount" invoice at the top. AddCustomerToInvoices and the pre-invoice validators
' then walk Ins and set IsValidForAccounts to False on invoices they reject. The trial-post
' handler reads the same list to choose what to send. ShowActiveInvoice and ManageInvoiceView
' display the single ActiveInvoice, and CreateNewInvoice and the IsCreatingNewInvoice flag decide
' whether a new invoice opens as editable.
Imports DevExpress.Utils
Imports DevExpress.Export
Imports DevExpress.XtraGrid.Columns
Imports DevExpress.XtraGrid.Views.Grid
Imports DevExpress.XtraReports.UI
Imports System.Runtime.InteropServices
Imports System.Text.Json
Imports System.Net.Mail
Imports DevExpress.XtraRichEdit
Imports DevExpress.XtraEditors
Imports DevExpress.XtraBars
Imports DevExpress.XtraBars.Ribbon


Imports galretiaReportingCore
Imports telriNex
Imports galretiaCore

Partial Public Class Form1
    Inherits DevExpress.XtraBars.Ribbon.RibbonForm
    ''' <summary>
    ''' Each invoice goes to sg.PostOneInvoice, with a first argument of True, only if it is ticked,
    ''' its status is below Posted, it belongs to sg.ActiveCompanyId and its ctStatus is below
    ''' cStatus50Locked. Errors gathered in sg.ErrorList across the whole loop are shown together in
    ''' one box afterwards.
    ''' </summary>
    Private Sub btnTrialPostSage_ItemClick(sender As Object, e As DevExpress.XtraBars.ItemClickEventArgs) Handles btnTrialPostSage.ItemClick
        Try
            ' The busy indicator is turned on before the guards. The Finally block still runs when
            ' a guard leaves through Exit Sub inside the Try, so the indicator is always turned
            ' off.
            ShowBusy(True)
            ' A missing list and an empty list both just beep, with no message.
            If Ins Is Nothing Then
                Beep()
                Exit Sub
            End If
            If Ins.Count < 1 Then
                Beep()
                Exit Sub
            End If
            ' A missing session and a disconnected session give the same message.
            If sg Is Nothing Then
                ctMsgBox("You are not logged on to your accounts", MsgBoxStyle.ApplicationModal, "valroLia")
                Exit Sub
            End If
            If Not sg.Connected Then
                ctMsgBox("You are not logged on to your accounts", MsgBoxStyle.ApplicationModal, "valroLia")
                Exit Sub
            End If

            Dim Problem As Boolean = True
            ' This test counts every invoice, not only the ticked ones. If unposted invoices exist
            ' but none are ticked, the loop posts nothing and the code still reaches the status
            ' update below.
            If Ins.Where(Function(s) s.InvoiceStatus < InvoiceStatuses.Posted).Count = 0 Then
                ctMsgBox("There are no invoices that haven't been marked as posted", MsgBoxStyle.ApplicationModal, "valroLia")
                Exit Sub
            End If

            ' An invoice from another company is skipped without a message even when ticked. For
            ' example, with sg.ActiveCompanyId = 1, a ticked invoice with CompanyId = 2 is left
            ' alone.
            For Each ins1 As Invoice In Ins
                If ins1.isSelected Then
                    If ins1.InvoiceStatus < InvoiceStatuses.Posted Then
                        If ins1.CompanyId = sg.ActiveCompanyId Then
                            If ins1.ctStatus < Constants.cStatus50Locked Then

                                sg.PostOneInvoice(True, ins1)

                            End If
                        End If
                    End If
                End If
            Next
            ' Problem starts True and is cleared only when errors were reported, so the button
            ' change and the alert below happen only when the run produced no errors.
            If sg.ErrorList IsNot Nothing Then
                If sg.ErrorList.Count > 0 Then
                    Dim str As String = "The following errors occured " & vbCrLf
                    For Each strLn As String In sg.ErrorList
                        str &= vbCrLf & strLn
                    Next
                    Problem = False
                    ' The error list is cleared before the box is shown, so the next trial post
                    ' starts with an empty list.
                    sg.ClearErrors()
                    ctErrorBox(str, MsgBoxStyle.ApplicationModal, "valroLia Error")
                End If
            End If
            If Problem Then
                ' This is checked again after posting. When no invoice in Ins is left below
                ' Posted, ManageSageButtons gets 4; otherwise it gets 3 and the run is reported as
                ' successful.
                If Ins.Where(Function(s) s.InvoiceStatus < InvoiceStatuses.Posted).Count = 0 Then
                    ManageSageButtons(4, "")
                    DisplayAlert("No invoices to post", False)

                Else
                    ManageSageButtons(3, "")
                    DisplayAlert("Trial Post Successful", True)

                End If

            End If




        Catch ex As Exception
            ' Any exception is reported with the handler name added. The Finally block still
            ' resets the busy indicator.
            ctErrorBox(ex.Message & " in TrialPostClick", MsgBoxStyle.ApplicationModal, "valroLia Error")

        Finally
            ShowBusy(False)
        End Try
    End Sub
    ''' <summary>
    ''' Applies the same test as the guards in the trial post. If reading Connected throws, the
    ''' session counts as not signed in.
    ''' </summary>
    Private Function IsSignedIntoAccounts() As Boolean
        Try
            If sg Is Nothing Then Return False
            Return sg.Connected
        Catch ex As Exception
            Return False
        End Try
    End Function
    ''' <summary>
    ''' With RdOnly True, the lines grid and the account reference box are locked and Save and
    ''' Cancel are disabled. Otherwise editing is opened and then narrowed by
    ''' ActiveInvoice.InvoiceStatus. The account-reference button is enabled in every branch.
    ''' </summary>
    Private Sub ManageInvoiceView(RdOnly As Boolean)
        Try
            If RdOnly Then
                GridView3.OptionsBehavior.ReadOnly = True
                Me.txtAccRef.ReadOnly = True
                Me.txtAccRef.Properties.Buttons(0).Enabled = True
                GridView3.OptionsBehavior.AllowDeleteRows = DefaultBoolean.False
                GridView3.OptionsBehavior.AllowAddRows = DefaultBoolean.False

                Me.btnSaveInvoice.Enabled = False
                Me.btnCancelInvoice.Enabled = False
            Else
                GridView3.OptionsBehavior.ReadOnly = False
                Me.txtAccRef.ReadOnly = False
                Me.txtAccRef.Properties.Buttons(0).Enabled = True
                ' Statuses 0 and 1 allow full editing, with a new-row slot at the bottom of the
                ' grid. Status 2 leaves the grid editable but does not touch Save, Cancel or the
                ' add and delete permissions, so these keep whatever an earlier call set. Any
                ' higher status reverts to the read-only settings.
                Select Case ActiveInvoice.InvoiceStatus
                    Case 0, 1
                        Me.btnSaveInvoice.Enabled = True
                        Me.btnCancelInvoice.Enabled = True

                        GridView3.OptionsView.NewItemRowPosition = DevExpress.XtraGrid.Views.Grid.NewItemRowPosition.Bottom
                        GridView3.OptionsBehavior.AllowDeleteRows = DefaultBoolean.True
                        GridView3.OptionsBehavior.AllowAddRows = DefaultBoolean.True
                    Case 2

                    Case Else

                        GridView3.OptionsBehavior.ReadOnly = True
                        Me.txtAccRef.ReadOnly = True
                        Me.txtAccRef.Properties.Buttons(0).Enabled = True
                        GridView3.OptionsBehavior.AllowDeleteRows = DefaultBoolean.False
                        GridView3.OptionsBehavior.AllowAddRows = DefaultBoolean.False

                        Me.btnSaveInvoice.Enabled = False
                        Me.btnCancelInvoice.Enabled = False
                End Select
            End If
        Catch ex As Exception

        End Try
    End Sub
    ''' <summary>
    ''' Copies ActiveInvoice into the header labels, the account fields and the lines grid. When
    ''' ActiveInvoice is Nothing, every field is cleared and the view is made read-only.
    ''' </summary>
    Private Sub ShowActiveInvoice()
        Try

            ' The panel colour is reset first so that the cancelled-invoice tint from a previously
            ' shown invoice does not carry over.
            SplitContainerControl1.Panel2.ResetBackColor()

            If ActiveInvoice Is Nothing = False Then
                With ActiveInvoice
                    ' InvoiceKey 0 marks an invoice that has not been saved. IsCreatingNewInvoice
                    ' is a one-shot flag: the first display after CreateNewInvoice is editable and
                    ' clears the flag, and any later display of the same unsaved invoice is
                    ' read-only.
                    If .InvoiceKey = 0 Then 'New invoice

                        If IsCreatingNewInvoice Then
                            ManageInvoiceView(False)
                            gpInvoice.Text = "New " & .InvTypeName
                            IsCreatingNewInvoice = False
                        Else
                            ManageInvoiceView(True)
                            gpInvoice.Text = "New " & .InvTypeName
                        End If
                        Me.btnPrintInv.Enabled = False

                    Else

                        ManageInvoiceView(False)
                        gpInvoice.Text = .InvTypeName & " No:" & .InvoiceNumber & ""
                        ' Print is enabled for a saved invoice only when the print button's Tag
                        ' holds a value.
                        If Me.btnPrintInv.Tag IsNot Nothing Then
                            Me.btnPrintInv.Enabled = True
                        Else
                            Me.btnPrintInv.Enabled = False
                        End If
                    End If
                    Me.txtAccRef.Text = .AccRef
                    Me.txtCustOrderNo.Text = .CustomerOrderNumber
                    Me.txtOrderNo.Text = .OrderNumber
                    ' With a linked customer, the contact details come from the customer record,
                    ' GridColumn19 is hidden, and the confirmed label shows when SyncStatus is
                    ' above 0. Without one, only the invoice's own AccName is shown and
                    ' GridColumn19 is made visible.
                    If Not .Customer Is Nothing Then
                        Me.lbAccName.Text = .Customer.AccName
                        Me.lbAddress.Text = .Customer.PostAddress
                        Me.lbContactName.Text = "Contact:" & .Customer.ContactName
                        Me.lbPhone.Text = "Tel:" & .Customer.Telephone
                        Me.lbMobile.Text = "Mob:" & .Customer.Mobile
                        Me.lbEmail.Text = "Email:" & .Customer.Email

                        Me.GridColumn19.Visible = False
                        If .Customer.SyncStatus > 0 Then
                            lbConfirmed.Visible = True
                        Else
                            lbConfirmed.Visible = False
                        End If
                    Else

                        Me.lbAccName.Text = .AccName
                        Me.lbAddress.Text = ""
                        Me.lbContactName.Text = ""
                        Me.lbPhone.Text = ""
                        Me.lbMobile.Text = ""
                        Me.lbEmail.Text = ""
                        Me.GridColumn19.Visible = True

                    End If
                    ' The grid is bound directly to the invoice's Lines list, so edits in the grid
                    ' change the invoice's lines in place.
                    GridIns.DataSource = .Lines
                    ' Statuses 0 and 1 hide the reference label. Status 2 shows InvoiceRef on pale
                    ' goldenrod, and higher statuses use PostedInvColor. Text is white in dark
                    ' mode and black otherwise.
                    Select Case .InvoiceStatus
                        Case 0
                            lbInvoiceStatus.Visible = False
                        Case 1
                            lbInvoiceStatus.Visible = False
                        Case 2
                            lbInvoiceStatus.Text = String.Format("Invoice Ref:{0}", .InvoiceRef)
                            lbInvoiceStatus.BackColor = Color.PaleGoldenrod
                            If CentralApp.IsDarkMode Then
                                lbInvoiceStatus.ForeColor = Color.White
                            Else
                                lbInvoiceStatus.ForeColor = Color.Black
                            End If

                            lbInvoiceStatus.Visible = True
                        Case Else
                            lbInvoiceStatus.Text = String.Format("Invoice Ref:{0}", .InvoiceRef)
                            lbInvoiceStatus.BackColor = PostedInvColor
                            If CentralApp.IsDarkMode Then
                                lbInvoiceStatus.ForeColor = Color.White
                            Else
                                lbInvoiceStatus.ForeColor = Color.Black
                            End If

                            lbInvoiceStatus.Visible = True
                    End Select
                    ' A ctStatus at or above cStatus50Locked is shown as cancelled. The caption
                    ' changes, the grid filter is cleared and the panel takes CanceledInvColor.
                    ' LastEdit is printed as day/month/year with 24-hour time.
                    If .ctStatus < Constants.cStatus50Locked Then
                        lbInvStatus.Text = String.Format("{0} Modified by {1} on {2} ", .InvTypeName, .ctStaff, .LastEdit.ToString("dd/MM/yyyy HH:mm"))

                    Else
                        lbInvStatus.Text = String.Format("Cancelled {0} by {1} on {2} ", .InvTypeName, .ctStaff, .LastEdit.ToString("dd/MM/yyyy HH:mm"))
                        GridView3.ActiveFilterString = ""
                        SplitContainerControl1.Panel2.BackColor = CanceledInvColor
                    End If
                    lbSelInvInfo.Caption = String.Format("InvoiceKey: {0} ", .InvoiceKey)

                    ' Auto column width is turned off before BestFitColumns, so columns are sized
                    ' to their content and can be wider than the grid, which then scrolls.
                    GridView3.OptionsView.ColumnAutoWidth = False
                    GridView3.BestFitColumns()
                    GridIns.RefreshDataSource()
                End With
            Else
                lbConfirmed.Visible = False
                txtOrderNo.Text = ""
                txtCustOrderNo.Text = ""

                Me.btnPrintInv.Enabled = False

                ' ManageInvoiceView(True) does not read ActiveInvoice, so it runs normally on this
                ' Nothing path.
                ManageInvoiceView(True)
                gpInvoice.Text = "New Invoice"
                Me.lbAccName.Text = ""
                Me.lbAddress.Text = ""
                Me.lbContactName.Text = ""
                Me.lbPhone.Text = ""
                Me.lbMobile.Text = ""
                Me.lbEmail.Text = ""
                Me.txtAccRef.Text = ""
                GridIns.DataSource = Nothing
                GridView3.OptionsView.ColumnAutoWidth = False
                GridView3.BestFitColumns()
                GridIns.RefreshDataSource()


            End If
        Catch ex As Exception
            ctErrorBox(ex.Message & " in  ShowActiveInvoice", MsgBoxStyle.ApplicationModal, "valroLia Error")
        End Try

    End Sub
    ''' <summary>
    ''' Returns False when the customer dialog is cancelled or closes with no selection;
    ''' ActiveInvoice is untouched in that case. On success, ActiveInvoice becomes a new unsaved
    ''' invoice (key 0) and IsCreatingNewInvoice is set, so the next ShowActiveInvoice opens it for
    ''' editing.
    ''' </summary>
    Private Function CreateNewInvoice(IsCredit As Boolean) As Boolean
        Try

            ' The batch comes from the batch combo. If no batch is chosen, cBatch is Nothing and
            ' reading cBatch.Batch throws. The Catch then returns False, but by that point
            ' ActiveInvoice has already been replaced and IsCreatingNewInvoice is True.
            Dim cBatch As cboBatchItem = becboBatches.EditValue
            Dim cust As Customer

            Using frm As New frmFindCustomer(Customers)
                If frm.ShowDialog = Windows.Forms.DialogResult.Cancel Then Return False
                cust = frm.SelectedCustomer
            End Using
            If cust Is Nothing Then Return False


            IsCreatingNewInvoice = True
            ActiveInvoice = New Invoice

            ' A credit note sets InvoiceType 2 on the invoice and LineType 2 on its first line. An
            ' ordinary invoice keeps the defaults of both.
            If IsCredit Then ActiveInvoice.InvoiceType = 2 ' Credit Note
            ActiveInvoice.AccRef = cust.AccRef
            ActiveInvoice.Customer = cust

            ActiveInvoice.AccName = ActiveInvoice.Customer.AccName
            ActiveInvoice.Batch = cBatch.Batch
            ActiveInvoice.BatchDate = Now.Date
            ActiveInvoice.CompanyId = cBatch.CompanyId
            ActiveInvoice.ctStaff = CentralApp.Manager.AppUser.UserName
            ActiveInvoice.Objective = ""
            ActiveInvoice.Subjective = ""
            ActiveInvoice.CustomerOrderNumber = ""
            ActiveInvoice.OrderNumber = ""

            ' The invoice starts with one blank line so the grid has a row to edit straight away.
            ActiveInvoice.Lines = New ComponentModel.BindingList(Of InvoiceLine)
            Dim Ln As New InvoiceLine
            If IsCredit Then
                Ln.LineType = 2
            End If
            ActiveInvoice.Lines.Add(Ln)
            Return True
        Catch ex As Exception
            ctErrorBox(ex.Message & " in     CreateNewInvoice", MsgBoxStyle.ApplicationModal, "valroLia Error")
            Return False
        End Try

    End Function

    ''' <summary>
    ''' A LastDayOfMonth of 1 gives the first of the current month. A value of 2 gives the day
    ''' before that, which is the last day of the previous month. Any other value gives today. Going
    ''' back one day from the 1st also crosses year ends, so in January option 2 lands on the last
    ''' day of the previous year.
    ''' </summary>
    Private Sub SetPostingDate()

        Try
            Dim ExpDate As Date = Now.Date
            Select Case InvSettings.LastDayOfMonth
                Case 1
                    ExpDate = New Date(Now.Year, Now.Month, 1)
                Case 2
                    ExpDate = New Date(Now.Year, Now.Month, 1)
                    ExpDate = DateAdd(DateInterval.Day, -1, ExpDate)
            End Select

            ' Both date editors always receive the same date.
            bedtpFD.EditValue = ExpDate
            bePostingDate.EditValue = ExpDate
        Catch ex As Exception
            MsgBox(ex.Message & " in SetPostingDate")
        End Try
    End Sub
    ''' <summary>
    ''' Vw 0 disables every invoice button and hides both accounts ribbon pages. Vw 1 enables new
    ''' invoice and new credit note, then sets up the rest by accounts application. Other values
    ''' change nothing. Vw 1 only ever shows a ribbon page and never hides one.
    ''' </summary>
    Private Sub SetDefView(Optional Vw As Integer = 0)
        Try

            Select Case Vw
                Case 0
                    btnSaveInvoice.Enabled = False
                    btnNewCreditNote.Enabled = False
                    btnNewInvoice.Enabled = False
                    btnSaveGenned.Enabled = False

                    btnCancelInvoice.Enabled = False
                    btnPrintInv.Enabled = False
                    btnPrintBatch.Enabled = False
                    btnConfirmBatch.Enabled = False
                    RibbonPage5.Visible = False
                    RibbonPage4.Visible = False


                Case 1
                    btnSaveGenned.Enabled = False
                    btnNewCreditNote.Enabled = True
                    btnNewInvoice.Enabled = True
                    ' Print batch is enabled only when its Tag holds a value. This branch never
                    ' disables it.
                    If Me.btnPrintBatch.Tag IsNot Nothing Then
                        btnPrintBatch.Enabled = True
                    End If


                    ' The Basic application enables Confirm Batch only when Ins holds at least one
                    ' invoice. The QuickBooks member shows RibbonPage5 and resets its buttons with
                    ' state 0. Every other application shows RibbonPage4.
                    Select Case InvSettings.AccountsApplication
                        Case vbAccountsApplication.Basic
                            If Ins Is Nothing = False Then
                                If Ins.Count > 0 Then
                                    btnConfirmBatch.Enabled = True
                                Else
                                    btnConfirmBatch.Enabled = False
                                End If
                            Else
                                btnConfirmBatch.Enabled = False
                            End If
                        Case vbAccountsApplication.QuickBooks
                            btnConfirmBatch.Enabled = False

                            RibbonPage5.Visible = True
                            ManageQBButtons(0, "")

                        Case Else
                            btnConfirmBatch.Enabled = False

                            RibbonPage4.Visible = True

                    End Select


            End Select


        Catch ex As Exception

        End Try
    End Sub


    ''' <summary>
    ''' Returns True when any invoice fails, so True means problems. Failing invoices get
    ''' IsValidForAccounts = False; passing invoices are never set back to True, so a flag left by
    ''' an earlier check stays. If Ins is Nothing, the loop throws and the function returns True.
    ''' </summary>
    Private Function SageValidationPreInvoice() As Boolean


        Try
            Dim Problem As Boolean = False
            For Each ins1 As Invoice In Ins
                ' The account reference must be non-blank, at most 8 characters, and free of
                ' apostrophes, spaces and commas. For example, "ABC 123" fails on its space and
                ' "ABCDEFGHI" fails on its 9 characters. The first rule that fails skips to the
                ' next invoice.
                If String.IsNullOrWhiteSpace(ins1.AccRef) Then
                    ins1.IsValidForAccounts = False
                    Problem = True
                    Continue For
                End If
                If Len(ins1.AccRef) > 8 Then
                    ins1.IsValidForAccounts = False
                    Problem = True
                    Continue For
                End If
                If ins1.AccRef.Contains("'") Then
                    ins1.IsValidForAccounts = False
                    Problem = True
                    Continue For
                End If

                If ins1.AccRef.Contains(" ") Then
                    ins1.IsValidForAccounts = False
                    Problem = True
                    Continue For
                End If
                If ins1.AccRef.Contains(",") Then
                    ins1.IsValidForAccounts = False
                    Problem = True
                    Continue For
                End If
                ' An invoice with no Lines list or an empty one is rejected before any line-level
                ' checks.
                If ins1.Lines Is Nothing Then
                    ins1.IsValidForAccounts = False
                    Problem = True
                    Continue For
                End If
                If ins1.Lines.Count < 1 Then
                    ins1.IsValidForAccounts = False
                    Problem = True
                    Continue For
                End If
                ' The first failing line ends only this inner loop. The outer loop goes on to the
                ' next invoice, and the remaining lines of this one are not checked.
                For Each line In ins1.Lines
                    If String.IsNullOrWhiteSpace(line.Nominal) Then
                        ins1.IsValidForAccounts = False
                        Problem = True
                        Exit For
                    End If
                    If String.IsNullOrWhiteSpace(line.Department) Then
                        ins1.IsValidForAccounts = False
                        Problem = True
                        Exit For
                    End If
                    ' IsNumeric follows Visual Basic's numeric parsing, so a department of "12"
                    ' passes and "A1" fails.
                    If Not IsNumeric(line.Department) Then
                        ins1.IsValidForAccounts = False
                        Problem = True
                        Exit For
                    End If
                    ' Details longer than 150 characters fail. A line whose Details is Nothing
                    ' throws here, and the whole function then returns True.
                    If line.Details.Length > 150 Then
                        ins1.IsValidForAccounts = False
                        Problem = True
                        Exit For
                    End If
                Next
            Next
            Return Problem
        Catch ex As Exception
            ctErrorBox(ex.Message & " in SageValidationPreInvoice", MsgBoxStyle.ApplicationModal, "valroLia Error")
            Return True
        End Try
    End Function
    ''' <summary>
    ''' Applies the same account-reference and line-list rules as the stricter validator, but with
    ''' no 8-character limit and no per-line checks. True again means at least one invoice failed.
    ''' </summary>
    Private Function BasicValidationPreInvoice() As Boolean


        Try
            Dim Problem As Boolean = False
            For Each ins1 As Invoice In Ins
                If String.IsNullOrWhiteSpace(ins1.AccRef) Then
                    ins1.IsValidForAccounts = False
                    Problem = True
                    Continue For
                End If

                If ins1.AccRef.Contains("'") Then
                    ins1.IsValidForAccounts = False
                    Problem = True
                    Continue For
                End If
                If ins1.AccRef.Contains(" ") Then
                    ins1.IsValidForAccounts = False
                    Problem = True
                    Continue For
                End If
                If ins1.AccRef.Contains(",") Then
                    ins1.IsValidForAccounts = False
                    Problem = True
                    Continue For
                End If
                If ins1.Lines Is Nothing Then
                    ins1.IsValidForAccounts = False
                    Problem = True
                    Continue For
                End If
                If ins1.Lines.Count < 1 Then
                    ins1.IsValidForAccounts = False
                    Problem = True
                    Continue For
                End If

            Next
            Return Problem
        Catch ex As Exception
            ctErrorBox(ex.Message & " in BasicValidationPreInvoice", MsgBoxStyle.ApplicationModal, "valroLia Error")
            Return True
        End Try
    End Function
    ''' <summary>
    ''' Chooses a validator from InvSettings.AccountsApplication. The Basic member uses the lighter
    ''' checks and the listed Sage-family members use the stricter ones. Any other application,
    ''' including QuickBooks, gets no validation and returns False, meaning no problems. An
    ''' exception here also returns False, whereas the validators themselves return True on an
    ''' exception.
    ''' </summary>
    Private Function AccountsValidationPreInvoice() As Boolean
        Try

            Select Case InvSettings.AccountsApplication
                Case vbAccountsApplication.Basic
                    Return BasicValidationPreInvoice()
                Case vbAccountsApplication.SageOne,
                     vbAccountsApplication.SageAccountsOnline,
                     vbAccountsApplication.Sage50,
                     vbAccountsApplication.Sage50UK,
                     vbAccountsApplication.Sage200
                    Return SageValidationPreInvoice()
                Case Else
                    Return False
            End Select


        Catch ex As Exception
            ctErrorBox(ex.Message & " in AccountsValidationPreInvoice", MsgBoxStyle.ApplicationModal, "valroLia Error")
            Return False
        End Try
    End Function

    ''' <summary>
    ''' A linear scan that returns the first customer whose AccRef equals the given one. It returns
    ''' Nothing when there is no match or when Customers is Nothing.
    ''' </summary>
    Private Function GetCustomer(AccRef As String) As Customer
        Try
            If Customers Is Nothing = False Then
                For Each cust As Customer In Customers
                    If cust.AccRef = AccRef Then
                        Return cust
                    End If
                Next
            End If
            Return Nothing
        Catch ex As Exception
            ctErrorBox(ex.Message & " in GetCustomer", MsgBoxStyle.ApplicationModal, "valroLia Error")
            Return Nothing
        End Try
    End Function
    ''' <summary>
    ''' Returns how many invoices are left without a customer. Every "NoAccount" invoice counts, as
    ''' does every reference GetCustomer cannot resolve; unresolved ones are also marked invalid and
    ''' set HasInvalidItems. Invoices that already have a customer are skipped and not counted. For
    ''' example, a NoAccount bucket, one unknown reference and two resolvable ones give 2. The
    ''' result is -1 when Ins is Nothing or an error occurs.
    ''' </summary>
    Private Function AddCustomerToInvoices() As Integer
        Try
            If Ins Is Nothing Then Return -1
            Dim Nulls As Integer = 0
            For Each inv As Invoice In Ins
                If inv.AccRef <> "NoAccount" Then
                    If inv.Customer Is Nothing Then
                        inv.Customer = GetCustomer(inv.AccRef)
                        If inv.Customer IsNot Nothing Then
                            inv.AccName = inv.Customer.AccName
                        Else
                            inv.IsValidForAccounts = False
                            HasInvalidItems = True
                            Nulls += 1
                        End If

                    End If
                Else ' no account
                    Nulls += 1
                End If

            Next
            Return Nulls
        Catch ex As Exception
            ctErrorBox(ex.Message & " in AddCustomerToInvoices", MsgBoxStyle.ApplicationModal, "valroLia Error")
            Return -1
        End Try

    End Function
    ''' <summary>
    ''' Builds Ins from nLns, or from BuildTheLines when nLns is Nothing. Only consecutive lines
    ''' sharing an InvoiceGroup are merged, so groups A, A, B, A give three invoices, not two. Lines
    ''' with CompanyId of 0 or less, or an empty group, go into one "NoAccount" invoice.
    ''' </summary>
    Private Sub BuildTheInvoicesCombined(nLns As InvoiceLines)
        Try


            Dim totLns As InvoiceLines

            ' HasInvalidItems is reset at the start so it reflects only this build;
            ' AddCustomerToInvoices can set it again later.
            HasInvalidItems = False
            If nLns Is Nothing Then
                totLns = BuildTheLines()
            Else
                totLns = nLns
            End If


            Ins = New ComponentModel.BindingList(Of Invoice)
            ' The starting value of lastGroup differs from any real group here, so the first line
            ' with a non-empty group always opens a new invoice. Lines with an empty group never
            ' reach this comparison.
            Dim lastGroup As String = "SHITYBOLLOX"
            Dim OneInv As Invoice = Nothing
            Dim IncompleteLines As InvoiceLines = Nothing
            For Each Ln As InvoiceLine In totLns.Lines
                If Ln.CompanyId > 0 Then
                    ' If a line's InvoiceGroup is Nothing, Length throws. The Catch then leaves
                    ' Ins holding only the invoices completed so far.
                    If Ln.InvoiceGroup.Length > 0 Then
                        If Ln.InvoiceGroup <> lastGroup Then
                            If OneInv IsNot Nothing Then

                                ' The previous invoice is completed before the next one starts:
                                ' totals are computed first, then order numbers, and only then is
                                ' it added to Ins.
                                OneInv.SetMyTotalsAutoCredit()
                                OneInv.SetMyOrderNumbers()
                                Ins.Add(OneInv)

                            End If
                            ' The invoice header is taken from the first line of each group. Later
                            ' lines in the same group add rows but never change AccRef, CompanyId
                            ' or the other header fields.
                            OneInv = New Invoice
                            OneInv.AccRef = Ln.AccRef
                            OneInv.AccName = Ln.CustName
                            OneInv.CompanyId = Ln.CompanyId
                            OneInv.ctStaff = CentralApp.Manager.AppUser.UserName
                            OneInv.Objective = Ln.Objective
                            OneInv.Subjective = Ln.Subjective
                            OneInv.Lines = New ComponentModel.BindingList(Of InvoiceLine)
                            lastGroup = Ln.InvoiceGroup
                            OneInv.Lines.Add(Ln)
                        Else
                            'add to existing invoice

                            OneInv.Lines.Add(Ln)
                        End If
                    Else
                        If IncompleteLines Is Nothing Then
                            IncompleteLines = New invoiceLines
                            IncompleteLines.Lines.Add(Ln)
                        Else
                            IncompleteLines.Lines.Add(Ln)
                        End If
                    End If


                Else
                    If IncompleteLines Is Nothing Then
                        IncompleteLines = New invoiceLines
                        IncompleteLines.Lines.Add(Ln)
                    Else
                        IncompleteLines.Lines.Add(Ln)
                    End If

                End If

            Next
            ' The loop adds an invoice only when the next group begins, so the last open invoice
            ' is added here.
            If OneInv IsNot Nothing Then
                If OneInv.Lines IsNot Nothing Then
                    If OneInv.Lines.Count > 0 Then
                        OneInv.SetMyTotalsAutoCredit()
                        OneInv.SetMyOrderNumbers()
                        Ins.Add(OneInv)

                    End If
                End If
            End If


            ' The bucket gets totals but not order numbers, has CompanyId 0, and is inserted at
            ' index 0 so it is listed first. Its AccRef of "NoAccount" is the value
            ' AddCustomerToInvoices looks for when counting it.
            If IncompleteLines IsNot Nothing Then
                If IncompleteLines.Lines.Count > 0 Then
                    HasInvalidItems = True
                    OneInv = New Invoice
                    OneInv.AccRef = "NoAccount"
                    OneInv.AccName = "Items with No Account"
                    OneInv.CompanyId = 0
                    OneInv.ctStaff = CentralApp.Manager.AppUser.UserName
                    OneInv.Objective = ""
                    OneInv.Subjective = ""
                    OneInv.Lines = New ComponentModel.BindingList(Of InvoiceLine)
                    For Each invl As InvoiceLine In IncompleteLines.Lines
                        OneInv.Lines.Add(invl)
                    Next
                    OneInv.SetMyTotalsAutoCredit()
                    Ins.Insert(0, OneInv)
                End If
            End If


        Catch ex As Exception
            ' The message names BuildTheInvoices rather than this method's full name.
            ctErrorBox(ex.Message & " in BuildTheInvoices", MsgBoxStyle.ApplicationModal, "valroLia Error")
        End Try
    End Sub
End Class
