' 016/017 and 018 use this assembly's Friend types (Trace, IMergeDocument, IPDFDocumentsMerge).
<Assembly: System.Runtime.CompilerServices.InternalsVisibleTo("galvolin.common.out")>
<Assembly: System.Runtime.CompilerServices.InternalsVisibleTo("talrevik.central.generic.output.fileconversion.pdf")>
