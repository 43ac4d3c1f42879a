' Finds the on-disk path of a Z-file for a ZvAktennummer. The constructor accepts only the ZVT and
' ZVTneu storage locations and resolves the data directory once. GetZFilePath then builds the file
' name from the running number and an optional sub-account suffix, and places it either directly
' in that directory or in a two-digit subfolder.
Option Strict On
Option Explicit On

Imports selvolio.zv.Core
Imports selvolio.zv.Core.Utils
Imports selvolio.zv.Akten

Namespace Foko.IO.File
    '''<summary>
    ''' Zugriffsmethode auf Z-Files
    '''</summary>
    ''' <remarks></remarks>
    Friend Class ZFileLocator
        Implements IZFileLocator

        Public ReadOnly Property ZvDataPath() As String Implements IZFileLocator.ZvDataPath
            Get
                Return _ZvDataPath
            End Get
        End Property

        Public ReadOnly Property Speicherort() As ZvTypes.ZvDatenSpeicherOrtEnum Implements IZFileLocator.Speicherort
            Get
                Return _Speicherort
            End Get
        End Property

        Public Function GetZFilePath(zvAktennummer As ZvAktennummer) As String Implements IZFileLocator.GetZFilePath
            ' Only the last two digits of the running number go into the name: LaufendeNummer
            ' 12345 with Unterkonto 2 gives "45z-2", and without a sub-account "45z".
            Dim zDateiName As String = String.Format("{0:00}z{1}",
                                                   zvAktennummer.LaufendeNummer Mod 100,
                                                   If(zvAktennummer.IsUnterkonto, String.Format("-{0}", zvAktennummer.Unterkonto), ""))

            Select Case Speicherort
                Case ZvTypes.ZvDatenSpeicherOrtEnum.ZVT
                    Return System.IO.Path.Combine(ZvDataPath, zDateiName)

                Case ZvTypes.ZvDatenSpeicherOrtEnum.ZVTneu
                    ' Integer division binds tighter than Mod, so 12345 gives (12345 \ 100) Mod
                    ' 100 = 23 and the path <data>\23\45z.
                    Return System.IO.Path.Combine(ZvDataPath, (zvAktennummer.LaufendeNummer \ 100 Mod 100).ToString("00"), zDateiName)

                Case Else
                    Throw New NotSupportedException(String.Format("Speicherort ""{0}"" nicht unterstützt", Speicherort))
            End Select

        End Function
        ''' <summary>
        ''' Checking the location before assigning any field means an instance only ever holds ZVT
        ''' or ZVTneu.
        ''' </summary>
        Public Sub New(speicherort As ZvTypes.ZvDatenSpeicherOrtEnum, poolPath As String)
            Select Case speicherort
                Case ZvTypes.ZvDatenSpeicherOrtEnum.ZVT, ZvTypes.ZvDatenSpeicherOrtEnum.ZVTneu
                Case Else
                    Throw New NotSupportedException(String.Format("Speicherort {0} nicht unterstützt.", speicherort))
            End Select
            _Speicherort = speicherort
            _ZvDataPath = selvolio.zv.Core.Utils.GetDataPath(speicherort, poolPath)
        End Sub
        Private _ZvDataPath As String
        Private _Speicherort As ZvTypes.ZvDatenSpeicherOrtEnum
    End Class
End Namespace
