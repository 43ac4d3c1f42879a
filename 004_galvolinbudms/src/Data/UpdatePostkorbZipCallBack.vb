' Describes a serializable request identified by a pool, a user number and a basket number,
' written as an XML file into a requests folder of the DMS archive. The shared Serialize overloads
' first check settings to decide whether a request is needed. They then fill in the basket and
' user, build the path archive\subdir\requests\ID.epkzip, create the folder if needed and write
' the instance there. The constructor fixes the extension and the pool, and together with the two
' numbers these form ID, so equal requests map to the same file. Invoke always throws, so
' instances serve only as data.
Option Explicit On
Option Strict On

Imports System.Xml.Serialization
Imports galvolin.bu.dms.Callback
Imports galvolin.bu.dms.Data.DataSources
Imports galvolin.common.ramain

Namespace Data
    ''' <summary>
    ''' Nicht mehr aktive aufgrund des "Task 18262: ar-Verzeichnis löschen bei Ablage"
    ''' </summary>
    ''' <remarks></remarks>
    <System.Obsolete("Nicht mehr aktive aufgrund des ""Task 18262: ar-Verzeichnis löschen bei Ablage""")>
    <Serializable> Public Class UpdatePostkorbZipCallBack
        Implements ICallback
        Public Property ShortDatenpool As String
        Public Property BenutzerKorb As Short
        Public Property PointOfViewOfUserID As Short
        Public Property CallBackCreator As CallBackCreator = New CallBackCreator Implements ICallback.CallBackCreator

        Public Sub CleanUp() Implements ICallback.CleanUp

        End Sub

        Private _FileExtension As String
        Public Property FileExtension As String Implements ICallback.FileExtension
            Get
                Return _FileExtension
            End Get
            Set(value As String)
                _FileExtension = value
            End Set
        End Property

        Private _FileName As String
        Public Property FileName As String Implements ICallback.FileName
            Get
                Return _FileName
            End Get
            Set(value As String)
                _FileName = value
            End Set
        End Property

        Public Const Extension As String = ".epkzip"

        ''' <summary>
        ''' Leading whitespace and one leading backslash are removed from the pool, and an empty
        ''' pool drops that segment. For example, ShortDatenpool "\P1" with PointOfViewOfUserID 5
        ''' and BenutzerKorb 3 gives "UpdateEPKZip.P1.5.3", and an empty pool gives
        ''' "UpdateEPKZip.5.3".
        ''' </summary>
        ReadOnly Property ID As String Implements ICallback.ID
            Get
                Dim sPoolPath As String = RANoNothing(ShortDatenpool).TrimStart
                If sPoolPath.StartsWith("\") Then
                    sPoolPath = sPoolPath.Substring(1)
                End If

                If String.IsNullOrEmpty(sPoolPath) Then
                    Return String.Format("UpdateEPKZip.{0}.{1}", PointOfViewOfUserID, BenutzerKorb)
                Else
                    Return String.Format("UpdateEPKZip.{0}.{1}.{2}", sPoolPath, PointOfViewOfUserID, BenutzerKorb)
                End If

            End Get
        End Property

        ''' <summary>
        ''' Always throws NotSupportedException, because this type only carries data for
        ''' serialization.
        ''' </summary>
        Public Overridable Function Invoke() As Boolean Implements ICallback.Invoke
            Throw New NotSupportedException("Die Klasse Data.UpdatePostkorbZipCallBack dient nur der Serialisierung und ist eine Basis der Klasse UpdatePostkorbZipCallBack aus der applogic.dll ")
        End Function

        ''' <summary>
        ''' Writes the instance as XML, with UpdatePostkorbZipCallBack as the declared type.
        ''' </summary>
        Public Overridable Sub Serialize(file As String) Implements ICallback.Serialize
            XMLFileSerialization.SerializeType(Of UpdatePostkorbZipCallBack)(Me, file)
        End Sub
        ''' <summary>
        ''' Returns without writing anything when AktenZipCallback.ShouldSerialize is False.
        ''' </summary>
        Public Shared Sub Serialize(benutzerKorb As Short, pointOfViewOfUserID As Short)

            If Not AktenZipCallback.ShouldSerialize Then Return

            Dim callback As New UpdatePostkorbZipCallBack
            callback.BenutzerKorb = benutzerKorb
            callback.PointOfViewOfUserID = pointOfViewOfUserID

            Using dataSource As DMSDocumentDataSourceBase = DMSDocumentDataSourceBase.CreateNewDefaultDataSource()

                ' The file name is ID plus the extension set in the constructor, so repeating a
                ' request for the same pool, user and basket targets the same path.
                Dim callBackFilePath As String = _
                    CombinePath( _
                        CombinePath( _
                        CombinePath(dataSource.DMSArchivPath, dataSource.DataArchivRelativeSubDir),
                        "requests"), callback.ID & callback.FileExtension)

                ' The requests folder is created on demand, so the write does not fail on an
                ' archive that has none yet.
                Dim callBackDirectoryPath As String = IO.Path.GetDirectoryName(callBackFilePath)
                If Not IO.Directory.Exists(callBackDirectoryPath) Then
                    IO.Directory.CreateDirectory(callBackDirectoryPath)
                End If

                callback.Serialize(callBackFilePath)
            End Using

        End Sub
        ''' <summary>
        ''' Goes on when ShouldSerialize allows either file number; apart from that check it does
        ''' the same as the two-argument overload.
        ''' </summary>
        Public Shared Sub Serialize(benutzerKorbAkte As Aktennummer, pointOfViewOfUserAkte As Aktennummer, benutzerKorb As Short, pointOfViewOfUserID As Short)

            If Not ShouldSerialize(benutzerKorbAkte) AndAlso _
               Not ShouldSerialize(pointOfViewOfUserAkte) Then Return

            Dim callback As New UpdatePostkorbZipCallBack
            callback.BenutzerKorb = benutzerKorb
            callback.PointOfViewOfUserID = pointOfViewOfUserID

            Using dataSource As DMSDocumentDataSourceBase = DMSDocumentDataSourceBase.CreateNewDefaultDataSource()

                Dim callBackFilePath As String = _
                    CombinePath( _
                        CombinePath( _
                        CombinePath(dataSource.DMSArchivPath, dataSource.DataArchivRelativeSubDir),
                        "requests"), callback.ID & callback.FileExtension)

                Dim callBackDirectoryPath As String = IO.Path.GetDirectoryName(callBackFilePath)
                If Not IO.Directory.Exists(callBackDirectoryPath) Then
                    IO.Directory.CreateDirectory(callBackDirectoryPath)
                End If

                callback.Serialize(callBackFilePath)
            End Using

        End Sub

        ''' <summary>
        ''' Every instance starts with the .epkzip extension and the pool that Main.GetShortPool
        ''' derives from RARuntime.Instance.RAPlatz.sPoolPath.
        ''' </summary>
        Public Sub New()
            Me.FileExtension = UpdatePostkorbZipCallBack.Extension
            Me.ShortDatenpool = Main.GetShortPool(RARuntime.Instance.RAPlatz.sPoolPath)
        End Sub
        ''' <summary>
        ''' The result depends only on DMSSettings.LaufendeAktenInLXB and never reads akte, so both
        ''' checks in the four-argument Serialize give the same answer.
        ''' </summary>
        Public Shared Function ShouldSerialize(akte As Aktennummer) As Boolean
            Return DMSSettings.LaufendeAktenInLXB
        End Function

    End Class
End Namespace
