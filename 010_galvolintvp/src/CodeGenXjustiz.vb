Imports System.ComponentModel
Imports System.ComponentModel.Design.Serialization
Imports System.Runtime.InteropServices
Imports System.Web.Services
Imports System.Xml
Imports System.Xml.Schema
Imports System.Xml.Serialization


''' <summary>
''' Amount plus currency code; COM clients reach it through the implemented interface, because
''' ClassInterfaceType.None generates no class interface of its own.
''' </summary>
<System.SerializableAttribute(), _
 System.Runtime.InteropServices.GuidAttribute("BD9F24F0-5453-4159-8E09-992938FBF3E0"), _
 System.Runtime.InteropServices.ClassInterfaceAttribute(System.Runtime.InteropServices.ClassInterfaceType.None), _
System.Runtime.InteropServices.ProgIdAttribute("SELVOLIO.NET.WIN.EHR.T_Geldbetrag"),  _
System.Xml.Serialization.XmlTypeAttribute(TypeName:="T_Geldbetrag", Namespace:="http://www.xjustiz.de"),  _
System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)>  _
Public Class T_Geldbetrag
    Implements _T_Geldbetrag
    
    ''' <summary>
    ''' XmlSerializer writes this element only while __ZahlSpecified is True, because the flag's
    ''' name is this field's name followed by Specified.
    ''' </summary>
    <System.Xml.Serialization.XmlElementAttribute(ElementName:="Zahl", IsNullable:=false, Form:=System.Xml.Schema.XmlSchemaForm.Qualified, DataType:="double", Namespace:="http://www.xjustiz.de"),  _
     System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)>  _
    Public __Zahl As Double
    
    ''' <summary>
    ''' Presence flag for __Zahl; it is ignored as XML itself, and the constructor and the Zahl
    ''' setter both set it to True.
    ''' </summary>
    <System.Xml.Serialization.XmlIgnoreAttribute(),  _
     System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)>  _
    Public __ZahlSpecified As Boolean
    
    ''' <summary>
    ''' Not Nothing by default, because the constructor assigns a currency code, so the element is
    ''' written unless a caller stores Nothing.
    ''' </summary>
    <System.Xml.Serialization.XmlElementAttribute(ElementName:="Waehrung", IsNullable:=false, Form:=System.Xml.Schema.XmlSchemaForm.Qualified, DataType:="string", Namespace:="http://www.xjustiz.de"),  _
     System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)>  _
    Public __Waehrung As String
    
    ''' <summary>
    ''' Writes both the value and the presence flag, so assigning 0 still emits Zahl as 0; writing
    ''' __Zahl directly leaves the flag untouched.
    ''' </summary>
    <System.Xml.Serialization.XmlIgnoreAttribute()>  _
    Public Property Zahl() As Double Implements _T_Geldbetrag.Zahl
        Get
            Return __Zahl
        End Get
        Set
            __Zahl = value
            __ZahlSpecified = true
        End Set
    End Property
    
    <System.Xml.Serialization.XmlIgnoreAttribute()>  _
    Public Property Waehrung() As String Implements _T_Geldbetrag.Waehrung
        Get
            Return __Waehrung
        End Get
        Set
            __Waehrung = value
        End Set
    End Property
    
    ''' <summary>
    ''' The flag is set without a value, so a new instance serializes Zahl as 0 together with
    ''' Waehrung "EUR" until a caller assigns other values.
    ''' </summary>
    Public Sub New()
        MyBase.New
        Me.__ZahlSpecified = true
        Me.Waehrung = "EUR"
    End Sub
    
    ''' <summary>
    ''' Left empty because the constructor already makes both elements present.
    ''' </summary>
    Public Sub MakeSchemaCompliant()
    End Sub
End Class

''' <summary>
''' Telecommunication entry made of two coded values and a connection string; COM identity works as
''' in T_Geldbetrag.
''' </summary>
<System.SerializableAttribute(), _
 System.Runtime.InteropServices.GuidAttribute("3134285B-3BC1-4ceb-84B6-E24DABE91614"), _
 System.Runtime.InteropServices.ClassInterfaceAttribute(System.Runtime.InteropServices.ClassInterfaceType.None), _
System.Runtime.InteropServices.ProgIdAttribute("SELVOLIO.NET.WIN.EHR.T_Telekommunikation"),  _
System.Xml.Serialization.XmlTypeAttribute(TypeName:="T_Telekommunikation", Namespace:="http://www.xjustiz.de"),  _
System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)>  _
Public Class T_Telekommunikation
    Implements _T_Telekommunikation
    
    ''' <summary>
    ''' A Nothing reference is left out of the XML because IsNullable is False; once the getter has
    ''' run, the element is written even if the WLT_String is empty.
    ''' </summary>
    <System.Xml.Serialization.XmlElementAttribute(Type:=GetType(WLT_String), ElementName:="Telekommunikationsart", IsNullable:=false, Form:=System.Xml.Schema.XmlSchemaForm.Qualified, Namespace:="http://www.xjustiz.de"),  _
     System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)>  _
    Public __Telekommunikationsart As WLT_String
    
    ''' <summary>
    ''' The compliance pass never reads this field, so it stays Nothing and is omitted unless a
    ''' caller reads or sets Telekommunikationszusatz.
    ''' </summary>
    <System.Xml.Serialization.XmlElementAttribute(Type:=GetType(WLT_String), ElementName:="Telekommunikationszusatz", IsNullable:=false, Form:=System.Xml.Schema.XmlSchemaForm.Qualified, Namespace:="http://www.xjustiz.de"),  _
     System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)>  _
    Public __Telekommunikationszusatz As WLT_String
    
    ''' <summary>
    ''' Holds String.Empty from the constructor, so an unset connection still serializes as an empty
    ''' Verbindung element rather than being dropped.
    ''' </summary>
    <System.Xml.Serialization.XmlElementAttribute(ElementName:="Verbindung", IsNullable:=false, Form:=System.Xml.Schema.XmlSchemaForm.Qualified, DataType:="string", Namespace:="http://www.xjustiz.de"),  _
     System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)>  _
    Public __Verbindung As String
    
    ''' <summary>
    ''' Reading this property is enough to make the element appear in the output, because the getter
    ''' stores a new WLT_String in the field when it is Nothing.
    ''' </summary>
    <System.Xml.Serialization.XmlIgnoreAttribute()>  _
    Public Property Telekommunikationsart() As WLT_String Implements _T_Telekommunikation.Telekommunikationsart
        Get
            If (Me.__Telekommunikationsart Is Nothing) Then
                Me.__Telekommunikationsart = New WLT_String()
            End If
            Return Me.__Telekommunikationsart
        End Get
        Set
            Me.__Telekommunikationsart = value
        End Set
    End Property
    
    ''' <summary>
    ''' Same create-on-read rule as Telekommunikationsart; merely inspecting the value adds an empty
    ''' element to the serialized form.
    ''' </summary>
    <System.Xml.Serialization.XmlIgnoreAttribute()>  _
    Public Property Telekommunikationszusatz() As WLT_String Implements _T_Telekommunikation.Telekommunikationszusatz
        Get
            If (Me.__Telekommunikationszusatz Is Nothing) Then
                Me.__Telekommunikationszusatz = New WLT_String()
            End If
            Return Me.__Telekommunikationszusatz
        End Get
        Set
            Me.__Telekommunikationszusatz = value
        End Set
    End Property
    
    <System.Xml.Serialization.XmlIgnoreAttribute()>  _
    Public Property Verbindung() As String Implements _T_Telekommunikation.Verbindung
        Get
            Return __Verbindung
        End Get
        Set
            __Verbindung = value
        End Set
    End Property
    
    ''' <summary>
    ''' Sets Verbindung through the property so the field starts non-Nothing.
    ''' </summary>
    Public Sub New()
        MyBase.New
        Me.Verbindung = String.Empty
    End Sub
    
    ''' <summary>
    ''' Only Telekommunikationsart is touched, which creates it when absent and lets it adjust
    ''' itself; Telekommunikationszusatz is left as it is.
    ''' </summary>
    Public Sub MakeSchemaCompliant()
        Me.Telekommunikationsart.MakeSchemaCompliant()
    End Sub
End Class

''' <summary>
''' Coded value: the text is the element content and the two version markers are XML attributes on
''' the same element.
''' </summary>
<System.SerializableAttribute(), _
 System.Runtime.InteropServices.GuidAttribute("E41CDE53-FAA4-4a22-8C78-28401D1DD4F6"), _
 System.Runtime.InteropServices.ClassInterfaceAttribute(System.Runtime.InteropServices.ClassInterfaceType.None), _
System.Runtime.InteropServices.ProgIdAttribute("SELVOLIO.NET.WIN.EHR.WLT_String"),  _
System.Xml.Serialization.XmlTypeAttribute(TypeName:="WLT_String", Namespace:="http://www.xjustiz.de"),  _
System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)>  _
Public Class WLT_String
    Implements _WLT_String
    
    ''' <summary>
    ''' Unqualified form writes the attribute with no namespace prefix; a Nothing value leaves the
    ''' attribute out.
    ''' </summary>
    <System.Xml.Serialization.XmlAttributeAttribute(AttributeName:="wl_version", Form:=System.Xml.Schema.XmlSchemaForm.Unqualified, DataType:="string", Namespace:="http://www.xjustiz.de"),  _
     System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)>  _
    Public __wl_version As String
    
    ''' <summary>
    ''' Same attribute rules as __wl_version.
    ''' </summary>
    <System.Xml.Serialization.XmlAttributeAttribute(AttributeName:="wl_fassung", Form:=System.Xml.Schema.XmlSchemaForm.Unqualified, DataType:="string", Namespace:="http://www.xjustiz.de"),  _
     System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)>  _
    Public __wl_fassung As String
    
    ''' <summary>
    ''' XmlText puts this string directly inside the element, so an element that holds an instance
    ''' looks like wl_version and wl_fassung attributes around the code text.
    ''' </summary>
    <System.Xml.Serialization.XmlTextAttribute(DataType:="string"),  _
     System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)>  _
    Public __Value As String
    
    <System.Xml.Serialization.XmlIgnoreAttribute()>  _
    Public Property wl_version() As String Implements _WLT_String.wl_version
        Get
            Return __wl_version
        End Get
        Set
            __wl_version = value
        End Set
    End Property
    
    <System.Xml.Serialization.XmlIgnoreAttribute()>  _
    Public Property wl_fassung() As String Implements _WLT_String.wl_fassung
        Get
            Return __wl_fassung
        End Get
        Set
            __wl_fassung = value
        End Set
    End Property
    
    Public Overloads Property Value() As String Implements _WLT_String.Value
        Get
            Return __Value
        End Get
        Set
            __Value = value
        End Set
    End Property
    
    Public Sub New()
        MyBase.New
    End Sub
    
    ''' <summary>
    ''' Makes no change to the value or the attributes; containers call it only to keep the
    ''' compliance pass uniform.
    ''' </summary>
    Public Sub MakeSchemaCompliant()
    End Sub
End Class

''' <summary>
''' Hearing record that is the root of the compliance pass; unlike the classes above it carries no
''' COM identity and implements no interface.
''' </summary>
<System.SerializableAttribute(),  _
System.Xml.Serialization.XmlTypeAttribute(TypeName:="T_Terminsdaten", Namespace:="http://www.xjustiz.de"),  _
System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)>  _
Public Class T_Terminsdaten
    
    ''' <summary>
    ''' Written as an empty element once it is non-Nothing, because Spruchkoerper has no members;
    ''' the compliance pass does not create it.
    ''' </summary>
    <System.Xml.Serialization.XmlElementAttribute(Type:=GetType(Spruchkoerper), ElementName:="Spruchkoerper", IsNullable:=false, Form:=System.Xml.Schema.XmlSchemaForm.Qualified, Namespace:="http://www.xjustiz.de"),  _
     System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)>  _
    Public __Spruchkoerper As Spruchkoerper
    
    ''' <summary>
    ''' The constructor sets the presence flag, so a new record writes Oeffentlich as false even
    ''' before anyone assigns it.
    ''' </summary>
    <System.Xml.Serialization.XmlElementAttribute(ElementName:="Oeffentlich", IsNullable:=false, Form:=System.Xml.Schema.XmlSchemaForm.Qualified, DataType:="boolean", Namespace:="http://www.xjustiz.de"),  _
     System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)>  _
    Public __Oeffentlich As Boolean
    
    ''' <summary>
    ''' Paired with __Oeffentlich through the field-name-plus-Specified convention; the Oeffentlich
    ''' setter and the constructor are the only places here that set it.
    ''' </summary>
    <System.Xml.Serialization.XmlIgnoreAttribute(),  _
     System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)>  _
    Public __OeffentlichSpecified As Boolean
    
    ''' <summary>
    ''' Created by the compliance pass, which also creates both of its children.
    ''' </summary>
    <System.Xml.Serialization.XmlElementAttribute(Type:=GetType(Terminsort), ElementName:="Terminsort", IsNullable:=false, Form:=System.Xml.Schema.XmlSchemaForm.Qualified, Namespace:="http://www.xjustiz.de"),  _
     System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)>  _
    Public __Terminsort As Terminsort
    
    ''' <summary>
    ''' Created by the compliance pass; a new Terminszeit already has date, time and two empty
    ''' strings filled in.
    ''' </summary>
    <System.Xml.Serialization.XmlElementAttribute(Type:=GetType(Terminszeit), ElementName:="Terminszeit", IsNullable:=false, Form:=System.Xml.Schema.XmlSchemaForm.Qualified, Namespace:="http://www.xjustiz.de"),  _
     System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)>  _
    Public __Terminszeit As Terminszeit
    
    <System.Xml.Serialization.XmlElementAttribute(Type:=GetType(WLT_String), ElementName:="Terminsart", IsNullable:=false, Form:=System.Xml.Schema.XmlSchemaForm.Qualified, Namespace:="http://www.xjustiz.de"),  _
     System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)>  _
    Public __Terminsart As WLT_String
    
    ''' <summary>
    ''' XmlElement on a collection writes each entry as a repeated Teilnehmer element directly
    ''' inside this record with no wrapper element; IsNullable True writes a Nothing entry as an
    ''' xsi:nil element.
    ''' </summary>
    <System.Xml.Serialization.XmlElementAttribute(Type:=GetType(Teilnehmer), ElementName:="Teilnehmer", IsNullable:=true, Form:=System.Xml.Schema.XmlSchemaForm.Qualified, Namespace:="http://www.xjustiz.de"),  _
     System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)>  _
    Public __TeilnehmerCollection As TeilnehmerCollection
    
    ''' <summary>
    ''' Every object-typed getter in this class follows the same rule: the first read stores a new
    ''' default instance, and from then on that instance is serialized.
    ''' </summary>
    <System.Xml.Serialization.XmlIgnoreAttribute()>  _
    Public Property Spruchkoerper() As Spruchkoerper
        Get
            If (Me.__Spruchkoerper Is Nothing) Then
                Me.__Spruchkoerper = New Spruchkoerper()
            End If
            Return Me.__Spruchkoerper
        End Get
        Set
            Me.__Spruchkoerper = value
        End Set
    End Property
    
    <System.Xml.Serialization.XmlIgnoreAttribute()>  _
    Public Property Oeffentlich() As Boolean
        Get
            Return __Oeffentlich
        End Get
        Set
            __Oeffentlich = value
            __OeffentlichSpecified = true
        End Set
    End Property
    
    <System.Xml.Serialization.XmlIgnoreAttribute()>  _
    Public Property Terminsort() As Terminsort
        Get
            If (Me.__Terminsort Is Nothing) Then
                Me.__Terminsort = New Terminsort()
            End If
            Return Me.__Terminsort
        End Get
        Set
            Me.__Terminsort = value
        End Set
    End Property
    
    <System.Xml.Serialization.XmlIgnoreAttribute()>  _
    Public Property Terminszeit() As Terminszeit
        Get
            If (Me.__Terminszeit Is Nothing) Then
                Me.__Terminszeit = New Terminszeit()
            End If
            Return Me.__Terminszeit
        End Get
        Set
            Me.__Terminszeit = value
        End Set
    End Property
    
    <System.Xml.Serialization.XmlIgnoreAttribute()>  _
    Public Property Terminsart() As WLT_String
        Get
            If (Me.__Terminsart Is Nothing) Then
                Me.__Terminsart = New WLT_String()
            End If
            Return Me.__Terminsart
        End Get
        Set
            Me.__Terminsart = value
        End Set
    End Property
    
    ''' <summary>
    ''' Returning a created collection lets callers Add without a null check; the compliance pass
    ''' relies on this before testing Count.
    ''' </summary>
    <System.Xml.Serialization.XmlIgnoreAttribute()>  _
    Public Property TeilnehmerCollection() As TeilnehmerCollection
        Get
            If (Me.__TeilnehmerCollection Is Nothing) Then
                Me.__TeilnehmerCollection = New TeilnehmerCollection()
            End If
            Return Me.__TeilnehmerCollection
        End Get
        Set
            Me.__TeilnehmerCollection = value
        End Set
    End Property
    
    ''' <summary>
    ''' Only the public-status flag needs a default here; the object-typed children are created
    ''' later by their getters.
    ''' </summary>
    Public Sub New()
        MyBase.New
        Me.__OeffentlichSpecified = true
    End Sub
    
    ''' <summary>
    ''' Children are made compliant top-down: place, time and kind first, then participants, so each
    ''' getter call creates its child before that child is adjusted.
    ''' </summary>
    Public Sub MakeSchemaCompliant()
        Me.Terminsort.MakeSchemaCompliant()
        Me.Terminszeit.MakeSchemaCompliant()
        Me.Terminsart.MakeSchemaCompliant()
        ' An empty collection gets exactly one new entry, which is made compliant at once; for
        ' example Count 0 becomes Count 1 with one default participant.
        If (Me.TeilnehmerCollection.Count = 0) Then
            Me.TeilnehmerCollection.Add().MakeSchemaCompliant()
        Else
            ' The manual enumerator loop does what For Each would do, casting each item to
            ' Teilnehmer so that class's own MakeSchemaCompliant runs; an item of any other type
            ' throws InvalidCastException.
            Dim _tmp As System.Collections.IEnumerator
            _tmp = Me.TeilnehmerCollection.GetEnumerator
            Try 
                Do While _tmp.MoveNext
                    CType(_tmp.Current,Teilnehmer).MakeSchemaCompliant()
                Loop
            Finally
                ' The enumerator is disposed only if it implements IDisposable, and the Finally
                ' block disposes it even when a participant's compliance call throws.
                If (TypeOf _tmp Is IDisposable) Then
                    CType(_tmp,IDisposable).Dispose()
                End If
            End Try
        End If
    End Sub
End Class

''' <summary>
''' Has no fields, so any non-Nothing instance serializes as an empty element.
''' </summary>
<System.SerializableAttribute(),  _
System.Xml.Serialization.XmlTypeAttribute(TypeName:="Spruchkoerper", Namespace:="http://www.xjustiz.de")>  _
Public Class Spruchkoerper
    
    Public Sub New()
        MyBase.New
    End Sub
    
    Public Sub MakeSchemaCompliant()
    End Sub
End Class

''' <summary>
''' Hearing location holding a court location and an on-site location, both created on demand.
''' </summary>
<System.SerializableAttribute(),  _
System.Xml.Serialization.XmlTypeAttribute(TypeName:="Terminsort", Namespace:="http://www.xjustiz.de")>  _
Public Class Terminsort
    
    ''' <summary>
    ''' Omitted while Nothing; reading Gerichtsort or running the compliance pass fills it.
    ''' </summary>
    <System.Xml.Serialization.XmlElementAttribute(Type:=GetType(Gerichtsort), ElementName:="Gerichtsort", IsNullable:=false, Form:=System.Xml.Schema.XmlSchemaForm.Qualified, Namespace:="http://www.xjustiz.de"),  _
     System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)>  _
    Public __Gerichtsort As Gerichtsort
    
    <System.Xml.Serialization.XmlElementAttribute(Type:=GetType(Lokaltermin), ElementName:="Lokaltermin", IsNullable:=false, Form:=System.Xml.Schema.XmlSchemaForm.Qualified, Namespace:="http://www.xjustiz.de"),  _
     System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)>  _
    Public __Lokaltermin As Lokaltermin
    
    <System.Xml.Serialization.XmlIgnoreAttribute()>  _
    Public Property Gerichtsort() As Gerichtsort
        Get
            If (Me.__Gerichtsort Is Nothing) Then
                Me.__Gerichtsort = New Gerichtsort()
            End If
            Return Me.__Gerichtsort
        End Get
        Set
            Me.__Gerichtsort = value
        End Set
    End Property
    
    <System.Xml.Serialization.XmlIgnoreAttribute()>  _
    Public Property Lokaltermin() As Lokaltermin
        Get
            If (Me.__Lokaltermin Is Nothing) Then
                Me.__Lokaltermin = New Lokaltermin()
            End If
            Return Me.__Lokaltermin
        End Get
        Set
            Me.__Lokaltermin = value
        End Set
    End Property
    
    Public Sub New()
        MyBase.New
    End Sub
    
    ''' <summary>
    ''' Reads both getters, so after this call both Gerichtsort and Lokaltermin exist and both
    ''' elements are serialized.
    ''' </summary>
    Public Sub MakeSchemaCompliant()
        Me.Gerichtsort.MakeSchemaCompliant()
        Me.Lokaltermin.MakeSchemaCompliant()
    End Sub
End Class

''' <summary>
''' Court location; the strings that stay Nothing are omitted from the XML, and Anschrift appears
''' once it has been read.
''' </summary>
<System.SerializableAttribute(),  _
System.Xml.Serialization.XmlTypeAttribute(TypeName:="Gerichtsort", Namespace:="http://www.xjustiz.de")>  _
Public Class Gerichtsort
    
    <System.Xml.Serialization.XmlElementAttribute(ElementName:="Gebaeude", IsNullable:=false, Form:=System.Xml.Schema.XmlSchemaForm.Qualified, DataType:="string", Namespace:="http://www.xjustiz.de"),  _
     System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)>  _
    Public __Gebaeude As String
    
    ''' <summary>
    ''' Created by the Anschrift getter only; MakeSchemaCompliant here does not read it, so a
    ''' Gerichtsort made by the compliance pass has no Anschrift element.
    ''' </summary>
    <System.Xml.Serialization.XmlElementAttribute(Type:=GetType(T_Anschrift), ElementName:="Anschrift", IsNullable:=false, Form:=System.Xml.Schema.XmlSchemaForm.Qualified, Namespace:="http://www.xjustiz.de"),  _
     System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)>  _
    Public __Anschrift As T_Anschrift
    
    <System.Xml.Serialization.XmlElementAttribute(ElementName:="Stockwerk", IsNullable:=false, Form:=System.Xml.Schema.XmlSchemaForm.Qualified, DataType:="string", Namespace:="http://www.xjustiz.de"),  _
     System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)>  _
    Public __Stockwerk As String
    
    <System.Xml.Serialization.XmlElementAttribute(ElementName:="Raum", IsNullable:=false, Form:=System.Xml.Schema.XmlSchemaForm.Qualified, DataType:="string", Namespace:="http://www.xjustiz.de"),  _
     System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)>  _
    Public __Raum As String
    
    <System.Xml.Serialization.XmlIgnoreAttribute()>  _
    Public Property Gebaeude() As String
        Get
            Return __Gebaeude
        End Get
        Set
            __Gebaeude = value
        End Set
    End Property
    
    <System.Xml.Serialization.XmlIgnoreAttribute()>  _
    Public Property Anschrift() As T_Anschrift
        Get
            If (Me.__Anschrift Is Nothing) Then
                Me.__Anschrift = New T_Anschrift()
            End If
            Return Me.__Anschrift
        End Get
        Set
            Me.__Anschrift = value
        End Set
    End Property
    
    <System.Xml.Serialization.XmlIgnoreAttribute()>  _
    Public Property Stockwerk() As String
        Get
            Return __Stockwerk
        End Get
        Set
            __Stockwerk = value
        End Set
    End Property
    
    <System.Xml.Serialization.XmlIgnoreAttribute()>  _
    Public Property Raum() As String
        Get
            Return __Raum
        End Get
        Set
            __Raum = value
        End Set
    End Property
    
    ''' <summary>
    ''' Only Raum gets a default, so a fresh instance writes an empty Raum element while Gebaeude
    ''' and Stockwerk stay out until set.
    ''' </summary>
    Public Sub New()
        MyBase.New
        Me.Raum = String.Empty
    End Sub
    
    ''' <summary>
    ''' Makes no changes; Anschrift is not created or checked here.
    ''' </summary>
    Public Sub MakeSchemaCompliant()
    End Sub
End Class

''' <summary>
''' On-site hearing location: a free-text description plus an address that is created on first read.
''' </summary>
<System.SerializableAttribute(),  _
System.Xml.Serialization.XmlTypeAttribute(TypeName:="Lokaltermin", Namespace:="http://www.xjustiz.de")>  _
Public Class Lokaltermin
    
    <System.Xml.Serialization.XmlElementAttribute(ElementName:="Beschreibung", IsNullable:=false, Form:=System.Xml.Schema.XmlSchemaForm.Qualified, DataType:="string", Namespace:="http://www.xjustiz.de"),  _
     System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)>  _
    Public __Beschreibung As String
    
    ''' <summary>
    ''' Same create-on-read behaviour as Gerichtsort's Anschrift; a Lokaltermin made by the
    ''' compliance pass has neither child filled in.
    ''' </summary>
    <System.Xml.Serialization.XmlElementAttribute(Type:=GetType(T_Anschrift), ElementName:="Anschrift", IsNullable:=false, Form:=System.Xml.Schema.XmlSchemaForm.Qualified, Namespace:="http://www.xjustiz.de"),  _
     System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)>  _
    Public __Anschrift As T_Anschrift
    
    <System.Xml.Serialization.XmlIgnoreAttribute()>  _
    Public Property Beschreibung() As String
        Get
            Return __Beschreibung
        End Get
        Set
            __Beschreibung = value
        End Set
    End Property
    
    <System.Xml.Serialization.XmlIgnoreAttribute()>  _
    Public Property Anschrift() As T_Anschrift
        Get
            If (Me.__Anschrift Is Nothing) Then
                Me.__Anschrift = New T_Anschrift()
            End If
            Return Me.__Anschrift
        End Get
        Set
            Me.__Anschrift = value
        End Set
    End Property
    
    Public Sub New()
        MyBase.New
    End Sub
    
    ''' <summary>
    ''' Makes no changes; neither Beschreibung nor Anschrift is filled in.
    ''' </summary>
    Public Sub MakeSchemaCompliant()
    End Sub
End Class

''' <summary>
''' Hearing time as separate date and time elements plus free text and a duration, with local and
''' UTC access to the date and time.
''' </summary>
<System.SerializableAttribute(),  _
System.Xml.Serialization.XmlTypeAttribute(TypeName:="Terminszeit", Namespace:="http://www.xjustiz.de")>  _
Public Class Terminszeit
    
    ''' <summary>
    ''' DataType date makes the serializer write only the calendar day, so any time of day held
    ''' here, such as the one from Date.Now, is dropped from the XML.
    ''' </summary>
    <System.Xml.Serialization.XmlElementAttribute(ElementName:="Terminsdatum", IsNullable:=false, Form:=System.Xml.Schema.XmlSchemaForm.Qualified, DataType:="date", Namespace:="http://www.xjustiz.de"),  _
     System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)>  _
    Public __Terminsdatum As Date
    
    <System.Xml.Serialization.XmlIgnoreAttribute(),  _
     System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)>  _
    Public __TerminsdatumSpecified As Boolean
    
    ''' <summary>
    ''' DataType time writes only the time of day, so the date part of this Date is not serialized.
    ''' </summary>
    <System.Xml.Serialization.XmlElementAttribute(ElementName:="Terminsuhrzeit", IsNullable:=false, Form:=System.Xml.Schema.XmlSchemaForm.Qualified, DataType:="time", Namespace:="http://www.xjustiz.de"),  _
     System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)>  _
    Public __Terminsuhrzeit As Date
    
    <System.Xml.Serialization.XmlIgnoreAttribute(),  _
     System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)>  _
    Public __TerminsuhrzeitSpecified As Boolean
    
    <System.Xml.Serialization.XmlElementAttribute(ElementName:="Terminszeitangabe", IsNullable:=false, Form:=System.Xml.Schema.XmlSchemaForm.Qualified, DataType:="string", Namespace:="http://www.xjustiz.de"),  _
     System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)>  _
    Public __Terminszeitangabe As String
    
    ''' <summary>
    ''' IsNullable True means a Nothing value is written as an element with xsi:nil="true" instead
    ''' of being omitted; the constructor sets String.Empty, which gives an empty element.
    ''' </summary>
    <System.Xml.Serialization.XmlElementAttribute(ElementName:="Terminsdauer", IsNullable:=true, Form:=System.Xml.Schema.XmlSchemaForm.Qualified, DataType:="duration", Namespace:="http://www.xjustiz.de"),  _
     System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)>  _
    Public __Terminsdauer As String
    
    <System.Xml.Serialization.XmlIgnoreAttribute()>  _
    Public Property Terminsdatum() As Date
        Get
            Return __Terminsdatum
        End Get
        Set
            __Terminsdatum = value
            __TerminsdatumSpecified = true
        End Set
    End Property
    
    ''' <summary>
    ''' Converts on both sides: the getter returns the stored local value as UTC, and the setter
    ''' stores the converted local value and sets the presence flag. In a zone one hour ahead of
    ''' UTC, setting 08:00 UTC stores 09:00, and reading returns 08:00 again; a value whose Kind is
    ''' already Local is stored unchanged.
    ''' </summary>
    <System.Xml.Serialization.XmlIgnoreAttribute()>  _
    Public Property TerminsdatumUtc() As Date
        Get
            Return __Terminsdatum.ToUniversalTime
        End Get
        Set
            __Terminsdatum = value.ToLocalTime
            __TerminsdatumSpecified = true
        End Set
    End Property
    
    <System.Xml.Serialization.XmlIgnoreAttribute()>  _
    Public Property Terminsuhrzeit() As Date
        Get
            Return __Terminsuhrzeit
        End Get
        Set
            __Terminsuhrzeit = value
            __TerminsuhrzeitSpecified = true
        End Set
    End Property
    
    ''' <summary>
    ''' Same local and UTC conversion as TerminsdatumUtc, applied to the time-of-day field.
    ''' </summary>
    <System.Xml.Serialization.XmlIgnoreAttribute()>  _
    Public Property TerminsuhrzeitUtc() As Date
        Get
            Return __Terminsuhrzeit.ToUniversalTime
        End Get
        Set
            __Terminsuhrzeit = value.ToLocalTime
            __TerminsuhrzeitSpecified = true
        End Set
    End Property
    
    <System.Xml.Serialization.XmlIgnoreAttribute()>  _
    Public Property Terminszeitangabe() As String
        Get
            Return __Terminszeitangabe
        End Get
        Set
            __Terminszeitangabe = value
        End Set
    End Property
    
    <System.Xml.Serialization.XmlIgnoreAttribute()>  _
    Public Property Terminsdauer() As String
        Get
            Return __Terminsdauer
        End Get
        Set
            __Terminsdauer = value
        End Set
    End Property
    
    ''' <summary>
    ''' Assigning through the setters also sets both presence flags, so a new instance serializes
    ''' today's date and the current time until a caller changes them.
    ''' </summary>
    Public Sub New()
        MyBase.New
        Me.Terminsdatum = Date.Now
        Me.Terminsuhrzeit = Date.Now
        Me.Terminszeitangabe = String.Empty
        Me.Terminsdauer = String.Empty
    End Sub
    
    ''' <summary>
    ''' Makes no changes; every element already has its default from the constructor.
    ''' </summary>
    Public Sub MakeSchemaCompliant()
    End Sub
End Class

''' <summary>
''' Participant entry that adds summons timing and a note to the members it inherits from
''' T_Ref_Rolle.
''' </summary>
<System.SerializableAttribute(),  _
System.Xml.Serialization.XmlTypeAttribute(TypeName:="Teilnehmer", Namespace:="http://www.xjustiz.de")>  _
Public Class Teilnehmer
    Inherits T_Ref_Rolle
    
    ''' <summary>
    ''' IsNullable True means a Nothing Ladungszeit is written as an xsi:nil element rather than
    ''' left out.
    ''' </summary>
    <System.Xml.Serialization.XmlElementAttribute(Type:=GetType(Ladungszeit), ElementName:="Ladungszeit", IsNullable:=true, Form:=System.Xml.Schema.XmlSchemaForm.Qualified, Namespace:="http://www.xjustiz.de"),  _
     System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)>  _
    Public __Ladungszeit As Ladungszeit
    
    ''' <summary>
    ''' Left Nothing by default, so the element is omitted until a value is assigned.
    ''' </summary>
    <System.Xml.Serialization.XmlElementAttribute(ElementName:="Ladungszusatz", IsNullable:=false, Form:=System.Xml.Schema.XmlSchemaForm.Qualified, DataType:="string", Namespace:="http://www.xjustiz.de"),  _
     System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)>  _
    Public __Ladungszusatz As String
    
    ''' <summary>
    ''' The first read creates a Ladungszeit whose constructor fills in the current date and time,
    ''' so those values are serialized once this getter has run.
    ''' </summary>
    <System.Xml.Serialization.XmlIgnoreAttribute()>  _
    Public Property Ladungszeit() As Ladungszeit
        Get
            If (Me.__Ladungszeit Is Nothing) Then
                Me.__Ladungszeit = New Ladungszeit()
            End If
            Return Me.__Ladungszeit
        End Get
        Set
            Me.__Ladungszeit = value
        End Set
    End Property
    
    <System.Xml.Serialization.XmlIgnoreAttribute()>  _
    Public Property Ladungszusatz() As String
        Get
            Return __Ladungszusatz
        End Get
        Set
            __Ladungszusatz = value
        End Set
    End Property
    
    Public Sub New()
        MyBase.New
    End Sub
    
    ''' <summary>
    ''' Declared Overloads rather than Overrides, so this version runs only when the call is made
    ''' through a Teilnehmer-typed reference, as in the cast loop in T_Terminsdaten. The base call
    ''' runs first, then Ladungszeit is created when absent and adjusted.
    ''' </summary>
    Public Overloads Sub MakeSchemaCompliant()
        MyBase.MakeSchemaCompliant()
        Me.Ladungszeit.MakeSchemaCompliant()
    End Sub
End Class

''' <summary>
''' Summons time, built like Terminszeit: date and time as separate elements plus free text and a
''' duration.
''' </summary>
<System.SerializableAttribute(),  _
System.Xml.Serialization.XmlTypeAttribute(TypeName:="Ladungszeit", Namespace:="http://www.xjustiz.de")>  _
Public Class Ladungszeit
    
    ''' <summary>
    ''' Only the calendar day is serialized because of DataType date; the presence flag comes from
    ''' the setter.
    ''' </summary>
    <System.Xml.Serialization.XmlElementAttribute(ElementName:="Ladungsdatum", IsNullable:=false, Form:=System.Xml.Schema.XmlSchemaForm.Qualified, DataType:="date", Namespace:="http://www.xjustiz.de"),  _
     System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)>  _
    Public __Ladungsdatum As Date
    
    <System.Xml.Serialization.XmlIgnoreAttribute(),  _
     System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)>  _
    Public __LadungsdatumSpecified As Boolean
    
    ''' <summary>
    ''' Only the time of day is serialized because of DataType time.
    ''' </summary>
    <System.Xml.Serialization.XmlElementAttribute(ElementName:="Ladungsuhrzeit", IsNullable:=false, Form:=System.Xml.Schema.XmlSchemaForm.Qualified, DataType:="time", Namespace:="http://www.xjustiz.de"),  _
     System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)>  _
    Public __Ladungsuhrzeit As Date
    
    <System.Xml.Serialization.XmlIgnoreAttribute(),  _
     System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)>  _
    Public __LadungsuhrzeitSpecified As Boolean
    
    <System.Xml.Serialization.XmlElementAttribute(ElementName:="Ladungszeitangabe", IsNullable:=false, Form:=System.Xml.Schema.XmlSchemaForm.Qualified, DataType:="string", Namespace:="http://www.xjustiz.de"),  _
     System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)>  _
    Public __Ladungszeitangabe As String
    
    ''' <summary>
    ''' A Nothing value becomes an xsi:nil element, while the constructor's String.Empty gives an
    ''' empty element.
    ''' </summary>
    <System.Xml.Serialization.XmlElementAttribute(ElementName:="Ladungsdauer", IsNullable:=true, Form:=System.Xml.Schema.XmlSchemaForm.Qualified, DataType:="duration", Namespace:="http://www.xjustiz.de"),  _
     System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)>  _
    Public __Ladungsdauer As String
    
    <System.Xml.Serialization.XmlIgnoreAttribute()>  _
    Public Property Ladungsdatum() As Date
        Get
            Return __Ladungsdatum
        End Get
        Set
            __Ladungsdatum = value
            __LadungsdatumSpecified = true
        End Set
    End Property
    
    ''' <summary>
    ''' Same UTC conversion rule as TerminsdatumUtc: the getter converts to UTC, the setter converts
    ''' to local time before storing and sets the presence flag.
    ''' </summary>
    <System.Xml.Serialization.XmlIgnoreAttribute()>  _
    Public Property LadungsdatumUtc() As Date
        Get
            Return __Ladungsdatum.ToUniversalTime
        End Get
        Set
            __Ladungsdatum = value.ToLocalTime
            __LadungsdatumSpecified = true
        End Set
    End Property
    
    <System.Xml.Serialization.XmlIgnoreAttribute()>  _
    Public Property Ladungsuhrzeit() As Date
        Get
            Return __Ladungsuhrzeit
        End Get
        Set
            __Ladungsuhrzeit = value
            __LadungsuhrzeitSpecified = true
        End Set
    End Property
    
    ''' <summary>
    ''' Same UTC conversion rule, applied to the summons time-of-day field.
    ''' </summary>
    <System.Xml.Serialization.XmlIgnoreAttribute()>  _
    Public Property LadungsuhrzeitUtc() As Date
        Get
            Return __Ladungsuhrzeit.ToUniversalTime
        End Get
        Set
            __Ladungsuhrzeit = value.ToLocalTime
            __LadungsuhrzeitSpecified = true
        End Set
    End Property
    
    <System.Xml.Serialization.XmlIgnoreAttribute()>  _
    Public Property Ladungszeitangabe() As String
        Get
            Return __Ladungszeitangabe
        End Get
        Set
            __Ladungszeitangabe = value
        End Set
    End Property
    
    <System.Xml.Serialization.XmlIgnoreAttribute()>  _
    Public Property Ladungsdauer() As String
        Get
            Return __Ladungsdauer
        End Get
        Set
            __Ladungsdauer = value
        End Set
    End Property
    
    ''' <summary>
    ''' Setting the values through the properties also sets both presence flags, so a default
    ''' summons time carries the current date and time.
    ''' </summary>
    Public Sub New()
        MyBase.New
        Me.Ladungsdatum = Date.Now
        Me.Ladungsuhrzeit = Date.Now
        Me.Ladungszeitangabe = String.Empty
        Me.Ladungsdauer = String.Empty
    End Sub
    
    ''' <summary>
    ''' Makes no changes; the constructor already supplies every element.
    ''' </summary>
    Public Sub MakeSchemaCompliant()
    End Sub
End Class
