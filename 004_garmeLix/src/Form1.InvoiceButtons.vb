' Ribbon and combo handlers that run the invoice screen: switching company, saving generated
' invoices, loading a saved batch, and saving, cancelling or creating invoices and credit notes.
' Each handler works on shared form state: Ins, the invoice list bound to Grid, and ActiveInvoice,
' the invoice in the detail panel. It then calls ShowActiveInvoice so the panel matches that
' state. The save and load handlers wrap their awaited work in ShowBusy(True)/ShowBusy(False) and
' Grid.BeginUpdate/EndUpdate inside Try/Finally, so the busy state and grid updates are undone
' even on an early exit or an error.
Imports System.Drawing.Imaging
Imports nordaTec.Dataset
Imports galretiaDBS.Dataset
Imports galretiaDBS
Imports telriNex
Imports DevExpress.XtraGrid
Imports DevExpress.XtraGrid.Columns
Imports DevExpress.XtraGrid.Views.Grid

Imports galretiaCore
Imports dalneRio
Imports Intuit.Ipp.Data
Imports Intuit.Ipp.OAuth2PlatformClient
Imports Intuit.Ipp.Security
Imports Intuit.Ipp.DataService
Imports Intuit
Imports DevExpress.XtraPrinting

Partial Public Class Form1
    Inherits DevExpress.XtraBars.Ribbon.RibbonForm

    ''' <summary>
    ''' When the company changes, the grid is refreshed and the focused row becomes the active
    ''' invoice, or the active invoice is cleared when there are no rows. Batches are prepared again
    ''' whether or not any invoices are loaded.
    ''' </summary>
    Private Async Sub cboCompanies_SelectedIndexChanged(sender As Object, e As EventArgs) Handles cboCompanies.SelectedIndexChanged
        If Ins IsNot Nothing Then
            Grid.RefreshDataSource()
            If GridView1.RowCount > 0 Then
                ' FocusedRowHandle is a view handle, and GetDataSourceRowIndex maps it back to the
                ' position in Ins. The two differ once the grid is sorted or filtered.
                ActiveInvoice = Ins(GridView1.GetDataSourceRowIndex(GridView1.FocusedRowHandle))
            Else
                ActiveInvoice = Nothing
            End If
            Call ShowActiveInvoice()
        End If
        Await PrepBatches()

        lbSelCompany.Caption = cboCompanies.SelectedItem.ToString
    End Sub


    Private Async Sub btnSaveGenned_ItemClick(sender As Object, e As DevExpress.XtraBars.ItemClickEventArgs) Handles btnSaveGenned.ItemClick

        Try
            Dim pResult As Integer
            ' A result of -2 ends the handler before anything is saved. Exit Sub inside Try still
            ' runs the Finally block, so EndUpdate and ShowBusy(False) are called anyway.
            pResult = GetGenInvoicesOption()
            Grid.BeginUpdate()
            If pResult = -2 Then Exit Sub
            ShowBusy(True)
            ' The chosen option is held in form state while SaveGeneratedInvoices runs. It goes
            ' back to -1 only after a successful save, not on failure or exception.
            PostToExistingBatch = pResult
            If Await SaveGeneratedInvoices() = False Then
                ' On failure the whole ribbon is disabled, so no further ribbon command can be
                ' issued after the message.
                RibbonControl1.Enabled = False
                ctMsgBox("An error occured generating your invoices - call Northwind Support on 01632 960000 - do not attempt to try again until advised by Northwind Support", MsgBoxStyle.ApplicationModal, "valroLia")
                Exit Sub
            End If
            Call ShowActiveInvoice()
            DisplayAlert("Invoices generated", True)
            ' After success, saving the same generated set is switched off and the ribbon moves to
            ' its second page.
            btnSaveGenned.Enabled = False
            SetDefView(1)
            RibbonControl1.SelectedPage = RibbonPage2
            PostToExistingBatch = -1
        Catch ex As Exception
            ctErrorBox(ex.Message & " in SaveGenneratedInvoicesClick", MsgBoxStyle.ApplicationModal, "valroLia Error")
        Finally
            Grid.EndUpdate()
            ShowBusy(False)
        End Try


    End Sub

    Private Async Sub btnLoadBatch_ItemClick(sender As Object, e As DevExpress.XtraBars.ItemClickEventArgs) Handles btnLoadBatch.ItemClick

        Try
            ShowBusy(True)
            Grid.BeginUpdate()
            HasInvalidItems = False
            'reset ui
            GridView1.OptionsSelection.MultiSelect = True

            GridView1.OptionsSelection.MultiSelectMode = GridMultiSelectMode.CheckBoxRowSelect

            ' Row check boxes are bound to each item's isSelected field, so ticks live on the
            ' invoice objects themselves.
            GridView1.OptionsSelection.CheckBoxSelectorField = "isSelected"
            GridView1.OptionsView.ShowFooter = False

            GridView1.Appearance.SelectedRow.BackColor = Color.Transparent


            ' Grid, list and detail panel are cleared before loading, so if LoadExistingBatch
            ' throws, no invoices from the previous batch remain on screen.
            Grid.DataSource = Nothing
            lbGenCount.Caption = "No Records Loaded"
            Ins = Nothing
            ActiveInvoice = Nothing
            Call ShowActiveInvoice()
            InManualBatchMode = False
            btnNewBatch.Enabled = True
            Await LoadExistingBatch()
            ' Ins is bound only after the load finishes. It may still be Nothing, and the branches
            ' below handle that.
            Grid.DataSource = Ins
            GridView1.BestFitColumns()
            Grid.RefreshDataSource()
            If Ins IsNot Nothing Then
                If Ins.Count > 0 Then
                    lbGenCount.Caption = CStr(Ins.Count) & " Invoices Loaded"
                    GridView1.OptionsView.ShowFooter = True
                    Dim item As cboBatchItem
                    ' The batch label is taken from the item currently chosen in the batches
                    ' editor.
                    item = CType(becboBatches.EditValue, cboBatchItem)
                    lbCurBatch.Caption = "Batch: " & item.Batch
                    SetDefView(1)
                Else
                    ' An empty batch and a missing list both fall back to view 0, with saving and
                    ' both print buttons disabled.
                    SetDefView(0)
                    lbGenCount.Caption = "No Records Loaded"
                    btnSaveGenned.Enabled = False
                    lbCurBatch.Caption = "No Selected Batch"
                    btnPrintInv.Enabled = False
                    btnPrintBatch.Enabled = False

                End If
            Else
                SetDefView(0)
                lbGenCount.Caption = "No Records Loaded"
                lbCurBatch.Caption = "No Selected Batch"
                btnPrintInv.Enabled = False
                btnPrintBatch.Enabled = False
                btnSaveGenned.Enabled = False
            End If
        Catch ex As Exception
            ctErrorBox(ex.Message & " in LoadExistingBatchClick", MsgBoxStyle.ApplicationModal, "valroLia Error")
        Finally
            Grid.EndUpdate()
            ShowBusy(False)

        End Try


    End Sub


    Private Async Sub btnSaveInvoice_ItemClick(sender As Object, e As DevExpress.XtraBars.ItemClickEventArgs) Handles btnSaveInvoice.ItemClick
        Try
            'if cancelled then the save will be to reverse the cancel - set to open
            If ActiveInvoice.ctStatus >= Constants.cStatus50Locked Then
                If ctMsgBox("This invoice was cancelled do you want to restore it ?", MsgBoxStyle.YesNo, "valroLia") = MsgBoxResult.Yes Then
                    ActiveInvoice.ctStatus = 0
                    For i = 0 To ActiveInvoice.Lines.Count - 1
                        ActiveInvoice.Lines(i).ctStatus = 0
                    Next
                End If
            End If
            ShowBusy(True)
            Await SaveActiveInvoice()
            Call ShowActiveInvoice()
        Catch ex As Exception
            ctErrorBox(ex.Message & " in SaveInvoiceClick", MsgBoxStyle.ApplicationModal, "valroLia Error")
        Finally
            ShowBusy(False)
        End Try

    End Sub

    Private Async Sub btnCancelInvoice_ItemClick(sender As Object, e As DevExpress.XtraBars.ItemClickEventArgs) Handles btnCancelInvoice.ItemClick

        Try
            If ctMsgBox("Are you sure you want to delete " & gpInvoice.Text & " for " & lbAccName.Text & " ? ", MsgBoxStyle.YesNo, "valroLia") = MsgBoxResult.Yes Then
                ' Cancelling sets status 50 on the header and on each line and then saves. The
                ' invoice is not removed from Ins here.
                ActiveInvoice.ctStatus = 50

                For i = 0 To ActiveInvoice.Lines.Count - 1
                    ActiveInvoice.Lines(i).ctStatus = 50
                Next

            End If
            ShowBusy(True)
            Await SaveActiveInvoice()
            Call ShowActiveInvoice()
        Catch ex As Exception
            ctErrorBox(ex.Message & " in CancelInvoiceClick", MsgBoxStyle.ApplicationModal, "valroLia Error")
        Finally
            ShowBusy(False)
        End Try

    End Sub

    Private Async Sub btnNewInvoice_ItemClick(sender As Object, e As DevExpress.XtraBars.ItemClickEventArgs) Handles btnNewInvoice.ItemClick
        ' Customers are reloaded first. Only when CreateNewInvoice(False) returns True is the
        ' detail panel refreshed, expanded if collapsed, and focus moved to GridView3.
        Await LoadCustomers()
        If CreateNewInvoice(False) Then
            ShowActiveInvoice()
            If SplitContainerControl1.IsPanelCollapsed Then SplitContainerControl1.Collapsed = False
            GridView3.Focus()
        End If
    End Sub

    Private Async Sub btnNewCreditNote_ItemClick(sender As Object, e As DevExpress.XtraBars.ItemClickEventArgs) Handles btnNewCreditNote.ItemClick
        ' Same flow as a new invoice, except True is passed to CreateNewInvoice for a credit note.
        Await LoadCustomers()
        If CreateNewInvoice(True) Then
            ShowActiveInvoice()
            If SplitContainerControl1.IsPanelCollapsed Then SplitContainerControl1.Collapsed = False
            GridView3.Focus()
        End If
    End Sub


End Class
