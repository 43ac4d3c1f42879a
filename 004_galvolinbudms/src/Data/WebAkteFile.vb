' Holds the metadata of one document file: record ID, caption, dates, keyword, file number and
' selection state. One constructor copies its values from DMSDocumentFields and keeps that object.
' The other copies from a clsFile, then copies the named file to a temporary path and decrypts
' that copy. Dates are stored as nullable values and are filled from the file's last write time
' when a filename is assigned. A date that has not been set reads as the current time.
Imports System.IO
Imports galvolin.common.ramain
Imports galvolin.bu.dms.Data.COMWrapper
Imports galvolin.bu.dms.Data.DataSources

Namespace Data

    Public Class WebAkteFile

        Private m_ID As Int32 = 0
        Private m_FileName As String = String.Empty
        Private m_Date As Date?
        Private m_Caption As String = String.Empty
        Private m_Creation As Date?
        Private m_DescriptionID As String = String.Empty
        ''' <summary>
        ''' New instances start as selected.
        ''' </summary>
        Private m_bSelected As Boolean = True
        Private m_lIconIndex As Int32 = 0
        Private m_NodeID As Int32 = 0
        Private m_Akte As New Aktennummer
        Private m_sSchlagwort As String = String.Empty
        ''' <summary>
        ''' Only the DMSDocumentFields constructor sets this field, so it stays Nothing for the
        ''' other constructors.
        ''' </summary>
        Friend DMSDocumentFields As DMSDocumentFields
        Friend Property Selected As Boolean
            Get
                Return m_bSelected
            End Get
            Set(value As Boolean)
                m_bSelected = value
            End Set
        End Property
        Public Property DescriptionID As String
            Get
                Return m_DescriptionID
            End Get
            Set(value As String)
                m_DescriptionID = value
            End Set
        End Property
        Public Property Creation As Date
            Get
                ' While no value is stored, each read returns a new Date.Now, so two reads can
                ' differ.
                If Not m_Creation.HasValue Then Return Date.Now
                Return m_Creation.Value
            End Get
            Set(value As Date)
                m_Creation = value
            End Set
        End Property
        Public Property Caption As String
            Get
                Return m_Caption.RANoNothing
            End Get
            Set(value As String)
                m_Caption = value
            End Set
        End Property
        Public Property DocumentDate As Date
            Get
                ' Same fallback as Creation: an unset date reads as the current time rather than a
                ' fixed value.
                If Not m_Date.HasValue Then Return Date.Now
                Return m_Date.Value
            End Get
            Set(value As Date)
                m_Date = value
            End Set
        End Property
        Public Property FileName As String
            Get
                Return m_FileName.RANoNothing
            End Get
            Set(value As String)
                m_FileName = value
                ' A nonzero result is taken to mean the file exists; otherwise the dates are left
                ' as they are.
                If RARuntime.Instance.RAFileExist(m_FileName) <> 0 Then
                    ' Only missing dates are filled, so dates set earlier win. Creation falls back
                    ' to the document date, so for a new instance both become the file's last
                    ' write time.
                    If Not m_Date.HasValue Then m_Date = File.GetLastWriteTime(m_FileName)
                    If Not m_Creation.HasValue Then m_Creation = m_Date.Value
                End If
            End Set
        End Property
        Public Property DMSDocumentRecordID As Int32
            Get
                Return m_ID
            End Get
            Set(value As Int32)
                m_ID = value
            End Set
        End Property
        Friend Property IconIndex As Int32
            Get
                Return m_lIconIndex
            End Get
            Set(value As Int32)
                m_lIconIndex = value
            End Set
        End Property
        Public Property WebAkteNodeID As Int32
            Get
                Return m_NodeID
            End Get
            Set(value As Int32)
                m_NodeID = value
            End Set
        End Property
        ''' <summary>
        ''' This property is read-only, so constructors copy into the Akte member of the Aktennummer
        ''' created at field initialisation instead of replacing it.
        ''' </summary>
        Public ReadOnly Property Akte As Aktennummer
            Get
                Return m_Akte
            End Get
        End Property
        Public Property Schlagwort As String
            Get
                Return m_sSchlagwort.RANoNothing()
            End Get
            Set(value As String)
                m_sSchlagwort = value
            End Set
        End Property

        Public Sub New()
        End Sub
        Public Sub New(ByVal DMSDocumentFields As DMSDocumentFields)
            With DMSDocumentFields
                Akte.Akte = .Akte.Akte
                Caption = .Bemerkung
                DocumentDate = .Dokumentdatum
                ' Creation is set to the time of construction, not taken from the source fields.
                Creation = Date.Now
                DMSDocumentRecordID = .RecordID
                Me.DMSDocumentFields = DMSDocumentFields
                Schlagwort = .Schlagwort
                Selected = True
                ' FileName is assigned last; both dates are already set, so the setter does not
                ' replace them with the file's timestamp.
                FileName = DMSDocumentFields.Dateiname
            End With
        End Sub

        Friend Sub New(ByVal fileCol As clsFile)
            With fileCol
                Selected = .bSeleted
                Caption = .Caption
                Creation = .Creation
                DescriptionID = .DescriptionID
                DocumentDate = .dtDate
                DMSDocumentRecordID = .ID
                IconIndex = .lIconIndex
                ' This assignment is overwritten a few lines below; because the dates are already
                ' set, neither assignment changes them.
                FileName = .Name
                WebAkteNodeID = .NodeID
                Akte.Akte = .sAkte
                Schlagwort = .sSchlagwort

                Dim sFile As String = .Name.ToLower
                ' The copy is given a temporary name with the original file's extension, so the
                ' decryption below never touches the source file.
                FileName = Tools.GetTempFile(System.IO.Path.GetExtension(sFile), "$ea")
                ' File.Copy does not overwrite, so it throws if the temporary path already exists.
                File.Copy(sFile, FileName)

                ' A default data source is created only for this decryption and is disposed right
                ' after by the Using block.
                Using docDataSource As DMSDocumentDataSourceBase = DMSDocumentDataSourceBase.CreateNewDefaultDataSource()
                    docDataSource.Decrypt(FileName)
                End Using
            End With
        End Sub

    End Class
End Namespace
