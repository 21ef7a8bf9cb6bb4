' Adds the report menu, startup and invoice-grid handlers to the main ribbon form, all working
' through the shared Module1.CentralApp state and the form's Ins invoice list and Grid. A report
' menu click takes the definitions stored in the clicked item's Tag, may collect parameters
' through a criteria wizard, runs the main query and each sub-report query, and binds the results
' as related tables of one DataSet to a loaded layout for preview. LoadV3Reports turns the stored
' report definitions into CentralApp.CentralReports. SetMeUp applies the look and feel, awaits
' Module1.MainStartUp, checks the user's access level, runs the version check and loads standard
' data before the view is prepared. The two invoice buttons rebuild Ins and rebind the grid.
Imports System.Threading.Tasks
Imports System.Windows.Forms
Imports DevExpress.XtraBars.Docking2010
Imports DevExpress.XtraBars
Imports DevExpress.Utils.MVVM.Services
Imports DevExpress.Utils.MVVM
Imports DevExpress.XtraEditors
Imports DevExpress.XtraEditors.Container
Imports DevExpress.XtraEditors.Controls
Imports DevExpress.XtraPrinting
Imports DevExpress.XtraReports.Design
Imports DevExpress.XtraReports.UI
Imports DevExpress.XtraWizard
Imports galretiaCore
Imports galretiaCore.Models
Imports galretiaCore.Helpers
Imports galretiaProductBins.Models
Imports galretiaProductBins
Imports System.Drawing.Drawing2D
Imports Intuit.Ipp.Data
Imports galretiaReportingCore
Imports galretiaReportingCore.Models
Imports Data = System.Data
Imports Intuit.Ipp.Security
Imports telriNex
Imports System.Data.SqlClient
Imports System.Linq
Imports System.Drawing.Printing
Imports System.Data.Common
Imports DevExpress.XtraEditors.Validation
Imports galretiaSaleModuleInterface.ViewModels
Imports Intuit.Ipp.Core
Imports Intuit.Ipp.LinqExtender
Imports System.Drawing.Imaging

Partial Public Class Form1
    Inherits DevExpress.XtraBars.Ribbon.RibbonForm

    ''' <summary>
    ''' The clicked item's Tag must hold a galretiaReportMenuItem, or the cast throws and the catch
    ''' below reports it.
    ''' </summary>
    Private Async Sub XTRAMenuClickV3(sender As Object, e As ItemClickEventArgs)
        Dim rdfs As List(Of galretiaReportDef)
        Dim rpt As ctxReportingCore.ctxReporting


        Dim pms As List(Of galretiaParam)
        Dim mnuitm As galretiaReportMenuItem = Nothing
        Dim myreportfile As String = ""
        Dim c As AutoCriteria = Nothing

        Try
            Dim mainReportDef As galretiaReportDef = Nothing
            mnuitm = CType(e.Item.Tag, galretiaReportMenuItem)

            'Get the Main Report
            Dim mRptCount As Integer = 0
            Dim MoreMainReportsThanOne As Boolean = False

            ' The count picks the path: more than one main report goes to the wizard, exactly one
            ' is used directly, and zero ends the handler with nothing shown.
            mRptCount = mnuitm.GetMainReportCount

            If mRptCount > 1 Then
                MoreMainReportsThanOne = True
            Else
                If mRptCount = 1 Then
                    mainReportDef = mnuitm.GetMyMainReports()(0)

                Else
                    Exit Sub
                End If

            End If

            ' The popup is hidden before any wizard or preview window opens.
            Me.mnuR.HidePopup()
            pms = Nothing

            'Set up params to report
            If Not MoreMainReportsThanOne Then

                If mainReportDef Is Nothing Then
                    Exit Sub
                Else
                    ' A single main report whose ReportParams is not blank still goes through the
                    ' wizard so its parameters can be collected; one main report with no
                    ' ReportParams runs with pms left as Nothing.
                    If mRptCount < 2 AndAlso Not String.IsNullOrWhiteSpace(mainReportDef.ReportParams) Then
                        MoreMainReportsThanOne = True
                    End If

                End If

            End If

            If MoreMainReportsThanOne Then


                ' The wizard fills v3Params and CurrentDefv3. If it is closed without finishing,
                ' FinishClicked stays False and nothing runs.
                Dim mypms As New frmWizCriteria
                mypms.GetCriteria(mnuitm, c)
                If mypms.FinishClicked = False Then
                    Exit Sub
                End If
                pms = mypms.v3Params
                mainReportDef = mypms.CurrentDefv3

            End If

            If mainReportDef Is Nothing Then
                Exit Sub
            Else

                ' The layout file is looked up in the templates folder by the definition's file
                ' name.
                myreportfile = Module1.CentralApp.TemplatesPath & "\" & mainReportDef.ReportFileName

            End If

            Dim report1 As New XtraReport()
            report1.LoadLayout(myreportfile)

            rpt = New ctxReportingCore.ctxReporting(Module1.CentralApp.MyDataFactory.ConStr)
            rpt.IsMixedLocalAndCloud = False

            'Set up Params and subreports
            rdfs = mnuitm.GetMySubReports(mainReportDef.ReportName)

            ' The main result is copied into ds2. If the query returns Nothing, the Copy call
            ' throws and the catch shows the error.
            Dim dt As Data.DataTable = Await rpt.RunCtxReport(mainReportDef, pms)

            Dim mydt As Data.DataTable

            Dim ds2 As New Data.DataSet
            ds2.Tables.Add(dt.Copy)

            If rdfs IsNot Nothing Then
                For Each Rd As galretiaReportDef In rdfs

                    ' Every sub-report runs with the same parameters as the main report, and a
                    ' sub-report that returns Nothing is left out of the DataSet.
                    mydt = Await rpt.RunCtxReport(Rd, pms)
                    If mydt IsNot Nothing Then

                        ds2.Tables.Add(mydt.Copy)
                    End If

                Next

                Dim dta As Data.DataTable
                ' Each non-main table is linked to the main table on LinkRef by a relation named
                ' after the child table. Every such table, and the main table named by
                ' WorkingTableName, must have a LinkRef column or Relations.Add throws. These
                ' relations are only built when sub-report definitions exist.
                For Each dta In ds2.Tables
                    If Not dta.TableName = mainReportDef.WorkingTableName Then
                        ds2.Relations.Add(dta.TableName, ds2.Tables(mainReportDef.WorkingTableName).Columns("LinkRef"), dta.Columns("LinkRef"))
                    End If
                Next

            End If
            report1.DataSource = ds2
            report1.DataMember = mainReportDef.WorkingTableName

            Dim b As Band
            ' Detail bands are matched to tables by name, and the DataMember is the relation path.
            ' For example, with WorkingTableName "Orders" and a band named "Lines", the band gets
            ' "Orders.Lines", which works because the relation was named after the child table.
            For Each b In report1.Bands

                If TypeOf b Is DetailReportBand Then

                    Dim br As DetailReportBand = DirectCast(b, DetailReportBand)
                    Dim dta As Data.DataTable
                    For Each dta In ds2.Tables
                        If dta.TableName = b.Name Then
                            br.DataMember = String.Concat(mainReportDef.WorkingTableName, ".", dta.TableName)
                            Exit For
                        End If
                    Next

                End If

            Next


            Dim prt As New ReportPrintTool(report1, False)

            With prt.PrintingSystem
                ' Two print commands, identified only by their numeric values, are hidden from the
                ' preview.
                .SetCommandVisibility(CType(65, PrintingSystemCommand), CommandVisibility.None)
                .SetCommandVisibility(CType(64, PrintingSystemCommand), CommandVisibility.None)
            End With

            ' The preview is modal, so the tool and report are disposed only after the user closes
            ' it.
            prt.ShowRibbonPreviewDialog()
            prt.Dispose()
            report1.Dispose()

        Catch ex As Exception
            ' Any failure in the handler ends in this error box, with the handler's name added to
            ' the message.
            Module1.ctErrorBox(ex.Message & " in ReportsMenuClick", MsgBoxStyle.ApplicationModal, "valroLia Error")

        End Try


    End Sub
    ''' <summary>
    ''' Returns True when menus are built or when no report definitions exist. It returns False when
    ''' no definitions object comes back, when building the menus gives Nothing, or when an
    ''' exception is raised.
    ''' </summary>
    Private Async Function LoadV3Reports() As Task(Of Boolean)

        Try

            Dim rpt As New ctxReportingCore.ctxReporting(Module1.CentralApp.MyDataFactory.ConStr)


            Dim rDefs As galretiaReports = Await rpt.LoadAllReports()
            If rDefs IsNot Nothing AndAlso rDefs.AllReportDefs IsNot Nothing Then
                If rDefs.AllReportDefs.Count > 0 Then


                    Module1.CentralApp.CentralReports = rpt.GetCtxReportMenus(rDefs.AllReportDefs)
                    If Module1.CentralApp.CentralReports Is Nothing Then Return False
                    Return True
                End If
                ' An empty definition list counts as success and leaves CentralReports as it was.
                Return True


            End If

            Return False

        Catch ex As System.Exception
            Module1.ctErrorBox(ex.Message & " in LoadV3Reports", MsgBoxStyle.ApplicationModal, "valroLia Error")
            Return False

        End Try


    End Function
    ''' <summary>
    ''' The order matters here: skin and window setup first, then MainStartUp, the access check, the
    ''' version check and the standard data load, and only then PrepareTheView.
    ''' </summary>
    Private Async Sub SetMeUp()


        ' Layout is resumed only on the fully successful path, after PrepareTheView.
        Me.SuspendLayout()
        WindowsFormsSettings.AllowRoundedWindowCorners = DevExpress.Utils.DefaultBoolean.True
        WindowsFormsSettings.ColumnFilterPopupMode = ColumnFilterPopupMode.Excel
        Me.RestoreWindowLocation()


        If My.Settings.StartTheme = "Dark" Then

            Me.DefaultLookAndFeel1.LookAndFeel.SetSkinStyle("The Bezier", "Office Black")

        Else
            Me.DefaultLookAndFeel1.LookAndFeel.SetSkinStyle("The Bezier", "Office Colorful")

        End If

        Me.SplitContainerControl1.Collapsed = True

        ' The busy indicator is switched on here and is not switched off anywhere in this method.
        Me.ShowBusy(True)

        Me.HideOpts()
        Me.bedtpFD.EditValue = Now.Date
        Me.bedtpSD.EditValue = Now.Date
        Try

            Dim startedOK As Boolean = Await Module1.MainStartUp()

            If startedOK Then

                If Module1.CentralApp.UserProfile.AppProfile IsNot Nothing Then
                    ' An access level below 2, or a missing app profile, closes the form with a
                    ' message before any further loading.
                    If Module1.CentralApp.UserProfile.AppProfile.valroLia < 2 Then
                        Module1.ctMsgBox("You do not have access to valroLia - Contact your Project Manager to arrange access", MsgBoxStyle.ApplicationModal, "valroLia")
                        Me.Close()
                        Return
                    End If
                Else
                    Module1.ctMsgBox("You do not have access to valroLia - Contact your Project Manager to arrange access", MsgBoxStyle.ApplicationModal, "valroLia")
                    Me.Close()
                    Return
                End If

                ' The workspaces' procedures, functions and views are made or brought up to date
                ' before the settings and codes are read through them.
                If Not Await Module1.CentralApp.PerformSystemVersionCheck() Then Module1.ShowDBErrors(Module1.CentralApp.ErrorList)
                ' If the standard load fails, the form closes. Any data-factory errors recorded
                ' during the load are shown once and then cleared.
                If Module1.CentralApp.LoadAllStandardSystemStuff() Then

                    If Module1.CentralApp.MyDataFactory.ErrorCount() > 0 Then
                        Module1.ShowDBErrors(Module1.CentralApp.MyDataFactory.MyErrors)
                        Module1.CentralApp.MyDataFactory.ClearErrors()
                    End If


                    Me.PrepareTheView()

                    Me.ResumeLayout()

                Else
                    Me.Close()

                End If


            Else
                'No go
                End


            End If

        Catch ex As Exception

            ' Exceptions from any startup step are passed to ShowError rather than ending the
            ' process.
            Module1.ShowError(ex)

        End Try


    End Sub
    ''' <summary>
    ''' Generation reloads Ins and rebinds it to the grid. EndUpdate and ShowBusy(False) sit in
    ''' Finally so the grid is unlocked and the busy state cleared even when loading fails.
    ''' </summary>
    Private Async Sub btnGenInvoices_ItemClick(sender As Object, e As ItemClickEventArgs) Handles btnGenInvoices.ItemClick


        Try
            ShowBusy(True)
            Grid.BeginUpdate()
            CleanBeforeGen()
            Await LoadTheData()

            Grid.DataSource = Ins
            GridView1.BestFitColumns()
            Grid.RefreshDataSource()
            UpdateDisplayAfterGen()
        Catch ex As Exception
            Module1.ctErrorBox(ex.Message & " in GenClick", MsgBoxStyle.ApplicationModal, "valroLia Error")

        Finally
            Grid.EndUpdate()

            ShowBusy(False)

        End Try

    End Sub
    ''' <summary>
    ''' Looks for invoices whose account reference is the literal "NoAccount". When Ins has not been
    ''' loaded yet, the handler only beeps.
    ''' </summary>
    Private Async Sub btnFixMissingAccountRefs_ItemClick(sender As Object, e As ItemClickEventArgs) Handles btnFixMissingAccountRefs.ItemClick

        Try

            If Ins Is Nothing Then
                Beep()

            Else
                Dim inv As Invoice = Ins.Where(Function(x) x.AccRef = "NoAccount").FirstOrDefault
                If inv Is Nothing Then
                    Module1.ctMsgBox("No Invoices found", MsgBoxStyle.ApplicationModal, "ctInvoicing")
                    Exit Sub

                End If
                Me.ShowBusy(True)

                'Here, show the problem invoices
                Using frm As New frmAccRefFix
                    ' The fix dialog receives the first unmatched invoice together with the loaded
                    ' customers and the configured companies.
                    frm.ShowInvoices(inv, Module1.Customers, Module1.InvSettings.Companies)

                End Using

                ' After the dialog closes, the invoices are rebuilt and the customers reloaded
                ' before customers are reattached, so the fixes made in the dialog take effect.
                Me.ReBuildLoadedInvoices() 'This will correct any errors

                Await LoadCustomers()

                ' The fix button stays enabled while AddCustomerToInvoices reports a count above
                ' zero, which is treated as invoices still needing a fix.
                If Me.AddCustomerToInvoices() > 0 Then
                    Me.btnFixMissingAccountRefs.Enabled = True
                Else
                    Me.btnFixMissingAccountRefs.Enabled = False

                End If
                Me.Grid.BeginUpdate()
                Me.Grid.DataSource = Ins
                Me.GridView1.BestFitColumns()
                Me.Grid.RefreshDataSource()
                Me.UpdateDisplayAfterGen()


            End If

        Catch ex As Exception
            Module1.ctErrorBox(ex.Message & " in FixMissingAccRefsClick", MsgBoxStyle.ApplicationModal, "valroLia Error")

        Finally
            ' These cleanup calls run on every exit from the Try block, including the early exit
            ' when no invoice is found.
            Me.Grid.EndUpdate()
            Me.ShowBusy(False)

        End Try

    End Sub

End Class
