' Ribbon button handlers for the main form: confirming the selected invoices in the loaded batch,
' starting a new manual batch, signing out, downloading report templates from project cloud
' storage, and signing in to or out of MS365. The batch handlers work on shared form state: the
' Ins invoice list bound to the grid, GridView1, InvSettings.Companies and LastBatches. The other
' handlers go through CentralApp for the project name, HTTP client, templates path and OfficeMan
' session. Every handler catches its own exceptions and shows the message with a suffix naming the
' handler.
Imports ctxCore
Imports dalneRio
Imports telriNex
Imports Intuit.Ipp.OAuth2PlatformClient
Imports System.IO
Imports System.Net.Mail
Imports System.Net.Http
Imports DevExpress.XtraGrid
Imports DevExpress.XtraReports.UI
Imports DevExpress.XtraReports.Service
Imports DevExpress.XtraEditors
Imports DevExpress.XtraGrid.Views.Grid


Partial Public Class Form1
    Inherits DevExpress.XtraBars.Ribbon.RibbonForm

#Region "btnConfirmBatch_ItemClick"

    Private Async Sub btnConfirmBatch_ItemClick(sender As Object, e As DevExpress.XtraBars.ItemClickEventArgs) Handles btnConfirmBatch.ItemClick
        ' The busy indicator is switched on before the empty checks, so an early Exit Sub still
        ' passes through Finally and switches it off.
        Try
            ShowBusy(True)
            If Ins Is Nothing Then
                Beep()
                Exit Sub
            End If
            If Ins.Count < 1 Then
                Beep()
                Exit Sub
            End If

            ' Only ticked rows are processed. Those already at Confirmed or any later status are
            ' skipped, so clicking again does no repeated updates. If an update throws, the loop
            ' stops, and invoices confirmed before it keep their new status.
            For Each oInv As Invoice In Ins
                If oInv.isSelected Then

                    If oInv.InvoiceStatus < InvoiceStatusEnum.Confirmed Then
                        ' The reference is the invoice number as text, e.g. 1042 becomes "1042".
                        ' The local status is set only after the awaited update returns.
                        oInv.InvoiceRef = CStr(oInv.InvoiceNumber)
                        Await UpdateCompletedInvoice(oInv.InvoiceKey, oInv.InvoiceRef, InvoiceStatusEnum.Confirmed)
                        oInv.InvoiceStatus = InvoiceStatusEnum.Confirmed
                    End If

                End If
            Next
            GridView1.RefreshData()


        Catch ex As Exception
            ctErrorBox(ex.Message & " in ConfirmBatchClick", MsgBoxStyle.ApplicationModal, "valroLia Error")
        Finally
            ShowBusy(False)
        End Try

    End Sub

#End Region

#Region "btnNewBatch_Click"

    Private Async Sub btnNewBatch_ItemClick(sender As Object, e As DevExpress.XtraBars.ItemClickEventArgs) Handles btnNewBatch.ItemClick
        Try
            ShowBusy(True)
            ' BeginUpdate is paired with EndUpdate in Finally, so the grid is released even when
            ' an exception is thrown.
            Grid.BeginUpdate()
            HasInvalidItems = False
            ' The checkbox selector is bound to the isSelected field, which is the flag that
            ' btnConfirmBatch_ItemClick reads.
            GridView1.OptionsSelection.MultiSelect = True
            GridView1.OptionsSelection.MultiSelectMode = GridMultiSelectMode.CheckBoxRowSelect
            GridView1.OptionsSelection.CheckBoxSelectorField = "isSelected"
            GridView1.OptionsView.ShowFooter = False
            GridView1.Appearance.SelectedRow.BackColor = System.Drawing.Color.Transparent
            Grid.DataSource = Nothing
            lbGenCount.Caption = "No Records Loaded"
            ActiveInvoice = Nothing
            ShowActiveInvoice()

            Dim oCompany As ctxCompany
            ' With more than one company the second entry is used, otherwise the first. An empty
            ' Companies list throws here and is reported by the Catch.
            If InvSettings.Companies.Count > 1 Then
                oCompany = InvSettings.Companies(1)
            Else
                oCompany = InvSettings.Companies(0)
            End If
            oCompany.BatchCounter += 1


            ' The batch number is the incremented company counter, and the new batch starts with
            ' zero invoices.
            Dim oCbo As New cboBatchItem With {.CompanyId = oCompany.CompanyId, .Batch = oCompany.BatchCounter, .Counter = 0, .DateCreated = Now}

            ' With counter 7 this reads "Batch 7 - dd/MM/yyyy 0 Invoices", with the creation date
            ' in that format.
            oCbo.Text = "Batch " & oCbo.Batch & " - " & oCbo.DateCreated.ToString("dd/MM/yyyy") & " " & oCbo.Counter & " Invoices"


            ' Inserting at index 0 puts the new batch ahead of the earlier ones, before
            ' PrepBatches is awaited.
            LastBatches.Insert(0, oCbo)

            Await PrepBatches()
            InManualBatchMode = True
            btnNewBatch.Enabled = False
            SetDefView(1)

            ' A fresh empty list is bound, so the grid is ready for manual entry. Printing and
            ' saving are disabled because no invoices are loaded yet.
            Ins = New System.ComponentModel.BindingList(Of Invoice)
            Grid.DataSource = Ins
            GridView1.BestFitColumns()
            Grid.RefreshDataSource()
            lbGenCount.Caption = "No Records Loaded"
            lbCurBatch.Caption = "No Selected Batch"

            btnPrintInv.Enabled = False
            btnPrintBatch.Enabled = False
            btnSaveGenned.Enabled = False
            SplitContainerControl1.Collapsed = True


        Catch ex As Exception

            ctErrorBox(ex.Message & " in NewBatchClick", MsgBoxStyle.ApplicationModal, "valroLia Error")
        Finally
            Grid.EndUpdate()
            ShowBusy(False)
        End Try
    End Sub

#End Region

#Region "btnSignOutOfApp_ItemClick"

    Private Async Sub btnSignOutOfApp_ItemClick(sender As Object, e As DevExpress.XtraBars.ItemClickEventArgs) Handles btnSignOutOfApp.ItemClick
        Try
            ' The form closes only after sign-out completes. If sign-out throws, the form stays
            ' open and the error is shown.
            Await SignUserOut()
            Me.Close()

        Catch ex As Exception
            ctErrorBox(ex.Message & " In SignOut", MsgBoxStyle.ApplicationModal, "valroLia Error")
        End Try
    End Sub


#End Region

#Region "btnUpdateReports_ItemClick"

    Private Async Sub btnUpdateReports_ItemClick(sender As Object, e As DevExpress.XtraBars.ItemClickEventArgs) Handles btnUpdateReports.ItemClick

        Try
            ' Without a project name there is no cloud storage project to download from, so the
            ' handler stops here.
            If String.IsNullOrEmpty(CentralApp.ProjectName) Then
                ctMsgBox("Your CTX is not configured to allow you to download your template files - contact ixrolor for advice", MsgBoxStyle.ApplicationModal, "valroLia")
                Exit Sub
            End If

            Dim SourceFolder As System.IO.DirectoryInfo
            ' The templates folder is created if it is missing, even if the user then declines the
            ' overwrite prompt.
            If Not Directory.Exists(CentralApp.TemplatesPath) Then
                SourceFolder = Directory.CreateDirectory(CentralApp.TemplatesPath)
            Else
                SourceFolder = New System.IO.DirectoryInfo(CentralApp.TemplatesPath)

            End If

            If ctMsgBox("Are you sure you wish to overwrite your existing report templates ? - this cannot be undone", MsgBoxStyle.YesNo, "valroLia") <> MsgBoxResult.Yes Then Exit Sub

            Dim oStorage As New ProjectCloudStorageAPI(CentralApp.ProjectName, CentralApp.GetAppHttpClient, CentralApp.TemplatesPath)

            oStorage.LocalReportsFolder = SourceFolder.FullName

            Await oStorage.DownloadAllFiles()

            Dim sErrors As String = ""
            ' Each collected error is appended on its own line. The success message appears only
            ' when no error text was gathered.
            If oStorage.ctErrorCount > 0 Then
                For Each sError In oStorage.MyErrors
                    sErrors &= vbCrLf & sError
                Next
            Else
                sErrors = ""
            End If

            If String.IsNullOrEmpty(sErrors) Then
                ctMsgBox("Your report templates were updated successfully", MsgBoxStyle.ApplicationModal, "valroLia")
            Else
                ctMsgBox("There was a problem downloading your templates " & vbCrLf & sErrors, MsgBoxStyle.ApplicationModal, "valroLia")
            End If

        Catch ex As Exception
            ctErrorBox(ex.Message & " in UpdateReports", MsgBoxStyle.ApplicationModal, "valroLia Error")
        End Try


    End Sub


#End Region

#Region "btnMS365_Click"

    Private Async Sub btnMS365_ItemClick(sender As Object, e As DevExpress.XtraBars.ItemClickEventArgs) Handles btnMS365.ItemClick
        Try
            ' A null OfficeMan means no session, so this branch offers sign-in. Otherwise it shows
            ' the signed-in user and offers sign-out.
            If CentralApp.OfficeMan Is Nothing Then
                If ctMsgBox("You are not currently signed into MS365 - Do you wish to Sign In ?", MsgBoxStyle.YesNo, "valroLia") <> MsgBoxResult.Yes Then Exit Sub
                If Await CentralApp.ConfigOfficeMan() Then
                    Dim sUser As String = Await CentralApp.OfficeMan.GetUsersName
                    ctMsgBox(String.Format("You are currently signed into MS365 as {0} ", sUser), MsgBoxStyle.ApplicationModal, "valroLia")
                Else
                    ctMsgBox("There was a problem signing you in - contact ixrolor for advice", MsgBoxStyle.ApplicationModal, "valroLia")
                End If
            Else

                Dim sUser As String = Await CentralApp.OfficeMan.GetUsersName
                If ctMsgBox(String.Format("You are currently signed into MS365 as {0} - Do you wish to Sign Out ?", sUser), MsgBoxStyle.YesNo, "valroLia") = MsgBoxResult.Yes Then
                    CentralApp.OfficeMan.Disconnect()
                    ' Clearing the reference after Disconnect makes the next click take the
                    ' sign-in branch.
                    CentralApp.OfficeMan = Nothing
                End If

            End If
        Catch ex As Exception
            MsgBox(ex.Message & " in MS365AccountClick")
        End Try
    End Sub

#End Region


End Class
