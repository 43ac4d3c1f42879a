' Declares dispatch-only COM contracts for XJustiz register data. These cover the top-level data
' holding register subject data, additional details for corporations, partnerships and
' cooperatives, GmbH capital and contributions, lists of limited partners, and representation
' rules, including the exemption under §181 BGB. Each interface has a fixed Guid and DispIds that
' late-bound COM callers depend on, so neither may change once callers are built.
Imports talrevik.business.core
Imports talrevik.business.core.document
Imports talrevik.business.windowsdatamanager
Imports System
Imports talrevik.central.user.interface.components


#Region " Xjustiz Intefaces"
<Runtime.InteropServices.Guid("C5A41442-19AD-4222-ABE3-262C40A240E4"), _
Runtime.InteropServices.InterfaceType(Runtime.InteropServices.ComInterfaceType.InterfaceIsIDispatch)> _
Public Interface _XJustiz_Daten


    ''' <summary>
    ''' Enthält spezifische Daten bezogen auf weitere Fachinhalte. Dazu werden diverse Module bereitgestellt.
    ''' </summary>
    ''' <remarks>0..1</remarks>
    <Runtime.InteropServices.DispId(2)> Property Fachdaten_RegisterCollection() As Fachdaten_RegisterCollection

End Interface
#End Region
#Region " SPALTE A "

''' <summary>
''' Daten zur Beziehung zwischen Beteiligten und Rollen/Instanzen/Verfahrensgegenständen.
''' <list type="bullet">
''' <item>Quelle eJustiz</item>
''' </list>
''' </summary>
<Runtime.InteropServices.Guid("D0AEF16B-2BA8-40d3-8EEA-9EFAEB80B967"), _
Runtime.InteropServices.InterfaceType(Runtime.InteropServices.ComInterfaceType.InterfaceIsIDispatch)> _
Public Interface _Zusatzangaben

    ''' <summary>
    ''' The three company forms are separate properties. The contract doesn't enforce that only one
    ''' is set, so readers should check each one for Nothing.
    ''' </summary>
    <Runtime.InteropServices.DispId(1)> Property Kapitalgesellschaft() As Kapitalgesellschaft
    <Runtime.InteropServices.DispId(2)> Property Personengesellschaft() As Personengesellschaft
    <Runtime.InteropServices.DispId(3)> Property Genossenschaft() As Genossenschaft


End Interface

<Runtime.InteropServices.Guid("128202B1-4E64-4f1f-8E06-7A009D531EC0"), _
Runtime.InteropServices.InterfaceType(Runtime.InteropServices.ComInterfaceType.InterfaceIsIDispatch)> _
Public Interface _Zusatz_GmbH

    ''' <summary>
    ''' Share capital reuses T_Geldbetrag, so its amount and currency travel together. The
    ''' individual contributions follow as a list.
    ''' </summary>
    <Runtime.InteropServices.DispId(1)> Property Stammkapital() As T_Geldbetrag
    <Runtime.InteropServices.DispId(2)> Property StammeinlageCollection() As StammeinlageCollection

End Interface

<Runtime.InteropServices.Guid("67072A39-AA71-4994-A3FB-6E4A5E45B9ED"), _
Runtime.InteropServices.InterfaceType(Runtime.InteropServices.ComInterfaceType.InterfaceIsIDispatch)> _
Public Interface _Zusatz_KG

    ''' <summary>
    ''' Combines the Add and Count members of a collection with a property that holds a
    ''' Daten_KommanditistCollection. There is no indexer, so single limited partners are read
    ''' through that property.
    ''' </summary>
    <Runtime.InteropServices.DispId(1)> Function Add() As Daten_Kommanditist
    <Runtime.InteropServices.DispId(2)> ReadOnly Property Count() As Integer
    <Runtime.InteropServices.DispId(4)> Property Daten_KommanditistCollection() As Daten_KommanditistCollection

End Interface


#End Region

#Region " SPALTE C "

<Runtime.InteropServices.Guid("60863CDA-18B4-4f9b-ACD2-60E0AD59EEA0"), _
Runtime.InteropServices.InterfaceType(Runtime.InteropServices.ComInterfaceType.InterfaceIsIDispatch)> _
Public Interface _Vertretung

    ''' <summary>
    ''' Representation holds a list of authorised representatives plus one general rule that applies
    ''' to all of them.
    ''' </summary>
    <Runtime.InteropServices.DispId(1)> Property VertretungsberechtigteCollection() As VertretungsberechtigteCollection
    <Runtime.InteropServices.DispId(2)> Property Allgemeine_Vertretungsregelung() As Allgemeine_Vertretungsregelung

End Interface

<Runtime.InteropServices.Guid("CF66A6B2-F3B3-41d0-9F6B-BE1F8713D749"), _
Runtime.InteropServices.InterfaceType(Runtime.InteropServices.ComInterfaceType.InterfaceIsIDispatch)> _
Public Interface _Vertretungsberechtigte

    ''' <summary>
    ''' Each representative can carry its own special rule, which sits beside the general rule in
    ''' Vertretung.
    ''' </summary>
    <Runtime.InteropServices.DispId(2)> Property Besondere_Vertretungsregelung() As Besondere_Vertretungsregelung

End Interface

<Runtime.InteropServices.Guid("FB5CA22B-3214-4810-B687-C315B2CC1632"), _
Runtime.InteropServices.InterfaceType(Runtime.InteropServices.ComInterfaceType.InterfaceIsIDispatch)> _
Public Interface _VertretungsberechtigteCollection
    ''' <summary>
    ''' This has the same Add, Count and default Item shape as the other collections, with
    ''' Vertretungsberechtigte as elements.
    ''' </summary>
    <Runtime.InteropServices.DispId(1)> Function Add() As Vertretungsberechtigte
    <Runtime.InteropServices.DispId(2)> ReadOnly Property Count() As Integer
    <Runtime.InteropServices.DispId(3)> Default Property Item(ByVal index As Integer) As Vertretungsberechtigte
End Interface

<Runtime.InteropServices.Guid("EA368DBF-9E66-4361-8DDE-E70B521F8A22"), _
Runtime.InteropServices.InterfaceType(Runtime.InteropServices.ComInterfaceType.InterfaceIsIDispatch)> _
Public Interface _T_Befreiung_von_181BGB

    ''' <summary>
    ''' The two exemptions are independent Booleans, both False until set, and the free-form details
    ''' go in a WLT_String.
    ''' </summary>
    <Runtime.InteropServices.DispId(1)> Property Mehrfachvertretung() As Boolean
    <Runtime.InteropServices.DispId(2)> Property Selbstkontrahieren() As Boolean
    <Runtime.InteropServices.DispId(3)> Property Besonderheiten_zu_181BGB() As WLT_String

End Interface

#End Region
