Option Explicit On 
Option Strict On
Imports System.Xml.Serialization

''' <summary>
''' Klasse für die Mitteilungsart
''' </summary>
<System.Serializable(), _
System.Xml.Serialization.XmlTypeAttribute(TypeName:="WL_Mitteilungsart", Namespace:="http://www.xjustiz.de"), _
System.ComponentModel.EditorBrowsable(System.ComponentModel.EditorBrowsableState.Advanced)> _
Public Class WL_Mitteilungsart
    Inherits WLT_String

    ''' <remarks/>
    <System.Xml.Serialization.XmlAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified, AttributeName:="wl_version", Namespace:="http://www.xjustiz.de", DataType:="string"), System.ComponentModel.EditorBrowsable(System.ComponentModel.EditorBrowsableState.Advanced)> Public __wl_version As String

    ''' <remarks/>
    <System.Xml.Serialization.XmlAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified, AttributeName:="wl_fassung", Namespace:="http://www.xjustiz.de", DataType:="string"), System.ComponentModel.EditorBrowsable(System.ComponentModel.EditorBrowsableState.Advanced)> Public __wl_fassung As String

    ''' <remarks/>
    <System.Xml.Serialization.XmlText(DataType:="string"), System.ComponentModel.EditorBrowsable(System.ComponentModel.EditorBrowsableState.Advanced)> Public __Value As String

    ''' <remarks/>
    <System.Xml.Serialization.XmlIgnore()> _
    Public Property wl_version() As String
        Get
            ' CType to String on a String field performs no conversion, so the getter returns the
            ' stored reference as it is, including Nothing if someone assigned it.
            Return CType(__wl_version, String)
        End Get
        Set(ByVal Value As String)
            __wl_version = Value
        End Set
    End Property

    ''' <remarks/>
    <System.Xml.Serialization.XmlIgnore()> _
    Public Property wl_fassung() As String
        Get
            Return CType(__wl_fassung, String)
        End Get
        Set(ByVal Value As String)
            __wl_fassung = Value
        End Set
    End Property

    ''' <remarks/>
    <System.Xml.Serialization.XmlIgnore()> _
    Public Property Value() As String
        Get
            ' The backing field is marked XmlText, so this string becomes the element's text
            ' content rather than a child element or attribute.
            Return CType(__Value, String)
        End Get
        Set(ByVal Value As String)
            __Value = Value
        End Set
    End Property

    ''' <summary>
    ''' The XmlSerializer builds instances through this parameterless constructor before it applies
    ''' the attributes it reads.
    ''' </summary>
    Public Sub New()
        MyBase.New()

        ' Because deserialization starts from these presets, a document with no wl_version or
        ' wl_fassung attribute still yields "1.0" and "0". On output both attributes are written
        ' unless they have been set to Nothing.
        Me.wl_version = "1.0"
        Me.wl_fassung = "0"
    End Sub

    ''' <summary>
    ''' Declared Overloads with the base signature, so it hides rather than overrides. A call made
    ''' through a WLT_String reference runs the base method directly, and this version adds nothing
    ''' before delegating.
    ''' </summary>
    Public Overloads Sub MakeSchemaCompliant()

        MyBase.MakeSchemaCompliant()
    End Sub

End Class

''' <summary>
''' Klasse für die Angaben zum Gericht
''' </summary>
<System.Serializable(), _
System.Xml.Serialization.XmlTypeAttribute(TypeName:="WL_Gerichte", Namespace:="http://www.xjustiz.de"), _
System.ComponentModel.EditorBrowsable(System.ComponentModel.EditorBrowsableState.Advanced)> _
Public Class WL_Gerichte
    Inherits WLT_Gerichte

    ''' <remarks/>
    <System.Xml.Serialization.XmlAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified, AttributeName:="wl_version", Namespace:="http://www.xjustiz.de", DataType:="string"), System.ComponentModel.EditorBrowsable(System.ComponentModel.EditorBrowsableState.Advanced)> Public __wl_version As String

    ''' <remarks/>
    <System.Xml.Serialization.XmlAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified, AttributeName:="wl_fassung", Namespace:="http://www.xjustiz.de", DataType:="string"), System.ComponentModel.EditorBrowsable(System.ComponentModel.EditorBrowsableState.Advanced)> Public __wl_fassung As String

    ''' <remarks/>
    <System.Xml.Serialization.XmlElement(Form:=System.Xml.Schema.XmlSchemaForm.Qualified, ElementName:="Gerichtskennzahl", Namespace:="http://www.xjustiz.de", IsNullable:=False), System.ComponentModel.EditorBrowsable(System.ComponentModel.EditorBrowsableState.Advanced)> Public __Gerichtskennzahl As galvolin.tvp.Gerichtskennzahl
    ''' <summary>
    ''' Follows the XmlSerializer rule of member name plus "Specified". While this is False the
    ''' Gerichtskennzahl element is left out of the output, and on reading the serializer sets it
    ''' True when the element is present.
    ''' </summary>
    <System.Xml.Serialization.XmlIgnore(), System.ComponentModel.EditorBrowsable(System.ComponentModel.EditorBrowsableState.Advanced)> Public __GerichtskennzahlSpecified As Boolean

    ''' <remarks/>
    <System.Xml.Serialization.XmlIgnore()> _
    Public Property wl_version() As String
        Get
            Return CType(__wl_version, String)
        End Get
        Set(ByVal Value As String)
            __wl_version = Value
        End Set
    End Property

    ''' <remarks/>
    <System.Xml.Serialization.XmlIgnore()> _
    Public Property wl_fassung() As String
        Get
            Return CType(__wl_fassung, String)
        End Get
        Set(ByVal Value As String)
            __wl_fassung = Value
        End Set
    End Property

    ''' <remarks/>
    <System.Xml.Serialization.XmlIgnore()> _
    Public Property Gerichtskennzahl() As galvolin.tvp.Gerichtskennzahl
        Get
            Return CType(__Gerichtskennzahl, galvolin.tvp.Gerichtskennzahl)
        End Get
        Set(ByVal Value As galvolin.tvp.Gerichtskennzahl)
            __Gerichtskennzahl = Value
            ' Any assignment through the property flags the element for output, even when the
            ' value assigned is the type's default.
            __GerichtskennzahlSpecified = True
        End Set
    End Property

    Public Sub New()
        MyBase.New()

        ' These calls reach the fields declared in this class, which shadow the same-named fields
        ' of WLT_Gerichte. The base constructor has already run and set only its own string
        ' Gerichtskennzahl to empty.
        Me.wl_version = "1.1"
        Me.wl_fassung = "0"
        ' Set on the field directly, not through the property, so the element is flagged for
        ' output while __Gerichtskennzahl still holds its type's default value.
        __GerichtskennzahlSpecified = True
    End Sub

    ''' <summary>
    ''' The base here is WLT_Gerichte, whose MakeSchemaCompliant is empty, so this call changes
    ''' nothing at either level.
    ''' </summary>
    Public Overloads Sub MakeSchemaCompliant()

        MyBase.MakeSchemaCompliant()
    End Sub

End Class

''' <summary>
''' Klasse für den Sendungsinhalt
''' </summary>
<System.Serializable(), _
System.Xml.Serialization.XmlTypeAttribute(TypeName:="WL_Sendungsinhalt", Namespace:="http://www.xjustiz.de"), _
System.ComponentModel.EditorBrowsable(System.ComponentModel.EditorBrowsableState.Advanced)> _
Public Class WL_Sendungsinhalt
    Inherits WLT_String

    ''' <remarks/>
    <System.Xml.Serialization.XmlAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified, AttributeName:="wl_version", Namespace:="http://www.xjustiz.de", DataType:="string"), System.ComponentModel.EditorBrowsable(System.ComponentModel.EditorBrowsableState.Advanced)> Public __wl_version As String

    ''' <remarks/>
    <System.Xml.Serialization.XmlAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified, AttributeName:="wl_fassung", Namespace:="http://www.xjustiz.de", DataType:="string"), System.ComponentModel.EditorBrowsable(System.ComponentModel.EditorBrowsableState.Advanced)> Public __wl_fassung As String

    ''' <remarks/>
    <System.Xml.Serialization.XmlText(DataType:="string"), System.ComponentModel.EditorBrowsable(System.ComponentModel.EditorBrowsableState.Advanced)> Public __Value As String

    ''' <remarks/>
    <System.Xml.Serialization.XmlIgnore()> _
    Public Property wl_version() As String
        Get
            Return CType(__wl_version, String)
        End Get
        Set(ByVal Value As String)
            __wl_version = Value
        End Set
    End Property

    ''' <remarks/>
    <System.Xml.Serialization.XmlIgnore()> _
    Public Property wl_fassung() As String
        Get
            Return CType(__wl_fassung, String)
        End Get
        Set(ByVal Value As String)
            __wl_fassung = Value
        End Set
    End Property

    ''' <remarks/>
    <System.Xml.Serialization.XmlIgnore()> _
    Public Property Value() As String
        Get
            Return CType(__Value, String)
        End Get
        Set(ByVal Value As String)
            __Value = Value
        End Set
    End Property

    Public Sub New()
        MyBase.New()

        ' Same presets as WL_Mitteilungsart; only the XML type name written for this class
        ' differs.
        Me.wl_version = "1.0"
        Me.wl_fassung = "0"
    End Sub

    Public Overloads Sub MakeSchemaCompliant()

        MyBase.MakeSchemaCompliant()
    End Sub

End Class



''' <summary>
''' Klasse, die die Kennzeichnung des genutzten Gerichtes enthält
''' </summary>
<System.Serializable(), _
System.Runtime.InteropServices.Guid("93FF0682-D799-4c11-953A-BAA815F8CE72"), _
System.Runtime.InteropServices.ClassInterface(System.Runtime.InteropServices.ClassInterfaceType.None), _
System.Runtime.InteropServices.ProgId("SELVOLIO.NET.WIN.EHR.WLT_Gerichte"), _
System.Xml.Serialization.XmlTypeAttribute(TypeName:="WLT_Gerichte", Namespace:="http://www.xjustiz.de"), _
System.ComponentModel.EditorBrowsable(System.ComponentModel.EditorBrowsableState.Advanced)> _
Public Class WLT_Gerichte
    Implements _WLT_Gerichte

    ''' <remarks/>
    <System.Xml.Serialization.XmlAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified, AttributeName:="wl_version", Namespace:="http://www.xjustiz.de", DataType:="string"), System.ComponentModel.EditorBrowsable(System.ComponentModel.EditorBrowsableState.Advanced)> Public __wl_version As String
    ''' <remarks/>
    <System.Xml.Serialization.XmlAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified, AttributeName:="wl_fassung", Namespace:="http://www.xjustiz.de", DataType:="string"), System.ComponentModel.EditorBrowsable(System.ComponentModel.EditorBrowsableState.Advanced)> Public __wl_fassung As String
    ''' <remarks/>
    <System.Xml.Serialization.XmlElement(Form:=System.Xml.Schema.XmlSchemaForm.Qualified, ElementName:="Gerichtskennzahl", Namespace:="http://www.xjustiz.de", DataType:="string", IsNullable:=False), System.ComponentModel.EditorBrowsable(System.ComponentModel.EditorBrowsableState.Advanced)> Public __Gerichtskennzahl As String

    ''' <remarks/>
    <System.Xml.Serialization.XmlIgnore()> _
    Public Property wl_version() As String
        Get
            Return CType(__wl_version, String)
        End Get
        Set(ByVal Value As String)
            __wl_version = Value
        End Set
    End Property

    ''' <remarks/>
    <System.Xml.Serialization.XmlIgnore()> _
    Public Property wl_fassung() As String
        Get
            Return CType(__wl_fassung, String)
        End Get
        Set(ByVal Value As String)
            __wl_fassung = Value
        End Set
    End Property

    ''' <remarks/>
    <System.Xml.Serialization.XmlIgnore()> _
    Public Overloads Property Gerichtskennzahl() As String Implements _WLT_Gerichte.Gerichtskennzahl
        Get
            ' Implements the Gerichtskennzahl member of _WLT_Gerichte. With
            ' ClassInterfaceType.None, COM clients reach this value only through that interface,
            ' not through an automatic class interface.
            Return CType(__Gerichtskennzahl, String)
        End Get
        Set(ByVal Value As String)
            __Gerichtskennzahl = Value
        End Set
    End Property

    ''' <summary>
    ''' Neither wl_version nor wl_fassung is preset here, so for a plain WLT_Gerichte both fields
    ''' stay Nothing and the serializer writes neither attribute.
    ''' </summary>
    Public Sub New()
        MyBase.New()

        ' An empty string instead of Nothing matters because of IsNullable False: Nothing would
        ' drop the Gerichtskennzahl element entirely, while an empty string writes an empty
        ' element.
        Me.Gerichtskennzahl = String.Empty
    End Sub

    ''' <summary>
    ''' Empty, so no value is checked or adjusted; WL_Gerichte still routes its own
    ''' MakeSchemaCompliant through this method.
    ''' </summary>
    Public Overloads Sub MakeSchemaCompliant()

    End Sub

End Class

''' <summary>
''' Klasse für die Terminsart
''' </summary>
<System.Serializable(), _
System.Xml.Serialization.XmlTypeAttribute(TypeName:="WL_Terminsart", Namespace:="http://www.xjustiz.de"), _
System.ComponentModel.EditorBrowsable(System.ComponentModel.EditorBrowsableState.Advanced)> _
Public Class WL_Terminsart
    Inherits WLT_String

    ''' <remarks/>
    <System.Xml.Serialization.XmlAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified, AttributeName:="wl_version", Namespace:="http://www.xjustiz.de", DataType:="string"), System.ComponentModel.EditorBrowsable(System.ComponentModel.EditorBrowsableState.Advanced)> Public __wl_version As String

    ''' <remarks/>
    <System.Xml.Serialization.XmlAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified, AttributeName:="wl_fassung", Namespace:="http://www.xjustiz.de", DataType:="string"), System.ComponentModel.EditorBrowsable(System.ComponentModel.EditorBrowsableState.Advanced)> Public __wl_fassung As String

    ''' <remarks/>
    <System.Xml.Serialization.XmlText(DataType:="string"), System.ComponentModel.EditorBrowsable(System.ComponentModel.EditorBrowsableState.Advanced)> Public __Value As String

    ''' <remarks/>
    <System.Xml.Serialization.XmlIgnore()> _
    Public Property wl_version() As String
        Get
            Return CType(__wl_version, String)
        End Get
        Set(ByVal Value As String)
            __wl_version = Value
        End Set
    End Property

    ''' <remarks/>
    <System.Xml.Serialization.XmlIgnore()> _
    Public Property wl_fassung() As String
        Get
            Return CType(__wl_fassung, String)
        End Get
        Set(ByVal Value As String)
            __wl_fassung = Value
        End Set
    End Property

    ''' <remarks/>
    <System.Xml.Serialization.XmlIgnore()> _
    Public Property Value() As String
        Get
            Return CType(__Value, String)
        End Get
        Set(ByVal Value As String)
            __Value = Value
        End Set
    End Property

    Public Sub New()
        MyBase.New()

        ' Presets wl_version to "1.2", unlike the "1.0" of the other WLT_String wrappers in this
        ' file. Changing it changes the attribute written for every new instance and the default
        ' kept when a read document lacks the attribute.
        Me.wl_version = "1.2"
        Me.wl_fassung = "0"
    End Sub

    Public Overloads Sub MakeSchemaCompliant()

        MyBase.MakeSchemaCompliant()
    End Sub

End Class
