' Holds metadata for documents and a list type over them. ThereForeFile is a plain property bag.
' Its strings default to empty and its Dokumentdatum defaults to the day the instance is created.
' DisplayValueEmpfaenger folds the name and address fields into one display line.
' ThereForeFileCollection is a List(Of ThereForeFile) with two extra strings, sAdresse and sAkte,
' plus CanSend and Send, which both wrap their work in the same entry and exit trace pattern.
Namespace ThereFore
Public Class ThereForeFile
    Public Property FileName() As String
        Get
            Return mvarFilename
        End Get
        Set(ByVal Value As String)
            mvarFilename = Value
        End Set
    End Property
    ''' <summary>
    ''' Starts as an empty string rather than Nothing, so string operations on FileName work on a
    ''' fresh instance.
    ''' </summary>
    Dim mvarFilename As String = String.Empty

    Public Property Category() As Integer
        Get
            Return mvarCategory
        End Get
        Set(ByVal Value As Integer)
            mvarCategory = Value
        End Set
    End Property
    Dim mvarCategory As Integer

    Public Property Bemerkung() As String
        Get
            Return mvarBemerkung
        End Get
        Set(ByVal Value As String)
            mvarBemerkung = Value
        End Set
    End Property
    Dim mvarBemerkung As String = String.Empty

    Public Property Dokumentdatum() As Date
        Get
            Return mvarDokumentdatum
        End Get
        Set(ByVal Value As Date)
            mvarDokumentdatum = Value
        End Set
    End Property
    ''' <summary>
    ''' Today is evaluated each time an instance is constructed, so the default is that instance's
    ''' creation date with a zero time part.
    ''' </summary>
    Dim mvarDokumentdatum As Date = Today

    Public Property Empfaenger() As String
        Get
            Return mvarEmpfaenger
        End Get
        Set(ByVal Value As String)
            mvarEmpfaenger = Value
        End Set
    End Property
    Dim mvarEmpfaenger As String = String.Empty

    Public Property Name() As String
        Get
            Return mvarsName
        End Get
        Set(ByVal Value As String)
            mvarsName = Value
        End Set
    End Property
    Dim mvarsName As String = String.Empty

    Public Property Vorname() As String
        Get
            Return mvarVorname
        End Get
        Set(ByVal Value As String)
            mvarVorname = Value
        End Set
    End Property
    Dim mvarVorname As String = String.Empty

    Public Property Straße() As String
        Get
            Return mvarStraße
        End Get
        Set(ByVal Value As String)
            mvarStraße = Value
        End Set
    End Property
    Dim mvarStraße As String = String.Empty

    Public Property PLZ() As String
        Get
            Return mvarPLZ
        End Get
        Set(ByVal Value As String)
            mvarPLZ = Value
        End Set
    End Property
    Dim mvarPLZ As String = String.Empty

    Public Property Ort() As String
        Get
            Return mvarOrt
        End Get
        Set(ByVal Value As String)
            mvarOrt = Value
        End Set
    End Property
    Dim mvarOrt As String = String.Empty

    ''' <summary>
    ''' Kept as free text, unlike Dokumentdatum; DisplayValueEmpfaenger appends it unchanged.
    ''' </summary>
    Public Property Geburtsdatum() As String
        Get
            Return mvarGeburtsdatum
        End Get
        Set(ByVal Value As String)
            mvarGeburtsdatum = Value
        End Set
    End Property
    Dim mvarGeburtsdatum As String = String.Empty

    ''' <summary>
    ''' Starts from Name and adds each other part only when its text is non-empty; Len of Nothing is
    ''' 0, so unset parts are skipped too. Ort is written only together with a non-empty PLZ, so an
    ''' Ort without PLZ never appears. Example: Name "A", Vorname "B", Straße empty, PLZ "12345",
    ''' Ort "X" and Geburtsdatum empty give "A, B | 12345, X".
    ''' </summary>
    Public ReadOnly Property DisplayValueEmpfaenger() As String
        Get
            Dim result As String = Name
            If Len(Vorname) > 0 Then
                result &= ", " & Vorname
            End If
            If Len(Straße) > 0 Then
                result &= " | " & Straße
            End If
            If Len(PLZ) > 0 Then
                result &= " | " & PLZ & ", " & Ort
            End If
            If Len(Geburtsdatum) > 0 Then
                result &= " | " & Geburtsdatum
            End If
            Return result
        End Get
    End Property
End Class
''' <summary>
''' The items are the ThereForeFile entries themselves, while sAdresse and sAkte apply to the list
''' as a whole.
''' </summary>
Public Class ThereForeFileCollection
    Inherits Generic.List(Of ThereForeFile)
    Public Property sAdresse() As String
        Get
            Return m_sAdresse
        End Get
        Set(ByVal Value As String)
            m_sAdresse = Value
        End Set
    End Property
    ''' <summary>
    ''' Unlike the item fields, both backing strings here start as Nothing until they are set.
    ''' </summary>
    Private m_sAdresse As String
    Public Property sAkte As String
        Get
            Return m_sAkte
        End Get
        Set(value As String)
            m_sAkte = value
        End Set
    End Property
    Private m_sAkte As String

    Public Function CanSend() As Boolean
        ' Entry is traced only when the fkt flag is set, while the matching exit trace in Finally
        ' checks fktend, so the two can be switched on independently.
        If clsDebug.RADebugFlag(contracts.XPtraceSysDebug.fkt) Then
            clsDebug.Monitor("CanSend", "ThereForeFileCollection")
        End If

        Try
            Return False
        Catch ex As Exception
            Helper.ErrorMessage(ex, True)
            Return False
        Finally
            If clsDebug.RADebugFlag(contracts.XPtraceSysDebug.fktend) Then
                clsDebug.Monitor("CanSend", "ThereForeFileCollection")
            End If
        End Try
    End Function
    ''' <summary>
    ''' Versucht die Nachrichten in der Collection zu versenden
    ''' </summary>
    ''' <returns>Erfolgreich versandte Dokumente</returns>
    ''' <remarks></remarks>
    Public Function Send() As Integer
        If clsDebug.RADebugFlag(contracts.XPtraceSysDebug.fkt) Then
            clsDebug.Monitor("Send", "ThereForeFileCollection")
        End If

        Dim countSent As Integer = 0
        Try
            Throw New NotImplementedException("ThereFore Steht z.Zt. nicht zur Verfügung")
        Catch ex As Exception
            ' Unlike CanSend, the error is reported and then rethrown with a bare Throw, which
            ' keeps the original stack trace, so callers get the exception rather than a count.
            Helper.ErrorMessage(ex)
            Throw
        Finally
            ' Finally runs on normal exit and on exception alike, so whenever fktend is set the
            ' exit trace logs countSent, which is still 0 on the exception path.
            If clsDebug.RADebugFlag(contracts.XPtraceSysDebug.fktend) Then
                clsDebug.Monitor("Send", "ThereForeFileCollection", "CountSent=" & countSent)
            End If
        End Try
    End Function

End Class
End Namespace
