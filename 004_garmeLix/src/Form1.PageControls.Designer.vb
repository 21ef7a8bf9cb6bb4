Partial Class Form1
    Inherits DevExpress.XtraBars.Ribbon.RibbonForm

    Friend WithEvents GridColumn14 As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents GridColumn15 As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents GridColumn16 As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents GridColumn17 As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents GridColumn18 As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents btnSaveGenned As DevExpress.XtraBars.BarButtonItem
    Friend WithEvents RibbonPage2 As DevExpress.XtraBars.Ribbon.RibbonPage
    Friend WithEvents RibbonPage3 As DevExpress.XtraBars.Ribbon.RibbonPage
    Friend WithEvents gbCompanies As DevExpress.XtraEditors.GroupControl
    Friend WithEvents cboCompanies As DevExpress.XtraEditors.ComboBoxEdit
    Friend WithEvents lbSelCompany As DevExpress.XtraBars.BarStaticItem
    Friend WithEvents GridColumn19 As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents RibbonPageGroup2 As DevExpress.XtraBars.Ribbon.RibbonPageGroup
    Friend WithEvents cboBatches As DevExpress.XtraEditors.Repository.RepositoryItemComboBox
    Friend WithEvents becboBatches As DevExpress.XtraBars.BarEditItem
    Friend WithEvents RepositoryItemComboBox1 As DevExpress.XtraEditors.Repository.RepositoryItemComboBox
    Friend WithEvents btnLoadBatch As DevExpress.XtraBars.BarButtonItem
    Friend WithEvents btnNewInvoice As DevExpress.XtraBars.BarButtonItem
    Friend WithEvents btnNewCreditNote As DevExpress.XtraBars.BarButtonItem
    Friend WithEvents btnSaveInvoice As DevExpress.XtraBars.BarButtonItem
    Friend WithEvents RibbonPageGroup3 As DevExpress.XtraBars.Ribbon.RibbonPageGroup
    Friend WithEvents GridColumn20 As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents GridColumn21 As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents cboVatRates As DevExpress.XtraEditors.Repository.RepositoryItemComboBox
    Friend WithEvents lbInvStatus As DevExpress.XtraEditors.LabelControl
    Friend WithEvents btnPrintBatch As DevExpress.XtraBars.BarButtonItem
    Friend WithEvents btnPrintInv As DevExpress.XtraBars.BarButtonItem
    Friend WithEvents lbCurBatch As DevExpress.XtraBars.BarStaticItem
    Friend WithEvents lbSelInvInfo As DevExpress.XtraBars.BarStaticItem
    Friend WithEvents btnConfirmBatch As DevExpress.XtraBars.BarButtonItem


    Friend WithEvents RibbonPage4 As DevExpress.XtraBars.Ribbon.RibbonPage
    Friend WithEvents btnSignIntoSage As DevExpress.XtraBars.BarButtonItem
    Friend WithEvents btnCheckCustomersSage As DevExpress.XtraBars.BarButtonItem
    Friend WithEvents btnAddCustomersSage As DevExpress.XtraBars.BarButtonItem
    Friend WithEvents btnTrialPostSage As DevExpress.XtraBars.BarButtonItem
    Friend WithEvents btnPostInvoicesSage As DevExpress.XtraBars.BarButtonItem
    Friend WithEvents btnSignOutOfSage As DevExpress.XtraBars.BarButtonItem
    Friend WithEvents RibbonPageGroup4 As DevExpress.XtraBars.Ribbon.RibbonPageGroup
    Friend WithEvents bePostingDate As DevExpress.XtraBars.BarEditItem
    Friend WithEvents dtePostingDate As DevExpress.XtraEditors.Repository.RepositoryItemDateEdit
    Friend WithEvents bwPost As System.ComponentModel.BackgroundWorker
    Friend WithEvents lbInvoiceStatus As DevExpress.XtraEditors.LabelControl
    Friend WithEvents btnSignOutOfApp As DevExpress.XtraBars.BarButtonItem


    Friend WithEvents btnNewBatch As DevExpress.XtraBars.BarButtonItem
    Friend WithEvents btnCancelInvoice As DevExpress.XtraBars.BarButtonItem
    Friend WithEvents RibbonPage5 As DevExpress.XtraBars.Ribbon.RibbonPage
    Friend WithEvents btnQBConnect As DevExpress.XtraBars.BarButtonItem
    Friend WithEvents btnQBCheckCustomers As DevExpress.XtraBars.BarButtonItem
End Class
