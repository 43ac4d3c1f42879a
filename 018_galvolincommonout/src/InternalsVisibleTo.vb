' 016 uses this assembly's Friend types (PXCVLib, PDFTronLib.PDFDocumentsMerge).
<Assembly: System.Runtime.CompilerServices.InternalsVisibleTo("galvolin.common.out")>
