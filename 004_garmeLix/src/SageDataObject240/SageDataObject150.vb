' Declares two dispatch-only COM interfaces and an invoice-type enumeration in SageDataObject240
' so that managed code can call an external COM component. No member has a body. The runtime
' routes each call through IDispatch, and the DispId numbers, not member names or their order,
' choose which COM member runs. The methods that return objects give back bare IDispatch objects,
' which callers must cast or late-bind.
Imports garmeLix
Imports System.Runtime.InteropServices

#Disable Warning BC42353, BC42505, BC42506

Namespace Global.SageDataObject240

    ''' <summary>
    ''' The TypeIdentifier marking lets the runtime match this interface to others by its GUID. It
    ''' has the same GUID as IWorkSpace in SageDataObject250, so the GUID must not be changed.
    ''' </summary>
    <Global.System.Runtime.InteropServices.ComImport()> _
    <Global.System.Runtime.InteropServices.InterfaceTypeAttribute(Global.System.Runtime.InteropServices.ComInterfaceType.InterfaceIsIDispatch)> _
    <Global.System.Runtime.InteropServices.Guid("7075CC64-F056-11D0-A34B-000000000000")> _
    <Global.System.Runtime.InteropServices.TypeIdentifierAttribute()> _
    Public Interface IWorkSpace

        ''' <summary>
        ''' All four strings are sent as COM BSTRs. An argument the caller leaves out is sent as its
        ''' declared default, not as a missing parameter.
        ''' </summary>
        <Global.System.Runtime.CompilerServices.MethodImplAttribute(Global.System.Runtime.CompilerServices.MethodImplOptions.PreserveSig Or Global.System.Runtime.CompilerServices.MethodImplOptions.InternalCall)> _
        <Global.System.Runtime.InteropServices.DispIdAttribute(4)> _
        Function Connect(<Global.System.Runtime.InteropServices.MarshalAsAttribute(Global.System.Runtime.InteropServices.UnmanagedType.BStr)> Optional ByVal [Path] As String = "", <Global.System.Runtime.InteropServices.MarshalAsAttribute(Global.System.Runtime.InteropServices.UnmanagedType.BStr)> Optional ByVal Usr As String = "", <Global.System.Runtime.InteropServices.MarshalAsAttribute(Global.System.Runtime.InteropServices.UnmanagedType.BStr)> Optional ByVal Psw As String = "", <Global.System.Runtime.InteropServices.MarshalAsAttribute(Global.System.Runtime.InteropServices.UnmanagedType.BStr)> Optional ByVal Unique As String = "") As Boolean

        ''' <summary>
        ''' The result comes back as an IDispatch pointer typed as Object. The COM side decides,
        ''' from Name, which interface that object supports.
        ''' </summary>
        <Global.System.Runtime.CompilerServices.MethodImplAttribute(Global.System.Runtime.CompilerServices.MethodImplOptions.PreserveSig Or Global.System.Runtime.CompilerServices.MethodImplOptions.InternalCall)> _
        <Global.System.Runtime.InteropServices.DispIdAttribute(5)> _
        Function CreateObject(<Global.System.Runtime.InteropServices.MarshalAsAttribute(Global.System.Runtime.InteropServices.UnmanagedType.BStr)> ByVal Name As String) As <Global.System.Runtime.InteropServices.MarshalAsAttribute(Global.System.Runtime.InteropServices.UnmanagedType.IDispatch)> Object

        <Global.System.Runtime.CompilerServices.MethodImplAttribute(Global.System.Runtime.CompilerServices.MethodImplOptions.PreserveSig Or Global.System.Runtime.CompilerServices.MethodImplOptions.InternalCall)> _
        <Global.System.Runtime.InteropServices.DispIdAttribute(6)> _
        Sub Disconnect()

    End Interface

    <Global.System.Runtime.InteropServices.ComImportAttribute()> _
    <Global.System.Runtime.InteropServices.Guid("7075CC61-F056-11D0-A34B-000000000000")> _
    <Global.System.Runtime.InteropServices.InterfaceTypeAttribute(Global.System.Runtime.InteropServices.ComInterfaceType.InterfaceIsIDispatch)> _
    <Global.System.Runtime.InteropServices.TypeIdentifierAttribute()> _
    Public Interface IWorkspaces

        ''' <summary>
        ''' Like CreateObject, Add returns a bare IDispatch object, so any typed use needs a cast
        ''' first.
        ''' </summary>
        <Global.System.Runtime.CompilerServices.MethodImplAttribute(Global.System.Runtime.CompilerServices.MethodImplOptions.PreserveSig Or Global.System.Runtime.CompilerServices.MethodImplOptions.InternalCall)> _
        <Global.System.Runtime.InteropServices.DispIdAttribute(2)> _
        Function Add(<Global.System.Runtime.InteropServices.MarshalAsAttribute(Global.System.Runtime.InteropServices.UnmanagedType.BStr)> ByVal Name As String) As <Global.System.Runtime.InteropServices.MarshalAsAttribute(Global.System.Runtime.InteropServices.UnmanagedType.IDispatch)> Object

    End Interface

    ''' <summary>
    ''' The explicit scope GUID and identifier make this enum a separate type from
    ''' SageDataObject250.InvoiceType, which has a different scope. A value must be cast to move
    ''' between the two.
    ''' </summary>
    <Global.System.Runtime.InteropServices.TypeIdentifierAttribute("831b5d6b-3c77-4fce-b693-b4ec1e7c71d6", "SageDataObject240.InvoiceType")> _
    Public Enum InvoiceType
        ''' <summary>
        ''' Only the integer crosses the COM boundary, so each number must stay as it is; for
        ''' example, sdoSopQuote is sent as 9.
        ''' </summary>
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
