' Strongly typed lists built on ArrayList, one class per element type. Each class covers the
' untyped Add, Insert, Remove and indexer with overloads that take and return its own element
' type. Storage, ordering, growth and index checks all come from the inherited ArrayList, and the
' untyped base members stay callable alongside the typed ones. Where a parameterless Add exists,
' it creates a default element, appends it and returns it so the caller can fill it in place. The
' classes that implement an underscore-prefixed interface also opt out of an automatic class
' interface, so COM clients see only the members bound with Implements.
Imports System.Xml.Serialization

''' <summary>
''' The fixed Guid and ProgId keep the COM registration stable across builds, and
''' ClassInterfaceType.None hides every member not bound to _AkteCollection from COM callers.
''' </summary>
<Serializable()> _
<System.Runtime.InteropServices.Guid("B2AC465F-D4E6-4a70-9347-468680704B36"), System.Runtime.InteropServices.ClassInterface(System.Runtime.InteropServices.ClassInterfaceType.None), System.Runtime.InteropServices.ProgId("SELVOLIO.NET.WIN.EHR.AkteCollection"), System.ComponentModel.EditorBrowsable(ComponentModel.EditorBrowsableState.Advanced)> _
Public Class AkteCollection : Inherits ArrayList : Implements _AkteCollection

    ''' <summary>
    ''' Appends at the end through ArrayList.Add and returns the same reference, so a caller can add
    ''' an element and keep using it in one expression; Nothing is accepted and stored as an empty
    ''' slot.
    ''' </summary>
    Public Overloads Function Add(ByVal obj As Akte) As Akte
        MyBase.Add(obj)
        Return obj
    End Function

    ''' <summary>
    ''' Creates a default Akte, appends it through the typed Add above and returns it; because this
    ''' is the Add bound to the COM interface, COM callers add by creating an element first and then
    ''' setting its members.
    ''' </summary>
    Public Overloads Function Add() As Akte Implements _AkteCollection.Add
        Return Add(New Akte())
    End Function

    ''' <summary>
    ''' Valid indexes run from 0 to Count: index = Count appends, and anything outside that range
    ''' raises ArgumentOutOfRangeException from ArrayList.
    ''' </summary>
    Public Overloads Sub Insert(ByVal index As Integer, ByVal obj As Akte)
        MyBase.Insert(index, obj)
    End Sub

    ''' <summary>
    ''' Removes the first element that Equals obj; if nothing matches, the list is left unchanged
    ''' and no error is raised.
    ''' </summary>
    Public Overloads Sub Remove(ByVal obj As Akte)
        MyBase.Remove(obj)
    End Sub

    ''' <summary>
    ''' The getter casts the stored Object back to Akte, so an element of another type stored
    ''' through the inherited untyped members raises InvalidCastException here; an index below 0 or
    ''' at or above Count throws ArgumentOutOfRangeException.
    ''' </summary>
    Default Public Overloads Property Item(ByVal index As Integer) As Akte Implements _AkteCollection.Item
        Get
            Return CType(MyBase.Item(index), Akte)
        End Get
        Set(ByVal Value As Akte)
            MyBase.Item(index) = Value
        End Set
    End Property

    ''' <summary>
    ''' Declared with Shadows so the interface can bind to a member of this class; the value is
    ''' simply the inherited element count.
    ''' </summary>
    Public Shadows ReadOnly Property Count() As Integer Implements _AkteCollection.Count
        Get
            Return MyBase.Count
        End Get
    End Property

    ''' <summary>
    ''' Starts empty with ArrayList's default capacity.
    ''' </summary>
    Public Sub New()
        MyBase.New()
    End Sub
End Class

''' <summary>
''' Holds plain strings, so there is no parameterless Add: no element object needs to be created.
''' </summary>
<Serializable()> _
<System.ComponentModel.EditorBrowsable(ComponentModel.EditorBrowsableState.Advanced)> _
Public Class VornameCollection : Inherits ArrayList
    ''' <summary>
    ''' Nothing can be added as an entry; it is stored as-is and is not turned into an empty string.
    ''' </summary>
    Public Overloads Function Add(ByVal obj As String) As String
        MyBase.Add(obj)
        Return obj
    End Function

    Public Overloads Sub Insert(ByVal index As Integer, ByVal obj As String)
        MyBase.Insert(index, obj)
    End Sub

    ''' <summary>
    ''' String equality is by value, so Remove("x") drops the first entry equal to "x" even when it
    ''' is a different string instance.
    ''' </summary>
    Public Overloads Sub Remove(ByVal obj As String)
        MyBase.Remove(obj)
    End Sub

    ''' <summary>
    ''' CType of a stored Nothing yields Nothing, so null entries come back as Nothing rather than
    ''' as an empty string.
    ''' </summary>
    Default Public Overloads Property Item(ByVal index As Integer) As String
        Get
            Return CType(MyBase.Item(index), String)
        End Get
        Set(ByVal Value As String)
            MyBase.Item(index) = Value
        End Set
    End Property

    Public Sub New()
        MyBase.New()
    End Sub
End Class


''' <summary>
''' Same typed-list pattern for Eintragungstext elements, but with no COM interface, so only .NET
''' code uses these overloads.
''' </summary>
<Serializable()> _
<System.ComponentModel.EditorBrowsable(ComponentModel.EditorBrowsableState.Advanced)> _
Public Class EintragungstextCollection : Inherits ArrayList

    Public Overloads Function Add(ByVal obj As Eintragungstext) As Eintragungstext
        MyBase.Add(obj)
        Return obj
    End Function

    ''' <summary>
    ''' The new default element ends up at index Count - 1; for example, it lands at 2 when two
    ''' elements were already present.
    ''' </summary>
    Public Overloads Function Add() As Eintragungstext
        Return Add(New Eintragungstext())
    End Function

    Public Overloads Sub Insert(ByVal index As Integer, ByVal obj As Eintragungstext)
        MyBase.Insert(index, obj)
    End Sub

    ''' <summary>
    ''' Reference-type elements are matched through Equals; when no element matches, the call does
    ''' nothing.
    ''' </summary>
    Public Overloads Sub Remove(ByVal obj As Eintragungstext)
        MyBase.Remove(obj)
    End Sub

    ''' <summary>
    ''' The setter replaces the slot in place without shifting other elements, and writing at index
    ''' Count throws instead of appending.
    ''' </summary>
    Default Public Overloads Property Item(ByVal index As Integer) As Eintragungstext
        Get
            Return CType(MyBase.Item(index), Eintragungstext)
        End Get
        Set(ByVal Value As Eintragungstext)
            MyBase.Item(index) = Value
        End Set
    End Property

    Public Sub New()
        MyBase.New()
    End Sub
End Class

''' <summary>
''' Typed list of Teledaten without a COM interface; every member delegates directly to ArrayList.
''' </summary>
<Serializable()> _
<System.ComponentModel.EditorBrowsable(ComponentModel.EditorBrowsableState.Advanced)> _
Public Class TeledatenCollection : Inherits ArrayList

    ''' <summary>
    ''' Returning the argument allows a pattern such as Dim t = list.Add(New Teledaten()) followed
    ''' by setting t's members.
    ''' </summary>
    Public Overloads Function Add(ByVal obj As Teledaten) As Teledaten
        MyBase.Add(obj)
        Return obj
    End Function

    Public Overloads Function Add() As Teledaten
        Return Add(New Teledaten())
    End Function

    ''' <summary>
    ''' Inserting at 0 shifts every existing element up by one index.
    ''' </summary>
    Public Overloads Sub Insert(ByVal index As Integer, ByVal obj As Teledaten)
        MyBase.Insert(index, obj)
    End Sub

    Public Overloads Sub Remove(ByVal obj As Teledaten)
        MyBase.Remove(obj)
    End Sub

    ''' <summary>
    ''' Reading an index that holds Nothing returns Nothing, because the cast does not fail on a
    ''' null entry.
    ''' </summary>
    Default Public Overloads Property Item(ByVal index As Integer) As Teledaten
        Get
            Return CType(MyBase.Item(index), Teledaten)
        End Get
        Set(ByVal Value As Teledaten)
            MyBase.Item(index) = Value
        End Set
    End Property

    Public Sub New()
        MyBase.New()
    End Sub
End Class

''' <summary>
''' COM-visible list: its Guid and ProgId identify it to COM clients, which reach only the Add, Item
''' and Count members bound to _Fachdaten_RegisterCollection.
''' </summary>
<Serializable()> _
<System.Runtime.InteropServices.Guid("FE88B284-D0BA-42ca-8351-F5AB1B11F22F"), System.Runtime.InteropServices.ClassInterface(System.Runtime.InteropServices.ClassInterfaceType.None), System.Runtime.InteropServices.ProgId("SELVOLIO.NET.WIN.EHR.Fachdaten_RegisterCollection"), System.ComponentModel.EditorBrowsable(ComponentModel.EditorBrowsableState.Advanced)> _
Public Class Fachdaten_RegisterCollection : Inherits ArrayList : Implements _Fachdaten_RegisterCollection

    Public Overloads Function Add(ByVal obj As Fachdaten_Register) As Fachdaten_Register
        MyBase.Add(obj)
        Return obj
    End Function

    ''' <summary>
    ''' The COM path for adding: a new default Fachdaten_Register is appended and returned for the
    ''' caller to populate.
    ''' </summary>
    Public Overloads Function Add() As Fachdaten_Register Implements _Fachdaten_RegisterCollection.Add
        Return Add(New Fachdaten_Register())
    End Function

    Public Overloads Sub Insert(ByVal index As Integer, ByVal obj As Fachdaten_Register)
        MyBase.Insert(index, obj)
    End Sub

    Public Overloads Sub Remove(ByVal obj As Fachdaten_Register)
        MyBase.Remove(obj)
    End Sub

    ''' <summary>
    ''' Bound to the interface Item, so COM clients read and replace entries by zero-based index,
    ''' under the same range rules as ArrayList.
    ''' </summary>
    Default Public Overloads Property Item(ByVal index As Integer) As Fachdaten_Register Implements _Fachdaten_RegisterCollection.Item
        Get
            Return CType(MyBase.Item(index), Fachdaten_Register)
        End Get
        Set(ByVal Value As Fachdaten_Register)
            MyBase.Item(index) = Value
        End Set
    End Property

    ''' <summary>
    ''' Shadows the inherited Count only so that the COM interface has a member of this class to map
    ''' to; the value does not differ.
    ''' </summary>
    Public Shadows ReadOnly Property Count() As Integer Implements _Fachdaten_RegisterCollection.Count
        Get
            Return MyBase.Count
        End Get
    End Property

    Public Sub New()
        MyBase.New()
    End Sub
End Class

''' <summary>
''' Typed list of Anordnungsinhalt elements, available to .NET callers only.
''' </summary>
<Serializable()> _
<System.ComponentModel.EditorBrowsable(ComponentModel.EditorBrowsableState.Advanced)> _
Public Class AnordnungsinhaltCollection : Inherits ArrayList

    Public Overloads Function Add(ByVal obj As Anordnungsinhalt) As Anordnungsinhalt
        MyBase.Add(obj)
        Return obj
    End Function

    ''' <summary>
    ''' Each call appends a separate new instance, so calling it twice yields two independent
    ''' default elements.
    ''' </summary>
    Public Overloads Function Add() As Anordnungsinhalt
        Return Add(New Anordnungsinhalt())
    End Function

    Public Overloads Sub Insert(ByVal index As Integer, ByVal obj As Anordnungsinhalt)
        MyBase.Insert(index, obj)
    End Sub

    Public Overloads Sub Remove(ByVal obj As Anordnungsinhalt)
        MyBase.Remove(obj)
    End Sub

    ''' <summary>
    ''' Casting on read keeps callers free of their own CType, but it depends on the list holding
    ''' only Anordnungsinhalt or Nothing.
    ''' </summary>
    Default Public Overloads Property Item(ByVal index As Integer) As Anordnungsinhalt
        Get
            Return CType(MyBase.Item(index), Anordnungsinhalt)
        End Get
        Set(ByVal Value As Anordnungsinhalt)
            MyBase.Item(index) = Value
        End Set
    End Property

    Public Sub New()
        MyBase.New()
    End Sub
End Class

''' <summary>
''' String list with the same shape as VornameCollection; entries keep insertion order, and
''' duplicates are allowed.
''' </summary>
<Serializable()> _
<System.ComponentModel.EditorBrowsable(ComponentModel.EditorBrowsableState.Advanced)> _
Public Class SpracheCollection : Inherits ArrayList

    ''' <summary>
    ''' The same string may be added more than once; Remove later drops only its first occurrence.
    ''' </summary>
    Public Overloads Function Add(ByVal obj As String) As String
        MyBase.Add(obj)
        Return obj
    End Function

    Public Overloads Sub Insert(ByVal index As Integer, ByVal obj As String)
        MyBase.Insert(index, obj)
    End Sub

    Public Overloads Sub Remove(ByVal obj As String)
        MyBase.Remove(obj)
    End Sub

    ''' <summary>
    ''' Setting an index replaces the string at that position; an empty string and Nothing are both
    ''' stored as given.
    ''' </summary>
    Default Public Overloads Property Item(ByVal index As Integer) As String
        Get
            Return CType(MyBase.Item(index), String)
        End Get
        Set(ByVal Value As String)
            MyBase.Item(index) = Value
        End Set
    End Property

    Public Sub New()
        MyBase.New()
    End Sub
End Class

''' <summary>
''' COM-visible typed list; ClassInterfaceType.None means COM sees only the _RolleCollection
''' members.
''' </summary>
<Serializable()> _
<System.Runtime.InteropServices.Guid("C4CA2543-C22E-4005-9D21-BB360F1D9034"), System.Runtime.InteropServices.ClassInterface(System.Runtime.InteropServices.ClassInterfaceType.None), System.Runtime.InteropServices.ProgId("SELVOLIO.NET.WIN.EHR.RolleCollection"), System.ComponentModel.EditorBrowsable(ComponentModel.EditorBrowsableState.Advanced)> _
Public Class RolleCollection : Inherits ArrayList : Implements _RolleCollection

    Public Overloads Function Add(ByVal obj As Rolle) As Rolle
        MyBase.Add(obj)
        Return obj
    End Function

    ''' <summary>
    ''' Appends a fresh Rolle and returns it, so a COM client can add and then fill the element
    ''' without constructing it on its own side.
    ''' </summary>
    Public Overloads Function Add() As Rolle Implements _RolleCollection.Add
        Return Add(New Rolle())
    End Function

    Public Overloads Sub Insert(ByVal index As Integer, ByVal obj As Rolle)
        MyBase.Insert(index, obj)
    End Sub

    Public Overloads Sub Remove(ByVal obj As Rolle)
        MyBase.Remove(obj)
    End Sub

    Default Public Overloads Property Item(ByVal index As Integer) As Rolle Implements _RolleCollection.Item
        Get
            Return CType(MyBase.Item(index), Rolle)
        End Get
        Set(ByVal Value As Rolle)
            MyBase.Item(index) = Value
        End Set
    End Property

    ''' <summary>
    ''' Mirrors the inherited element count for the COM interface.
    ''' </summary>
    Public Shadows ReadOnly Property Count() As Integer Implements _RolleCollection.Count
        Get
            Return MyBase.Count
        End Get
    End Property

    Public Sub New()
        MyBase.New()
    End Sub
End Class

''' <summary>
''' COM-visible typed list of T_Bankverbindung elements, identified by its own Guid and ProgId.
''' </summary>
<Serializable()> _
<System.Runtime.InteropServices.Guid("0072FA8E-C4FF-40f6-B1EE-383C4364FD52"), System.Runtime.InteropServices.ClassInterface(System.Runtime.InteropServices.ClassInterfaceType.None), System.Runtime.InteropServices.ProgId("SELVOLIO.NET.WIN.EHR.T_BankverbindungCollection"), System.ComponentModel.EditorBrowsable(ComponentModel.EditorBrowsableState.Advanced)> _
Public Class T_BankverbindungCollection : Inherits ArrayList : Implements _T_BankverbindungCollection

    Public Overloads Function Add(ByVal obj As T_Bankverbindung) As T_Bankverbindung
        MyBase.Add(obj)
        Return obj
    End Function

    ''' <summary>
    ''' Creating the element here means a COM caller never needs to instantiate T_Bankverbindung
    ''' directly.
    ''' </summary>
    Public Overloads Function Add() As T_Bankverbindung Implements _T_BankverbindungCollection.Add
        Return Add(New T_Bankverbindung())
    End Function

    Public Overloads Sub Insert(ByVal index As Integer, ByVal obj As T_Bankverbindung)
        MyBase.Insert(index, obj)
    End Sub

    Public Overloads Sub Remove(ByVal obj As T_Bankverbindung)
        MyBase.Remove(obj)
    End Sub

    ''' <summary>
    ''' Index access for COM and .NET callers alike; an out-of-range index raises
    ''' ArgumentOutOfRangeException.
    ''' </summary>
    Default Public Overloads Property Item(ByVal index As Integer) As T_Bankverbindung Implements _T_BankverbindungCollection.Item
        Get
            Return CType(MyBase.Item(index), T_Bankverbindung)
        End Get
        Set(ByVal Value As T_Bankverbindung)
            MyBase.Item(index) = Value
        End Set
    End Property

    Public Shadows ReadOnly Property Count() As Integer Implements _T_BankverbindungCollection.Count
        Get
            Return MyBase.Count
        End Get
    End Property

    Public Sub New()
        MyBase.New()
    End Sub
End Class

''' <summary>
''' Typed list of Absender elements with no COM interface.
''' </summary>
<Serializable()> _
<System.ComponentModel.EditorBrowsable(ComponentModel.EditorBrowsableState.Advanced)> _
Public Class AbsenderCollection : Inherits ArrayList

    Public Overloads Function Add(ByVal obj As Absender) As Absender
        MyBase.Add(obj)
        Return obj
    End Function

    ''' <summary>
    ''' Returns the appended default Absender so the caller can set its members right away.
    ''' </summary>
    Public Overloads Function Add() As Absender
        Return Add(New Absender())
    End Function

    Public Overloads Sub Insert(ByVal index As Integer, ByVal obj As Absender)
        MyBase.Insert(index, obj)
    End Sub

    Public Overloads Sub Remove(ByVal obj As Absender)
        MyBase.Remove(obj)
    End Sub

    ''' <summary>
    ''' The getter throws InvalidCastException if a non-Absender object was placed through the
    ''' untyped base members.
    ''' </summary>
    Default Public Overloads Property Item(ByVal index As Integer) As Absender
        Get
            Return CType(MyBase.Item(index), Absender)
        End Get
        Set(ByVal Value As Absender)
            MyBase.Item(index) = Value
        End Set
    End Property

    Public Sub New()
        MyBase.New()
    End Sub
End Class

''' <summary>
''' A string list whose Add alone is bound to _BerufCollection; Insert, Remove and the indexer are
''' reachable only from .NET code.
''' </summary>
<Serializable()> _
<System.Runtime.InteropServices.Guid("A3C7B97D-9286-4559-860F-D07CC67CD644"), System.Runtime.InteropServices.ClassInterface(System.Runtime.InteropServices.ClassInterfaceType.None), System.Runtime.InteropServices.ProgId("SELVOLIO.NET.WIN.EHR.BerufCollection"), System.ComponentModel.EditorBrowsable(ComponentModel.EditorBrowsableState.Advanced)> _
Public Class BerufCollection : Inherits ArrayList : Implements _BerufCollection

    ''' <summary>
    ''' The one COM-exposed member: COM clients can only append strings, and they get the same
    ''' string back.
    ''' </summary>
    Public Overloads Function Add(ByVal obj As String) As String Implements _BerufCollection.Add
        MyBase.Add(obj)
        Return obj
    End Function

    Public Overloads Sub Insert(ByVal index As Integer, ByVal obj As String)
        MyBase.Insert(index, obj)
    End Sub

    Public Overloads Sub Remove(ByVal obj As String)
        MyBase.Remove(obj)
    End Sub

    ''' <summary>
    ''' Zero-based read and replace for .NET callers only, since this member is not bound to the
    ''' interface.
    ''' </summary>
    Default Public Overloads Property Item(ByVal index As Integer) As String
        Get
            Return CType(MyBase.Item(index), String)
        End Get
        Set(ByVal Value As String)
            MyBase.Item(index) = Value
        End Set
    End Property

    Public Sub New()
        MyBase.New()
    End Sub
End Class

''' <summary>
''' Plain string list without a COM interface, built like VornameCollection and SpracheCollection.
''' </summary>
<Serializable()> _
<System.ComponentModel.EditorBrowsable(ComponentModel.EditorBrowsableState.Advanced)> _
Public Class GegenstandCollection : Inherits ArrayList
    ''' <summary>
    ''' Appends at the end and returns the argument unchanged.
    ''' </summary>
    Public Overloads Function Add(ByVal obj As String) As String
        MyBase.Add(obj)
        Return obj
    End Function

    Public Overloads Sub Insert(ByVal index As Integer, ByVal obj As String)
        MyBase.Insert(index, obj)
    End Sub

    Public Overloads Sub Remove(ByVal obj As String)
        MyBase.Remove(obj)
    End Sub

    ''' <summary>
    ''' Reads cast each stored Object back to String; a null entry is returned as Nothing.
    ''' </summary>
    Default Public Overloads Property Item(ByVal index As Integer) As String
        Get
            Return CType(MyBase.Item(index), String)
        End Get
        Set(ByVal Value As String)
            MyBase.Item(index) = Value
        End Set
    End Property

    Public Sub New()
        MyBase.New()
    End Sub
End Class

''' <summary>
''' COM-visible typed list of Vertretungsberechtigte elements.
''' </summary>
<Serializable()> _
<System.Runtime.InteropServices.Guid("1F2B40BD-A18B-4220-A48D-0702AB94805F"), System.Runtime.InteropServices.ClassInterface(System.Runtime.InteropServices.ClassInterfaceType.None), System.Runtime.InteropServices.ProgId("SELVOLIO.NET.WIN.EHR.VertretungsberechtigteCollection"), System.ComponentModel.EditorBrowsable(ComponentModel.EditorBrowsableState.Advanced)> _
Public Class VertretungsberechtigteCollection : Inherits ArrayList : Implements _VertretungsberechtigteCollection

    Public Overloads Function Add(ByVal obj As Vertretungsberechtigte) As Vertretungsberechtigte
        MyBase.Add(obj)
        Return obj
    End Function

    ''' <summary>
    ''' The COM-facing Add: it builds a default element, appends it at the end and returns it.
    ''' </summary>
    Public Overloads Function Add() As Vertretungsberechtigte Implements _VertretungsberechtigteCollection.Add
        Return Add(New Vertretungsberechtigte())
    End Function

    Public Overloads Sub Insert(ByVal index As Integer, ByVal obj As Vertretungsberechtigte)
        MyBase.Insert(index, obj)
    End Sub

    Public Overloads Sub Remove(ByVal obj As Vertretungsberechtigte)
        MyBase.Remove(obj)
    End Sub

    ''' <summary>
    ''' Bound to the interface Item, so the range rules of ArrayList apply equally to COM callers.
    ''' </summary>
    Default Public Overloads Property Item(ByVal index As Integer) As Vertretungsberechtigte Implements _VertretungsberechtigteCollection.Item
        Get
            Return CType(MyBase.Item(index), Vertretungsberechtigte)
        End Get
        Set(ByVal Value As Vertretungsberechtigte)
            MyBase.Item(index) = Value
        End Set
    End Property

    ''' <summary>
    ''' Reports MyBase.Count through a member of this class so the interface can expose it.
    ''' </summary>
    Public Shadows ReadOnly Property Count() As Integer Implements _VertretungsberechtigteCollection.Count
        Get
            Return MyBase.Count
        End Get
    End Property

    Public Sub New()
        MyBase.New()
    End Sub
End Class
