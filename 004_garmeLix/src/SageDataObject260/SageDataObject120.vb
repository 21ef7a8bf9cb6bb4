' Declares SageDataObject260's own set of dispatch-only COM interfaces for reaching an external
' component, including IField, IFields, IInvoiceItem, IInvoicePost, ISDOEngine, ISDOError,
' ISalesRecord and ISetupData. Each interface repeats the GUID and DispIds of the same-named
' interface in SageDataObject250. With type equivalence, the runtime can therefore treat the two
' as one COM interface. No member has a body, and each call is forwarded through IDispatch by
' DispId, so the attribute numbers must stay exactly as the component defines them.
Imports garmeLix
Imports System.Runtime.InteropServices

#Disable Warning BC42353, BC42505, BC42506

Namespace Global.SageDataObject260

    ''' <summary>
    ''' DefaultMember names _Value, the member at DispId 0. Default-property access in VB therefore
    ''' resolves to _Value, not to Value at DispId 6.
    ''' </summary>
    <Global.System.Runtime.InteropServices.ComImportAttribute(), _
     Global.System.Runtime.InteropServices.InterfaceTypeAttribute(Global.System.Runtime.InteropServices.ComInterfaceType.InterfaceIsIDispatch), _
     Global.System.Reflection.DefaultMemberAttribute("_Value"), _
     Global.System.Runtime.InteropServices.Guid("7E8B84E0-EEFE-11D0-9E5F-008048AADD4E"), _
     Global.System.Runtime.InteropServices.TypeIdentifierAttribute()> _
    Public Interface IField

        <Global.System.Runtime.InteropServices.DispIdAttribute(6)> _
        Property Value() As Object

        <Global.System.Runtime.InteropServices.DispIdAttribute(0)> _
        Property _Value() As Object

    End Interface

    ''' <summary>
    ''' Because the interface is dispatch-only, For Each over this collection uses the enumerator
    ''' supplied by the COM object.
    ''' </summary>
    <Global.System.Runtime.InteropServices.ComImportAttribute(), _
     Global.System.Runtime.InteropServices.InterfaceTypeAttribute(Global.System.Runtime.InteropServices.ComInterfaceType.InterfaceIsIDispatch), _
     Global.System.Runtime.InteropServices.Guid("3D02C550-EEFE-11D0-9E5F-008048AADD4E"), _
     Global.System.Runtime.InteropServices.TypeIdentifierAttribute()> _
    Public Interface IFields
        Inherits Global.System.Collections.IEnumerable

        ''' <summary>
        ''' The index is a VARIANT passed by reference, so the call may rewrite it. Pass a variable
        ''' whose value you can afford to lose.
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
        ''' Text and Fields sit at DispIds 1 and 131074. The number, not the property name, selects
        ''' the member on the component.
        ''' </summary>
        <Global.System.Runtime.InteropServices.DispIdAttribute(131074)> _
        Property Fields() As Fields

    End Interface

    <Global.System.Runtime.InteropServices.ComImportAttribute(), _
     Global.System.Runtime.InteropServices.InterfaceTypeAttribute(Global.System.Runtime.InteropServices.ComInterfaceType.InterfaceIsIDispatch), _
     Global.System.Runtime.InteropServices.Guid("49CB98C9-F920-11D0-9716-0080489E4153"), _
     Global.System.Runtime.InteropServices.TypeIdentifierAttribute()> _
    Public Interface IInvoicePost

        ''' <summary>
        ''' Header and Items come back as untyped objects, so only the component knows their shape.
        ''' Callers cast them or use them late-bound.
        ''' </summary>
        <Global.System.Runtime.InteropServices.DispIdAttribute(131073)> _
        Property Header() As Object

        <Global.System.Runtime.InteropServices.DispIdAttribute(131074)> _
        Property Items() As Object

        ''' <summary>
        ''' Type takes an InvoiceType value, and only its integer crosses the COM boundary.
        ''' </summary>
        <Global.System.Runtime.InteropServices.DispIdAttribute(1)> _
        Property Type() As InvoiceType

        <Global.System.Runtime.CompilerServices.MethodImplAttribute(Global.System.Runtime.CompilerServices.MethodImplOptions.PreserveSig Or Global.System.Runtime.CompilerServices.MethodImplOptions.InternalCall)> _
        <Global.System.Runtime.InteropServices.DispIdAttribute(2)> _
        Function Update() As Boolean

        ''' <summary>
        ''' The Integer result is returned as-is. Nothing declared here caches or reserves it.
        ''' </summary>
        <Global.System.Runtime.CompilerServices.MethodImplAttribute(Global.System.Runtime.CompilerServices.MethodImplOptions.PreserveSig Or Global.System.Runtime.CompilerServices.MethodImplOptions.InternalCall)> _
        <Global.System.Runtime.InteropServices.DispIdAttribute(65537)> _
        Function GetNextNumber() As Integer

    End Interface

    <Global.System.Runtime.InteropServices.ComImportAttribute(), _
     Global.System.Runtime.InteropServices.Guid("DE4DA901-EEF8-11D0-9E5F-008048AADD4E"), _
     Global.System.Runtime.InteropServices.InterfaceTypeAttribute(Global.System.Runtime.InteropServices.ComInterfaceType.InterfaceIsIDispatch), _
     Global.System.Runtime.InteropServices.TypeIdentifierAttribute()> _
    Public Interface ISDOEngine

        ''' <summary>
        ''' Workspaces and LastError are read through DispIds 1 and 2 of the object behind this
        ''' interface.
        ''' </summary>
        <Global.System.Runtime.InteropServices.DispIdAttribute(1)> _
        Property Workspaces() As Workspaces

        <Global.System.Runtime.InteropServices.DispIdAttribute(2)> _
        Property LastError() As SDOError

    End Interface

    <Global.System.Runtime.InteropServices.ComImportAttribute(), _
     Global.System.Runtime.InteropServices.InterfaceTypeAttribute(Global.System.Runtime.InteropServices.ComInterfaceType.InterfaceIsIDispatch), _
     Global.System.Runtime.InteropServices.Guid("D29AAA10-F112-11D0-9E61-008048AADD4E"), _
     Global.System.Runtime.InteropServices.TypeIdentifierAttribute()> _
    Public Interface ISDOError

        ''' <summary>
        ''' This interface declares no DefaultMember, so Text must be named explicitly to read it.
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
        ''' Fields uses DispId 131073 here, unlike IInvoiceItem, so the numbers cannot be copied
        ''' between interfaces.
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
        ''' Partial is sent as a by-value Boolean. Find, AddNew and Update each return only a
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
        ''' DispId 65538 belongs to this interface's Fields. Changing it would send the call to a
        ''' different member, or make the call fail.
        ''' </summary>
        <Global.System.Runtime.InteropServices.DispIdAttribute(65538)> _
        Property Fields() As Fields

    End Interface

End Namespace
