' Holds one role reference number. It is serialized from its public field and exposed to COM only
' through _T_Ref_Rollennummer, by way of the XmlIgnore property declared ahead of that field.
Imports System.Xml.Serialization
Imports System.Runtime.InteropServices

<System.Serializable(), _
XmlTypeAttribute( _
TypeName:="T_Ref_Rollennummer", _
[Namespace]:="http://www.xjustiz.de" _
), _
Guid("13FBFF95-463B-4585-AAC7-38648D9A98EB"), _
ClassInterface(ClassInterfaceType.None), ProgId("SELVOLIO.NET.WIN.EHR.T_Ref_Rollennummer"), _
System.ComponentModel.EditorBrowsable(System.ComponentModel.EditorBrowsableState.Advanced)> _
Public Class T_Ref_Rollennummer
    Implements _T_Ref_Rollennummer

    <XmlIgnore()> _
    Public Property [Ref_Rollennummer]() As String Implements _T_Ref_Rollennummer.Ref_Rollennummer
        Get
            Return Me.[__Ref_Rollennummer]
        End Get
        Set(ByVal Value As String)
            Me.[__Ref_Rollennummer] = Value
        End Set
    End Property

    ''' <summary>
    ''' The serializer reads and writes this field directly; the property above is only a
    ''' pass-through for code and COM callers.
    ''' </summary>
    <XmlElement(ElementName:="Ref_Rollennummer", IsNullable:=False, Form:=System.Xml.Schema.XmlSchemaForm.Qualified, DataType:="string", [Namespace]:="http://www.xjustiz.de"), _
    System.ComponentModel.EditorBrowsable(System.ComponentModel.EditorBrowsableState.Advanced)> _
    Public [__Ref_Rollennummer] As String


    ''' <summary>
    ''' Initializing to an empty string means a new instance still emits an empty Ref_Rollennummer
    ''' element instead of omitting it.
    ''' </summary>
    Public Sub New()
        MyBase.New()
        Me.Ref_Rollennummer = String.Empty
    End Sub

    Public Sub MakeSchemaCompliant()

    End Sub
End Class
