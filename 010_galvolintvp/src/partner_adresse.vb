' Models a postal and electronic address for XmlSerializer. T_Adresse holds one Name, any number
' of Anschrift postal addresses and any number of Teledaten contact entries, while Name,
' T_AdresseAnschrift and Teledaten hold the leaf values. Each type keeps its data in public
' double-underscore fields that carry the XML mapping, and the matching properties are marked
' XmlIgnore so each value is written once. Getters for object and collection members create an
' empty instance on first read, so a tree can be filled by chained property access without null
' checks. Members left Nothing are omitted from the output, and members holding an empty string
' are written as empty elements.
Option Strict Off
Option Explicit On

Imports System.Xml.Serialization
Imports System.ComponentModel


''' <summary>
''' Fills through its properties. For example, setting adr.Name.Institution creates the Name on the
''' way and leaves both collections Nothing. The output then holds a Name element with an empty
''' Name_ID and an Institution child, and no Anschrift or Teledaten elements.
''' </summary>
<System.Serializable(),  _
XmlType(TypeName:="T_Adresse", Namespace:="http://www.xdomea.de"),  _
EditorBrowsable(EditorBrowsableState.Advanced)>  _
Public Class T_Adresse
	
    <XmlElement(  _
        ElementName:="Name", IsNullable:=false, Form:=System.Xml.Schema.XmlSchemaForm.Qualified, Type:=GetType(Name),  _
        Namespace:="http://www.xdomea.de"),  _
    EditorBrowsable(EditorBrowsableState.Advanced)>  _
    Public __Name As Name 'Adresse besteht aus Name und ggf. Anschrift
	
    ''' <summary>
    ''' XmlElement on a collection field writes the entries as repeated Anschrift elements directly
    ''' under the address, with no wrapping element, each mapped as T_AdresseAnschrift. An empty
    ''' collection writes nothing.
    ''' </summary>
    <XmlElement(  _
        ElementName:="Anschrift", IsNullable:=false, Form:=System.Xml.Schema.XmlSchemaForm.Qualified, Type:=GetType(T_AdresseAnschrift),  _
        Namespace:="http://www.xdomea.de"),  _
    EditorBrowsable(EditorBrowsableState.Advanced)>  _
    Public __AnschriftCollection As T_AdresseAnschriftCollection
	
    ''' <summary>
    ''' Uses the same flattened mapping as the Anschrift list: each Teledaten entry becomes its own
    ''' Teledaten element, and zero entries produce none.
    ''' </summary>
    <XmlElement(  _
        ElementName:="Teledaten", IsNullable:=false, Form:=System.Xml.Schema.XmlSchemaForm.Qualified, Type:=GetType(Teledaten),  _
        Namespace:="http://www.xdomea.de"),  _
    EditorBrowsable(EditorBrowsableState.Advanced)>  _
    Public __TeledatenCollection As TeledatenCollection
    'Enthält die Daten, unter denen Person elektronisch erreiccht werden kann
	
    <XmlIgnore()>  _
    Public Property Name() As Name
        Get
            ' Lazy creation here makes a Name element appear in the output as soon as anything
            ' reads this property, even if no value is set afterwards.
            If Me.__Name Is Nothing Then
                Me.__Name = New Name()
            End If
            Return Me.__Name
        End Get
        Set(ByVal value As Name)
            Me.__Name = value
        End Set
    End Property
	
    <XmlIgnore()>  _
    Public Property AnschriftCollection() As T_AdresseAnschriftCollection
        Get
            ' Creating an empty collection on first read leaves the output unchanged, since a
            ' collection without entries writes no Anschrift elements.
            If Me.__AnschriftCollection Is Nothing Then
                Me.__AnschriftCollection = New T_AdresseAnschriftCollection()
            End If
            Return Me.__AnschriftCollection
        End Get
        Set(ByVal value As T_AdresseAnschriftCollection)
            Me.__AnschriftCollection = value
        End Set
    End Property
	
    <XmlIgnore()>  _
    Public Property TeledatenCollection() As TeledatenCollection
        Get
            ' As with AnschriftCollection, the empty list created here adds no element until it
            ' holds an entry.
            If Me.__TeledatenCollection Is Nothing Then
                Me.__TeledatenCollection = New TeledatenCollection()
            End If
            Return Me.__TeledatenCollection
        End Get
        Set(ByVal value As TeledatenCollection)
            Me.__TeledatenCollection = value
        End Set
    End Property
	
    ''' <summary>
    ''' All three members start as Nothing and come into being only through a property getter or
    ''' setter.
    ''' </summary>
    Public Sub New()
        MyBase.New()
    End Sub
	
    Public Overloads Sub MakeSchemaCompliant()

        ' Going through the Name property rather than the field guarantees that __Name is set
        ' afterwards, so after this call the serialized address carries a Name element, even an
        ' empty one.
        Me.Name.MakeSchemaCompliant()
    End Sub
End Class

''' <summary>
''' Holds person name parts and organisational designations side by side. Each string member is its
''' own optional element and is omitted while it is Nothing.
''' </summary>
<System.Serializable(),  _
XmlType(TypeName:="Name", Namespace:="http://www.xdomea.de")>  _
Public Class Name
	
    ''' <summary>
    ''' Seeded with an empty string by the constructor, so Name_ID is written as an empty element
    ''' unless a caller assigns Nothing.
    ''' </summary>
    <XmlElement(  _
        ElementName:="Name_ID", IsNullable:=false, Form:=System.Xml.Schema.XmlSchemaForm.Qualified, DataType:="string",   _
        Namespace:="http://www.xdomea.de"),  _
    EditorBrowsable(EditorBrowsableState.Advanced)>  _
    Public __Name_ID As String
	
    'Personenname, nur bei Personen
    <XmlElement(  _
        ElementName:="Anrede", IsNullable:=false, Form:=System.Xml.Schema.XmlSchemaForm.Qualified, DataType:="string",   _
        Namespace:="http://www.xdomea.de"),  _
    EditorBrowsable(EditorBrowsableState.Advanced)>  _
    Public __Anrede As String
	
    ''' <summary>
    ''' Type:=GetType(String) on a collection field makes each title a separate Titel element
    ''' holding plain text, in collection order. Nachname and Vorname below use the same mapping.
    ''' </summary>
    <XmlElement(  _
        ElementName:="Titel", IsNullable:=false, Form:=System.Xml.Schema.XmlSchemaForm.Qualified, DataType:="string", Type:=GetType(String),  _
        Namespace:="http://www.xdomea.de"),  _
    EditorBrowsable(EditorBrowsableState.Advanced)>  _
    Public __TitelCollection As TitelCollection
	
    <XmlElement(  _
        ElementName:="Nachname", IsNullable:=false, Form:=System.Xml.Schema.XmlSchemaForm.Qualified, DataType:="string", Type:=GetType(String),  _
        Namespace:="http://www.xdomea.de"),  _
    EditorBrowsable(EditorBrowsableState.Advanced)>  _
    Public __NachnameCollection As NachnameCollection
	
    <XmlElement(  _
        ElementName:="Vorname", IsNullable:=false, Form:=System.Xml.Schema.XmlSchemaForm.Qualified, DataType:="string", Type:=GetType(String),  _
        Namespace:="http://www.xdomea.de"),  _
    EditorBrowsable(EditorBrowsableState.Advanced)>  _
    Public __VornameCollection As VornameCollection
	
    ''' <summary>
    ''' Institution, Organisationseinheit, Amtsbezeichnung and Funktion are independent single
    ''' strings. Nothing in the class checks them against the name parts, so one Name can carry both
    ''' kinds.
    ''' </summary>
    <XmlElement(  _
        ElementName:="Institution", IsNullable:=false, Form:=System.Xml.Schema.XmlSchemaForm.Qualified, DataType:="string",   _
        Namespace:="http://www.xdomea.de"),  _
    EditorBrowsable(EditorBrowsableState.Advanced)>  _
    Public __Institution As String
	
    <XmlElement(  _
        ElementName:="Organisationseinheit", IsNullable:=false, Form:=System.Xml.Schema.XmlSchemaForm.Qualified, DataType:="string",   _
        Namespace:="http://www.xdomea.de"),  _
    EditorBrowsable(EditorBrowsableState.Advanced)>  _
    Public __Organisationseinheit As String
	
    <XmlElement(  _
        ElementName:="Amtsbezeichnung", IsNullable:=false, Form:=System.Xml.Schema.XmlSchemaForm.Qualified, DataType:="string",   _
        Namespace:="http://www.xdomea.de"),  _
    EditorBrowsable(EditorBrowsableState.Advanced)>  _
    Public __Amtsbezeichnung As String
	
    <XmlElement(  _
        ElementName:="Funktion", IsNullable:=false, Form:=System.Xml.Schema.XmlSchemaForm.Qualified, DataType:="string",   _
        Namespace:="http://www.xdomea.de"),  _
    EditorBrowsable(EditorBrowsableState.Advanced)>  _
    Public __Funktion As String
	
    <XmlIgnore()>  _
    Public Property Name_ID() As String
        Get
            Return Me.__Name_ID
        End Get
        Set(ByVal value As String)
            Me.__Name_ID = value
        End Set
    End Property
	
    <XmlIgnore()>  _
    Public Property Anrede() As String
        Get
            Return Me.__Anrede
        End Get
        Set(ByVal value As String)
            Me.__Anrede = value
        End Set
    End Property
	
    <XmlIgnore()>  _
    Public Property TitelCollection() As TitelCollection
        Get
            ' The three name-part collections are created empty on first read. An empty list adds
            ' no elements, so reading them does not change the output, unlike reading an object
            ' member.
            If Me.__TitelCollection Is Nothing Then
                Me.__TitelCollection = New TitelCollection()
            End If
            Return Me.__TitelCollection
        End Get
        Set(ByVal value As TitelCollection)
            Me.__TitelCollection = value
        End Set
    End Property
	
    <XmlIgnore()>  _
    Public Property NachnameCollection() As NachnameCollection
        Get
            If Me.__NachnameCollection Is Nothing Then
                Me.__NachnameCollection = New NachnameCollection()
            End If
            Return Me.__NachnameCollection
        End Get
        Set(ByVal value As NachnameCollection)
            Me.__NachnameCollection = value
        End Set
    End Property
	
    <XmlIgnore()>  _
    Public Property VornameCollection() As VornameCollection
        Get
            If Me.__VornameCollection Is Nothing Then
                Me.__VornameCollection = New VornameCollection()
            End If
            Return Me.__VornameCollection
        End Get
        Set(ByVal value As VornameCollection)
            Me.__VornameCollection = value
        End Set
    End Property
	
    <XmlIgnore()>  _
    Public Property Institution() As String
        Get
            Return Me.__Institution
        End Get
        Set(ByVal value As String)
            Me.__Institution = value
        End Set
    End Property
	
    <XmlIgnore()>  _
    Public Property Organisationseinheit() As String
        Get
            Return Me.__Organisationseinheit
        End Get
        Set(ByVal value As String)
            Me.__Organisationseinheit = value
        End Set
    End Property
	
    <XmlIgnore()>  _
    Public Property Amtsbezeichnung() As String
        Get
            Return Me.__Amtsbezeichnung
        End Get
        Set(ByVal value As String)
            Me.__Amtsbezeichnung = value
        End Set
    End Property
	
    <XmlIgnore()>  _
    Public Property Funktion() As String
        Get
            Return Me.__Funktion
        End Get
        Set(ByVal value As String)
            Me.__Funktion = value
        End Set
    End Property
	
    ''' <summary>
    ''' XmlSerializer needs this parameterless constructor to build instances while reading. For
    ''' input without a Name_ID element, the property therefore returns an empty string, not
    ''' Nothing.
    ''' </summary>
    Public Sub New()
        MyBase.New()
        Me.Name_ID = String.Empty
    End Sub
	
    Public Sub MakeSchemaCompliant()
    End Sub
End Class

''' <summary>
''' Represents one postal address. Street fields and post-office-box fields are independent optional
''' elements, and the class does not enforce which combination is filled.
''' </summary>
<System.Serializable(),  _
XmlType(TypeName:="T_AdresseAnschrift", Namespace:="http://www.xdomea.de")>  _
Public Class T_AdresseAnschrift
	
    ''' <summary>
    ''' Each plain string member is written only when it is not Nothing. For example, an address
    ''' with only Postfach and Postleitzahl_Postfach set writes just those two child elements.
    ''' </summary>
    <XmlElement(  _
        ElementName:="Strasse", IsNullable:=false, Form:=System.Xml.Schema.XmlSchemaForm.Qualified, DataType:="string",   _
        Namespace:="http://www.xdomea.de"),  _
    EditorBrowsable(EditorBrowsableState.Advanced)>  _
    Public __Strasse As String
	
    <XmlElement(  _
        ElementName:="Hausnummer", IsNullable:=false, Form:=System.Xml.Schema.XmlSchemaForm.Qualified, DataType:="string",   _
        Namespace:="http://www.xdomea.de"),  _
    EditorBrowsable(EditorBrowsableState.Advanced)>  _
    Public __Hausnummer As String
	
    <XmlElement(  _
        ElementName:="Postleitzahl_Ort", IsNullable:=false, Form:=System.Xml.Schema.XmlSchemaForm.Qualified, DataType:="string",   _
        Namespace:="http://www.xdomea.de"),  _
    EditorBrowsable(EditorBrowsableState.Advanced)>  _
    Public __Postleitzahl_Ort As String
	
    <XmlElement(  _
        ElementName:="Ort", IsNullable:=false, Form:=System.Xml.Schema.XmlSchemaForm.Qualified, DataType:="string",   _
        Namespace:="http://www.xdomea.de"),  _
    EditorBrowsable(EditorBrowsableState.Advanced)>  _
    Public __Ort As String
	
    <XmlElement(  _
        ElementName:="Postleitzahl_Postfach", IsNullable:=false, Form:=System.Xml.Schema.XmlSchemaForm.Qualified, DataType:="string",   _
        Namespace:="http://www.xdomea.de"),  _
    EditorBrowsable(EditorBrowsableState.Advanced)>  _
    Public __Postleitzahl_Postfach As String
	
    <XmlElement(  _
        ElementName:="Postfach", IsNullable:=false, Form:=System.Xml.Schema.XmlSchemaForm.Qualified, DataType:="string",   _
        Namespace:="http://www.xdomea.de"),  _
    EditorBrowsable(EditorBrowsableState.Advanced)>  _
    Public __Postfach As String
	
    <XmlElement(  _
        ElementName:="Staat", IsNullable:=false, Form:=System.Xml.Schema.XmlSchemaForm.Qualified, DataType:="string",   _
        Namespace:="http://www.xdomea.de"),  _
    EditorBrowsable(EditorBrowsableState.Advanced)>  _
    Public __Staat As String
	
    ''' <summary>
    ''' Laenderkennzeichen is a WL_String object rather than a plain string, so it is written as a
    ''' nested element whose content WL_String defines.
    ''' </summary>
    <XmlElement(  _
        ElementName:="Laenderkennzeichen", IsNullable:=false, Form:=System.Xml.Schema.XmlSchemaForm.Qualified, Type:=GetType(WL_String),  _
        Namespace:="http://www.xdomea.de"),  _
    EditorBrowsable(EditorBrowsableState.Advanced)>  _
    Public __Laenderkennzeichen As WL_String
	
    <XmlElement(  _
        ElementName:="Adresszusaetze", IsNullable:=false, Form:=System.Xml.Schema.XmlSchemaForm.Qualified, DataType:="string",   _
        Namespace:="http://www.xdomea.de"),  _
    EditorBrowsable(EditorBrowsableState.Advanced)>  _
    Public __Adresszusaetze As String
	
    ''' <summary>
    ''' Like Laenderkennzeichen, Anschriftstyp is a WL_String object and stays out of the output
    ''' while the field is Nothing.
    ''' </summary>
    <XmlElement(  _
        ElementName:="Anschriftstyp", IsNullable:=false, Form:=System.Xml.Schema.XmlSchemaForm.Qualified, Type:=GetType(WL_String),  _
        Namespace:="http://www.xdomea.de"),  _
    EditorBrowsable(EditorBrowsableState.Advanced)>  _
    Public __Anschriftstyp As WL_String
	
    <XmlIgnore()>  _
    Public Property Strasse() As String
        Get
            Return Me.__Strasse
        End Get
        Set(ByVal value As String)
            Me.__Strasse = value
        End Set
    End Property
	
    <XmlIgnore()>  _
    Public Property Hausnummer() As String
        Get
            Return Me.__Hausnummer
        End Get
        Set(ByVal value As String)
            Me.__Hausnummer = value
        End Set
    End Property
	
    <XmlIgnore()>  _
    Public Property Postleitzahl_Ort() As String
        Get
            Return Me.__Postleitzahl_Ort
        End Get
        Set(ByVal value As String)
            Me.__Postleitzahl_Ort = value
        End Set
    End Property
	
    <XmlIgnore()>  _
    Public Property Ort() As String
        Get
            Return Me.__Ort
        End Get
        Set(ByVal value As String)
            Me.__Ort = value
        End Set
    End Property
	
    <XmlIgnore()>  _
    Public Property Postleitzahl_Postfach() As String
        Get
            Return Me.__Postleitzahl_Postfach
        End Get
        Set(ByVal value As String)
            Me.__Postleitzahl_Postfach = value
        End Set
    End Property
	
    <XmlIgnore()>  _
    Public Property Postfach() As String
        Get
            Return Me.__Postfach
        End Get
        Set(ByVal value As String)
            Me.__Postfach = value
        End Set
    End Property
	
    <XmlIgnore()>  _
    Public Property Staat() As String
        Get
            Return Me.__Staat
        End Get
        Set(ByVal value As String)
            Me.__Staat = value
        End Set
    End Property
	
    <XmlIgnore()>  _
    Public Property Laenderkennzeichen() As WL_String
        Get
            ' Reading Laenderkennzeichen, even just to set its value, creates the WL_String and so
            ' adds a Laenderkennzeichen element to the output. The same holds for Anschriftstyp
            ' below.
            If Me.__Laenderkennzeichen Is Nothing Then
                Me.__Laenderkennzeichen = New WL_String()
            End If
            Return Me.__Laenderkennzeichen
        End Get
        Set(ByVal value As WL_String)
            Me.__Laenderkennzeichen = value
        End Set
    End Property
	
    <XmlIgnore()>  _
    Public Property Adresszusaetze() As String
        Get
            Return Me.__Adresszusaetze
        End Get
        Set(ByVal value As String)
            Me.__Adresszusaetze = value
        End Set
    End Property
	
    <XmlIgnore()>  _
    Public Property Anschriftstyp() As WL_String
        Get
            If Me.__Anschriftstyp Is Nothing Then
                Me.__Anschriftstyp = New WL_String()
            End If
            Return Me.__Anschriftstyp
        End Get
        Set(ByVal value As WL_String)
            Me.__Anschriftstyp = value
        End Set
    End Property
	
    ''' <summary>
    ''' Leaves every member Nothing, so a freshly created entry serializes as an empty Anschrift
    ''' element until values are set.
    ''' </summary>
    Public Sub New()
        MyBase.New()
    End Sub
	
    Public Sub MakeSchemaCompliant()
    End Sub
End Class

''' <summary>
''' Represents one electronic contact entry: Kanal and Kennzeichnung are WL_String objects, and
''' Kanalsdaten is a plain string.
''' </summary>
<System.Serializable(),  _
XmlType(TypeName:="Teledaten", Namespace:="http://www.xdomea.de")>  _
Public Class Teledaten
	
    <XmlElement(  _
        ElementName:="Kanal", IsNullable:=false, Form:=System.Xml.Schema.XmlSchemaForm.Qualified, Type:=GetType(WL_String),  _
        Namespace:="http://www.xdomea.de"),  _
    EditorBrowsable(EditorBrowsableState.Advanced)>  _
    Public __Kanal As WL_String
	
    <XmlElement(  _
        ElementName:="Kanalsdaten", IsNullable:=false, Form:=System.Xml.Schema.XmlSchemaForm.Qualified, DataType:="string",   _
        Namespace:="http://www.xdomea.de"),  _
    EditorBrowsable(EditorBrowsableState.Advanced)>  _
    Public __Kanalsdaten As String
	
    <XmlElement(  _
        ElementName:="Kennzeichnung", IsNullable:=false, Form:=System.Xml.Schema.XmlSchemaForm.Qualified, Type:=GetType(WL_String),  _
        Namespace:="http://www.xdomea.de"),  _
    EditorBrowsable(EditorBrowsableState.Advanced)>  _
    Public __Kennzeichnung As WL_String
	
    <XmlIgnore()>  _
    Public Property Kanal() As WL_String
        Get
            ' Both WL_String members are created on first read, so reading Kanal or Kennzeichnung
            ' puts the corresponding element into the output.
            If Me.__Kanal Is Nothing Then
                Me.__Kanal = New WL_String()
            End If
            Return Me.__Kanal
        End Get
        Set(ByVal value As WL_String)
            Me.__Kanal = value
        End Set
    End Property
	
    <XmlIgnore()>  _
    Public Property Kanalsdaten() As String
        Get
            Return Me.__Kanalsdaten
        End Get
        Set(ByVal value As String)
            Me.__Kanalsdaten = value
        End Set
    End Property
	
    <XmlIgnore()>  _
    Public Property Kennzeichnung() As WL_String
        Get
            If Me.__Kennzeichnung Is Nothing Then
                Me.__Kennzeichnung = New WL_String()
            End If
            Return Me.__Kennzeichnung
        End Get
        Set(ByVal value As WL_String)
            Me.__Kennzeichnung = value
        End Set
    End Property
	
    ''' <summary>
    ''' Kanalsdaten starts as an empty string, so a new Teledaten always writes a Kanalsdaten
    ''' element. For example, an entry whose Kanal is set but whose Kanalsdaten never is still
    ''' serializes with an empty Kanalsdaten.
    ''' </summary>
    Public Sub New()
        MyBase.New()
        Me.Kanalsdaten = String.Empty
    End Sub
	
    Public Sub MakeSchemaCompliant()
    End Sub
End Class
