' Implements IRecordConverter purely by delegation: assigning a record to a Forderungskonto goes
' to a legacy read converter, and building records from a Forderungskonto goes to a legacy write
' converter. Both collaborators are created once in the constructor and held read-only for the
' instance's lifetime. The class has no conversion logic of its own, so changes to record layouts
' belong in those two collaborators.
Namespace Foko.IO.File
    Friend Class RecordConverterLegacy
        Implements IRecordConverter

        Private ReadOnly _recordConverterRead As IRecordConverterRead
        Private ReadOnly _recordConverterWrite As IRecordConverterWrite

        Public Sub New()
            Me.New(LibFactory.GetLogger())
        End Sub

        ''' <summary>
        ''' Only the read converter gets the logger; the parameterless overload takes it from
        ''' LibFactory.GetLogger.
        ''' </summary>
        Public Sub New(logger As log4net.ILog)
            MyBase.New
            _recordConverterRead = New RecordConverterReadLegacy(logger)
            _recordConverterWrite = New RecordConverterWriteLegacy()
        End Sub

        Public Sub AssignStammsatzrecordToFoko(ByVal record As String(), ByVal foko As Forderungskonto) Implements IRecordConverter.AssignStammsatzrecordToFoko
            _recordConverterRead.AssignStammsatzrecordToFoko(record, foko)
        End Sub

        Public Sub AssignRecordToFoko(ByVal record As String(), ByVal foko As Forderungskonto) Implements IRecordConverter.AssignRecordToFoko
            _recordConverterRead.AssignRecordToFoko(record, foko)
        End Sub

        Public Function FokoStammdatenToRecord(ByVal foko As Forderungskonto) As String() Implements IRecordConverter.FokoStammdatenToRecord
            Return _recordConverterWrite.FokoStammdatenToRecord(foko)
        End Function

        Public Function FokoBuchungToRecord(ByVal foko As Forderungskonto, ByVal buchung As ClsFokoBuchung) As String() Implements IRecordConverter.FokoBuchungToRecord
            Return _recordConverterWrite.FokoBuchungToRecord(foko, buchung)
        End Function
    End Class

End Namespace
