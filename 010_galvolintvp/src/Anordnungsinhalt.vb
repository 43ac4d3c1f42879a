' Serializable type for the Anordnungsinhalt XML element that holds no data; its constructor and
' MakeSchemaCompliant have empty bodies.
Imports System.Xml.Serialization

<System.Serializable(), _
XmlTypeAttribute( _
TypeName:="Anordnungsinhalt", _
[Namespace]:="http://www.xjustiz.de" _
)> _
Public Class Anordnungsinhalt

    Public Sub New()

    End Sub

    Public Sub MakeSchemaCompliant()

    End Sub
End Class
