' galvolin.bu.dms.Document.Misc: 006 imports this namespace (CEPFFile_AttributeFilesExt.cs) and uses no
' type of it. A namespace is only seen in an assembly through a type, so it holds this one and nothing more.
Namespace Document.Misc
    Friend NotInheritable Class NamespaceMarker
    End Class
End Namespace
