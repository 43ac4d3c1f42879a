' Gives shared access to print and PDF settings stored in 32druck.ini and in the ini named by
' IniFiles.g_sPoolEloAktIni. Each property reads its entry once and keeps it in a shared field,
' where a sentinel (Nothing, empty, 0 or -1) marks it as not yet read. After that the cached value
' is served, and setters update the cache and write through to the file. Changes made to the files
' by other means are therefore not seen once a value is cached, while PDFSaveMode reads its entry
' on every call.
Imports System.Globalization
Imports galvolin.common.out.Logging
Imports galvolin.common.ramain

Namespace RMEnvironment

    ''' <summary>
    ''' Klasse, in der alle Einstellungen gekapselt werden, die mit dem Drucken zu tun haben
    ''' </summary>
    Public Class PrintingSettings
        Private Const M_INIDATEI_32DRUCK As String = "32druck.ini"
        Private Shared m_PDFEmbedFonts As Boolean?
        Private Shared m_DefaultFontName As String = String.Empty
        ''' <summary>
        ''' 0 doubles as the not-loaded marker, so a stored size of 0 is reread on every get.
        ''' </summary>
        Private Shared m_DefaultFontSize As Single = 0.0F
        ''' <summary>
        ''' -1 marks a margin not yet read. The getters reload on any negative value, so a negative
        ''' margin set through the setter is read back from the file on each get.
        ''' </summary>
        Private Shared m_DefaultPageMarginLeft As Integer = -1
        Private Shared m_DefaultPageMarginRight As Integer = -1
        Private Shared m_DefaultPageMarginTop As Integer = -1
        Private Shared m_DefaultPageMarginBottom As Integer = -1
        ''' <summary>
        ''' -1 marks the PDF e-mail link flag as not yet read; 1 and 0 are the enabled and disabled
        ''' states.
        ''' </summary>
        Private Shared m_PDFEMailLink As Integer = -1
        Private Shared _tracer As Tracer = New Tracer("PrintingSettings")

        ''' <summary>
        ''' A Komprimieren value of 1 selects Image, while 0, any other number or unparsable text
        ''' selects PagePerTiff.
        ''' </summary>
        Public Shared Function PDFSaveMode() As galvolin.bu.dms.PDFSaveMode
            Dim mode As bu.dms.PDFSaveMode
            Dim compress As Int64 = 0
            If Not Int64.TryParse(IniFiles.RAGetProfileIntern("Allgemein", "Komprimieren", "0", IniFiles.g_sPoolEloAktIni), compress) Then
                compress = 0
            End If

            If compress = 1 Then
                mode = bu.dms.PDFSaveMode.Image
            Else
                mode = bu.dms.PDFSaveMode.PagePerTiff
            End If

            Return mode
        End Function

        Public Shared Property PDFEmbedFonts As Boolean
            Get
                If (Not m_PDFEmbedFonts.HasValue) Then
                    Dim state As Integer = 0
                    ' Any non-zero PDFFont entry means fonts are embedded, and unparsable text
                    ' leaves state at 0, giving False. The value is logged on every get.
                    Integer.TryParse(IniFiles.RAGetProfileIntern("Allgemein", "PDFFont", "0", IniFiles.g_sPoolEloAktIni), state)
                    m_PDFEmbedFonts = state <> 0
                End If
                _tracer.LogInfo(String.Format("EmbedFonts: {0}", m_PDFEmbedFonts.Value))
                Return m_PDFEmbedFonts.Value
            End Get
            Set(value As Boolean)
                m_PDFEmbedFonts = value
                IniFiles.RAPutProfileIntern("Allgemein", "PDFFont", If(value, "1", "0"), IniFiles.g_sPoolEloAktIni)
            End Set
        End Property

        Public Shared Property DefaultFontName() As String
            Get
                ' An empty cache triggers the read, with Arial as default, so setting an empty
                ' name makes the next get read the file again.
                If (m_DefaultFontName.Length = 0) Then
                    m_DefaultFontName = IniFiles.RAGetProfileIntern("Allgemein", "StandardSchrift", "Arial", M_INIDATEI_32DRUCK)
                End If
                Return m_DefaultFontName
            End Get
            Set(ByVal value As String)
                m_DefaultFontName = value
                IniFiles.RAPutProfileIntern("Allgemein", "StandardSchrift", value, M_INIDATEI_32DRUCK)
            End Set
        End Property

        Public Shared Property DefaultFontSize() As Single
            Get
                ' For example, a stored 10,5 is read as 10.5 under any culture. If parsing fails,
                ' m_DefaultFontSize is set to 0 and the file is read again on the next get.
                If m_DefaultFontSize = 0.0F Then
                    'Beim Einlesen Punkt als Dezimaltrennzeichen forcieren
                    Single.TryParse(IniFiles.RAGetProfileIntern("Allgemein", "StandardSchriftGroesse", "9", M_INIDATEI_32DRUCK).Replace(",", "."), NumberStyles.Float, CultureInfo.InvariantCulture, m_DefaultFontSize)
                End If
                Return m_DefaultFontSize
            End Get
            Set(ByVal value As Single)
                ' value.ToString follows the current culture, so under a culture with a comma
                ' separator 10.5 is still written as 10.5 after the replace.
                m_DefaultFontSize = value
                'Schreiben Punkt als Dezimaltrennzeichen forcieren
                IniFiles.RAPutProfileIntern("Allgemein", "StandardSchriftGroesse", value.ToString().Replace(",", "."), M_INIDATEI_32DRUCK)
            End Set
        End Property

        ''' <summary>
        ''' Linker Seitenrand (mm)
        ''' </summary>
        Public Shared Property DefaultPageMarginLeft() As Integer
            Get
                If m_DefaultPageMarginLeft < 0 Then
                    ' A missing entry yields 20; the other three margins follow the same pattern
                    ' with their own keys.
                    m_DefaultPageMarginLeft = IniFiles.RAGetProfileIntern("Allgemein", "LinkerRand", "20", M_INIDATEI_32DRUCK).RAToInteger(20)
                End If
                Return m_DefaultPageMarginLeft
            End Get
            Set(ByVal value As Integer)
                m_DefaultPageMarginLeft = value
                IniFiles.RAPutProfileIntern("Allgemein", "LinkerRand", value.ToString(), M_INIDATEI_32DRUCK)
            End Set
        End Property

        ''' <summary>
        ''' Rechter Seitenrand (mm)
        ''' </summary>
        Public Shared Property DefaultPageMarginRight() As Integer
            Get
                If m_DefaultPageMarginRight < 0 Then
                    m_DefaultPageMarginRight = IniFiles.RAGetProfileIntern("Allgemein", "RechterRand", "20", M_INIDATEI_32DRUCK).RAToInteger(20)
                End If
                Return m_DefaultPageMarginRight
            End Get
            Set(ByVal value As Integer)
                m_DefaultPageMarginRight = value
                IniFiles.RAPutProfileIntern("Allgemein", "RechterRand", value.ToString(), M_INIDATEI_32DRUCK)
            End Set
        End Property

        ''' <summary>
        ''' Oberer Seitenrand (mm)
        ''' </summary>
        Public Shared Property DefaultPageMarginTop() As Integer
            Get
                If m_DefaultPageMarginTop < 0 Then
                    m_DefaultPageMarginTop = IniFiles.RAGetProfileIntern("Allgemein", "ObererRand", "20", M_INIDATEI_32DRUCK).RAToInteger(20)
                End If
                Return m_DefaultPageMarginTop
            End Get
            Set(ByVal value As Integer)
                m_DefaultPageMarginTop = value
                IniFiles.RAPutProfileIntern("Allgemein", "ObererRand", value.ToString(), M_INIDATEI_32DRUCK)
            End Set
        End Property

        ''' <summary>
        ''' Unterer Seitenrand (mm)
        ''' </summary>
        Public Shared Property DefaultPageMarginBottom() As Integer
            Get
                If m_DefaultPageMarginBottom < 0 Then
                    m_DefaultPageMarginBottom = IniFiles.RAGetProfileIntern("Allgemein", "UntererRand", "20", M_INIDATEI_32DRUCK).RAToInteger(20)
                End If
                Return m_DefaultPageMarginBottom
            End Get
            Set(ByVal value As Integer)
                m_DefaultPageMarginBottom = value
                IniFiles.RAPutProfileIntern("Allgemein", "UntererRand", value.ToString(), M_INIDATEI_32DRUCK)
            End Set
        End Property

        Public Shared Property PDFLinkEnabled As Boolean
            Get
                ' When the RMX status includes cPDFEmailExport, the flag is forced to 1 on every
                ' get, overriding both the file and any value set. Otherwise it is read once from
                ' the section named after the current user's number, defaulting to enabled.
                If (RARuntime.Instance.RARMXStatus.Contains(RARMXStatus.cPDFEmailExport)) Then
                    'Im RMailExchange ist die Option immer gesetzt
                    m_PDFEMailLink = 1
                ElseIf (m_PDFEMailLink = -1) Then
                    m_PDFEMailLink = IniFiles.RAGetProfileIntern(RARuntime.Instance.RABenutzer.lNummer.ToString(), "PDFEmailLink", "1", IniFiles.g_sPoolEloAktIni).RAToInteger(0)
                End If
                Return m_PDFEMailLink <> 0
            End Get
            Set(value As Boolean)
                m_PDFEMailLink = If(value, 1, 0)
                ' Writes into the current user's section, so each user number keeps its own entry
                ' in the pool ini, while the cached field is shared.
                IniFiles.RAPutProfileIntern(RARuntime.Instance.RABenutzer.lNummer.ToString(), "PDFEmailLink", m_PDFEMailLink.ToString(), IniFiles.g_sPoolEloAktIni)
            End Set
        End Property

    End Class

End Namespace
