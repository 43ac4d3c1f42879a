' Reads and writes the printer settings used when Word documents in the Notariat area are
' completed automatically. These settings live in an INI file whose path comes from clsIniPrepare.
' The nested WordAutoVollzugEinstellungen class holds the settings for three document groups:
' EntwurfUrkunden, Urkunden and Anschreiben. Each group has a printer name, a tray for the first
' page, a tray for the following pages, and a duplex flag for each of those page kinds. A single
' PDF flag is stored in the shared "Druck" section. Callers get a filled object from
' LeseWordNotariatsEinstellungen, change its properties, and pass it back to
' SchreibeWordNotariatsEinstellungen to save it.
Imports galvolin.common.ramain

Namespace notariat
Public Class clsNotariatsDaten

#Region "Parameter für das automatische Vollziehen von Word-Dateien"

    ''' <summary>
    ''' Each call builds a new object through GetInstance and fills it from the INI file. Two calls
    ''' therefore give two independent copies. Property changes stay in memory until the object goes
    ''' through SchreibeWordNotariatsEinstellungen.
    ''' </summary>
    Public Shared Function LeseWordNotariatsEinstellungen() As WordAutoVollzugEinstellungen
        Dim oEinstellungen = WordAutoVollzugEinstellungen.GetInstance()
        If oEinstellungen IsNot Nothing Then
            oEinstellungen.LeseEinstellungen()
        End If
        Return oEinstellungen
    End Function

    ''' <summary>
    ''' Saves every setting of the given object to the INI path resolved by clsIniPrepare, because
    ''' no explicit path is passed on. A Nothing argument raises an exception instead of writing
    ''' nothing.
    ''' </summary>
    Public Shared Sub SchreibeWordNotariatsEinstellungen(oEinstellungen As WordAutoVollzugEinstellungen)
        If oEinstellungen IsNot Nothing Then
            oEinstellungen.SchreibeEinstellungen()
        Else
            Throw New Exception("Keine Einstellungen zum Speichern")
        End If
    End Sub
#End Region

    ''' <summary>
    ''' Holds one in-memory copy of the settings. It cannot be inherited, and its private
    ''' constructor means code outside the assembly can only get an instance through
    ''' LeseWordNotariatsEinstellungen.
    ''' </summary>
    Public NotInheritable Class WordAutoVollzugEinstellungen

        ''' <summary>
        ''' The nine string fields below default to Nothing until LeseEinstellungen runs. After that
        ''' they hold the INI value or String.Empty.
        ''' </summary>
        Private sPrnEUrkunden As String
        Private sPrnUrkunden As String
        Private sPrnAnschreiben As String
        Private sTray1EUrkunden As String
        Private sTrayFEUrkunden As String
        Private sTray1Urkunden As String
        Private sTrayFUrkunden As String
        Private sTray1Anschreiben As String
        Private sTrayFAnschreiben As String
        ''' <summary>
        ''' Duplex flags are kept per group and per page kind (1 = first page, F = following pages),
        ''' matching the INI keys Duplex1… and DuplexF….
        ''' </summary>
        Private bDuplex1EUrkunden As Boolean
        Private bDuplexFEUrkunden As Boolean
        Private bDuplex1Urkunden As Boolean
        Private bDuplexFUrkunden As Boolean
        Private bDuplex1Anschreiben As Boolean
        Private bDuplexFAnschreiben As Boolean
        ''' <summary>
        ''' Maps to the "PDFDruck" key in the "Druck" section, not the "Notariat" section used by
        ''' all the other settings.
        ''' </summary>
        Private bExtPDFPrint As Boolean

        ''' <summary>
        ''' Passed to clsIniPrepare each time the INI path is resolved, in both LeseEinstellungen
        ''' and SchreibeEinstellungen.
        ''' </summary>
        Private Const sAufrufer As String = "WordAutoVollzugEinstellungen"

#Region "Properties"
        Public Property PrinterEntwurfUrkunden() As String
            Get
                Return sPrnEUrkunden
            End Get

            Set(value As String)
                sPrnEUrkunden = value
            End Set
        End Property

        Public Property PrinterUrkunden() As String
            Get
                Return sPrnUrkunden
            End Get

            Set(value As String)
                sPrnUrkunden = value
            End Set
        End Property
        Public Property PrinterAnschreiben() As String
            Get
                Return sPrnAnschreiben
            End Get

            Set(value As String)
                sPrnAnschreiben = value
            End Set
        End Property

        Public Property TrayErsteSeiteEntwurfUrkunden() As String
            Get
                Return sTray1EUrkunden
            End Get

            Set(value As String)
                sTray1EUrkunden = value
            End Set
        End Property
        Public Property TrayFolgeSeiteEntwurfUrkunden() As String
            Get
                Return sTrayFEUrkunden
            End Get

            Set(value As String)
                sTrayFEUrkunden = value
            End Set
        End Property


        Public Property TrayErsteSeiteUrkunden() As String
            Get
                Return sTray1Urkunden
            End Get

            Set(value As String)
                sTray1Urkunden = value
            End Set
        End Property
        Public Property TrayFolgeSeiteUrkunden() As String
            Get
                Return sTrayFUrkunden
            End Get

            Set(value As String)
                sTrayFUrkunden = value
            End Set
        End Property

        Public Property TrayErsteSeiteAnschreiben() As String
            Get
                Return sTray1Anschreiben
            End Get

            Set(value As String)
                sTray1Anschreiben = value
            End Set
        End Property
        Public Property TrayFolgeSeiteAnschreiben() As String
            Get
                Return sTrayFAnschreiben
            End Get

            Set(value As String)
                sTrayFAnschreiben = value
            End Set
        End Property

        Public Property DuplexErsteSeiteEntwurfUrkunde() As Boolean
            Get
                Return bDuplex1EUrkunden
            End Get
            Set(value As Boolean)
                bDuplex1EUrkunden = value
            End Set
        End Property
        Public Property DuplexFolgeSeiteEntwurfUrkunde() As Boolean
            Get
                Return bDuplexFEUrkunden
            End Get
            Set(value As Boolean)
                bDuplexFEUrkunden = value
            End Set
        End Property

        Public Property DuplexErsteSeiteUrkunde() As Boolean
            Get
                Return bDuplex1Urkunden
            End Get
            Set(value As Boolean)
                bDuplex1Urkunden = value
            End Set
        End Property
        Public Property DuplexFolgeSeiteUrkunde() As Boolean
            Get
                Return bDuplexFUrkunden
            End Get
            Set(value As Boolean)
                bDuplexFUrkunden = value
            End Set
        End Property

        Public Property DuplexErsteSeiteAnschreiben() As Boolean
            Get
                Return bDuplex1Anschreiben
            End Get
            Set(value As Boolean)
                bDuplex1Anschreiben = value
            End Set
        End Property
        Public Property DuplexFolgeSeiteAnschreiben() As Boolean
            Get
                Return bDuplexFAnschreiben
            End Get
            Set(value As Boolean)
                bDuplexFAnschreiben = value
            End Set
        End Property


        ''' <summary>
        ''' Only a value in memory; it reaches the INI file as "1" or "0" when SchreibeEinstellungen
        ''' runs.
        ''' </summary>
        Public Property ExtendedPDFPrintControl() As Boolean
            Get
                Return bExtPDFPrint
            End Get
            Set(value As Boolean)
                bExtPDFPrint = value
            End Set
        End Property

#End Region

        ''' <summary>
        ''' Empty and private, so every field keeps its default until LeseEinstellungen fills it.
        ''' </summary>
        Private Sub New()
        End Sub
        ''' <summary>
        ''' Always returns a fresh, unfilled instance. The caller must run LeseEinstellungen before
        ''' the properties mean anything.
        ''' </summary>
        Friend Shared Function GetInstance() As WordAutoVollzugEinstellungen
            Dim oEinstellung As New WordAutoVollzugEinstellungen()
            Return oEinstellung
        End Function
        ''' <summary>
        ''' Overwrites every field from the INI file, so any earlier property changes on this
        ''' instance are lost.
        ''' </summary>
        Friend Sub LeseEinstellungen()
            Dim sIniPath As String
            ' The clsIniPrepare object is only needed to find the path. It is disposed straight
            ' away, and the path string stays usable for the reads below.
            Using oIni As New clsIniPrepare(sAufrufer)
                sIniPath = oIni.sRAWORDiniPfad
            End Using
            ' Val reads the leading number of the stored text. For example, "1" gives 1 and so
            ' True, while "0", a missing key (default "0") or text that does not start with a
            ' digit gives 0 and so False.
            bExtPDFPrint = Val(RARuntime.Instance.RAGetProfile("Druck", "PDFDruck", "0", sIniPath)) <> 0

            ' Printer and tray names default to String.Empty when the key is missing. An empty
            ' value is passed on unchanged to whoever reads the property.
            sPrnEUrkunden = RARuntime.Instance.RAGetProfile("Notariat", "PrinterEntwurfUrkunden",
                                                                String.Empty, sIniPath)
            sTray1EUrkunden = RARuntime.Instance.RAGetProfile("Notariat", "Schacht1EntwurfUrkunden",
                                                                  String.Empty, sIniPath)
            sTrayFEUrkunden = RARuntime.Instance.RAGetProfile("Notariat", "SchachtFEntwurfUrkunden",
                                                                  String.Empty, sIniPath)
            ' CBool accepts both forms found in the file. The default "false" gives False, and the
            ' "1"/"0" written by SchreibeEinstellungen converts numerically, so "1" gives True and
            ' "0" gives False. Stored text that is neither a Boolean word nor a number makes CBool
            ' throw.
            bDuplex1EUrkunden = CBool(RARuntime.Instance.RAGetProfile("Notariat", "Duplex1EntwurfUrkunden",
                                                                    "false", sIniPath))
            bDuplexFEUrkunden = CBool(RARuntime.Instance.RAGetProfile("Notariat", "DuplexFEntwurfUrkunden",
                                                                    "false", sIniPath))

            ' Same five keys as the EntwurfUrkunden group, without the "Entwurf" part of the key
            ' name.
            sPrnUrkunden = RARuntime.Instance.RAGetProfile("Notariat", "PrinterUrkunden",
                                                               String.Empty, sIniPath)
            sTray1Urkunden = RARuntime.Instance.RAGetProfile("Notariat", "Schacht1Urkunden",
                                                                 String.Empty, sIniPath)
            sTrayFUrkunden = RARuntime.Instance.RAGetProfile("Notariat", "SchachtFUrkunden",
                                                                 String.Empty, sIniPath)
            bDuplex1Urkunden = CBool(RARuntime.Instance.RAGetProfile("Notariat", "Duplex1Urkunden",
                                                                   "false", sIniPath))
            bDuplexFUrkunden = CBool(RARuntime.Instance.RAGetProfile("Notariat", "DuplexFUrkunden",
                                                                   "false", sIniPath))

            ' Same pattern for the Anschreiben group. These are the last two keys in the read
            ' order.
            sPrnAnschreiben = RARuntime.Instance.RAGetProfile("Notariat", "PrinterAnschreiben",
                                                                  String.Empty, sIniPath)
            sTray1Anschreiben = RARuntime.Instance.RAGetProfile("Notariat", "Schacht1Anschreiben",
                                                                    String.Empty, sIniPath)
            sTrayFAnschreiben = RARuntime.Instance.RAGetProfile("Notariat", "SchachtFAnschreiben",
                                                                    String.Empty, sIniPath)
            bDuplex1Anschreiben = CBool(RARuntime.Instance.RAGetProfile("Notariat", "Duplex1Anschreiben",
                                                                      "false", sIniPath))

            bDuplexFAnschreiben = CBool(RARuntime.Instance.RAGetProfile("Notariat", "DuplexFAnschreiben",
                                                                      "false", sIniPath))


        End Sub

        ''' <summary>
        ''' With no path given, this resolves the same INI path as LeseEinstellungen, so a read
        ''' followed by a write goes to the same file. Passing a path writes the settings to that
        ''' file instead.
        ''' </summary>
        Friend Sub SchreibeEinstellungen(Optional sIniPath As String = Nothing)
            If sIniPath Is Nothing Then
                Using oIni As New clsIniPrepare(sAufrufer)
                    sIniPath = oIni.sRAWORDiniPfad
                End Using
            End If
            ' IIf returns a boxed Integer, so ToString writes "1" or "0". LeseEinstellungen reads
            ' this back with Val, giving True for 1 and False for 0.
            Helper.SetIniEntryFromFile("Druck", "PDFDruck", IIf(bExtPDFPrint, 1, 0).ToString(), sIniPath)

            ' The string settings are written as they are, so an unset field (Nothing) or
            ' String.Empty is handed to SetIniEntryFromFile unchanged.
            Helper.SetIniEntryFromFile("Notariat", "PrinterEntwurfUrkunden", sPrnEUrkunden, sIniPath)
            Helper.SetIniEntryFromFile("Notariat", "Schacht1EntwurfUrkunden", sTray1EUrkunden, sIniPath)
            Helper.SetIniEntryFromFile("Notariat", "SchachtFEntwurfUrkunden", sTrayFEUrkunden, sIniPath)
            ' Duplex flags are written as "1"/"0" rather than the "false" text used as the read
            ' default. CBool in LeseEinstellungen converts both forms back to the same Boolean.
            Helper.SetIniEntryFromFile("Notariat", "Duplex1EntwurfUrkunden", IIf(bDuplex1EUrkunden, 1, 0).ToString(),
                                    sIniPath)
            Helper.SetIniEntryFromFile("Notariat", "DuplexFEntwurfUrkunden", IIf(bDuplexFEUrkunden, 1, 0).ToString(),
                                    sIniPath)

            ' Key names here and below match the ones read in LeseEinstellungen one for one.
            ' Renaming a key on only one side would break the round trip and leave that setting at
            ' its default.
            Helper.SetIniEntryFromFile("Notariat", "PrinterUrkunden", sPrnUrkunden, sIniPath)
            Helper.SetIniEntryFromFile("Notariat", "Schacht1Urkunden", sTray1Urkunden, sIniPath)
            Helper.SetIniEntryFromFile("Notariat", "SchachtFUrkunden", sTrayFUrkunden, sIniPath)
            Helper.SetIniEntryFromFile("Notariat", "Duplex1Urkunden", IIf(bDuplex1Urkunden, 1, 0).ToString(), sIniPath)
            Helper.SetIniEntryFromFile("Notariat", "DuplexFUrkunden", IIf(bDuplexFUrkunden, 1, 0).ToString(), sIniPath)

            ' The Anschreiben keys come last, mirroring the read order. Each SetIniEntryFromFile
            ' call writes one key, and all of them use the same sIniPath.
            Helper.SetIniEntryFromFile("Notariat", "PrinterAnschreiben", sPrnAnschreiben, sIniPath)
            Helper.SetIniEntryFromFile("Notariat", "Schacht1Anschreiben", sTray1Anschreiben, sIniPath)
            Helper.SetIniEntryFromFile("Notariat", "SchachtFAnschreiben", sTrayFAnschreiben, sIniPath)
            Helper.SetIniEntryFromFile("Notariat", "Duplex1Anschreiben", IIf(bDuplex1Anschreiben, 1, 0).ToString(),
                                    sIniPath)
            Helper.SetIniEntryFromFile("Notariat", "DuplexFAnschreiben", IIf(bDuplexFAnschreiben, 1, 0).ToString(),
                                    sIniPath)

        End Sub
    End Class
End Class
End Namespace
