Imports System.Windows.Forms
Imports System.Xml
Imports System.Xml.Schema
Imports System.Xml.Serialization
Imports System.ComponentModel


''' <summary>
''' generated class for XJustini schema definitions
''' </summary>
<System.Serializable(), _
    System.Runtime.InteropServices.Guid("3086AFF4-4312-4009-8EC8-738EA4DB81ED"), _
    System.Runtime.InteropServices.ClassInterface(System.Runtime.InteropServices.ClassInterfaceType.None), _
    System.Runtime.InteropServices.ProgId("SELVOLIO.NET.WIN.EHR.Allgemeine_Vertretungsregelung"), _
    XmlType(TypeName:="Allgemeine_Vertretungsregelung", Namespace:="http://www.xjustiz.de")> _
Public Class Allgemeine_Vertretungsregelung

    Implements _Allgemeine_Vertretungsregelung


    ''' <summary>
    ''' Informationen über die Art und Weise der Vertretungsbefugnis des Rechtsträgers
    ''' </summary>  
    <XmlElement(ElementName:="Vertretungsbefugnis", Type:=GetType(WLT_String), IsNullable:=False, Form:=XmlSchemaForm.Qualified, Namespace:="http://www.xjustiz.de"), EditorBrowsable(EditorBrowsableState.Advanced)> _
    Public __Vertretungsbefugnis As WLT_String
    ''' <summary>
    ''' Angabe, ob die Befreiung von § 181 BGB erteilt wurde/erteilt wird
    ''' </summary>  
    <XmlElement(ElementName:="Befreiung_von_181BGB", Type:=GetType(T_Befreiung_von_181BGB), IsNullable:=False, Form:=XmlSchemaForm.Qualified, Namespace:="http://www.xjustiz.de"), EditorBrowsable(EditorBrowsableState.Advanced)> _
    Public __Befreiung_von_181BGB As T_Befreiung_von_181BGB


    ''' <summary>
    ''' Informationen über die Art und Weise der Vertretungsbefugnis des Rechtsträgers
    ''' </summary>  
    <XmlIgnore()> _
    Public Property Vertretungsbefugnis() As WLT_String Implements _Allgemeine_Vertretungsregelung.Vertretungsbefugnis
        Get
            ' A read creates an empty WLT_String, which is then serialized.
            If (Me.__Vertretungsbefugnis Is Nothing) Then
                Me.__Vertretungsbefugnis = New WLT_String
            End If
            Return Me.__Vertretungsbefugnis
        End Get
        Set(ByVal Value As WLT_String)
            Me.__Vertretungsbefugnis = Value
        End Set
    End Property

    ''' <summary>
    ''' Angabe, ob die Befreiung von § 181 BGB erteilt wurde/erteilt wird
    ''' </summary>  
    <XmlIgnore()> _
    Public Property Befreiung_von_181BGB() As T_Befreiung_von_181BGB Implements _Allgemeine_Vertretungsregelung.Befreiung_von_181BGB
        Get
            ' A read creates an empty T_Befreiung_von_181BGB, and that element is then written.
            If (Me.__Befreiung_von_181BGB Is Nothing) Then
                Me.__Befreiung_von_181BGB = New T_Befreiung_von_181BGB
            End If
            Return Me.__Befreiung_von_181BGB
        End Get
        Set(ByVal Value As T_Befreiung_von_181BGB)
            Me.__Befreiung_von_181BGB = Value
        End Set
    End Property


    ''' <summary>
    ''' Constructor
    ''' </summary>
    Public Sub New()
        MyBase.New()

    End Sub

    ''' <summary>
    ''' use, if you want an xjustiz-compliant XML-Document
    ''' </summary>
    Public Sub MakeSchemaCompliant()

        ' The getter makes sure Vertretungsbefugnis exists and then completes it.
        ' Befreiung_von_181BGB is not touched, so it stays absent unless it was set or read.
        ' Vertretung.MakeSchemaCompliant does not call this method.
        Me.Vertretungsbefugnis.MakeSchemaCompliant()
    End Sub
End Class
