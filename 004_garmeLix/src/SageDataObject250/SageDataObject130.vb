' Declares the SageDataObject250 set of dispatch-only COM interfaces, plus an invoice-type
' enumeration, that managed code uses to reach an external COM component. The interfaces are
' linked through their property types. ISalesRecord, ISetupData and IInvoiceItem each expose
' Fields, whose Item returns a Field, and ISDOEngine returns a Workspaces collection and an
' SDOError. No member has a body. The runtime forwards each call through IDispatch using the
' DispId on the member, so those numbers must match the component exactly. Several members return
' plain Object or IDispatch values, which callers cast to the interface they expect or use
' late-bound.
Imports garmeLix
Imports System.Runtime.InteropServices

#Disable Warning BC42353, BC42505, BC42506

Namespace Global.SageDataObject250

    ''' <summary>
    ''' DefaultMember points at _Value, whose DispId of 0 is the COM default-member slot. VB
    ''' default-property syntax on a field therefore reads or writes _Value. Value is a separate
    ''' member, reached through DispId 6.
    ''' </summary>
    <Global.System.Runtime.InteropServices.ComImportAttribute(), _
     Global.System.Runtime.InteropServices.Guid("7E8B84E0-EEFE-11D0-9E5F-008048AADD4E"), _
     Global.System.Reflection.DefaultMemberAttribute("_Value"), _
     Global.System.Runtime.InteropServices.InterfaceTypeAttribute(Global.System.Runtime.InteropServices.ComInterfaceType.InterfaceIsIDispatch), _
     Global.System.Runtime.InteropServices.TypeIdentifierAttribute()> _
    Public Interface IField
        <Global.System.Runtime.InteropServices.DispIdAttribute(6)> _
        Property Value() As Object

        ''' <summary>
        ''' COM treats DispId 0 as an object's default member. If this number changes, the
        ''' DefaultMember mapping no longer reaches the component's default.
        ''' </summary>
        <Global.System.Runtime.InteropServices.DispIdAttribute(0)> _
        Property _Value() As Object
    End Interface

    ''' <summary>
    ''' Inheriting IEnumerable lets For Each walk the collection. On a dispatch interface, the
    ''' runtime gets the enumerator from the COM object, not from managed code.
    ''' </summary>
    <Global.System.Runtime.InteropServices.ComImportAttribute(), _
     Global.System.Runtime.InteropServices.InterfaceTypeAttribute(Global.System.Runtime.InteropServices.ComInterfaceType.InterfaceIsIDispatch), _
     Global.System.Runtime.InteropServices.Guid("3D02C550-EEFE-11D0-9E5F-008048AADD4E"), _
     Global.System.Runtime.InteropServices.TypeIdentifierAttribute()> _
    Public Interface IFields
        Inherits Global.System.Collections.IEnumerable

        ''' <summary>
        ''' Index is marshalled as a VARIANT passed by reference. Any value that converts to a
        ''' VARIANT can be given, but the call may change the caller's variable. Pass a variable you
        ''' do not need to keep unchanged.
        ''' </summary>
        <Global.System.Runtime.CompilerServices.MethodImplAttribute(Global.System.Runtime.CompilerServices.MethodImplOptions.PreserveSig Or Global.System.Runtime.CompilerServices.MethodImplOptions.InternalCall)> _
        <Global.System.Runtime.InteropServices.DispIdAttribute(2)> _
        Function Item(<Global.System.Runtime.InteropServices.MarshalAsAttribute(Global.System.Runtime.InteropServices.UnmanagedType.Struct)> ByRef Index As Object) As <Global.System.Runtime.InteropServices.MarshalAsAttribute(Global.System.Runtime.InteropServices.UnmanagedType.Interface)> Field
    End Interface

    <Global.System.Runtime.InteropServices.ComImportAttribute(), _
     Global.System.Runtime.InteropServices.Guid("D6597FD3-F9C3-11D0-9717-0080489E4153"), _
     Global.System.Runtime.InteropServices.InterfaceTypeAttribute(Global.System.Runtime.InteropServices.ComInterfaceType.InterfaceIsIDispatch), _
     Global.System.Runtime.InteropServices.TypeIdentifierAttribute()> _
    Public Interface IInvoiceItem
        <Global.System.Runtime.InteropServices.DispIdAttribute(1)> _
        Property Text() As String

        ''' <summary>
        ''' Fields is reached through DispId 131074, the same number IInvoicePost uses for Items.
        ''' DispIds only need to be unique within one interface.
        ''' </summary>
        <Global.System.Runtime.InteropServices.DispIdAttribute(131074)> _
        Property Fields() As Fields
    End Interface

    <Global.System.Runtime.InteropServices.ComImportAttribute(), _
     Global.System.Runtime.InteropServices.Guid("49CB98C9-F920-11D0-9716-0080489E4153"), _
     Global.System.Runtime.InteropServices.InterfaceTypeAttribute(Global.System.Runtime.InteropServices.ComInterfaceType.InterfaceIsIDispatch), _
     Global.System.Runtime.InteropServices.TypeIdentifierAttribute()> _
    Public Interface IInvoicePost

        ''' <summary>
        ''' Header and Items are typed as Object, so the COM component decides what they hold.
        ''' Callers reach them late-bound or by casting.
        ''' </summary>
        <Global.System.Runtime.InteropServices.DispIdAttribute(131073)> _
        Property Header() As Object

        <Global.System.Runtime.InteropServices.DispIdAttribute(131074)> _
        Property Items() As Object

        ''' <summary>
        ''' Type uses this namespace's InvoiceType, so a SageDataObject240.InvoiceType value must be
        ''' cast before it can be assigned here.
        ''' </summary>
        <Global.System.Runtime.InteropServices.DispIdAttribute(1)> _
        Property Type() As InvoiceType

        ''' <summary>
        ''' The runtime forwards this call through IDispatch with DispId 2. The returned Boolean is
        ''' the only outcome this declaration exposes.
        ''' </summary>
        <Global.System.Runtime.CompilerServices.MethodImplAttribute(Global.System.Runtime.CompilerServices.MethodImplOptions.PreserveSig Or Global.System.Runtime.CompilerServices.MethodImplOptions.InternalCall)> _
        <Global.System.Runtime.InteropServices.DispIdAttribute(2)> _
        Function Update() As Boolean

        ''' <summary>
        ''' The Integer comes straight from the component. Nothing here stores or reserves it, so
        ''' any use of the number is up to the caller.
        ''' </summary>
        <Global.System.Runtime.CompilerServices.MethodImplAttribute(Global.System.Runtime.CompilerServices.MethodImplOptions.PreserveSig Or Global.System.Runtime.CompilerServices.MethodImplOptions.InternalCall)> _
        <Global.System.Runtime.InteropServices.DispIdAttribute(65537)> _
        Function GetNextNumber() As Integer
    End Interface

    <Global.System.Runtime.InteropServices.ComImportAttribute(), _
     Global.System.Runtime.InteropServices.InterfaceTypeAttribute(Global.System.Runtime.InteropServices.ComInterfaceType.InterfaceIsIDispatch), _
     Global.System.Runtime.InteropServices.Guid("DE4DA901-EEF8-11D0-9E5F-008048AADD4E"), _
     Global.System.Runtime.InteropServices.TypeIdentifierAttribute()> _
    Public Interface ISDOEngine
        ''' <summary>
        ''' Workspaces and LastError are class-typed properties read through DispIds 1 and 2. Each
        ''' read returns an object supplied by the component.
        ''' </summary>
        <Global.System.Runtime.InteropServices.DispIdAttribute(1)> _
        Property Workspaces() As Workspaces
        <Global.System.Runtime.InteropServices.DispIdAttribute(2)> _
        Property LastError() As SDOError
    End Interface

    <Global.System.Runtime.InteropServices.ComImportAttribute(), _
     Global.System.Runtime.InteropServices.Guid("D29AAA10-F112-11D0-9E61-008048AADD4E"), _
     Global.System.Runtime.InteropServices.InterfaceTypeAttribute(Global.System.Runtime.InteropServices.ComInterfaceType.InterfaceIsIDispatch), _
     Global.System.Runtime.InteropServices.TypeIdentifierAttribute()> _
    Public Interface ISDOError
        ''' <summary>
        ''' This interface declares no DefaultMember, so Text sits at DispId 2 and must be named
        ''' explicitly to read it.
        ''' </summary>
        <Global.System.Runtime.InteropServices.DispIdAttribute(2)> _
        Property Text() As String
    End Interface

    <Global.System.Runtime.InteropServices.ComImportAttribute(), _
     Global.System.Runtime.InteropServices.InterfaceTypeAttribute(Global.System.Runtime.InteropServices.ComInterfaceType.InterfaceIsIDispatch), _
     Global.System.Runtime.InteropServices.Guid("C18182B6-F2D2-11D0-9E63-008048AADD4E"), _
     Global.System.Runtime.InteropServices.TypeIdentifierAttribute()> _
    Public Interface ISalesRecord
        ''' <summary>
        ''' Fields uses DispId 131073 here, while IInvoiceItem uses 131074 for its Fields. Each
        ''' interface's numbers have to be kept separately.
        ''' </summary>
        <Global.System.Runtime.InteropServices.DispIdAttribute(131073)> _
        Property Fields() As Fields

        <Global.System.Runtime.CompilerServices.MethodImplAttribute(Global.System.Runtime.CompilerServices.MethodImplOptions.PreserveSig Or Global.System.Runtime.CompilerServices.MethodImplOptions.InternalCall)> _
        <Global.System.Runtime.InteropServices.DispIdAttribute(131082)> _
        Function Update() As Boolean

        <Global.System.Runtime.CompilerServices.MethodImplAttribute(Global.System.Runtime.CompilerServices.MethodImplOptions.PreserveSig Or Global.System.Runtime.CompilerServices.MethodImplOptions.InternalCall)> _
        <Global.System.Runtime.InteropServices.DispIdAttribute(131083)> _
        Function AddNew() As Boolean

        ''' <summary>
        ''' Partial is passed by value as a Boolean. Like AddNew and Update, Find returns only a
        ''' Boolean.
        ''' </summary>
        <Global.System.Runtime.CompilerServices.MethodImplAttribute(Global.System.Runtime.CompilerServices.MethodImplOptions.PreserveSig Or Global.System.Runtime.CompilerServices.MethodImplOptions.InternalCall)> _
        <Global.System.Runtime.InteropServices.DispIdAttribute(131084)> _
        Function Find(ByVal [Partial] As Boolean) As Boolean
    End Interface

    <Global.System.Runtime.InteropServices.ComImportAttribute(), _
     Global.System.Runtime.InteropServices.InterfaceTypeAttribute(Global.System.Runtime.InteropServices.ComInterfaceType.InterfaceIsIDispatch), _
     Global.System.Runtime.InteropServices.Guid("C9BDE0E6-FDB1-11D0-9719-0080489E4153"), _
     Global.System.Runtime.InteropServices.TypeIdentifierAttribute()> _
    Public Interface ISetupData
        ''' <summary>
        ''' Fields is reached through DispId 65538, which differs from the Fields of both
        ''' ISalesRecord and IInvoiceItem. Copying a declaration between interfaces without its own
        ''' DispId would call the wrong member.
        ''' </summary>
        <Global.System.Runtime.InteropServices.DispIdAttribute(65538)> _
        Property Fields() As Fields
    End Interface

    ''' <summary>
    ''' This interface has the same GUID as SageDataObject240.IWorkSpace and is marked for type
    ''' equivalence, so the runtime can treat the two declarations as one interface. Their members
    ''' and DispIds must stay in step.
    ''' </summary>
    <Global.System.Runtime.InteropServices.ComImportAttribute()>
    <Global.System.Runtime.InteropServices.InterfaceTypeAttribute(Global.System.Runtime.InteropServices.ComInterfaceType.InterfaceIsIDispatch)>
    <Global.System.Runtime.InteropServices.Guid("7075CC64-F056-11D0-A34B-000000000000")>
    <Global.System.Runtime.InteropServices.TypeIdentifierAttribute()>
    Public Interface IWorkSpace
        ''' <summary>
        ''' Each string is marshalled as a BSTR, and an argument the caller leaves out is sent as
        ''' its declared default.
        ''' </summary>
        <Global.System.Runtime.CompilerServices.MethodImplAttribute(Global.System.Runtime.CompilerServices.MethodImplOptions.PreserveSig Or Global.System.Runtime.CompilerServices.MethodImplOptions.InternalCall)>
        <Global.System.Runtime.InteropServices.DispIdAttribute(4)>
        Function Connect(<Global.System.Runtime.InteropServices.MarshalAsAttribute(Global.System.Runtime.InteropServices.UnmanagedType.BStr)> Optional ByVal [Path] As String = "", <Global.System.Runtime.InteropServices.MarshalAsAttribute(Global.System.Runtime.InteropServices.UnmanagedType.BStr)> Optional ByVal Usr As String = "", <Global.System.Runtime.InteropServices.MarshalAsAttribute(Global.System.Runtime.InteropServices.UnmanagedType.BStr)> Optional ByVal Psw As String = "", <Global.System.Runtime.InteropServices.MarshalAsAttribute(Global.System.Runtime.InteropServices.UnmanagedType.BStr)> Optional ByVal Unique As String = "") As Boolean

        ''' <summary>
        ''' The result is an IDispatch pointer returned as Object. Callers cast it to the interface
        ''' they need or bind to it late.
        ''' </summary>
        <Global.System.Runtime.CompilerServices.MethodImplAttribute(Global.System.Runtime.CompilerServices.MethodImplOptions.PreserveSig Or Global.System.Runtime.CompilerServices.MethodImplOptions.InternalCall)>
        <Global.System.Runtime.InteropServices.DispIdAttribute(5)>
        Function CreateObject(<Global.System.Runtime.InteropServices.MarshalAsAttribute(Global.System.Runtime.InteropServices.UnmanagedType.BStr)> ByVal Name As String) As <Global.System.Runtime.InteropServices.MarshalAsAttribute(Global.System.Runtime.InteropServices.UnmanagedType.IDispatch)> Object

        <Global.System.Runtime.CompilerServices.MethodImplAttribute(Global.System.Runtime.CompilerServices.MethodImplOptions.PreserveSig Or Global.System.Runtime.CompilerServices.MethodImplOptions.InternalCall)>
        <Global.System.Runtime.InteropServices.DispIdAttribute(6)>
        Sub Disconnect()
    End Interface

    <Global.System.Runtime.InteropServices.ComImportAttribute()>
    <Global.System.Runtime.InteropServices.Guid("7075CC61-F056-11D0-A34B-000000000000")>
    <Global.System.Runtime.InteropServices.InterfaceTypeAttribute(Global.System.Runtime.InteropServices.ComInterfaceType.InterfaceIsIDispatch)>
    <Global.System.Runtime.InteropServices.TypeIdentifierAttribute()>
    Public Interface IWorkspaces
        ''' <summary>
        ''' Add also returns a bare IDispatch object, so a typed use needs a cast.
        ''' </summary>
        <Global.System.Runtime.CompilerServices.MethodImplAttribute(Global.System.Runtime.CompilerServices.MethodImplOptions.PreserveSig Or Global.System.Runtime.CompilerServices.MethodImplOptions.InternalCall)>
        <Global.System.Runtime.InteropServices.DispIdAttribute(2)>
        Function Add(<Global.System.Runtime.InteropServices.MarshalAsAttribute(Global.System.Runtime.InteropServices.UnmanagedType.BStr)> ByVal Name As String) As <Global.System.Runtime.InteropServices.MarshalAsAttribute(Global.System.Runtime.InteropServices.UnmanagedType.IDispatch)> Object
    End Interface

    ''' <summary>
    ''' This scope GUID differs from the one on the SageDataObject240 enum. The two InvoiceType
    ''' enums are therefore separate types, even though their members and values are identical.
    ''' </summary>
    <Global.System.Runtime.InteropServices.TypeIdentifierAttribute("d4a61704-d235-4513-a2c1-8835e11b02f4", "SageDataObject250.InvoiceType")>
    Public Enum InvoiceType
        ''' <summary>
        ''' Values 0 to 12 are sent to the component as integers. Renumbering a member, or inserting
        ''' one, changes what later members mean to the component; for example, sdoPopProforma must
        ''' stay 12.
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
