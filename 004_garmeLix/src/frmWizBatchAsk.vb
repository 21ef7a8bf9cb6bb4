''' <summary>
''' Modal wizard that asks whether invoices go into no batch or are added to an existing batch, and
''' returns the choice in SelectedBatchId. GetUsersSelectedBatch loads the batch list, sets defaults
''' and blocks in ShowDialog. Cancel resets the result to -2, Finish derives it from the radio
''' group, and page changes either fill a confirmation label or skip ahead.
''' </summary>
Public Class frmWizBatchAsk
    Property SelectedBatchId As Int32 = -2 'when returned -1 there is no batch, otherwise batchid (-2 indicates nothing selected by user)
    Public Sub GetUsersSelectedBatch(btchs As List(Of cboBatchItem))
        Try

            cboBtches.Items.AddRange(btchs.ToArray)
            ' An empty list makes Items(0) throw, so the catch shows the error and the dialog
            ' never opens, leaving SelectedBatchId at -2.
            cboBtches.SelectedItem = cboBtches.Items(0)
            cboBtches.Items(0).CheckState = CheckState.Checked
            RadioGroup1.EditValue = -1
            ' Forcing the first radio item to -1 means choosing it returns -1 (no batch) through
            ' the Else branch in FinishClick.
            RadioGroup1.Properties.Items(0).Value = -1



            Me.ShowDialog()

        Catch ex As Exception
            ctErrorBox(ex.Message & " in GetUsersBatch", MsgBoxStyle.ApplicationModal, "valroLia Error")
        End Try

    End Sub

    Private Sub WizardControl1_CancelClick(sender As Object, e As ComponentModel.CancelEventArgs) Handles WizardControl1.CancelClick
        SelectedBatchId = -2

        Me.Close()
    End Sub

    Private Sub WizardControl1_FinishClick(sender As Object, e As ComponentModel.CancelEventArgs) Handles WizardControl1.FinishClick
        Dim selval As Int32 = RadioGroup1.EditValue

        ' Only 0 reads the combo's batch; any other value is returned directly.
        If selval = 0 Then
            'we are adding to existing batch
            Dim selbtch As cboBatchItem = cboBtches.SelectedValue
            SelectedBatchId = selbtch.Batch
        Else
            SelectedBatchId = selval
        End If


        Me.Close()
    End Sub

    Private Sub WizardControl1_NextClick(sender As Object, e As DevExpress.XtraWizard.WizardCommandButtonClickEventArgs) Handles WizardControl1.NextClick

    End Sub

    Private Sub WizardControl1_SelectedPageChanging(sender As Object, e As DevExpress.XtraWizard.WizardPageChangingEventArgs) Handles WizardControl1.SelectedPageChanging
        Try
            If RadioGroup1.EditValue = 0 Then
                Dim selbtch As cboBatchItem = cboBtches.SelectedValue
                lbConfirm.Text = "The invoices will be added to batch " &
                        selbtch.Batch & " with the other " & selbtch.Counter &
                        " Invoices created on " & selbtch.DateCreated.ToString("ddd dd/MM/yyyy")


            ElseIf e.Direction = DevExpress.XtraWizard.Direction.Forward Then


                e.Page = CompletionWizardPage1

            End If


        Catch ex As Exception
            ctErrorBox(ex.Message & " in WizNextClick", MsgBoxStyle.ApplicationModal, "valroLia Error")
        End Try
    End Sub
End Class
