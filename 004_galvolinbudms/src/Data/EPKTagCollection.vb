Namespace Data
''' <summary>
''' Basisklasse für ePostkorb Kürzel (EPKTags)
''' </summary>
Public Class EPKTagCollection
    Inherits ColoredDataCollection(Of String, EPKTagItem)

#Region "Konstruktor"

    ''' <summary>
    ''' Konstruktor
    ''' </summary>
    Friend Sub New()
        MyBase.New(TDONOTLOADNOW.DoNotLoadNow)
        init() ' beim erzeugen sofort initieren laden/bestücken
    End Sub

    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        reset()
        'if disposing... kannst du auch managed ressourcen freigeben/dispose rufen
        MyBase.Dispose(disposing)
    End Sub

#End Region

#Region "Methods"


    Public Sub reloadNow()
        reloadFile()
    End Sub

    Protected Sub init()
        Try
            reset()
            SyncLock _SyncRoot
                reloadFile()
            End SyncLock
        Catch ex As Exception
            ErrorMessage(ex, True)
        End Try
    End Sub

    Protected Sub reset()
        Try
            SyncLock _SyncRoot
                clear()
            End SyncLock
        Catch ex As Exception
            ErrorMessage(ex, True)
        End Try
    End Sub
#End Region
#Region "Properties"
    Protected Const C_MSK_OPTIONS As String = "Name=EPostkorbkürzel;ColCaptions=Kürzel#Bezeichnung#Farbe;Cols=3;ColorCol=3;MaxLength=2#30;ColAttrib=Locked#Locked;"

    Friend Overrides ReadOnly Property Filename As String
        Get
            Return EPKTagDefinition.TheMaskenFile
        End Get
    End Property
#End Region

    ' window handle... andere ressourcen freizugeben... strings, bytes, mäßig viel... dictionaries/listen/collection nur im net code... zu erledigen... also wenn du das .net nimmst... alles was dispose implementiert muss via using freigegeben werden oder eben (.dispose) per hand
#Region "Shared Instance"
    Private Shared _instanceLock As New Object

    Private Shared _Instance As EPKTagCollection

    Shared Sub New()
        SyncLock _instanceLock
            _Instance = New EPKTagCollection()
        End SyncLock
    End Sub

    Public Shared ReadOnly Property Instance() As EPKTagCollection
        Get
            SyncLock _instanceLock
                Return _Instance
            End SyncLock
        End Get
    End Property
#End Region
End Class
End Namespace
