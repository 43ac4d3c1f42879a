Imports System.Windows.Forms
Imports System.Xml
Imports System.Xml.Schema
Imports System.Xml.Serialization
Imports System.ComponentModel


''' <summary>
''' generated class for XJustini schema definitions
''' </summary>
<System.Serializable(), _
    XmlType(TypeName:="Gruendungsmetadaten", Namespace:="http://www.xjustiz.de")> _
Public Class Gruendungsmetadaten


    ''' <summary>
    ''' Urkundsperson, die zur Gründung eintragungsbefugt ist
    ''' </summary>  
    <XmlElement(ElementName:="Urkundsperson", Type:=GetType(T_Ref_Rolle), IsNullable:=False, Form:=XmlSchemaForm.Qualified, Namespace:="http://www.xjustiz.de"), EditorBrowsable(EditorBrowsableState.Advanced)> _
    Public __Urkundsperson As T_Ref_Rolle
    ''' <summary>
    ''' Datum der Gründung
    ''' </summary>  
    <XmlElement(ElementName:="Gruendungsdatum", IsNullable:=False, Form:=XmlSchemaForm.Qualified, DataType:="date", Namespace:="http://www.xjustiz.de"), EditorBrowsable(EditorBrowsableState.Advanced)> _
    Public __Gruendungsdatum As System.DateTime
    ''' <summary>
    ''' This is the Specified flag for Gruendungsdatum. The constructor sets it to True.
    ''' </summary>
    <XmlIgnore(), EditorBrowsable(EditorBrowsableState.Advanced)> _
    Public __GruendungsdatumSpecified As Boolean


    ''' <summary>
    ''' Urkundsperson, die zur Gründung eintragungsbefugt ist
    ''' </summary>  
    <XmlIgnore()> _
    Public Property Urkundsperson() As T_Ref_Rolle
        Get
            ' A read creates an empty T_Ref_Rolle, which then appears in the XML.
            If (Me.__Urkundsperson Is Nothing) Then
                Me.__Urkundsperson = New T_Ref_Rolle
            End If
            Return Me.__Urkundsperson
        End Get
        Set(ByVal Value As T_Ref_Rolle)
            Me.__Urkundsperson = Value
        End Set
    End Property

    ''' <summary>
    ''' Datum der Gründung
    ''' </summary>  
    <XmlIgnore()> _
    Public Property Gruendungsdatum() As System.DateTime
        Get
            Return Me.__Gruendungsdatum
        End Get
        Set(ByVal Value As System.DateTime)
            Me.__Gruendungsdatum = Value
            Me.__GruendungsdatumSpecified = True
        End Set
    End Property

    ''' <summary>
    ''' Datum der Gründung, UTC-Konvertierung
    ''' </summary>  
    <XmlIgnore()> _
    Public Property GruendungsdatumUtc() As System.DateTime
        Get
            Return Me.__Gruendungsdatum.ToUniversalTime()
        End Get
        Set(ByVal Value As System.DateTime)
            Me.__Gruendungsdatum = Value.ToLocalTime()
            Me.__GruendungsdatumSpecified = True
        End Set
    End Property


    ''' <summary>
    ''' Constructor
    ''' </summary>
    Public Sub New()
        MyBase.New()

        ' Setting this through the property marks the date as specified, so every new instance
        ' writes the current date as Gruendungsdatum. That stays true until
        ' __GruendungsdatumSpecified is cleared or another date is set.
        Me.Gruendungsdatum = System.DateTime.Now
    End Sub

    ''' <summary>
    ''' use, if you want an xjustiz-compliant XML-Document
    ''' </summary>
    Public Sub MakeSchemaCompliant()

        '//nothing is to do

    End Sub
End Class
