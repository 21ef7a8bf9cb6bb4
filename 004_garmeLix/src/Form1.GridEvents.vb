' Drives the invoice-generation screen: a busy overlay, saving and restoring the window's
' position, clearing and refreshing the display around a generation run, and the event handlers of
' two grids. GridView1 lists the generated invoices held in Ins. GridView3 shows the lines of
' ActiveInvoice, which changes whenever the focused GridView1 row changes. Every grid handler maps
' a row handle to an index in Ins or ActiveInvoice.Lines through GetDataSourceRowIndex, so sorting
' or filtering never shifts which object a row refers to. CleanBeforeGen empties Ins,
' ActiveInvoice and the grid before generation, and UpdateDisplayAfterGen reads Ins,
' HasInvalidItems and LoadedLineCount afterwards to decide whether saving is allowed.
Imports System.ComponentModel
Imports DevExpress.XtraBars
Imports System.Data
Imports telriNex.galretiaUtilities
Imports telriNex.clsFilteredList
Imports System.Net.Mail
Imports galretiaCore
Imports galretiaCore.galretiaBase
Imports galretiaCore.Models
Imports galretiaCore.Types
Imports galretiaCore.ctOptions
Imports galretiaReportingCore.galretiaReportsCore
Imports DevExpress.XtraGrid.Views.Base
Imports DevExpress.Data
Imports DevExpress.XtraEditors

Partial Public Class Form1
    Inherits DevExpress.XtraBars.Ribbon.RibbonForm

#Region "Declarations"

    'first is the paramaters that this report requires

    'this indicates whether the params by the user require a lookup to the PrintingDefV3 table
    Private v3NeedToRunSuccess As Boolean = False

    'this indicates any SuccessValues found in the PrintingDefV3 table

    'and finally, we have a public temp datatable mapped to the params in the PrintingDefv2 

    'table, and is used to pass the datarow to resolve and perform the Success Checks


    Private HasInvalidItems As Boolean = False
    ''' <summary>
    ''' Only read in this file, where UpdateDisplayAfterGen reports it as the record count in the
    ''' caption and the success alert.
    ''' </summary>
    Private LoadedLineCount As Integer = 0

    ''' <summary>
    ''' Running totals for GridView3's custom footer summaries; they are zeroed at each Start phase
    ''' so a recalculation never adds onto the previous pass.
    ''' </summary>
    Private invLineCnt As Integer = 0
    Private invNetTot As Decimal = 0
    Private invVatTot As Decimal = 0
    Private invGrossTot As Decimal = 0

    Private IsCreatingNewInvoice As Boolean = False

    Private SagePath As String = ""
    Private InManualBatchMode As Boolean = False
    Private PostToExistingBatch As Integer = -1

    ''' <summary>
    ''' Only released in Form1_Closing in this file, by setting it to Nothing.
    ''' </summary>
    Private galretiaQB As galretiaQuickBooks = Nothing

    ''' <summary>
    ''' When True, RowCellStyle italicises the account cells of invoices whose customer has
    ''' SyncStatus NotInQuicksoft.
    ''' </summary>
    Private UseLinkRef As Boolean = True

#Region "Some Temporray settings for the first release"

#End Region

#Region "SummaryWork"

#End Region

    ''' <summary>
    ''' Invalid marks invalid customers and invoices, Posted is the back colour for an InvoiceStatus
    ''' above 2, Canceled marks locked invoices and a fully deleted invoice panel, and WarningText
    ''' colours locked lines.
    ''' </summary>
    Private InvalidInvColor As Color = Color.Red
    Private PostedInvColor As Color = Color.PaleGreen
    Private CanceledInvColor As Color = Color.PaleVioletRed
    Private WarningTextColor As Color = Color.Red

#End Region

    ''' <summary>
    ''' Swaps the z-order of the split container and the progress control to show or hide the busy
    ''' indicator; ResumeLayout sits in Finally so layout always resumes, even if an exception is
    ''' shown.
    ''' </summary>
    Private Sub ShowBusy(ByVal ShowIt As Boolean)
        Try
            SuspendLayout()
            If ShowIt Then
                SplitContainerControl1.SendToBack()
                progWait.BringToFront()
                progWait.Visible = True
            Else
                SplitContainerControl1.BringToFront()
                progWait.SendToBack()
                progWait.Visible = False
            End If
        Catch ex As Exception
            ctErrorBox(ex.Message, vbOKOnly, "valroLia Error")
        Finally
            ResumeLayout()
        End Try
    End Sub

    ''' <summary>
    ''' The StartMaximised setting wins and skips the saved bounds. Otherwise the saved bounds are
    ''' applied only when they are usefully on screen, and StartPosition must be Manual for
    ''' DesktopBounds to take effect.
    ''' </summary>
    Private Sub RestoreWindowLocation()

        If My.Settings.StartMaximised = True Then
            WindowState = FormWindowState.Maximized
            Exit Sub
        End If

        If IsRectangleVisible(My.Settings.WindowBounds) Then
            StartPosition = FormStartPosition.Manual
            DesktopBounds = My.Settings.WindowBounds
        End If
    End Sub

    ''' <summary>
    ''' Returns True when the rectangle overlaps the working area of any screen by more than 50
    ''' pixels in both width and height. Example: on one 1920-wide screen, bounds at X=1900 with
    ''' width 800 overlap by only 20 pixels, so the result is False and the form keeps its default
    ''' position.
    ''' </summary>
    Private Function IsRectangleVisible(ByVal Rectangle As Rectangle) As Boolean

        ' An empty rectangle, such as a bounds setting that was never saved, counts as not
        ' visible.
        If Rectangle.IsEmpty Then
            Return False
        End If

        For Each scr As Screen In Screen.AllScreens
            'if any part of the rectangle is visible then get out and return true
            Dim testRect As Rectangle = Rectangle.Intersect(Rectangle, scr.WorkingArea)

            If (testRect.IsEmpty = False) Then
                If testRect.Width > 50 And testRect.Height > 50 Then Return True
            End If
        Next

        Return False
    End Function

    ''' <summary>
    ''' Saves the theme and window bounds on close. Bounds are saved only in the normal state, so
    ''' closing while minimised or maximised keeps the last normal-size bounds. Any exception is
    ''' swallowed, so a settings failure never blocks closing.
    ''' </summary>
    Private Sub Form1_FormClosing(sender As Object, e As FormClosingEventArgs) Handles Me.FormClosing
        Try
            If Not CentralApp Is Nothing Then
                If CentralApp.IsDarkMode Then
                    My.Settings.StartTheme = "Dark"
                Else
                    My.Settings.StartTheme = "Light"
                End If
            End If

            If WindowState <> FormWindowState.Maximized AndAlso WindowState <> FormWindowState.Minimized Then
                My.Settings.WindowBounds = DesktopBounds
            End If
            My.Settings.Save()
        Catch ex As Exception

        End Try
    End Sub

    Private Sub Form1_Closing(ByVal sender As Object, ByVal e As CancelEventArgs) Handles Me.Closing
        Try
            If Not sg Is Nothing Then
                If sg.Connected Then sg.Disconnect()
                sg = Nothing
            End If

            If Not galretiaQB Is Nothing Then
                If galretiaQB.Connected Then

                End If
                galretiaQB = Nothing
            End If

        Catch ex As Exception
            ctErrorBox(ex.Message & " in AppClosing", vbOKOnly, "valroLia Error")
        End Try
    End Sub

    ''' <summary>
    ''' InitializeComponent must run first, because SetMeUp runs after the designer-created controls
    ''' exist.
    ''' </summary>
    Public Sub New()

        ' This call is required by the designer.
        InitializeComponent()
        SetMeUp()

    End Sub

    ''' <summary>
    ''' After the settings form is disposed, the company list and posting date are reloaded so that
    ''' any changes made to InvSettings show on the main form.
    ''' </summary>
    Private Sub btnCompanies_ItemClick(sender As Object, e As ItemClickEventArgs) Handles btnCompanies.ItemClick

        Try

            Dim n As New frmInvoiceSettings
            n.ShowSettings(InvSettings)
            n.Dispose()

            RefeshCompanies()
            SetPostingDate()
        Catch ex As Exception
            ctErrorBox(ex.Message & " in ShowCompanies", vbOKOnly, "valroLia Error")
        End Try
    End Sub

    ''' <summary>
    ''' Puts the form into an empty pre-generation state. ShowActiveInvoice is called after
    ''' ActiveInvoice is set to Nothing so the detail panel shows no invoice, and HasInvalidItems is
    ''' reset so an earlier invalid run does not keep Save disabled.
    ''' </summary>
    Private Sub CleanBeforeGen()
        Try

            Ins = Nothing
            ActiveInvoice = Nothing
            WorkingInvoice = Nothing
            btnPrintBatch.Enabled = False
            btnPrintInv.Enabled = False

            ShowActiveInvoice()

            Me.SetDefView(0)

            HasInvalidItems = False

            GridView1.OptionsSelection.MultiSelect = False
            GridView1.Appearance.SelectedRow.BackColor = Color.Transparent
            GridView1.OptionsView.ShowFooter = False
            ' The grid is unbound because its row handles index into Ins, which has just been set
            ' to Nothing.
            Grid.DataSource = Nothing

            lbGenCount.Caption = "No Records Loaded"

        Catch ex As Exception
            ctErrorBox(ex.Message & " CleanBeforeGen", vbOKOnly, "valroLia Error")
        End Try
    End Sub

    ''' <summary>
    ''' Save is enabled only when Ins has at least one invoice, HasInvalidItems is False and
    ''' AccountsValidationPreInvoice returns False. Example: three invoices with no invalid items
    ''' but a True validation result leave Save disabled and show no alert from this method.
    ''' </summary>
    Private Sub UpdateDisplayAfterGen()

        Try
            Dim hasInvalidCustomers As Boolean = False

            If Not Ins Is Nothing Then

                If Ins.Count > 0 Then

                    ' Runs whenever Ins has invoices, even when HasInvalidItems already blocks
                    ' saving.
                    hasInvalidCustomers = AccountsValidationPreInvoice()
                    lbGenCount.Caption = LoadedLineCount & " Records Loaded"
                    GridView1.OptionsView.ShowFooter = True

                    If HasInvalidItems Then
                        btnSaveGenned.Enabled = False
                        DisplayAlert("Some invoices were invalid", False)
                    Else
                        If hasInvalidCustomers = False Then
                            btnSaveGenned.Enabled = True
                            DisplayAlert(String.Format("{0} invoices loaded successfully", LoadedLineCount), True)
                        Else
                            btnSaveGenned.Enabled = False
                        End If
                    End If
                Else
                    lbGenCount.Caption = "No Records Loaded"
                    btnSaveGenned.Enabled = False
                    DisplayAlert("No invoices loaded", False)
                End If
            Else
                lbGenCount.Caption = "No Records Loaded"
                btnSaveGenned.Enabled = False
                DisplayAlert("No invoices loaded", False)
            End If

            ' The batch and selected-invoice captions are reset whatever the outcome.
            lbCurBatch.Caption = "No Selected Batch"
            lbSelInvInfo.Caption = "InvoiceKey: 0"

        Catch ex As Exception
            ctErrorBox(ex.Message & " UpdateDisplayAfterGen", vbOKOnly, "valroLia Error")
        End Try

    End Sub

    ''' <summary>
    ''' Flattens the lines of every loaded invoice into one InvoiceLines collection and regenerates
    ''' the invoices from it. The lines are gathered before CleanBeforeGen, because that call sets
    ''' Ins to Nothing, so edits already made to line objects carry into the rebuild.
    ''' </summary>
    Private Sub ReBuildLoadedInvoices()
        Try
            Dim lns As New InvoiceLines

            For Each inv As Invoice In Ins
                For Each l As InvoiceLine In inv.Lines
                    ' A line with an empty group takes its account reference as the group key.
                    If l.InvoiceGroup.Length < 1 Then l.InvoiceGroup = l.AccRef
                    lns.Lines.Add(l)
                Next
            Next

            CleanBeforeGen()
            BuildTheInvoices(lns)

        Catch ex As Exception
            ctErrorBox(ex.Message & " in rebuildLoadedIns", vbOKOnly, "valroLia Error")
        End Try
    End Sub

    ''' <summary>
    ''' Negative handles, such as group or new-item rows, are ignored. The handle is converted to a
    ''' data source index because the visible order can differ from the order of Ins.
    ''' </summary>
    Private Sub GridView1_FocusedRowChanged(sender As Object, e As FocusedRowChangedEventArgs) Handles GridView1.FocusedRowChanged
        Try
            If e.FocusedRowHandle >= 0 AndAlso Not Ins Is Nothing Then
                ActiveInvoice = Ins(GridView1.GetDataSourceRowIndex(e.FocusedRowHandle))

                ShowActiveInvoice()
            End If
        Catch ex As Exception
            ctErrorBox(ex.Message & " SelInvoiceChange", vbOKOnly, "valroLia Error")
        End Try
    End Sub

    ''' <summary>
    ''' Expands the collapsed detail panel, but only when invoices are loaded.
    ''' </summary>
    Private Sub GridView1_DoubleClick(sender As Object, e As EventArgs) Handles GridView1.DoubleClick
        If Not Ins Is Nothing Then
            If SplitContainerControl1.IsPanelCollapsed Then
                SplitContainerControl1.SetPanelCollapsed(False)
            End If
        End If
    End Sub

    Private Sub GridView1_CustomRowFilter(sender As Object, e As RowFilterEventArgs) Handles GridView1.CustomRowFilter
        ' While the company group box is shown, only invoices for the company picked in the combo
        ' stay visible ("No Company", id 0, shows all). Setting Handled stops the grid's own filter
        ' from bringing those rows back.
        If gbCompanies.Visible AndAlso cboCompanies.EditValue.CompanyId <> 0 AndAlso Ins(e.ListSourceRow).CompanyId <> cboCompanies.EditValue.CompanyId Then
            e.Visible = False
            e.Handled = True
        End If
    End Sub


    ''' <summary>
    ''' Returns -2 for cancel, -1 for a confirmed commit without a chosen batch, or whatever
    ''' SelectedBatchId the batch dialog reports. With more than one company it always asks only a
    ''' yes/no question. Example: one company and three LastBatches opens the batch dialog, while
    ''' two companies skip it. Any exception also returns -2.
    ''' </summary>
    Private Function GetGenInvoicesOption() As Integer
        Try
            ' -2 here only means no earlier batches; it switches to -1 as a flag when LastBatches
            ' has entries.
            Dim SelBat As Integer = -2

            If InvSettings.Companies.Count > 1 Then

                Select Case ctMsgBox("Are you sure you want to commit these Invoices and mark the Journeys as having been invoiced", vbYesNo, "valroLia")
                    Case MsgBoxResult.Yes
                        Return -1
                    Case Else
                        Return -2
                End Select
            End If

            If Not LastBatches Is Nothing AndAlso LastBatches.Count > 0 Then
                SelBat = -1
            End If

            If SelBat = -1 Then
                'ask them which batch they want to post to
                Using n As New frmWizBatchAsk

                    n.GetUsersSelectedBatch(LastBatches)
                    SelBat = n.SelectedBatchId
                End Using

                Return SelBat

            Else
                'find the default sales journal...buh we dont deal with journals any more
                Select Case ctMsgBox("Are you sure you want to commit these Invoices and mark the Journeys as having been invoiced", vbYesNo, "valroLia")
                    Case MsgBoxResult.Yes
                        Return -1
                    Case Else
                        Return -2
                End Select
            End If

        Catch ex As Exception
            ctErrorBox(ex.Message & " in GetGenInvoicesOption", vbOKOnly, "valroLia Error")
            Return -2
        End Try
    End Function


    ''' <summary>
    ''' Details must be at least four characters long, and null, empty or shorter text all give the
    ''' same error. Example: "Fee" is rejected and "Fuel" is accepted.
    ''' </summary>
    Private Sub GridView3_ValidateRow(sender As Object, e As ValidateRowEventArgs) Handles GridView3.ValidateRow
        Try
            Dim d As InvoiceLine = CType(e.Row, InvoiceLine)

            If String.IsNullOrEmpty(d.Details) Then
                e.ErrorText = "You must enter some details for this transaction"
                e.Valid = False
            ElseIf Len(d.Details) < 4 Then
                e.ErrorText = "You must enter some details for this transaction"
                e.Valid = False
            End If
        Catch ex As Exception
            ctErrorBox(ex.Message & " in ValidateNewLine", vbOKOnly, "valroLia Error")
        End Try
    End Sub

    ''' <summary>
    ''' A line with a LineId above 0 is not removed. Its status is set to 50 and the delete is
    ''' cancelled, so the row stays in the collection. Lines with a LineId of 0 or less are removed
    ''' normally.
    ''' </summary>
    Private Sub GridView3_RowDeleting(sender As Object, e As RowDeletingEventArgs) Handles GridView3.RowDeleting
        Try
            Dim n As InvoiceLine = CType(e.Row, InvoiceLine)

            Select Case n.LineId
                Case Is > 0
                    'its in the db so cancel it and go get the Invoice Cancel Dl
                    'For invoices we mark them as cancelled but with a status of < 50 so they dont submit but are saved for historical purposes
                    '                    note we dont stamp a cancelled date as they never get submitted
                    n.ctStatus = 50
                    e.Cancel = True
            End Select

        Catch ex As Exception
            ctErrorBox(ex.Message & " in DeleteRow", vbOKOnly, "valroLia Error")
        End Try
    End Sub

    Private Sub GridView3_RowDeleted(sender As Object, e As RowDeletedEventArgs) Handles GridView3.RowDeleted
    End Sub

    ''' <summary>
    ''' Delete either removes the selected lines or, when at least ActiveLineCount lines are
    ''' selected, treats the action as deleting the whole invoice. Example: with 3 active lines and
    ''' 3 selected, a confirmation appears, and on Yes the invoice status becomes 50 and the panel
    ''' turns the cancelled colour. Answering No deletes nothing and leaves the key unhandled. With
    ''' nothing selected, it only beeps.
    ''' </summary>
    Private Sub GridView3_KeyDown(sender As Object, e As KeyEventArgs) Handles GridView3.KeyDown
        If e.KeyCode = Keys.Delete Then

            If GridView3.SelectedRowsCount > 0 Then

                If GridView3.SelectedRowsCount >= ActiveInvoice.ActiveLineCount Then
                    If ctMsgBox(String.Format("Are you sure you want to delete {0} for {1} ? ", gpInvoice.Text, lbAccName.Text), vbYesNo, "valroLia") = MsgBoxResult.Yes Then
                        ActiveInvoice.ctStatus = 50
                        ' Each deleted row passes through RowDeleting, so saved lines are kept
                        ' with status 50 rather than removed.
                        GridView3.DeleteSelectedRows()
                        GridView3.RefreshData()
                        GridView3.ActiveFilterString = ""
                        gpInvoice.BackColor = CanceledInvColor
                        e.Handled = True
                    End If
                Else
                    GridView3.DeleteSelectedRows()
                    GridView3.RefreshData()
                    e.Handled = True
                End If
            Else
                Beep()
            End If
        End If
    End Sub

    ''' <summary>
    ''' Keeps Net, VAT and Gross consistent after one of them is edited. Editing Net or VATRate
    ''' recomputes VAT with GetTheVatToAdd and sets Gross to Net plus VAT. Editing Gross derives Net
    ''' with GetNetFromGross and takes VAT as the remainder, so the three always add up exactly. A
    ''' rate of zero or less sets VAT to 0 and makes Net equal Gross.
    ''' </summary>
    Private Sub GridView3_CellValueChanged(sender As Object, e As CellValueChangedEventArgs) Handles GridView3.CellValueChanged
        Try
            Dim r As InvoiceLine = Nothing

            Select Case e.Column.FieldName

                Case "Net"
                    r = CType(GridView3.GetRow(e.RowHandle), InvoiceLine)

                    If Not r Is Nothing Then
                        If r.VATRate > 0 Then
                            r.VAT = GetTheVatToAdd(CDec(r.VATRate), CDec(e.Value))
                            r.Gross = r.Net + r.VAT
                        Else
                            r.VAT = 0
                            r.Gross = CDec(e.Value)
                        End If
                    End If
                Case "VATRate"
                    r = CType(GridView3.GetRow(e.RowHandle), InvoiceLine)

                    If Not r Is Nothing Then
                        If e.Value > 0 Then
                            r.VAT = GetTheVatToAdd(CDec(e.Value), r.Net)
                            r.Gross = r.Net + r.VAT
                        Else
                            r.VAT = 0
                            r.Gross = r.Net
                        End If
                    End If

                Case "Gross"
                    r = CType(GridView3.GetRow(e.RowHandle), InvoiceLine)

                    If Not r Is Nothing Then
                        If r.VATRate > 0 Then
                            r.Net = GetNetFromGross(CDec(r.VATRate), CDec(e.Value))
                            ' Example: if GetNetFromGross returns 83.33 for a gross of 100, VAT
                            ' becomes 16.67.
                            r.VAT = e.Value - r.Net
                        Else
                            r.VAT = 0
                            r.Net = CDec(e.Value)
                        End If
                    End If
            End Select

        Catch ex As Exception
            ctErrorBox(ex.Message & " in ValueChange", vbOKOnly, "valroLia Error")
        End Try
    End Sub

    ''' <summary>
    ''' Locked invoices get the cancelled text colour. Back colour follows InvoiceStatus: none for 0
    ''' or 1, the profile's info colour for 2, and the posted colour for anything else. An invoice
    ''' not valid for accounts gets the invalid colour as its second back colour.
    ''' </summary>
    Private Sub GridView1_RowStyle(sender As Object, e As DevExpress.XtraGrid.Views.Grid.RowStyleEventArgs) Handles GridView1.RowStyle
        Try
            If e.RowHandle >= 0 Then
                Dim cInv As Invoice = Ins(GridView1.GetDataSourceRowIndex(e.RowHandle))

                If cInv.ctStatus >= Constants.cStatus50Locked Then
                    e.Appearance.ForeColor = CanceledInvColor
                End If

                Select Case cInv.InvoiceStatus
                    Case 0, 1
                    Case 2
                        e.Appearance.BackColor = CentralApp.GenProfile.InfoColor
                    Case Else
                        e.Appearance.BackColor = PostedInvColor
                End Select

                If cInv.IsValidForAccounts = False Then
                    e.Appearance.BackColor2 = Me.InvalidInvColor
                End If
            End If

        Catch ex As Exception
            ctErrorBox(ex.Message & " in InvoiceRowStyle", vbOKOnly, "valroLia Error")
        End Try
    End Sub

    ''' <summary>
    ''' Only the account reference and name cells are styled. An invalid customer turns them red;
    ''' otherwise, with UseLinkRef on and a customer set, a NotInQuicksoft status makes them italic.
    ''' Errors are ignored here, so a failed lookup just leaves the default style.
    ''' </summary>
    Private Sub GridView1_RowCellStyle(sender As Object, e As DevExpress.XtraGrid.Views.Grid.RowCellStyleEventArgs) Handles GridView1.RowCellStyle
        Try
            Select Case e.Column.FieldName

                Case "AccRef", "AccName"
                    If Ins(GridView1.GetDataSourceRowIndex(e.RowHandle)).HasValidCustomer = False Then
                        e.Appearance.BackColor = Me.InvalidInvColor
                    Else
                        If Me.UseLinkRef = True AndAlso Ins(GridView1.GetDataSourceRowIndex(e.RowHandle)).Customer IsNot Nothing Then

                            If Ins(GridView1.GetDataSourceRowIndex(e.RowHandle)).Customer.SyncStatus = QbSyncedStatus.NotInQuicksoft Then
                                e.Appearance.Font = italicFont
                            End If
                        End If
                    End If
            End Select
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' The total summaries are built in three phases: Start zeroes the shared totals, Calculate
    ''' adds each row to the total named by the summary's field, and Finalize hands that total to
    ''' the footer. Only lines below the locked status are counted. Example: an active line with Net
    ''' 100 and a locked line with Net 50 give a Net total of 100 and a Details count of 1.
    ''' </summary>
    Private Sub GridView3_CustomSummaryCalculate(sender As Object, e As CustomSummaryEventArgs) Handles GridView3.CustomSummaryCalculate
        Try
            If e.IsTotalSummary Then

                Select Case e.SummaryProcess
                    Case CustomSummaryProcess.Start
                        invLineCnt = 0
                        invNetTot = 0
                        invVatTot = 0
                        invGrossTot = 0

                    Case CustomSummaryProcess.Calculate
                        Dim d As InvoiceLine = CType(e.Row, InvoiceLine)
                        If d.ctStatus < Constants.cStatus50Locked Then
                            Select Case e.Item.FieldName
                                Case "Details"
                                    invLineCnt += 1
                                Case "Net"
                                    invNetTot += d.Net
                                Case "VAT"
                                    invVatTot += d.VAT
                                Case "Gross"
                                    invGrossTot += d.Gross
                            End Select
                        End If

                    Case CustomSummaryProcess.Finalize
                        Select Case e.Item.FieldName
                            Case "Details"
                                e.TotalValue = invLineCnt
                            Case "Net"
                                e.TotalValue = invNetTot
                            Case "VAT"
                                e.TotalValue = invVatTot
                            Case "Gross"
                                e.TotalValue = invGrossTot
                        End Select
                End Select
            End If
        Catch ex As Exception
            ctErrorBox(ex.Message & " in CalcInvoiceSummary", vbOKOnly, "valroLia Error")
        End Try
    End Sub

    ''' <summary>
    ''' Locked lines are drawn in the warning text colour. The row handle is mapped into
    ''' ActiveInvoice.Lines, the list that GridView3 displays.
    ''' </summary>
    Private Sub GridView3_RowStyle(sender As Object, e As DevExpress.XtraGrid.Views.Grid.RowStyleEventArgs) Handles GridView3.RowStyle
        Try

            If e.RowHandle >= 0 Then
                If ActiveInvoice.Lines(GridView3.GetDataSourceRowIndex(e.RowHandle)).ctStatus >= Constants.cStatus50Locked Then
                    e.Appearance.ForeColor = Me.WarningTextColor
                End If
            End If
        Catch ex As Exception
            ctErrorBox(ex.Message & " in InvoiceLineRowStyle", vbOKOnly, "valroLia Error")
        End Try
    End Sub

    ''' <summary>
    ''' Calls PrintInvoices with True; btnPrintInv passes False, and that flag is the only
    ''' difference between the two buttons.
    ''' </summary>
    Private Sub btnPrintBatch_ItemClick(sender As Object, e As ItemClickEventArgs) Handles btnPrintBatch.ItemClick

        Try
            PrintInvoices(True)
        Catch ex As Exception
            ctErrorBox(ex.Message & " in PrintBatchClick", vbOKOnly, "valroLia Error")
        End Try
    End Sub

    Private Sub btnPrintInv_ItemClick(sender As Object, e As ItemClickEventArgs) Handles btnPrintInv.ItemClick
        Try
            PrintInvoices(False)
        Catch ex As Exception
            ctErrorBox(ex.Message & " in PrintBatchClick", vbOKOnly, "valroLia Error")
        End Try
    End Sub

#Region "Ribbon Declarations And Control Declarations"

#End Region

End Class
