''' <summary>
''' The values the program stores and compares for invoices, accounts applications and statuses.
''' </summary>
Public Module InvoiceRules
    ''' <summary>
    ''' Invoice.InvoiceType: 0 is an invoice; 2 (or any value from 1) a credit note.
    ''' </summary>
    Public Enum InvoiceTypes
        TaxInvoice = 0
        CreditNote = 2
    End Enum
End Module

''' <summary>
''' InvoiceSettings.AccountsApplication: the position in frmInvoiceSettings' accounts list. Basic is
''' Print Only and QuickBooks is QuickBooks Online; the Sage names are the first Line 50 entries.
''' </summary>
Public Enum vbAccountsApplication
    Basic = 0
    Sage50 = 1
    Sage50UK = 2
    SageOne = 3
    SageAccountsOnline = 4
    QuickBooks = 5
    Sage200 = 6
End Enum

Public Enum AppType
    Oops = 0
    QuickBooksOL = 5
End Enum

''' <summary>
''' Customer.SyncStatus: 0 until the customer has a linked accounts reference.
''' </summary>
Public Enum QbSyncedStatus
    NotInQuicksoft = 0
End Enum

''' <summary>
''' Invoice.InvoiceStatus: below 3 the invoice is not yet posted (or confirmed).
''' </summary>
Public Enum InvoiceStatusEnum
    Confirmed = 3
End Enum

Public Enum InvoiceStatuses
    Posted = 3
End Enum

Public Enum ctStatus
    ctsStatusInvoiced = 3
End Enum

Public Class ctEnums
    Public Enum ctInvoiceStatus
        SentByCt = 3
    End Enum
End Class

''' <summary>
''' ctStatus of companies: 0 active, 1 work in progress, 2 to be deleted, 3 deleted.
''' </summary>
Public Enum En_ctStatus
    En_Active = 0
End Enum

Public NotInheritable Class Constants
    ''' <summary>
    ''' Records with ctStatus 50 or more are cancelled (locked).
    ''' </summary>
    Public Const cStatus50Locked As Integer = 50
End Class
