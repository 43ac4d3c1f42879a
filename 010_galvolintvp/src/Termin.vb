' Wraps one Termin element holding a Terminsdaten child and a Fortsetzungsterminsdaten child, each
' created on first read of its property. Unlike the neighbouring types, it declares no Guid, no
' ProgId and no interface.
Imports System.Xml.Serialization

<Serializable(), _
XmlType(TypeName:="Termin", Namespace:="http://www.xjustiz.de")> _
Public Class Termin
    
#Region "Private Members"

    ''' <summary>
    ''' Both children are non-nullable elements, so each is written only once its field holds an
    ''' object.
    ''' </summary>
    <XmlElement(Type:=GetType(T_Terminsdaten), ElementName:="Terminsdaten", IsNullable:=False, form:=system.xml.schema.xmlschemaform.Qualified, Namespace:="http://www.xjustiz.de"), _
    System.ComponentModel.EditorBrowsable(System.ComponentModel.EditorBrowsableState.Advanced)> _
    Public __Terminsdaten As T_Terminsdaten

    <XmlElement(Type:=GetType(T_Fortsetzungsterminsdaten), ElementName:="Fortsetzungsterminsdaten", IsNullable:=False, form:=system.xml.schema.xmlschemaform.Qualified, Namespace:="http://www.xjustiz.de"), _
    System.ComponentModel.EditorBrowsable(System.ComponentModel.EditorBrowsableState.Advanced)> _
    Public __Fortsetzungsterminsdaten As T_Fortsetzungsterminsdaten
    
#End Region

#Region "NET-Framework constructors"
    Public Sub New()
        MyBase.New()

    End Sub
#End Region

#Region "NET-Framework properties" 
    <XmlIgnore()> _
    Public Property Terminsdaten() As T_Terminsdaten
        Get
            ' A read alone creates the child and therefore adds it to the output.
            If __Terminsdaten Is Nothing Then __Terminsdaten = New T_Terminsdaten
            Return __Terminsdaten
        End Get
        Set(ByVal value As T_Terminsdaten)
            __Terminsdaten = value
        End Set
    End Property

    <XmlIgnore()> _
    Public Property Fortsetzungsterminsdaten() As T_Fortsetzungsterminsdaten
        Get
            If __Fortsetzungsterminsdaten Is Nothing Then __Fortsetzungsterminsdaten = New T_Fortsetzungsterminsdaten
            Return __Fortsetzungsterminsdaten
        End Get
        Set(ByVal value As T_Fortsetzungsterminsdaten)
            __Fortsetzungsterminsdaten = value
        End Set
    End Property
#End Region

#Region "NET-Framework methods"
    ''' <summary>
    ''' This call creates and fills both children. Afterwards the Termin serializes with both
    ''' Terminsdaten and Fortsetzungsterminsdaten present, even if the caller only meant to set one
    ''' of them.
    ''' </summary>
    Public Sub MakeSchemaCompliant()
        ' Alle Komplextypen des Schemas, die Mindestoccurs = 1 haben, werden hier ggf. neu instanziiert [Mindestanzahl = 1]

        Me.Terminsdaten.MakeSchemaCompliant()
        Me.Fortsetzungsterminsdaten.MakeSchemaCompliant()

    End Sub
#End Region


End Class
