' Declares early-bound views of the COM server's dispatch objects twice, in two namespaces whose
' interfaces carry identical GUIDs and DispIds. ISDOEngine exposes a Workspaces collection and a
' LastError object. IWorkSpace connects and creates objects by name, returning them untyped. The
' record interfaces (IInvoicePost, IInvoiceItem, ISalesRecord, ISetupData) expose their data
' through IFields and IField. Every call is dispatched by DispId, so each number must match the
' server exactly.
Imports garmeLix
Imports System.Reflection
Imports System.Runtime.InteropServices

Namespace Global.SageDataObject290

  ''' <summary>
  ''' DefaultMember points VB default-property syntax at _Value, whose DispId 0 is the COM default
  ''' member, so an omitted member name reaches the same server entry as _Value.
  ''' </summary>
  <ComImport()>
  <InterfaceType(ComInterfaceType.InterfaceIsIDispatch)>
  <Guid("7E8B84E0-EEFE-11D0-9E5F-008048AADD4E")>
  <DefaultMember("_Value")>
  Public Interface IField

    <DispId(6)>
    Property Value As Object

    <DispId(0)>
    Property _Value As Object

  End Interface

  <ComImport()>
  <InterfaceType(ComInterfaceType.InterfaceIsIDispatch)>
  <Guid("3D02C550-EEFE-11D0-9E5F-008048AADD4E")>
  Public Interface IFields
    Inherits IEnumerable

    <DispId(2)>
    <System.Runtime.InteropServices.PreserveSig()>
    Function Item(<MarshalAs(UnmanagedType.Struct)> ByRef Index As Object) As <MarshalAs(UnmanagedType.Interface)> Field

  End Interface

  <ComImport()>
  <InterfaceType(ComInterfaceType.InterfaceIsIDispatch)>
  <Guid("D6597FD3-F9C3-11D0-9717-0080489E4153")>
  Public Interface IInvoiceItem

    <DispId(1)>
    Property Text As String

    ''' <summary>
    ''' The server matches members by number only, so this DispId must be kept exactly as declared.
    ''' </summary>
    <DispId(131074)>
    Property Fields As Fields

  End Interface

  <ComImport()>
  <InterfaceType(ComInterfaceType.InterfaceIsIDispatch)>
  <Guid("49CB98C9-F920-11D0-9716-0080489E4153")>
  Public Interface IInvoicePost

    ''' <summary>
    ''' Header and Items are typed Object, so their members are reached by late binding or after a
    ''' cast.
    ''' </summary>
    <DispId(131073)>
    Property Header As Object

    <DispId(131074)>
    Property Items As Object

    ''' <summary>
    ''' Type is sent as the integer value of InvoiceType, so the enum numbering must agree with the
    ''' server's.
    ''' </summary>
    <DispId(1)>
    Property [Type] As InvoiceType

    ''' <summary>
    ''' Update's Boolean result is the only success signal declared here, so callers must test it.
    ''' </summary>
    <DispId(2)>
    <System.Runtime.InteropServices.PreserveSig()>
    Function Update() As Boolean

    <DispId(65537)>
    <System.Runtime.InteropServices.PreserveSig()>
    Function GetNextNumber() As Integer

  End Interface

  <ComImport()>
  <InterfaceType(ComInterfaceType.InterfaceIsIDispatch)>
  <Guid("DE4DA901-EEF8-11D0-9E5F-008048AADD4E")>
  Public Interface ISDOEngine

    <DispId(1)>
    Property Workspaces As Workspaces

    <DispId(2)>
    Property LastError As SDOError

  End Interface

  <ComImport()>
  <Guid("D29AAA10-F112-11D0-9E61-008048AADD4E")>
  <InterfaceType(ComInterfaceType.InterfaceIsIDispatch)>
  Public Interface ISDOError

    <DispId(2)>
    Property Text As String

  End Interface

  <ComImport()>
  <InterfaceType(ComInterfaceType.InterfaceIsIDispatch)>
  <Guid("C18182B6-F2D2-11D0-9E63-008048AADD4E")>
  Public Interface ISalesRecord

    <DispId(131073)>
    Property Fields As Fields

    <DispId(131082)>
    <System.Runtime.InteropServices.PreserveSig()>
    Function Update() As Boolean

    ''' <summary>
    ''' AddNew, Update and Find each return a Boolean success flag rather than a record; values are
    ''' read and written through Fields.
    ''' </summary>
    <DispId(131083)>
    <System.Runtime.InteropServices.PreserveSig()>
    Function AddNew() As Boolean

    ''' <summary>
    ''' Find takes one Boolean flag, passed straight through dispatch to the server.
    ''' </summary>
    <DispId(131084)>
    <System.Runtime.InteropServices.PreserveSig()>
    Function Find([Partial] As Boolean) As Boolean

  End Interface

  <ComImport()>
  <InterfaceType(ComInterfaceType.InterfaceIsIDispatch)>
  <Guid("C9BDE0E6-FDB1-11D0-9719-0080489E4153")>
  Public Interface ISetupData

    <DispId(65538)>
    Property Fields As Fields

  End Interface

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
  <InterfaceType(ComInterfaceType.InterfaceIsIDispatch)>
  <Guid("7075CC61-F056-11D0-A34B-000000000000")>
  Public Interface IWorkspaces

    <DispId(2)>
    <System.Runtime.InteropServices.PreserveSig()>
    Function Add(<MarshalAs(UnmanagedType.BStr)> Name As String) As <MarshalAs(UnmanagedType.IDispatch)> Object

  End Interface

  ''' <summary>
  ''' This enum has the same numbering as the other InvoiceType, but the two are distinct .NET
  ''' types, so converting between them needs an explicit cast.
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

Namespace Global.SageDataObject300

  ''' <summary>
  ''' The declarations from here on repeat the ones above under another namespace with the same
  ''' GUIDs and DispIds, so a server object cast to either set answers identically.
  ''' </summary>
  <ComImport()>
  <InterfaceType(ComInterfaceType.InterfaceIsIDispatch)>
  <DefaultMember("_Value")>
  <Guid("7E8B84E0-EEFE-11D0-9E5F-008048AADD4E")>
  Public Interface IField

    <DispId(6)>
    Property Value As Object

    <DispId(0)>
    Property _Value As Object

  End Interface

  <ComImport()>
  <InterfaceType(ComInterfaceType.InterfaceIsIDispatch)>
  <Guid("3D02C550-EEFE-11D0-9E5F-008048AADD4E")>
  Public Interface IFields
    Inherits IEnumerable

    <DispId(2)>
    <System.Runtime.InteropServices.PreserveSig()>
    Function Item(<MarshalAs(UnmanagedType.Struct)> ByRef Index As Object) As <MarshalAs(UnmanagedType.Interface)> Field

  End Interface

  <ComImport()>
  <InterfaceType(ComInterfaceType.InterfaceIsIDispatch)>
  <Guid("D6597FD3-F9C3-11D0-9717-0080489E4153")>
  Public Interface IInvoiceItem

    <DispId(1)>
    Property Text As String

    <DispId(131074)>
    Property Fields As Fields

  End Interface

  <ComImport()>
  <InterfaceType(ComInterfaceType.InterfaceIsIDispatch)>
  <Guid("49CB98C9-F920-11D0-9716-0080489E4153")>
  Public Interface IInvoicePost

    <DispId(131073)>
    Property Header As Object

    <DispId(131074)>
    Property Items As Object

    <DispId(1)>
    Property [Type] As InvoiceType

    <DispId(2)>
    <System.Runtime.InteropServices.PreserveSig()>
    Function Update() As Boolean

    <DispId(65537)>
    <System.Runtime.InteropServices.PreserveSig()>
    Function GetNextNumber() As Integer

  End Interface

  <ComImport()>
  <InterfaceType(ComInterfaceType.InterfaceIsIDispatch)>
  <Guid("DE4DA901-EEF8-11D0-9E5F-008048AADD4E")>
  Public Interface ISDOEngine

    <DispId(1)>
    Property Workspaces As Workspaces

    <DispId(2)>
    Property LastError As SDOError

  End Interface

  <ComImport()>
  <Guid("D29AAA10-F112-11D0-9E61-008048AADD4E")>
  <InterfaceType(ComInterfaceType.InterfaceIsIDispatch)>
  Public Interface ISDOError

    <DispId(2)>
    Property Text As String

  End Interface

  <ComImport()>
  <InterfaceType(ComInterfaceType.InterfaceIsIDispatch)>
  <Guid("C18182B6-F2D2-11D0-9E63-008048AADD4E")>
  Public Interface ISalesRecord

    <DispId(131073)>
    Property Fields As Fields

    <DispId(131082)>
    <System.Runtime.InteropServices.PreserveSig()>
    Function Update() As Boolean

    <DispId(131083)>
    <System.Runtime.InteropServices.PreserveSig()>
    Function AddNew() As Boolean

    <DispId(131084)>
    <System.Runtime.InteropServices.PreserveSig()>
    Function Find([Partial] As Boolean) As Boolean

  End Interface

  <ComImport()>
  <InterfaceType(ComInterfaceType.InterfaceIsIDispatch)>
  <Guid("C9BDE0E6-FDB1-11D0-9719-0080489E4153")>
  Public Interface ISetupData

    <DispId(65538)>
    Property Fields As Fields

  End Interface

End Namespace
