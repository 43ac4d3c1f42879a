' Converts between claim accounts and string-array records. The read side fills a Forderungskonto
' from a master record or another record; the write side builds records from master data or from
' one booking. IRecordConverter combines both sides.
Imports selvolio.zv.Akten

Namespace Foko.IO.File
Friend Interface IRecordConverterRead
    Sub AssignStammsatzrecordToFoko(record As String(), foko As Forderungskonto)
    Sub AssignRecordToFoko(record As String(), foko As Forderungskonto)

End Interface

Friend Interface IRecordConverterWrite
    Function FokoStammdatenToRecord(foko As Forderungskonto) As String()
    Function FokoBuchungToRecord(foko As Forderungskonto, buchung As ClsFokoBuchung) As String()
End Interface

End Namespace

Namespace Foko.IO.File
''' <summary>
''' Both sides of a record converter.
''' </summary>
Friend Interface IRecordConverter
    Inherits IRecordConverterRead, IRecordConverterWrite
End Interface
End Namespace
