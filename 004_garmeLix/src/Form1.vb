' Declares a DevExpress ribbon form's controls as fields, along with the form-level state its code
' reads and writes. The controls are ribbon buttons, page groups, colour editors, labels and text
' boxes. The state covers report definitions and parameters, an invoice list, two single-invoice
' references, batch items and VAT rates. The ctxQB property forwards to galretiaQB. WithEvents on
' the control fields lets Handles clauses bind methods to those controls' events.
Imports System.ComponentModel
Imports ctxCore
Imports ctxReportingCore
Imports DevExpress.XtraEditors
Imports DevExpress.XtraGrid.Views.Grid
Imports Intuit.Ipp.OAuth2PlatformClient
Imports Microsoft.Win32

<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Public Class Form1
    Inherits DevExpress.XtraBars.Ribbon.RibbonForm

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    ''' <summary>
    ''' Because these fields are WithEvents, assigning a new control to one of them moves any
    ''' Handles-bound handlers onto that control and detaches them from the previous one.
    ''' </summary>
    Friend WithEvents btnQBAddCustomers As DevExpress.XtraBars.BarButtonItem
    Friend WithEvents btnQBPostInvoices As DevExpress.XtraBars.BarButtonItem
    Friend WithEvents RibbonPageGroup5 As DevExpress.XtraBars.Ribbon.RibbonPageGroup
    Friend WithEvents lbConfirmed As DevExpress.XtraEditors.LabelControl
    Friend WithEvents btnPrivacy As DevExpress.XtraBars.BarButtonItem
    Friend WithEvents btnUpdatesAvailable As DevExpress.XtraBars.BarButtonItem
    Friend WithEvents btnReleaseNotes As DevExpress.XtraBars.BarButtonItem
    Friend WithEvents btnAutoSignIn As DevExpress.XtraBars.BarButtonItem
    Friend WithEvents btnFixMissingAccountRefs As DevExpress.XtraBars.BarButtonItem
    Friend WithEvents RibbonPageGroup6 As DevExpress.XtraBars.Ribbon.RibbonPageGroup
    Friend WithEvents btnAssignCompany As DevExpress.XtraBars.BarButtonItem
    Friend WithEvents FlyoutPanel1 As DevExpress.Utils.FlyoutPanel
    Friend WithEvents SvgImageCollection1 As DevExpress.Utils.SvgImageCollection
    Friend WithEvents lbVer As DevExpress.XtraBars.BarStaticItem
    Friend WithEvents txtOrderNo As DevExpress.XtraEditors.TextEdit
    Friend WithEvents txtCustOrderNo As DevExpress.XtraEditors.TextEdit
    Friend WithEvents LabelControl3 As DevExpress.XtraEditors.LabelControl
    Friend WithEvents LabelControl2 As DevExpress.XtraEditors.LabelControl
    Friend WithEvents btnCustomers As DevExpress.XtraBars.BarButtonItem
    ''' <summary>
    ''' A BarEditItem shows and edits its EditValue through a repository item, so each colour bar
    ''' item here pairs with the colour repository field declared just after it.
    ''' </summary>
    Friend WithEvents beColPosted As DevExpress.XtraBars.BarEditItem
    Friend WithEvents colPosted As DevExpress.XtraEditors.Repository.RepositoryItemColorEdit
    Friend WithEvents RibbonPage6 As DevExpress.XtraBars.Ribbon.RibbonPage
    Friend WithEvents RibbonPageGroup7 As DevExpress.XtraBars.Ribbon.RibbonPageGroup
    Friend WithEvents beColInvalidInv As DevExpress.XtraBars.BarEditItem
    Friend WithEvents colInvalidInv As DevExpress.XtraEditors.Repository.RepositoryItemColorPickEdit
    Friend WithEvents beColCancInv As DevExpress.XtraBars.BarEditItem
    Friend WithEvents colCancelInv As DevExpress.XtraEditors.Repository.RepositoryItemColorEdit
    Friend WithEvents beColWarnText As DevExpress.XtraBars.BarEditItem
    Friend WithEvents colWarnText As DevExpress.XtraEditors.Repository.RepositoryItemColorEdit
    Friend WithEvents btnMS365 As DevExpress.XtraBars.BarButtonItem
    Friend WithEvents btnDisconnectQB As DevExpress.XtraBars.BarButtonItem

    ''' <summary>
    ''' At class level Dim declares a Private field, so among these state fields only v3Reps is
    ''' reachable from outside the form.
    ''' </summary>
    Public v3Reps As ctxCore.Models.ctxReportMenuItem
    Dim CurrentDefv3 As ctxCore.Models.ctxReportDef
    Dim v3Params As List(Of ctxCore.Models.ctxParam)

    Dim v3SuccessParams As List(Of ctxCore.Models.ctxParam)
    Dim v3TempData As DataTable
    ''' <summary>
    ''' BindingList raises ListChanged when items are added, removed or replaced, so anything bound
    ''' to Ins sees those changes without being rebound.
    ''' </summary>
    Dim Ins As BindingList(Of Invoice)
    Dim WorkingInvoice As Invoice
    Dim ActiveInvoice As Invoice
    Dim LastBatches As List(Of cboBatchItem)
    Dim VatRates As List(Of Double)

    Dim sg As Sage


    ''' <summary>
    ''' The QuickBooks connection under its other name: one field, galretiaQB.
    ''' </summary>
    Private Property ctxQB As galretiaQuickBooks
        Get
            ' Both accessors touch only galretiaQB and add no checks, so setting ctxQB to Nothing
            ' clears the connection for code using either name.
            Return galretiaQB
        End Get
        Set(value As galretiaQuickBooks)
            galretiaQB = value
        End Set
    End Property

    Private btnAllLetters As DevExpress.XtraBars.BarButtonItem
    Private btnQuickReports As DevExpress.XtraBars.BarButtonItem
    Private btnAllXtraReports As DevExpress.XtraBars.BarButtonItem
    Private ReportGroup As DevExpress.XtraBars.Ribbon.RibbonPageGroup
    Public mnuD As DevExpress.XtraBars.PopupMenu
    Public mnuG As DevExpress.XtraBars.PopupMenu
    Public mnuR As DevExpress.XtraBars.PopupMenu
    Public mnuL As DevExpress.XtraBars.PopupMenu

    Dim defFont As Font
    Dim italicFont As Font


End Class
