' Strongly typed list wrappers over System.Collections.ArrayList, one class per element type, each
' adding typed Add, Insert, Remove and Item members on top of the untyped storage it inherits. A
' caller grows a tree of objects by calling the parameterless Add on a collection, which
' constructs an empty element, appends it and hands it back to be filled in place. Classes
' carrying a ProgId, a Guid and an implemented interface expose only that interface to COM. The
' others have none of these and make Item their Default property. Option Strict Off permits late
' binding and implicit narrowing conversions anywhere in the file.
Option Strict Off
Option Explicit On

''' <summary>
''' Serializable lets the binary formatter write the list together with its elements, and every
''' stored element must itself be serializable or serialization fails. The ProgId and Guid give COM
''' clients a fixed name and class identifier, so changing either breaks clients already bound to
''' them. ClassInterfaceType.None suppresses the automatic class interface, leaving
''' _VerfahrensgegenstandCollection as the whole COM surface: Add(), Item and Count, but not Insert,
''' Remove or the typed Add. EditorBrowsable Advanced hides the type from IntelliSense unless
''' advanced members are shown.
''' </summary>
<System.Serializable(),  _
 System.Runtime.InteropServices.ProgId("SELVOLIO.NET.WIN.EHR.VerfahrensgegenstandCollection"),  _
 System.Runtime.InteropServices.ClassInterface(System.Runtime.InteropServices.ClassInterfaceType.None),  _
 System.ComponentModel.EditorBrowsable(System.ComponentModel.EditorBrowsableState.Advanced),  _
 System.Runtime.InteropServices.Guid("E9CD661C-27C6-466f-925D-0B49E7CD7B87")>  _
Public Class VerfahrensgegenstandCollection
	Inherits System.Collections.ArrayList
	Implements _VerfahrensgegenstandCollection
	
	''' <summary>
	''' Appends at the end and returns the same argument instead of the index that ArrayList.Add
	''' yields, so a call can be chained onto the added element. Nothing is accepted and stored as a
	''' null entry. These typed overloads sit beside the inherited ArrayList members rather than
	''' replacing them, so a value of another type can still enter through the base Add(Object), and
	''' reading it back through Item then fails its cast.
	''' </summary>
	Public Overloads Function Add(ByVal obj As Verfahrensgegenstand) As Verfahrensgegenstand
		MyBase.Add(obj)
		Add = obj
	End Function
	
	''' <summary>
	''' Builds a default Verfahrensgegenstand and passes it through the typed Add above, so the
	''' element is already in the list when the caller starts filling its fields. Because this
	''' parameterless overload is the one that implements the interface member, COM callers can only
	''' append empty elements and then fill them.
	''' </summary>
	Public Overloads Function Add() As Verfahrensgegenstand Implements _VerfahrensgegenstandCollection.Add
		Add = Me.Add(New Verfahrensgegenstand())
	End Function
	
	''' <summary>
	''' Valid indexes run from 0 to Count. With three items, index 1 moves the old items at 1 and 2
	''' to 2 and 3 and raises Count to 4. Index 3 appends, and index 4 raises
	''' ArgumentOutOfRangeException.
	''' </summary>
	Public Overloads Sub Insert(ByVal index As Integer, ByVal obj As Verfahrensgegenstand)
		MyBase.Insert(index, obj)
	End Sub
	
	''' <summary>
	''' Removes only the first element for which Equals holds and shifts later ones down, so with
	''' [a, b, a], Remove(a) leaves [b, a]. An element that is not present is not an error and
	''' changes nothing. Unless the element type overrides Equals, matching is by reference, so an
	''' equal-looking separate instance is not found.
	''' </summary>
	Public Overloads Sub Remove(ByVal obj As Verfahrensgegenstand)
		MyBase.Remove(obj)
	End Sub
	
	''' <summary>
	''' Not marked Default, unlike Item in the collections without a COM interface; here it serves
	''' as the implementation of the interface member. The getter casts the stored Object back, so a
	''' null slot returns Nothing and an element of another type raises InvalidCastException.
	''' Indexes run from 0 to Count - 1.
	''' </summary>
	Public Shadows Property Item(ByVal index As Integer) As Verfahrensgegenstand Implements _VerfahrensgegenstandCollection.Item
		Get
			Item = CType(MyBase.Item(index), Verfahrensgegenstand)
		End Get
		
		Set(ByVal Value As Verfahrensgegenstand)
			' Overwrites an existing slot without changing Count. The index must already exist, so
			' this cannot be used to append.
			MyBase.Item(index) = Value
		End Set
	End Property
	
	''' <summary>
	''' Returns exactly the inherited count. The class declares the member itself because an
	''' Implements clause can only sit on a member of the implementing class, and Shadows hides the
	''' ArrayList Count of the same name.
	''' </summary>
	Public Shadows ReadOnly Property Count() As Integer Implements _VerfahrensgegenstandCollection.Count
		Get
			Count = MyBase.Count
		End Get
	End Property
End Class

''' <summary>
''' Has the same COM-exposed shape as the collection above, with its own ProgId, Guid and interface.
''' Putting the attributes on one physical line has no effect on how they apply.
''' </summary>
<System.Serializable(), System.Runtime.InteropServices.ProgId("SELVOLIO.NET.WIN.EHR.DokumentCollection"), System.Runtime.InteropServices.ClassInterface(System.Runtime.InteropServices.ClassInterfaceType.None), System.ComponentModel.EditorBrowsable(System.ComponentModel.EditorBrowsableState.Advanced), System.Runtime.InteropServices.Guid("DD31F1DD-D759-4f9d-8635-FF8969D580FE")> Public Class DokumentCollection
    Inherits System.Collections.ArrayList
    Implements _DokumentCollection

    ''' <summary>
    ''' Returning the argument lets one expression both append and keep a handle, as in d =
    ''' list.Add(New Dokument()).
    ''' </summary>
    Public Overloads Function Add(ByVal obj As Dokument) As Dokument
        MyBase.Add(obj)
        Add = obj
    End Function

    ''' <summary>
    ''' Each call appends a separately constructed element, so two calls on an empty list leave
    ''' Count at 2 with defaults at indexes 0 and 1.
    ''' </summary>
    Public Overloads Function Add() As Dokument Implements _DokumentCollection.Add
        Add = Me.Add(New Dokument())
    End Function

    ''' <summary>
    ''' Inserting at 0 puts the Dokument at the front and moves every existing entry one index
    ''' higher.
    ''' </summary>
    Public Overloads Sub Insert(ByVal index As Integer, ByVal obj As Dokument)
        MyBase.Insert(index, obj)
    End Sub

    Public Overloads Sub Remove(ByVal obj As Dokument)
        MyBase.Remove(obj)
    End Sub

    ''' <summary>
    ''' A negative index, or one equal to Count, raises ArgumentOutOfRangeException from the base
    ''' indexer before any cast happens.
    ''' </summary>
    Public Shadows Property Item(ByVal index As Integer) As Dokument Implements _DokumentCollection.Item
        Get
            Item = CType(MyBase.Item(index), Dokument)
        End Get

        Set(ByVal Value As Dokument)
            MyBase.Item(index) = Value
        End Set
    End Property

    ''' <summary>
    ''' Satisfies _DokumentCollection.Count and passes the ArrayList count through unchanged.
    ''' </summary>
    Public Shadows ReadOnly Property Count() As Integer Implements _DokumentCollection.Count
        Get
            Count = MyBase.Count
        End Get
    End Property
End Class

''' <summary>
''' Declares no ProgId, Guid or implemented interface, unlike the COM-exposed collections, and makes
''' Item its Default property instead.
''' </summary>
<System.Serializable(),  _
 System.ComponentModel.EditorBrowsable(System.ComponentModel.EditorBrowsableState.Advanced)>  _
Public Class T_VerweisCollection
	Inherits System.Collections.ArrayList
	
	Public Overloads Function Add(ByVal obj As T_Verweis) As T_Verweis
		MyBase.Add(obj)
		Add = obj
	End Function
	
	''' <summary>
	''' This parameterless Add implements nothing, so it is simply the .NET-side shortcut for
	''' appending an empty T_Verweis.
	''' </summary>
	Public Overloads Function Add() As T_Verweis
		Add = Me.Add(New T_Verweis())
	End Function
	
	Public Overloads Sub Insert(ByVal index As Integer, ByVal obj As T_Verweis)
		MyBase.Insert(index, obj)
	End Sub
	
	Public Overloads Sub Remove(ByVal obj As T_Verweis)
		MyBase.Remove(obj)
	End Sub
	
	''' <summary>
	''' Default lets callers write list(i) and get a T_Verweis without casting. Shadows hides the
	''' untyped ArrayList indexer only for code that holds this type; code holding an ArrayList
	''' reference still reads and writes Object.
	''' </summary>
	Public Default Shadows Property Item(ByVal index As Integer) As T_Verweis
		Get
			Item = CType(MyBase.Item(index), T_Verweis)
		End Get
		
		Set(ByVal Value As T_Verweis)
			MyBase.Item(index) = Value
		End Set
	End Property
End Class

''' <summary>
''' Holds plain strings, so there is no parameterless Add; the caller supplies every entry.
''' </summary>
<System.Serializable(),  _
 System.ComponentModel.EditorBrowsable(System.ComponentModel.EditorBrowsableState.Advanced)>  _
Public Class Sonstiger_EntscheidungsinhaltCollection
	Inherits System.Collections.ArrayList
	
	''' <summary>
	''' Nothing is stored as a null entry, distinct from an empty string, and both count toward
	''' Count.
	''' </summary>
	Public Overloads Function Add(ByVal obj As String) As String
		MyBase.Add(obj)
		Add = obj
	End Function
	
	
	Public Overloads Sub Insert(ByVal index As Integer, ByVal obj As String)
		MyBase.Insert(index, obj)
	End Sub
	
	''' <summary>
	''' ArrayList.Remove compares strings with String.Equals, so any string with the same characters
	''' removes the first match. The comparison is case-sensitive: "X" does not remove "x".
	''' </summary>
	Public Overloads Sub Remove(ByVal obj As String)
		MyBase.Remove(obj)
	End Sub
	
	Public Default Shadows Property Item(ByVal index As Integer) As String
		Get
			' Casting a stored String is a plain reference conversion, and a null slot yields
			' Nothing rather than an empty string.
			Item = CType(MyBase.Item(index), String)
		End Get
		
		Set(ByVal Value As String)
			MyBase.Item(index) = Value
		End Set
	End Property
End Class

''' <summary>
''' A .NET-only list of Teilnehmer with a Default typed indexer and no COM interface.
''' </summary>
<System.Serializable(),  _
 System.ComponentModel.EditorBrowsable(System.ComponentModel.EditorBrowsableState.Advanced)>  _
Public Class TeilnehmerCollection
	Inherits System.Collections.ArrayList
	
	Public Overloads Function Add(ByVal obj As Teilnehmer) As Teilnehmer
		MyBase.Add(obj)
		Add = obj
	End Function
	
	''' <summary>
	''' Returns the newly appended Teilnehmer, which now sits at index Count - 1.
	''' </summary>
	Public Overloads Function Add() As Teilnehmer
		Add = Me.Add(New Teilnehmer())
	End Function
	
	''' <summary>
	''' Inserting at Count is equivalent to the typed Add, except that Insert returns nothing.
	''' </summary>
	Public Overloads Sub Insert(ByVal index As Integer, ByVal obj As Teilnehmer)
		MyBase.Insert(index, obj)
	End Sub
	
	Public Overloads Sub Remove(ByVal obj As Teilnehmer)
		MyBase.Remove(obj)
	End Sub
	
	Public Default Shadows Property Item(ByVal index As Integer) As Teilnehmer
		Get
			Item = CType(MyBase.Item(index), Teilnehmer)
		End Get
		
		Set(ByVal Value As Teilnehmer)
			MyBase.Item(index) = Value
		End Set
	End Property
End Class

''' <summary>
''' COM-exposed through _DokumentangabenCollection only. Element order is the order of Add and
''' Insert calls, because nothing sorts the list.
''' </summary>
<System.Serializable(),  _
 System.Runtime.InteropServices.ProgId("SELVOLIO.NET.WIN.EHR.DokumentangabenCollection"),  _
 System.Runtime.InteropServices.ClassInterface(System.Runtime.InteropServices.ClassInterfaceType.None),  _
 System.ComponentModel.EditorBrowsable(System.ComponentModel.EditorBrowsableState.Advanced),  _
 System.Runtime.InteropServices.Guid("407B2956-27AA-4627-A612-45193608479C")>  _
Public Class DokumentangabenCollection
	Inherits System.Collections.ArrayList
	Implements _DokumentangabenCollection
	
	Public Overloads Function Add(ByVal obj As Dokumentangaben) As Dokumentangaben
		MyBase.Add(obj)
		Add = obj
	End Function
	
	''' <summary>
	''' A COM client obtains each new Dokumentangaben from this call and fills it afterwards; there
	''' is no COM path for passing in an existing element.
	''' </summary>
	Public Overloads Function Add() As Dokumentangaben Implements _DokumentangabenCollection.Add
		Add = Me.Add(New Dokumentangaben())
	End Function
	
	Public Overloads Sub Insert(ByVal index As Integer, ByVal obj As Dokumentangaben)
		MyBase.Insert(index, obj)
	End Sub
	
	''' <summary>
	''' Removes by Equals on Dokumentangaben. A Nothing argument removes the first null entry, if
	''' there is one.
	''' </summary>
	Public Overloads Sub Remove(ByVal obj As Dokumentangaben)
		MyBase.Remove(obj)
	End Sub
	
	Public Shadows Property Item(ByVal index As Integer) As Dokumentangaben Implements _DokumentangabenCollection.Item
		Get
			Item = CType(MyBase.Item(index), Dokumentangaben)
		End Get
		
		Set(ByVal Value As Dokumentangaben)
			MyBase.Item(index) = Value
		End Set
	End Property
	
	Public Shadows ReadOnly Property Count() As Integer Implements _DokumentangabenCollection.Count
		Get
			Count = MyBase.Count
		End Get
	End Property
End Class

''' <summary>
''' String list with a Default indexer, so names[0] returns a String directly.
''' </summary>
<System.Serializable(),  _
 System.ComponentModel.EditorBrowsable(System.ComponentModel.EditorBrowsableState.Advanced)>  _
Public Class NachnameCollection
	Inherits System.Collections.ArrayList
	
	Public Overloads Function Add(ByVal obj As String) As String
		MyBase.Add(obj)
		Add = obj
	End Function
	
	
	Public Overloads Sub Insert(ByVal index As Integer, ByVal obj As String)
		MyBase.Insert(index, obj)
	End Sub
	
	''' <summary>
	''' When the same string was added twice, one call removes only the earlier copy and leaves
	''' Count one lower.
	''' </summary>
	Public Overloads Sub Remove(ByVal obj As String)
		MyBase.Remove(obj)
	End Sub
	
	Public Default Shadows Property Item(ByVal index As Integer) As String
		Get
			Item = CType(MyBase.Item(index), String)
		End Get
		
		Set(ByVal Value As String)
			MyBase.Item(index) = Value
		End Set
	End Property
End Class

''' <summary>
''' COM-exposed list of T_Ref_Rolle. Its ProgId and Guid must stay unique among the classes
''' registered from this assembly.
''' </summary>
<System.Serializable(),  _
 System.Runtime.InteropServices.ProgId("SELVOLIO.NET.WIN.EHR.T_Ref_RolleCollection"),  _
 System.Runtime.InteropServices.ClassInterface(System.Runtime.InteropServices.ClassInterfaceType.None),  _
 System.ComponentModel.EditorBrowsable(System.ComponentModel.EditorBrowsableState.Advanced),  _
 System.Runtime.InteropServices.Guid("DAC32F55-F0C5-424e-B6D1-40FBDA0D96FC")>  _
Public Class T_Ref_RolleCollection
	Inherits System.Collections.ArrayList
	Implements _T_Ref_RolleCollection
	
	Public Overloads Function Add(ByVal obj As T_Ref_Rolle) As T_Ref_Rolle
		MyBase.Add(obj)
		Add = obj
	End Function
	
	''' <summary>
	''' Appends a default T_Ref_Rolle and returns it to the COM or .NET caller.
	''' </summary>
	Public Overloads Function Add() As T_Ref_Rolle Implements _T_Ref_RolleCollection.Add
		Add = Me.Add(New T_Ref_Rolle())
	End Function
	
	Public Overloads Sub Insert(ByVal index As Integer, ByVal obj As T_Ref_Rolle)
		MyBase.Insert(index, obj)
	End Sub
	
	Public Overloads Sub Remove(ByVal obj As T_Ref_Rolle)
		MyBase.Remove(obj)
	End Sub
	
	Public Shadows Property Item(ByVal index As Integer) As T_Ref_Rolle Implements _T_Ref_RolleCollection.Item
		Get
			Item = CType(MyBase.Item(index), T_Ref_Rolle)
		End Get
		
		Set(ByVal Value As T_Ref_Rolle)
			MyBase.Item(index) = Value
		End Set
	End Property
	
	''' <summary>
	''' A COM client reads this to bound a loop over Item from 0 to Count - 1.
	''' </summary>
	Public Shadows ReadOnly Property Count() As Integer Implements _T_Ref_RolleCollection.Count
		Get
			Count = MyBase.Count
		End Get
	End Property
End Class

''' <summary>
''' A .NET-only list of Empfaenger, reached through its Default typed indexer.
''' </summary>
<System.Serializable(),  _
 System.ComponentModel.EditorBrowsable(System.ComponentModel.EditorBrowsableState.Advanced)>  _
Public Class EmpfaengerCollection
	Inherits System.Collections.ArrayList
	
	Public Overloads Function Add(ByVal obj As Empfaenger) As Empfaenger
		MyBase.Add(obj)
		Add = obj
	End Function
	
	Public Overloads Function Add() As Empfaenger
		Add = Me.Add(New Empfaenger())
	End Function
	
	Public Overloads Sub Insert(ByVal index As Integer, ByVal obj As Empfaenger)
		MyBase.Insert(index, obj)
	End Sub
	
	''' <summary>
	''' Has no effect on an empty list or when the Empfaenger is absent.
	''' </summary>
	Public Overloads Sub Remove(ByVal obj As Empfaenger)
		MyBase.Remove(obj)
	End Sub
	
	Public Default Shadows Property Item(ByVal index As Integer) As Empfaenger
		Get
			Item = CType(MyBase.Item(index), Empfaenger)
		End Get
		
		Set(ByVal Value As Empfaenger)
			MyBase.Item(index) = Value
		End Set
	End Property
End Class

''' <summary>
''' A .NET-only list of T_Adresse, following the same typed-wrapper pattern as the other non-COM
''' collections.
''' </summary>
<System.Serializable(),  _
 System.ComponentModel.EditorBrowsable(System.ComponentModel.EditorBrowsableState.Advanced)>  _
Public Class T_AdresseCollection
	Inherits System.Collections.ArrayList
	
	Public Overloads Function Add(ByVal obj As T_Adresse) As T_Adresse
		MyBase.Add(obj)
		Add = obj
	End Function
	
	Public Overloads Function Add() As T_Adresse
		Add = Me.Add(New T_Adresse())
	End Function
	
	Public Overloads Sub Insert(ByVal index As Integer, ByVal obj As T_Adresse)
		MyBase.Insert(index, obj)
	End Sub
	
	Public Overloads Sub Remove(ByVal obj As T_Adresse)
		MyBase.Remove(obj)
	End Sub
	
	''' <summary>
	''' Reading an entry that entered through the base Add(Object) as another type raises
	''' InvalidCastException here.
	''' </summary>
	Public Default Shadows Property Item(ByVal index As Integer) As T_Adresse
		Get
			Item = CType(MyBase.Item(index), T_Adresse)
		End Get
		
		Set(ByVal Value As T_Adresse)
			MyBase.Item(index) = Value
		End Set
	End Property
End Class

''' <summary>
''' Exposes Beteiligung entries to COM through _BeteiligungCollection alone.
''' </summary>
<System.Serializable(),  _
 System.Runtime.InteropServices.ProgId("SELVOLIO.NET.WIN.EHR.BeteiligungCollection"),  _
 System.Runtime.InteropServices.ClassInterface(System.Runtime.InteropServices.ClassInterfaceType.None),  _
 System.ComponentModel.EditorBrowsable(System.ComponentModel.EditorBrowsableState.Advanced),  _
 System.Runtime.InteropServices.Guid("6500A4CC-9361-4b39-B952-E9BA01B7EC58")>  _
Public Class BeteiligungCollection
	Inherits System.Collections.ArrayList
	Implements _BeteiligungCollection
	
	Public Overloads Function Add(ByVal obj As Beteiligung) As Beteiligung
		MyBase.Add(obj)
		Add = obj
	End Function
	
	''' <summary>
	''' COM clients that need several Beteiligung entries call this once per entry, in the order
	''' they want.
	''' </summary>
	Public Overloads Function Add() As Beteiligung Implements _BeteiligungCollection.Add
		Add = Me.Add(New Beteiligung())
	End Function
	
	Public Overloads Sub Insert(ByVal index As Integer, ByVal obj As Beteiligung)
		MyBase.Insert(index, obj)
	End Sub
	
	Public Overloads Sub Remove(ByVal obj As Beteiligung)
		MyBase.Remove(obj)
	End Sub
	
	Public Shadows Property Item(ByVal index As Integer) As Beteiligung Implements _BeteiligungCollection.Item
		Get
			Item = CType(MyBase.Item(index), Beteiligung)
		End Get
		
		Set(ByVal Value As Beteiligung)
			MyBase.Item(index) = Value
		End Set
	End Property
	
	Public Shadows ReadOnly Property Count() As Integer Implements _BeteiligungCollection.Count
		Get
			Count = MyBase.Count
		End Get
	End Property
End Class

''' <summary>
''' A .NET-only list whose Item is Default and typed as Rollen_ID.
''' </summary>
<System.Serializable(),  _
 System.ComponentModel.EditorBrowsable(System.ComponentModel.EditorBrowsableState.Advanced)>  _
Public Class Rollen_IDCollection
	Inherits System.Collections.ArrayList
	
	''' <summary>
	''' Returns the same argument that was appended, so a null argument returns Nothing.
	''' </summary>
	Public Overloads Function Add(ByVal obj As Rollen_ID) As Rollen_ID
		MyBase.Add(obj)
		Add = obj
	End Function
	
	Public Overloads Function Add() As Rollen_ID
		Add = Me.Add(New Rollen_ID())
	End Function
	
	Public Overloads Sub Insert(ByVal index As Integer, ByVal obj As Rollen_ID)
		MyBase.Insert(index, obj)
	End Sub
	
	Public Overloads Sub Remove(ByVal obj As Rollen_ID)
		MyBase.Remove(obj)
	End Sub
	
	Public Default Shadows Property Item(ByVal index As Integer) As Rollen_ID
		Get
			Item = CType(MyBase.Item(index), Rollen_ID)
		End Get
		
		Set(ByVal Value As Rollen_ID)
			MyBase.Item(index) = Value
		End Set
	End Property
End Class

''' <summary>
''' A .NET-only list of Urkundsperson, with no COM identity attributes.
''' </summary>
<System.Serializable(),  _
 System.ComponentModel.EditorBrowsable(System.ComponentModel.EditorBrowsableState.Advanced)>  _
Public Class UrkundspersonCollection
	Inherits System.Collections.ArrayList
	
	Public Overloads Function Add(ByVal obj As Urkundsperson) As Urkundsperson
		MyBase.Add(obj)
		Add = obj
	End Function
	
	Public Overloads Function Add() As Urkundsperson
		Add = Me.Add(New Urkundsperson())
	End Function
	
	Public Overloads Sub Insert(ByVal index As Integer, ByVal obj As Urkundsperson)
		MyBase.Insert(index, obj)
	End Sub
	
	Public Overloads Sub Remove(ByVal obj As Urkundsperson)
		MyBase.Remove(obj)
	End Sub
	
	''' <summary>
	''' Setting an index equal to Count throws rather than appending.
	''' </summary>
	Public Default Shadows Property Item(ByVal index As Integer) As Urkundsperson
		Get
			Item = CType(MyBase.Item(index), Urkundsperson)
		End Get
		
		Set(ByVal Value As Urkundsperson)
			MyBase.Item(index) = Value
		End Set
	End Property
End Class

''' <summary>
''' String list without a parameterless Add; every entry is supplied by the caller.
''' </summary>
<System.Serializable(),  _
 System.ComponentModel.EditorBrowsable(System.ComponentModel.EditorBrowsableState.Advanced)>  _
Public Class TitelCollection
	Inherits System.Collections.ArrayList
	
	Public Overloads Function Add(ByVal obj As String) As String
		MyBase.Add(obj)
		Add = obj
	End Function
	
	
	''' <summary>
	''' Existing strings from the given index onward shift up by one.
	''' </summary>
	Public Overloads Sub Insert(ByVal index As Integer, ByVal obj As String)
		MyBase.Insert(index, obj)
	End Sub
	
	Public Overloads Sub Remove(ByVal obj As String)
		MyBase.Remove(obj)
	End Sub
	
	Public Default Shadows Property Item(ByVal index As Integer) As String
		Get
			Item = CType(MyBase.Item(index), String)
		End Get
		
		Set(ByVal Value As String)
			MyBase.Item(index) = Value
		End Set
	End Property
End Class

''' <summary>
''' A .NET-only typed list of T_Rechtskraft.
''' </summary>
<System.Serializable(),  _
 System.ComponentModel.EditorBrowsable(System.ComponentModel.EditorBrowsableState.Advanced)>  _
Public Class T_RechtskraftCollection
	Inherits System.Collections.ArrayList
	
	Public Overloads Function Add(ByVal obj As T_Rechtskraft) As T_Rechtskraft
		MyBase.Add(obj)
		Add = obj
	End Function
	
	Public Overloads Function Add() As T_Rechtskraft
		Add = Me.Add(New T_Rechtskraft())
	End Function
	
	Public Overloads Sub Insert(ByVal index As Integer, ByVal obj As T_Rechtskraft)
		MyBase.Insert(index, obj)
	End Sub
	
	Public Overloads Sub Remove(ByVal obj As T_Rechtskraft)
		MyBase.Remove(obj)
	End Sub
	
	Public Default Shadows Property Item(ByVal index As Integer) As T_Rechtskraft
		Get
			Item = CType(MyBase.Item(index), T_Rechtskraft)
		End Get
		
		Set(ByVal Value As T_Rechtskraft)
			MyBase.Item(index) = Value
		End Set
	End Property
End Class

''' <summary>
''' A .NET-only typed list of Termin.
''' </summary>
<System.Serializable(),  _
 System.ComponentModel.EditorBrowsable(System.ComponentModel.EditorBrowsableState.Advanced)>  _
Public Class TerminCollection
	Inherits System.Collections.ArrayList
	
	Public Overloads Function Add(ByVal obj As Termin) As Termin
		MyBase.Add(obj)
		Add = obj
	End Function
	
	''' <summary>
	''' A fresh Termin is appended and returned each time; the call never reuses an existing one.
	''' </summary>
	Public Overloads Function Add() As Termin
		Add = Me.Add(New Termin())
	End Function
	
	Public Overloads Sub Insert(ByVal index As Integer, ByVal obj As Termin)
		MyBase.Insert(index, obj)
	End Sub
	
	Public Overloads Sub Remove(ByVal obj As Termin)
		MyBase.Remove(obj)
	End Sub
	
	Public Default Shadows Property Item(ByVal index As Integer) As Termin
		Get
			Item = CType(MyBase.Item(index), Termin)
		End Get
		
		Set(ByVal Value As Termin)
			MyBase.Item(index) = Value
		End Set
	End Property
End Class

''' <summary>
''' COM-exposed list of Voller_Name, reached through its interface and identified by its own ProgId
''' and Guid.
''' </summary>
<System.Serializable(),  _
 System.Runtime.InteropServices.ProgId("SELVOLIO.NET.WIN.EHR.Voller_NameCollection"),  _
 System.Runtime.InteropServices.ClassInterface(System.Runtime.InteropServices.ClassInterfaceType.None),  _
 System.ComponentModel.EditorBrowsable(System.ComponentModel.EditorBrowsableState.Advanced),  _
 System.Runtime.InteropServices.Guid("6FEA6696-45EA-4df3-9A2D-D7B73CAC5B05")>  _
Public Class Voller_NameCollection
	Inherits System.Collections.ArrayList
	Implements _Voller_NameCollection
	
	Public Overloads Function Add(ByVal obj As Voller_Name) As Voller_Name
		MyBase.Add(obj)
		Add = obj
	End Function
	
	Public Overloads Function Add() As Voller_Name Implements _Voller_NameCollection.Add
		Add = Me.Add(New Voller_Name())
	End Function
	
	Public Overloads Sub Insert(ByVal index As Integer, ByVal obj As Voller_Name)
		MyBase.Insert(index, obj)
	End Sub
	
	Public Overloads Sub Remove(ByVal obj As Voller_Name)
		MyBase.Remove(obj)
	End Sub
	
	Public Shadows Property Item(ByVal index As Integer) As Voller_Name Implements _Voller_NameCollection.Item
		Get
			Item = CType(MyBase.Item(index), Voller_Name)
		End Get
		
		Set(ByVal Value As Voller_Name)
			MyBase.Item(index) = Value
		End Set
	End Property
	
	Public Shadows ReadOnly Property Count() As Integer Implements _Voller_NameCollection.Count
		Get
			Count = MyBase.Count
		End Get
	End Property
End Class

''' <summary>
''' COM-exposed list of Primaerdokument. Insert and Remove can be called only from .NET.
''' </summary>
<System.Serializable(),  _
 System.Runtime.InteropServices.ProgId("SELVOLIO.NET.WIN.EHR.PrimaerdokumentCollection"),  _
 System.Runtime.InteropServices.ClassInterface(System.Runtime.InteropServices.ClassInterfaceType.None),  _
 System.ComponentModel.EditorBrowsable(System.ComponentModel.EditorBrowsableState.Advanced),  _
 System.Runtime.InteropServices.Guid("50A4676B-63A0-4890-8D71-29E27EAC28A6")>  _
Public Class PrimaerdokumentCollection
	Inherits System.Collections.ArrayList
	Implements _PrimaerdokumentCollection
	
	Public Overloads Function Add(ByVal obj As Primaerdokument) As Primaerdokument
		MyBase.Add(obj)
		Add = obj
	End Function
	
	Public Overloads Function Add() As Primaerdokument Implements _PrimaerdokumentCollection.Add
		Add = Me.Add(New Primaerdokument())
	End Function
	
	Public Overloads Sub Insert(ByVal index As Integer, ByVal obj As Primaerdokument)
		MyBase.Insert(index, obj)
	End Sub
	
	Public Overloads Sub Remove(ByVal obj As Primaerdokument)
		MyBase.Remove(obj)
	End Sub
	
	Public Shadows Property Item(ByVal index As Integer) As Primaerdokument Implements _PrimaerdokumentCollection.Item
		Get
			Item = CType(MyBase.Item(index), Primaerdokument)
		End Get
		
		Set(ByVal Value As Primaerdokument)
			MyBase.Item(index) = Value
		End Set
	End Property
	
	Public Shadows ReadOnly Property Count() As Integer Implements _PrimaerdokumentCollection.Count
		Get
			Count = MyBase.Count
		End Get
	End Property
End Class

''' <summary>
''' COM-exposed list of T_Telekommunikation, with the same Add(), Item and Count surface as the
''' other COM collections.
''' </summary>
<System.Serializable(),  _
 System.Runtime.InteropServices.ProgId("SELVOLIO.NET.WIN.EHR.T_TelekommunikationCollection"),  _
 System.Runtime.InteropServices.ClassInterface(System.Runtime.InteropServices.ClassInterfaceType.None),  _
 System.ComponentModel.EditorBrowsable(System.ComponentModel.EditorBrowsableState.Advanced),  _
 System.Runtime.InteropServices.Guid("442F14B3-4F82-446d-891F-41AA21F6D854")>  _
Public Class T_TelekommunikationCollection
	Inherits System.Collections.ArrayList
	Implements _T_TelekommunikationCollection
	
	Public Overloads Function Add(ByVal obj As T_Telekommunikation) As T_Telekommunikation
		MyBase.Add(obj)
		Add = obj
	End Function
	
	Public Overloads Function Add() As T_Telekommunikation Implements _T_TelekommunikationCollection.Add
		Add = Me.Add(New T_Telekommunikation())
	End Function
	
	Public Overloads Sub Insert(ByVal index As Integer, ByVal obj As T_Telekommunikation)
		MyBase.Insert(index, obj)
	End Sub
	
	Public Overloads Sub Remove(ByVal obj As T_Telekommunikation)
		MyBase.Remove(obj)
	End Sub
	
	Public Shadows Property Item(ByVal index As Integer) As T_Telekommunikation Implements _T_TelekommunikationCollection.Item
		Get
			Item = CType(MyBase.Item(index), T_Telekommunikation)
		End Get
		
		Set(ByVal Value As T_Telekommunikation)
			MyBase.Item(index) = Value
		End Set
	End Property
	
	Public Shadows ReadOnly Property Count() As Integer Implements _T_TelekommunikationCollection.Count
		Get
			Count = MyBase.Count
		End Get
	End Property
End Class

''' <summary>
''' A .NET-only typed list of Vorgang with a Default indexer.
''' </summary>
<System.Serializable(),  _
 System.ComponentModel.EditorBrowsable(System.ComponentModel.EditorBrowsableState.Advanced)>  _
Public Class VorgangCollection
	Inherits System.Collections.ArrayList
	
	Public Overloads Function Add(ByVal obj As Vorgang) As Vorgang
		MyBase.Add(obj)
		Add = obj
	End Function
	
	Public Overloads Function Add() As Vorgang
		Add = Me.Add(New Vorgang())
	End Function
	
	Public Overloads Sub Insert(ByVal index As Integer, ByVal obj As Vorgang)
		MyBase.Insert(index, obj)
	End Sub
	
	Public Overloads Sub Remove(ByVal obj As Vorgang)
		MyBase.Remove(obj)
	End Sub
	
	Public Default Shadows Property Item(ByVal index As Integer) As Vorgang
		Get
			Item = CType(MyBase.Item(index), Vorgang)
		End Get
		
		Set(ByVal Value As Vorgang)
			MyBase.Item(index) = Value
		End Set
	End Property
End Class

''' <summary>
''' COM-exposed list of T_Anschrift, separate from the .NET-only T_AdresseAnschrift list further
''' down.
''' </summary>
<System.Serializable(),  _
 System.Runtime.InteropServices.ProgId("SELVOLIO.NET.WIN.EHR.T_AnschriftCollection"),  _
 System.Runtime.InteropServices.ClassInterface(System.Runtime.InteropServices.ClassInterfaceType.None),  _
 System.ComponentModel.EditorBrowsable(System.ComponentModel.EditorBrowsableState.Advanced),  _
 System.Runtime.InteropServices.Guid("FD91D9F4-863B-4b1f-8E55-9F07AE2F338E")>  _
Public Class T_AnschriftCollection
	Inherits System.Collections.ArrayList
	Implements _T_AnschriftCollection
	
	Public Overloads Function Add(ByVal obj As T_Anschrift) As T_Anschrift
		MyBase.Add(obj)
		Add = obj
	End Function
	
	Public Overloads Function Add() As T_Anschrift Implements _T_AnschriftCollection.Add
		Add = Me.Add(New T_Anschrift())
	End Function
	
	Public Overloads Sub Insert(ByVal index As Integer, ByVal obj As T_Anschrift)
		MyBase.Insert(index, obj)
	End Sub
	
	Public Overloads Sub Remove(ByVal obj As T_Anschrift)
		MyBase.Remove(obj)
	End Sub
	
	Public Shadows Property Item(ByVal index As Integer) As T_Anschrift Implements _T_AnschriftCollection.Item
		Get
			Item = CType(MyBase.Item(index), T_Anschrift)
		End Get
		
		Set(ByVal Value As T_Anschrift)
			MyBase.Item(index) = Value
		End Set
	End Property
	
	Public Shadows ReadOnly Property Count() As Integer Implements _T_AnschriftCollection.Count
		Get
			Count = MyBase.Count
		End Get
	End Property
End Class

''' <summary>
''' A .NET-only typed list of Ergebnis.
''' </summary>
<System.Serializable(),  _
 System.ComponentModel.EditorBrowsable(System.ComponentModel.EditorBrowsableState.Advanced)>  _
Public Class ErgebnisCollection
	Inherits System.Collections.ArrayList
	
	Public Overloads Function Add(ByVal obj As Ergebnis) As Ergebnis
		MyBase.Add(obj)
		Add = obj
	End Function
	
	Public Overloads Function Add() As Ergebnis
		Add = Me.Add(New Ergebnis())
	End Function
	
	Public Overloads Sub Insert(ByVal index As Integer, ByVal obj As Ergebnis)
		MyBase.Insert(index, obj)
	End Sub
	
	Public Overloads Sub Remove(ByVal obj As Ergebnis)
		MyBase.Remove(obj)
	End Sub
	
	Public Default Shadows Property Item(ByVal index As Integer) As Ergebnis
		Get
			Item = CType(MyBase.Item(index), Ergebnis)
		End Get
		
		Set(ByVal Value As Ergebnis)
			MyBase.Item(index) = Value
		End Set
	End Property
End Class

''' <summary>
''' COM-exposed list of Anschrift through _AnschriftCollection.
''' </summary>
<System.Serializable(),  _
 System.Runtime.InteropServices.ProgId("SELVOLIO.NET.WIN.EHR.AnschriftCollection"),  _
 System.Runtime.InteropServices.ClassInterface(System.Runtime.InteropServices.ClassInterfaceType.None),  _
 System.ComponentModel.EditorBrowsable(System.ComponentModel.EditorBrowsableState.Advanced),  _
 System.Runtime.InteropServices.Guid("E252077F-8AB9-42af-BF82-0912658C62FD")>  _
Public Class AnschriftCollection
	Inherits System.Collections.ArrayList
	Implements _AnschriftCollection
	
	Public Overloads Function Add(ByVal obj As Anschrift) As Anschrift
		MyBase.Add(obj)
		Add = obj
	End Function
	
	Public Overloads Function Add() As Anschrift Implements _AnschriftCollection.Add
		Add = Me.Add(New Anschrift())
	End Function
	
	Public Overloads Sub Insert(ByVal index As Integer, ByVal obj As Anschrift)
		MyBase.Insert(index, obj)
	End Sub
	
	Public Overloads Sub Remove(ByVal obj As Anschrift)
		MyBase.Remove(obj)
	End Sub
	
	Public Shadows Property Item(ByVal index As Integer) As Anschrift Implements _AnschriftCollection.Item
		Get
			Item = CType(MyBase.Item(index), Anschrift)
		End Get
		
		Set(ByVal Value As Anschrift)
			MyBase.Item(index) = Value
		End Set
	End Property
	
	Public Shadows ReadOnly Property Count() As Integer Implements _AnschriftCollection.Count
		Get
			Count = MyBase.Count
		End Get
	End Property
End Class

''' <summary>
''' COM-exposed list of Sitz. Its Count implements the interface member and equals the inherited
''' count.
''' </summary>
<System.Serializable(),  _
 System.Runtime.InteropServices.ProgId("SELVOLIO.NET.WIN.EHR.SitzCollection"),  _
 System.Runtime.InteropServices.ClassInterface(System.Runtime.InteropServices.ClassInterfaceType.None),  _
 System.ComponentModel.EditorBrowsable(System.ComponentModel.EditorBrowsableState.Advanced),  _
 System.Runtime.InteropServices.Guid("A4E389AA-A372-4003-AB1B-1B35B982DA34")>  _
Public Class SitzCollection
	Inherits System.Collections.ArrayList
	Implements _SitzCollection
	
	Public Overloads Function Add(ByVal obj As Sitz) As Sitz
		MyBase.Add(obj)
		Add = obj
	End Function
	
	Public Overloads Function Add() As Sitz Implements _SitzCollection.Add
		Add = Me.Add(New Sitz())
	End Function
	
	Public Overloads Sub Insert(ByVal index As Integer, ByVal obj As Sitz)
		MyBase.Insert(index, obj)
	End Sub
	
	Public Overloads Sub Remove(ByVal obj As Sitz)
		MyBase.Remove(obj)
	End Sub
	
	Public Shadows Property Item(ByVal index As Integer) As Sitz Implements _SitzCollection.Item
		Get
			Item = CType(MyBase.Item(index), Sitz)
		End Get
		
		Set(ByVal Value As Sitz)
			MyBase.Item(index) = Value
		End Set
	End Property
	
	Public Shadows ReadOnly Property Count() As Integer Implements _SitzCollection.Count
		Get
			Count = MyBase.Count
		End Get
	End Property
End Class

''' <summary>
''' String list with a Default indexer; Remove matches strings by value.
''' </summary>
<System.Serializable(),  _
 System.ComponentModel.EditorBrowsable(System.ComponentModel.EditorBrowsableState.Advanced)>  _
Public Class Weiterer_NameCollection
	Inherits System.Collections.ArrayList
	
	Public Overloads Function Add(ByVal obj As String) As String
		MyBase.Add(obj)
		Add = obj
	End Function
	
	
	Public Overloads Sub Insert(ByVal index As Integer, ByVal obj As String)
		MyBase.Insert(index, obj)
	End Sub
	
	Public Overloads Sub Remove(ByVal obj As String)
		MyBase.Remove(obj)
	End Sub
	
	Public Default Shadows Property Item(ByVal index As Integer) As String
		Get
			Item = CType(MyBase.Item(index), String)
		End Get
		
		Set(ByVal Value As String)
			MyBase.Item(index) = Value
		End Set
	End Property
End Class

''' <summary>
''' COM-exposed list of Instanzdaten, with the interface as its only COM surface.
''' </summary>
<System.Serializable(),  _
 System.Runtime.InteropServices.ProgId("SELVOLIO.NET.WIN.EHR.InstanzdatenCollection"),  _
 System.Runtime.InteropServices.ClassInterface(System.Runtime.InteropServices.ClassInterfaceType.None),  _
 System.ComponentModel.EditorBrowsable(System.ComponentModel.EditorBrowsableState.Advanced),  _
 System.Runtime.InteropServices.Guid("1189CE84-652E-4b0d-9E67-C8FADD853304")>  _
Public Class InstanzdatenCollection
	Inherits System.Collections.ArrayList
	Implements _InstanzdatenCollection
	
	Public Overloads Function Add(ByVal obj As Instanzdaten) As Instanzdaten
		MyBase.Add(obj)
		Add = obj
	End Function
	
	Public Overloads Function Add() As Instanzdaten Implements _InstanzdatenCollection.Add
		Add = Me.Add(New Instanzdaten())
	End Function
	
	Public Overloads Sub Insert(ByVal index As Integer, ByVal obj As Instanzdaten)
		MyBase.Insert(index, obj)
	End Sub
	
	Public Overloads Sub Remove(ByVal obj As Instanzdaten)
		MyBase.Remove(obj)
	End Sub
	
	Public Shadows Property Item(ByVal index As Integer) As Instanzdaten Implements _InstanzdatenCollection.Item
		Get
			Item = CType(MyBase.Item(index), Instanzdaten)
		End Get
		
		Set(ByVal Value As Instanzdaten)
			MyBase.Item(index) = Value
		End Set
	End Property
	
	Public Shadows ReadOnly Property Count() As Integer Implements _InstanzdatenCollection.Count
		Get
			Count = MyBase.Count
		End Get
	End Property
End Class

''' <summary>
''' String list with a Default indexer and no parameterless Add.
''' </summary>
<System.Serializable(),  _
 System.ComponentModel.EditorBrowsable(System.ComponentModel.EditorBrowsableState.Advanced)>  _
Public Class Nachname_AltCollection
	Inherits System.Collections.ArrayList
	
	Public Overloads Function Add(ByVal obj As String) As String
		MyBase.Add(obj)
		Add = obj
	End Function
	
	
	Public Overloads Sub Insert(ByVal index As Integer, ByVal obj As String)
		MyBase.Insert(index, obj)
	End Sub
	
	Public Overloads Sub Remove(ByVal obj As String)
		MyBase.Remove(obj)
	End Sub
	
	Public Default Shadows Property Item(ByVal index As Integer) As String
		Get
			Item = CType(MyBase.Item(index), String)
		End Get
		
		Set(ByVal Value As String)
			MyBase.Item(index) = Value
		End Set
	End Property
End Class

''' <summary>
''' A .NET-only typed list of T_AdresseAnschrift.
''' </summary>
<System.Serializable(),  _
 System.ComponentModel.EditorBrowsable(System.ComponentModel.EditorBrowsableState.Advanced)>  _
Public Class T_AdresseAnschriftCollection
	Inherits System.Collections.ArrayList
	
	Public Overloads Function Add(ByVal obj As T_AdresseAnschrift) As T_AdresseAnschrift
		MyBase.Add(obj)
		Add = obj
	End Function
	
	Public Overloads Function Add() As T_AdresseAnschrift
		Add = Me.Add(New T_AdresseAnschrift())
	End Function
	
	Public Overloads Sub Insert(ByVal index As Integer, ByVal obj As T_AdresseAnschrift)
		MyBase.Insert(index, obj)
	End Sub
	
	Public Overloads Sub Remove(ByVal obj As T_AdresseAnschrift)
		MyBase.Remove(obj)
	End Sub
	
	Public Default Shadows Property Item(ByVal index As Integer) As T_AdresseAnschrift
		Get
			Item = CType(MyBase.Item(index), T_AdresseAnschrift)
		End Get
		
		Set(ByVal Value As T_AdresseAnschrift)
			MyBase.Item(index) = Value
		End Set
	End Property
End Class

''' <summary>
''' A .NET-only typed list of Stammeinlage.
''' </summary>
<System.Serializable(),  _
 System.ComponentModel.EditorBrowsable(System.ComponentModel.EditorBrowsableState.Advanced)>  _
Public Class StammeinlageCollection
	Inherits System.Collections.ArrayList
	
	Public Overloads Function Add(ByVal obj As Stammeinlage) As Stammeinlage
		MyBase.Add(obj)
		Add = obj
	End Function
	
	Public Overloads Function Add() As Stammeinlage
		Add = Me.Add(New Stammeinlage())
	End Function
	
	Public Overloads Sub Insert(ByVal index As Integer, ByVal obj As Stammeinlage)
		MyBase.Insert(index, obj)
	End Sub
	
	Public Overloads Sub Remove(ByVal obj As Stammeinlage)
		MyBase.Remove(obj)
	End Sub
	
	Public Default Shadows Property Item(ByVal index As Integer) As Stammeinlage
		Get
			Item = CType(MyBase.Item(index), Stammeinlage)
		End Get
		
		Set(ByVal Value As Stammeinlage)
			MyBase.Item(index) = Value
		End Set
	End Property
End Class

''' <summary>
''' A .NET-only typed list of Daten_Kommanditist, built on the same ArrayList wrapper pattern as the
''' rest of the file.
''' </summary>
<System.Serializable(),  _
 System.ComponentModel.EditorBrowsable(System.ComponentModel.EditorBrowsableState.Advanced)>  _
Public Class Daten_KommanditistCollection
	Inherits System.Collections.ArrayList
	
	Public Overloads Function Add(ByVal obj As Daten_Kommanditist) As Daten_Kommanditist
		MyBase.Add(obj)
		Add = obj
	End Function
	
	Public Overloads Function Add() As Daten_Kommanditist
		Add = Me.Add(New Daten_Kommanditist())
	End Function
	
	Public Overloads Sub Insert(ByVal index As Integer, ByVal obj As Daten_Kommanditist)
		MyBase.Insert(index, obj)
	End Sub
	
	Public Overloads Sub Remove(ByVal obj As Daten_Kommanditist)
		MyBase.Remove(obj)
	End Sub
	
	Public Default Shadows Property Item(ByVal index As Integer) As Daten_Kommanditist
		Get
			Item = CType(MyBase.Item(index), Daten_Kommanditist)
		End Get
		
		Set(ByVal Value As Daten_Kommanditist)
			MyBase.Item(index) = Value
		End Set
	End Property
End Class
