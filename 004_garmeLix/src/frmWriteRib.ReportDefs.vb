' Saves the form's report definitions through the reporting layer, stamping each one with the edit
' time and the current user first.
Imports System.Net.Mail
Imports galretiaCore
Imports galretiaReportingCore
Imports telriNex
Imports DevExpress.Utils
Imports DevExpress.XtraBars.Ribbon
Imports DevExpress.XtraEditors
Imports DevExpress.XtraEditors.Repository
Imports DevExpress.XtraPrinting
Imports DevExpress.XtraReports.UI
Imports DevExpress.XtraRichEdit
Imports DevExpress.XtraRichEdit.API.Native
Imports Intuit.Ipp.Data

Partial Public Class frmWriteRib
    Inherits RibbonForm

    ''' <summary>
    ''' Async Sub, so callers cannot await it. Definitions are saved one after another, and the
    ''' first failure stops the loop, leaves later ones unsaved and shows the error message.
    ''' </summary>
    Private Async Sub SaveReportDefs()
        Try
            Dim lgReporting As New ctxReportingCore.ctxReporting(CentralApp.MyDataFactory.ConStr)
            For Each ccDef In v3Reps.Reports
                ccDef.LastEdit = Now()
                ccDef.ctStaff = CentralApp.Manager.AppUser.UserName
                Await lgReporting.SaveReportDefinition(ccDef)
            Next
        Catch ex As Exception
            ctErrorBox(ex.Message & " in saveReportDefs", MsgBoxStyle.ApplicationModal, "valroLia Error")
        End Try
    End Sub

    Private Async Sub DoAnyFileSyncing()
        Try
        Catch ex As Exception

        End Try
    End Sub


End Class
