' Holds one entry text of a register extract for XmlSerializer: column, position and running
' number as strings mapped to XML integer elements, the kind of entry as a WLT_String, and the
' text itself. Public double-underscore fields carry the mapping, and XmlIgnore properties wrap
' them. The constructor sets the four strings to empty, and MakeSchemaCompliant makes sure the
' entry-kind object exists before passing the call on to it.
Imports System.Windows.Forms
Imports System.Xml
Imports System.Xml.Schema
Imports System.Xml.Serialization
Imports System.ComponentModel


''' <summary>
''' generated class for XJustini schema definitions
''' </summary>
<System.Serializable(), _
    System.Runtime.InteropServices.Guid("67337F87-A55E-46d5-9113-E629F6E3796F"), _
    System.Runtime.InteropServices.ClassInterface(System.Runtime.InteropServices.ClassInterfaceType.None), _
    System.Runtime.InteropServices.ProgId("SELVOLIO.NET.WIN.EHR.Eintragungstext"), _
    XmlType(TypeName:="Eintragungstext", Namespace:="http://www.xjustiz.de")> _
Public Class Eintragungstext

    Implements _Eintragungstext


    ''' <summary>
    ''' Spalte
    ''' </summary>  
    <XmlElement(ElementName:="Spalte", IsNullable:=False, Form:=XmlSchemaForm.Qualified, DataType:="integer", Namespace:="http://www.xjustiz.de"), EditorBrowsable(EditorBrowsableState.Advanced)> _
    Public __Spalte As String
    ''' <summary>
    ''' Position
    ''' </summary>  
    <XmlElement(ElementName:="Position", IsNullable:=False, Form:=XmlSchemaForm.Qualified, DataType:="integer", Namespace:="http://www.xjustiz.de"), EditorBrowsable(EditorBrowsableState.Advanced)> _
    Public __Position As String
    ''' <summary>
    ''' Laufende_Nummer
    ''' </summary>  
    <XmlElement(ElementName:="Laufende_Nummer", IsNullable:=False, Form:=XmlSchemaForm.Qualified, DataType:="integer", Namespace:="http://www.xjustiz.de"), EditorBrowsable(EditorBrowsableState.Advanced)> _
    Public __Laufende_Nummer As String
    ''' <summary>
    ''' Eintragungsart
    ''' </summary>  
    <XmlElement(ElementName:="Eintragungsart", Type:=GetType(WLT_String), IsNullable:=False, Form:=XmlSchemaForm.Qualified, Namespace:="http://www.xjustiz.de"), EditorBrowsable(EditorBrowsableState.Advanced)> _
    Public __Eintragungsart As WLT_String
    ''' <summary>
    ''' Text der Eintragung
    ''' </summary>  
    <XmlElement(ElementName:="Text", IsNullable:=False, Form:=XmlSchemaForm.Qualified, DataType:="string", Namespace:="http://www.xjustiz.de"), EditorBrowsable(EditorBrowsableState.Advanced)> _
    Public __Text As String


    ''' <summary>
    ''' Spalte
    ''' </summary>  
    <XmlIgnore()> _
    Public Property Spalte() As String Implements _Eintragungstext.Spalte
        Get
            Return Me.__Spalte
        End Get
        Set(ByVal Value As String)
            Me.__Spalte = Value
        End Set
    End Property

    ''' <summary>
    ''' Position
    ''' </summary>  
    <XmlIgnore()> _
    Public Property Position() As String Implements _Eintragungstext.Position
        Get
            Return Me.__Position
        End Get
        Set(ByVal Value As String)
            Me.__Position = Value
        End Set
    End Property

    ''' <summary>
    ''' Laufende_Nummer
    ''' </summary>  
    <XmlIgnore()> _
    Public Property Laufende_Nummer() As String Implements _Eintragungstext.Laufende_Nummer
        Get
            Return Me.__Laufende_Nummer
        End Get
        Set(ByVal Value As String)
            Me.__Laufende_Nummer = Value
        End Set
    End Property

    ''' <summary>
    ''' Eintragungsart
    ''' </summary>  
    <XmlIgnore()> _
    Public Property Eintragungsart() As WLT_String Implements _Eintragungstext.Eintragungsart
        Get
            ' The getter creates the WLT_String on first read, so merely reading Eintragungsart
            ' makes the element appear in output; a field that is never read stays Nothing and is
            ' omitted.
            If (Me.__Eintragungsart Is Nothing) Then
                Me.__Eintragungsart = New WLT_String
            End If
            Return Me.__Eintragungsart
        End Get
        Set(ByVal Value As WLT_String)
            Me.__Eintragungsart = Value
        End Set
    End Property

    ''' <summary>
    ''' Text der Eintragung
    ''' </summary>  
    <XmlIgnore()> _
    Public Property Text() As String Implements _Eintragungstext.Text
        Get
            Return Me.__Text
        End Get
        Set(ByVal Value As String)
            Me.__Text = Value
        End Set
    End Property


    ''' <summary>
    ''' Constructor
    ''' </summary>
    Public Sub New()
        MyBase.New()

        ' XmlSerializer leaves Nothing strings out, so starting from empty means Spalte, Position,
        ' Laufende_Nummer and Text are written, as empty elements until they are filled in or set
        ' back to Nothing.
        Me.Spalte = System.String.Empty
        Me.Position = System.String.Empty
        Me.Laufende_Nummer = System.String.Empty
        Me.Text = System.String.Empty
    End Sub

    ''' <summary>
    ''' use, if you want an xjustiz-compliant XML-Document
    ''' </summary>
    Public Sub MakeSchemaCompliant()

        ' Going through the property rather than the field means a missing Eintragungsart is
        ' created before its own MakeSchemaCompliant runs, so this call cannot meet Nothing and
        ' leaves the element present for serialization.
        Me.Eintragungsart.MakeSchemaCompliant()
    End Sub
End Class
