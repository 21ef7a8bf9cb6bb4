' Declares the late-bound dispatch interfaces for connecting to a workspace and adding named
' workspaces, plus the invoice kind numbering. Every call is routed through IDispatch by the
' DispId on each member, so those numbers must match the server.
Imports garmeLix
Imports System.Runtime.InteropServices

Namespace Global.SageDataObject280

  <ComImport()>
  <InterfaceType(ComInterfaceType.InterfaceIsIDispatch)>
  <Guid("7075CC64-F056-11D0-A34B-000000000000")>
  Public Interface IWorkSpace

    <DispId(4)>
    <System.Runtime.InteropServices.PreserveSig()>
    Function Connect(<MarshalAs(UnmanagedType.BStr)> Optional Path As String = "", <MarshalAs(UnmanagedType.BStr)> Optional Usr As String = "", <MarshalAs(UnmanagedType.BStr)> Optional Psw As String = "", <MarshalAs(UnmanagedType.BStr)> Optional Unique As String = "") As Boolean

    <DispId(5)>
    <System.Runtime.InteropServices.PreserveSig()>
    Function CreateObject(<MarshalAs(UnmanagedType.BStr)> Name As String) As <MarshalAs(UnmanagedType.IDispatch)> Object

    <DispId(6)>
    <System.Runtime.InteropServices.PreserveSig()>
    Sub Disconnect()

  End Interface

  <ComImport()>
  <Guid("7075CC61-F056-11D0-A34B-000000000000")>
  <InterfaceType(ComInterfaceType.InterfaceIsIDispatch)>
  Public Interface IWorkspaces

    <DispId(2)>
    <System.Runtime.InteropServices.PreserveSig()>
    Function Add(<MarshalAs(UnmanagedType.BStr)> Name As String) As <MarshalAs(UnmanagedType.IDispatch)> Object

  End Interface

  ''' <summary>
  ''' Values are explicit because they reach the server as raw integers; renumbering changes which
  ''' kind it receives.
  ''' </summary>
  Public Enum InvoiceType As Integer
    sdoProductInvoice = 0
    sdoSopInvoice = 1
    sdoServiceInvoice = 2
    sdoProductCredit = 3
    sdoServiceCredit = 4
    sdoProductProforma = 5
    sdoProductQuotation = 6
    sdoServiceProforma = 7
    sdoServiceQuotation = 8
    sdoSopQuote = 9
    sdoPopQuote = 10
    sdoSopProforma = 11
    sdoPopProforma = 12
  End Enum

End Namespace
