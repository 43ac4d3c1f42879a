' Holds the master data of a collection case: creditor and debtor lists, per-debtor cost entries,
' the representative, the two PKA entries, file number parts, status, currency and several flags.
' The constructor creates every collection and nested object and then calls Clear, which sets the
' defaults, so Clear and Assign can use these objects directly. Data comes in by copying another
' instance (Assign, used by Clone), from a case record whose participants are filtered and sorted
' into the lists, or from a file number. Two values are derived lazily: the rental object text
' from the first debtor's address, and the representative from cached settings whenever it has
' been reset. AreEqual compares two instances field by field and through the nested types' own
' comparisons.
Imports System.Text
Imports selvolio.zv.Adressen
Imports Selvolio.ZV.Core
Imports Selvolio.ZV.Core.ZvTypes
Imports Selvolio.ZV.Settings.Factory
Imports galvolin.common.ramain
Imports galvolin.stm

Public Class ClsFokoStammdaten
    Implements System.ICloneable

#Region " Private Variablen deklarieren "

    ''' <summary>
    ''' Nothing means the rental object text has not been derived yet, and the Mietobjekt getter
    ''' then fills it from the first debtor's address. An empty string counts as already set and is
    ''' not derived again by the getter.
    ''' </summary>
    Private _Mietobjekt As String = Nothing

    ''' <summary>
    ''' Stored creditor count. Assign(clsAkte, True) sets it from GetBeteiligtenanzahl, which can
    ''' exceed Gläubiger.Count because it adds extra counts and keeps entries that CreateBeteiligte
    ''' drops.
    ''' </summary>
    Private _AnzahlGläubiger As Integer

    Private _Gläubiger As ColFokoBeteiligte

    Private _Schuldner As ColFokoBeteiligte

    ''' <summary>
    ''' After Assign(clsAkte, True) this holds one entry more than Schuldner.
    ''' </summary>
    Private _EinzelkostenSchuldner As ColFokoEinzelkostenSchuldner

    Private _Bevollmächtigter As BevollmächtigterInfo

    Private _PkaGläubiger As ParteiKraftAmtes

    Private _PkaSchuldner As ParteiKraftAmtes

    ''' <summary>
    ''' The backing fields for the obsolete properties are not copied by Assign, compared by
    ''' AreEqual or reset by Clear, so a Clone starts them at their defaults.
    ''' </summary>
    Private _SchuldnerVertrittAdresse As Integer

    Private _GläubigerVertrittAdresse As Integer

    Private _PkaIndexSchuldner As Integer

    Private _PkaIndexGläubiger As Integer

    Private _BezeichnungSchuldner As String

    Private _BezeichnungGläubiger As String

    Private _ÜberzahlungNachBgb As Boolean

    Private _Verbraucherdarlehen As Boolean

    Private _Auslandsangelegenheit As Boolean

    Private _anwaltVertrittSchuldner As Boolean

    Private _EigeneAnsprüche As Boolean

    Private _Titel As List(Of String)

    Private _Zusatzbezeichnung As String

    Private _Unterkonto As String

    Private _UnterAktennummer As Byte

    Private _AkteLfd As Integer

    Private _AkteJahrgang As Integer

    Private _Status As Selvolio.ZV.Core.ZvTypes.BuchungsstatusEnum

    Private _Gerichtskostenbefreiung As Boolean

    Private _Gerichtsstandsvereinbarung As Boolean

    Private _fremdwährungskonto As Boolean

    ''' <summary>
    ''' Currency symbol read once from the current user's runtime settings in the constructor. Clear
    ''' uses it as the default Währung, and the Währung setter falls back to it for Nothing.
    ''' </summary>
    Private _Eurokürzel As String

    Private _währung As String

#End Region ' Private Variablen deklarieren

#Region " Properties "

    Public Property Mietobjekt() As String
        Get

            ' Derivation happens only while the field is Nothing. With no debtors the field is set
            ' to an empty string, so later reads skip the address lookup even if debtors are added
            ' afterwards.
            If Me._Mietobjekt Is Nothing Then
                If Me.Schuldner.Count = 0 Then
                    Me._Mietobjekt = ""
                Else
                    ' Uses the first debtor only, so the result depends on the order of Schuldner,
                    ' which is lRangfolge when the list was filled from a case.
                    Me.InitMietobjekt(Schuldner(0).Adressnummer)
                End If
            End If

            Return (If(Me._Mietobjekt, ""))

        End Get
        Set(ByVal value As String)

            ' Setting Nothing makes the next read derive the value again, while an empty string
            ' prevents derivation.
            Me._Mietobjekt = value

        End Set
    End Property

    Public Property AnzahlGläubiger() As Integer
        Get

            Return Me._AnzahlGläubiger

        End Get
        Set(ByVal value As Integer)

            Me._AnzahlGläubiger = value

        End Set
    End Property

    Public ReadOnly Property Gläubiger() As ColFokoBeteiligte
        Get

            Return Me._Gläubiger

        End Get
    End Property

    Public ReadOnly Property Schuldner() As ColFokoBeteiligte
        Get

            Return Me._Schuldner

        End Get
    End Property

    Public ReadOnly Property EinzelkostenSchuldner() As ColFokoEinzelkostenSchuldner
        Get

            Return Me._EinzelkostenSchuldner

        End Get
    End Property
    ''' <summary>
    ''' Bevollmächtigter bestehend aus Name und Adressennummer
    ''' </summary>
    Public ReadOnly Property Bevollmächtigter() As BevollmächtigterInfo
        Get
            ' Clear sets the field to Nothing, so the first read after it builds a new instance
            ' from the configured address number and name, with Typ taken from
            ' AnwaltVertrittSchuldner.
            If _Bevollmächtigter Is Nothing Then
                _Bevollmächtigter = New BevollmächtigterInfo
                _Bevollmächtigter.Typ = CType(IIf(AnwaltVertrittSchuldner, BevollmächtigterInfo.BevollmächtigterEnum.Schuldner, BevollmächtigterInfo.BevollmächtigterEnum.Gläubiger), BevollmächtigterInfo.BevollmächtigterEnum)
            End If
            Return _Bevollmächtigter
        End Get
    End Property


    Public Property PkaGläubiger() As ParteiKraftAmtes

        Get

            Return Me._PkaGläubiger

        End Get
        Friend Set(ByVal value As ParteiKraftAmtes)

            Me._PkaGläubiger = value

        End Set
    End Property

    Public Property PkaSchuldner() As ParteiKraftAmtes

        Get

            Return Me._PkaSchuldner

        End Get
        Friend Set(ByVal value As ParteiKraftAmtes)

            Me._PkaSchuldner = value

        End Set
    End Property

    <Obsolete("Bitte PkaSchuldner verwenden.")>
    Public Property SchuldnerVertrittAdresse() As Integer

        Get

            Return Me._SchuldnerVertrittAdresse

        End Get
        Set(ByVal value As Integer)

            Me._SchuldnerVertrittAdresse = value

        End Set
    End Property

    <Obsolete("Bitte PkaGläubiger verwenden.")>
    Public Property GläubigerVertrittAdresse() As Integer

        Get

            Return Me._GläubigerVertrittAdresse

        End Get
        Set(ByVal value As Integer)

            Me._GläubigerVertrittAdresse = value

        End Set
    End Property

    <Obsolete("Bitte PkaSchuldner verwenden.")>
    Public Property PkaIndexSchuldner() As Integer

        Get

            Return Me._PkaIndexSchuldner

        End Get
        Set(ByVal value As Integer)

            Me._PkaIndexSchuldner = value

        End Set
    End Property

    <Obsolete("Bitte PkaGläubiger verwenden.")>
    Public Property PkaIndexGläubiger() As Integer

        Get

            Return Me._PkaIndexGläubiger

        End Get
        Set(ByVal value As Integer)

            Me._PkaIndexGläubiger = value

        End Set
    End Property

    <Obsolete("Bitte stattdessen PkaSchuldner.Bezeichnung verwenden, wenn PkaSchuldner.PkaTyp = PkaEnum.OhnePKA.")>
    Public Property BezeichnungSchuldner() As String

        Get

            Return Me._BezeichnungSchuldner

        End Get
        Set(ByVal value As String)

            Me._BezeichnungSchuldner = value

        End Set
    End Property

    <Obsolete("Bitte stattdessen PkaGläubiger.Bezeichnung verwenden , wenn PkaGläubiger.PkaTyp = PkaEnum.OhnePKA.")>
    Public Property BezeichnungGläubiger() As String

        Get

            Return Me._BezeichnungGläubiger

        End Get
        Set(ByVal value As String)

            Me._BezeichnungGläubiger = value

        End Set
    End Property

    Public Property ÜberzahlungNachBgb() As Boolean

        Get

            Return Me._ÜberzahlungNachBgb

        End Get
        Set(ByVal value As Boolean)

            Me._ÜberzahlungNachBgb = value

        End Set
    End Property

    Public Property Verbraucherdarlehen() As Boolean

        Get

            Return Me._Verbraucherdarlehen

        End Get
        Set(ByVal value As Boolean)
            Me._Verbraucherdarlehen = value
        End Set
    End Property

    Public Property Auslandsangelegenheit() As Boolean

        Get

            Return Me._Auslandsangelegenheit

        End Get
        Set(ByVal value As Boolean)
            Me._Auslandsangelegenheit = value
        End Set
    End Property
    ''' <summary>
    ''' Gibt an, ob der Anwalt den Schuldner vertritt.
    ''' </summary>
    ''' <remarks>
    ''' Setzt den Bevollmächtigten-Typ auf Schuldner oder Gläubiger
    ''' </remarks>
    Public Property AnwaltVertrittSchuldner() As Boolean
        Get
            Return Me._anwaltVertrittSchuldner
        End Get
        Set(ByVal value As Boolean)
            Me._anwaltVertrittSchuldner = value
            ' Keeps Bevollmächtigter.Typ in step: True gives Schuldner and False gives Gläubiger.
            ' This overwrites any Typ set directly or copied by Assign.
            AdjustBevollmaechtigtenTyp()
        End Set
    End Property

    Public Property EigeneAnsprüche() As Boolean
        Get
            Return Me._EigeneAnsprüche
        End Get
        Set(ByVal value As Boolean)
            Me._EigeneAnsprüche = value
        End Set
    End Property

    Public ReadOnly Property Titel() As List(Of String)
        Get
            Return Me._Titel
        End Get
    End Property

    Public Property TitelAsString As String
        Get
            ' Joins the entries with CRLF. Setting the result back gives the same list unless an
            ' entry itself contains CRLF.
            Return String.Join(vbCrLf, Titel.ToArray)
        End Get
        Set(value As String)
            ' The list is cleared first, so Nothing or an empty string leaves no entries.
            Titel.Clear()
            If Not String.IsNullOrEmpty(value) Then
                ' StringSplitOptions.None keeps empty parts: "A", CRLF, CRLF, "B" gives three
                ' entries with an empty one in the middle, and a trailing CRLF adds an empty last
                ' entry.
                Dim parts = value.Split(New String() {vbCrLf}, StringSplitOptions.None)
                For Each part In parts
                    Titel.Add(part)
                Next
            End If
        End Set
    End Property

    Public Property Zusatzbezeichnung() As String
        Get
            Return Me._Zusatzbezeichnung
        End Get
        Set(ByVal value As String)
            Me._Zusatzbezeichnung = value
        End Set
    End Property

    Public Property Unterkonto() As String
        Get
            Return Me._Unterkonto
        End Get
        Set(ByVal value As String)
            Me._Unterkonto = value
        End Set
    End Property

    Public Property UnterAktennummer() As Byte
        Get
            Return Me._UnterAktennummer
        End Get
        Set(ByVal value As Byte)
            Me._UnterAktennummer = value
        End Set
    End Property

    Public Property AkteLfd() As Integer
        Get
            Return Me._AkteLfd
        End Get
        Set(ByVal value As Integer)
            Me._AkteLfd = value
        End Set
    End Property

    Public Property AkteJahrgang() As Integer
        Get
            Return Me._AkteJahrgang
        End Get
        Set(ByVal value As Integer)
            Me._AkteJahrgang = value
        End Set
    End Property

    Public Property Status() As Selvolio.ZV.Core.ZvTypes.BuchungsstatusEnum
        Get
            Return Me._Status
        End Get
        Set(ByVal value As Selvolio.ZV.Core.ZvTypes.BuchungsstatusEnum)
            Me._Status = value
        End Set
    End Property

    Public Property Gerichtskostenbefreiung() As Boolean
        Get
            Return Me._Gerichtskostenbefreiung
        End Get
        Set(ByVal value As Boolean)
            Me._Gerichtskostenbefreiung = value
        End Set
    End Property

    ''' <summary>
    ''' Gibt an, wenn keine Gerichtskostenbefreiung besteht, es aber eine Gerichtsstandsvereinbarung gibt.
    ''' </summary>
    Public Property Gerichtsstandsvereinbarung() As Boolean
        Get
            Return Me._Gerichtsstandsvereinbarung
        End Get
        Set(ByVal value As Boolean)
            Me._Gerichtsstandsvereinbarung = value
        End Set
    End Property

    ''' <summary>
    ''' Gibt an, ob die Akte auf einem Fremdwährungskonto geführt wird.
    ''' </summary>
    Public Property Fremdwährungskonto() As Boolean
        Get
            Return Me._fremdwährungskonto
        End Get
        Set(ByVal value As Boolean)
            Me._fremdwährungskonto = value
        End Set
    End Property

    ''' <summary>
    ''' Gibt die Fremdwährung an, wenn die Akte auf einem Fremdwährungskonto geführt wird.
    ''' </summary>
    Public Property Währung() As String
        Get
            Return Me._währung
        End Get
        Set(ByVal value As String)
            ' Trims the value. Nothing becomes the euro symbol from _Eurokürzel, while an empty or
            ' blank string stays empty.
            Me._währung = If(value?.Trim(), Me._Eurokürzel)
        End Set
    End Property

    ''' <summary>
    ''' Mehrwertsteuervorschlag in Prozent
    ''' </summary>
    ''' <value>Mehrwertsteuervorschlag in %</value>
    ''' <returns>immer 0</returns>
    ''' <remarks>Diese Property ist tot (gibt immer 0 zurück).</remarks>
    <Obsolete("Diese Property ist tot (gibt immer 0 zurück). Historisch und wurde nur noch boolsch verwendet. (16.08.2017")>
    Public Property Mehrwertsteuervorschlag() As Double
        Get
            Return 0
        End Get
        Set(ByVal value As Double)
        End Set
    End Property

#End Region

#Region " Konstruktor und Member Methoden "

    Public Sub New()

        Me._Mietobjekt = Nothing
        Me._Gläubiger = New ColFokoBeteiligte()
        Me._Schuldner = New ColFokoBeteiligte()
        Me._EinzelkostenSchuldner = New ColFokoEinzelkostenSchuldner()
        Me.BezeichnungSchuldner = String.Empty
        Me.BezeichnungGläubiger = String.Empty
        Me._Titel = New List(Of String)
        Me.Zusatzbezeichnung = String.Empty
        Me.Unterkonto = String.Empty
        ' Must be read before Clear, which assigns it to Währung.
        Me._Eurokürzel = RARuntime.Instance.RABenutzer.sEuroZeichen
        ' The nested objects must exist before Clear, because Clear calls their Clear methods and
        ' those of the lists.
        Me._PkaGläubiger = New ParteiKraftAmtes
        Me._PkaSchuldner = New ParteiKraftAmtes
        ' Clear throws this instance away by setting the field to Nothing. The
        ' AnwaltVertrittSchuldner setter then builds a fresh one.
        Me._Bevollmächtigter = New BevollmächtigterInfo
        AdjustBevollmaechtigtenTyp()

        Me.Clear()

    End Sub

    ''' <summary>
    ''' Sets both currency fields directly and bypasses the trimming and euro fallback of the
    ''' Währung setter.
    ''' </summary>
    Public Sub SetWährung(ByVal fremdwährungskonto As Boolean, ByVal währung As String)
        _fremdwährungskonto = fremdwährungskonto
        _währung = währung
    End Sub

    ''' <summary>
    ''' Resets the instance for a new case: ÜberzahlungNachBgb True, the current calendar year as
    ''' AkteJahrgang, normal status, euro currency, empty PKA entries and empty lists.
    ''' </summary>
    Public Sub Clear()

        Me.PkaGläubiger.Clear()
        Me.PkaSchuldner.Clear()
        ' This must come before the AnwaltVertrittSchuldner assignment. That setter reads
        ' Bevollmächtigter, which then builds a fresh instance from the settings with Typ
        ' Gläubiger.
        Me._Bevollmächtigter = Nothing
        Me._Mietobjekt = Nothing
        Me.ÜberzahlungNachBgb = True
        Me.Verbraucherdarlehen = False
        Me.Auslandsangelegenheit = False
        Me.AnwaltVertrittSchuldner = False
        Me.EigeneAnsprüche = False
        Me.AnzahlGläubiger = 1
        Me.Titel.Clear()
        Me.Zusatzbezeichnung = String.Empty
        Me.Unterkonto = String.Empty
        Me.UnterAktennummer = CByte(0)
        Me.AkteLfd = 0
        Me.AkteJahrgang = Date.Today.Year
        Me.Status = Selvolio.ZV.Core.ZvTypes.BuchungsstatusEnum.StatusNormal
        Me.Gerichtskostenbefreiung = False
        Me.Gerichtsstandsvereinbarung = False
        Me.Fremdwährungskonto = False
        Me.Währung = _Eurokürzel
        Gläubiger.Clear()
        Schuldner.Clear()
        EinzelkostenSchuldner.Clear()
        ' This last assignment leaves AnzahlGläubiger at 0 and replaces the 1 set above.
        Me.AnzahlGläubiger = 0

    End Sub

    ''' <summary>
    ''' Joins the title lines with a comma and a space, so entries A and B give "A, B". With no
    ''' titles the result is empty.
    ''' </summary>
    Public Overrides Function ToString() As String

        Dim result As New StringBuilder

        For Each eintrag In Me.Titel
            If result.Length > 0 Then
                result.Append(", ")
            End If
            result.Append(eintrag)
        Next

        Return result.ToString()

    End Function

    ''' <summary>
    ''' Copies every value that Clear resets from quelle. This instance keeps its own nested objects
    ''' and list objects and only takes over their contents.
    ''' </summary>
    Public Sub Assign(ByVal quelle As ClsFokoStammdaten)

        ' Copies the raw field, so a source whose rental object is still underived leaves this one
        ' underived too, and no address lookup happens here.
        Me._Mietobjekt = quelle._Mietobjekt
        ' Reading quelle.Bevollmächtigter creates the source's instance if it was reset. The Typ
        ' copied here is then replaced by the AnwaltVertrittSchuldner assignment below.
        Me._Bevollmächtigter.Assign(quelle.Bevollmächtigter)
        Me._PkaGläubiger.Assign(quelle.PkaGläubiger)
        Me._PkaSchuldner.Assign(quelle.PkaSchuldner)
        Me.ÜberzahlungNachBgb = quelle.ÜberzahlungNachBgb
        Me.Verbraucherdarlehen = quelle.Verbraucherdarlehen
        Me.Auslandsangelegenheit = quelle.Auslandsangelegenheit
        Me.AnwaltVertrittSchuldner = quelle.AnwaltVertrittSchuldner
        Me.EigeneAnsprüche = quelle.EigeneAnsprüche
        Me.AnzahlGläubiger = quelle.AnzahlGläubiger

        ' Each list is emptied and then refilled with the source's elements in the same order.
        Me._Gläubiger.Clear()
        Me._Gläubiger.AddRange(quelle.Gläubiger)
        Me._Schuldner.Clear()
        Me._Schuldner.AddRange(quelle.Schuldner)
        Me._EinzelkostenSchuldner.Clear()
        Me.EinzelkostenSchuldner.AddRange(quelle.EinzelkostenSchuldner)

        Me._Titel.Clear()
        Me._Titel.AddRange(quelle.Titel)
        Me.Zusatzbezeichnung = quelle.Zusatzbezeichnung
        Me.Unterkonto = quelle.Unterkonto
        Me.UnterAktennummer = quelle.UnterAktennummer
        Me.AkteLfd = quelle.AkteLfd
        Me.AkteJahrgang = quelle.AkteJahrgang
        Me.Status = quelle.Status
        Me.Gerichtskostenbefreiung = quelle.Gerichtskostenbefreiung
        Me.Gerichtsstandsvereinbarung = quelle.Gerichtsstandsvereinbarung
        Me.Fremdwährungskonto = quelle.Fremdwährungskonto
        ' Goes through the Währung setter, so the value is trimmed and Nothing becomes the euro
        ' symbol.
        Me.Währung = quelle.Währung

    End Sub

    ''' <summary>
    ''' Counts the case participants of role ba, then adds one for each whose loaded address has an
    ''' AnrSchl that parses to the integer 8. For example, two creditors with one AnrSchl "8" give
    ''' 3. Entries with address number 0 or below are counted but get no lookup.
    ''' </summary>
    Private Function GetBeteiligtenanzahl(ByVal akte As clsAkte, ByVal ba As RABeteiligtenArt) As Integer
        ' The query is deferred, so both Count and the loop below run it over colAktenbeteiligte.
        Dim beteiligte = (From ab As clsAktenbeteiligter In akte.colAktenbeteiligte Where ab.lBeteiligtenArt = ba Select ab)
        Dim result = beteiligte.Count

        For Each beteiligter In beteiligte
            Dim adrNr = beteiligter.lAdressnummer
            If adrNr > 0 Then
                Dim adresse = AdressenUtils.LoadAdresse(adrNr)
                Dim id = 0
                ' TryParse leaves an empty or non-numeric AnrSchl uncounted instead of throwing.
                If Int32.TryParse(adresse.AnrSchl, id) AndAlso
                    id = 8 Then
                    result += 1
                End If
            End If
        Next

        Return result
    End Function

    ''' <summary>
    ''' Builds new participant entries for the creditors or debtors of the case. It keeps only
    ''' entries with a positive address number and orders them by lRangfolge. Any other
    ''' FokoBeteiligtenart throws an ArgumentException.
    ''' </summary>
    Private Function CreateBeteiligte(ByVal akte As clsAkte, ByVal beteiligtenArt As FokoBeteiligtenart) As IList(Of ClsFokoBeteiligter)
        Dim ba As RABeteiligtenArt
        Select Case beteiligtenArt
            Case FokoBeteiligtenart.Glaeubiger
                ba = RABeteiligtenArt.Glaeubiger
            Case FokoBeteiligtenart.Schuldner
                ba = RABeteiligtenArt.Schuldner
            Case Else
                Throw New ArgumentException($"unexpected FokoBeteiligtenArt: {beteiligtenArt}")
        End Select
        Dim beteiligte = (From ab As clsAktenbeteiligter In akte.colAktenbeteiligte
            Where ab.lBeteiligtenArt = ba AndAlso ab.lAdressnummer > 0
            Order By ab.lRangfolge
            Select ab)

        Dim result = New List(Of ClsFokoBeteiligter)
        For Each b In beteiligte
            If b.lAdressnummer <> 199998 Then ' ehemaliger Treuhandüberweisung-Schuldner
                result.Add(New ClsFokoBeteiligter With {
                           .Adressnummer = b.lAdressnummer,
                           .FokoBeteiligtenart = beteiligtenArt
                           })
            End If
        Next
        Return result
    End Function

    ''' <summary>
    ''' Appends to the lists and does not replace them, so the caller clears them first.
    ''' </summary>
    Private Sub InitBeteiligte(ByVal akte As clsAkte)
        Gläubiger.AddRange(CreateBeteiligte(akte, FokoBeteiligtenart.Glaeubiger))
        Schuldner.AddRange(CreateBeteiligte(akte, FokoBeteiligtenart.Schuldner))
    End Sub

    ''' <summary>
    ''' Reloads participants only when mitBeteiligten is True, and otherwise changes nothing.
    ''' Afterwards there is at least one creditor and one debtor, with address number 0 used as a
    ''' placeholder.
    ''' </summary>
    Friend Sub Assign(ByVal akte As clsAkte, ByVal mitBeteiligten As Boolean)
        If mitBeteiligten Then
            Gläubiger.Clear()
            Schuldner.Clear()
            EinzelkostenSchuldner.Clear()
            InitBeteiligte(akte)
            ' Counted from the raw participants, so it may differ from Gläubiger.Count. It is
            ' forced to 1 only when the placeholder creditor is added.
            AnzahlGläubiger = GetBeteiligtenanzahl(akte, RABeteiligtenArt.Glaeubiger)
            If Gläubiger.Count = 0 Then
                Gläubiger.AddNew(0, FokoBeteiligtenart.Glaeubiger)
                AnzahlGläubiger = 1
            End If
            If Schuldner.Count = 0 Then
                Schuldner.AddNew(0, FokoBeteiligtenart.Schuldner)
            Else
                ' Sets the rental object from the first debtor only if it is still Nothing or
                ' empty, so a value that is already set is kept.
                InitMietobjekt(Schuldner(0).Adressnummer)
            End If

            ' One leading entry plus one per debtor: two debtors give three entries, and the
            ' placeholder debtor gives two.
            EinzelkostenSchuldner.Add(New ClsFokoEinzelkostenSchuldner)

            For i = 1 To Schuldner.Count
                EinzelkostenSchuldner.Add(New ClsFokoEinzelkostenSchuldner)
            Next i
        End If

    End Sub

    ''' <summary>
    ''' Copies the file number parts. CByte throws when Unteraktennummer does not fit a Byte, that
    ''' is 0 to 255.
    ''' </summary>
    Friend Sub Assign(ByVal akte As Akten.ZvAktennummer)
        Me.AkteLfd = akte.LaufendeNummer
        Me.AkteJahrgang = akte.Jahrgang
        Me.Unterkonto = akte.Unterkonto
        Me.UnterAktennummer = CByte(akte.Unteraktennummer)
    End Sub

#End Region

    ''' <summary>
    ''' The constructor reads the runtime euro symbol and settings and applies defaults, then Assign
    ''' copies this instance in. The obsolete fields keep their defaults.
    ''' </summary>
    Public Function Clone() As Object Implements System.ICloneable.Clone
        Dim klone As New ClsFokoStammdaten
        klone.Assign(Me)
        Return klone
    End Function

    ''' <summary>
    ''' Loads only when the field is Nothing or empty. A caller that wants a fresh value must clear
    ''' the field first.
    ''' </summary>
    Private Sub InitMietobjekt(ByVal adrNr As Integer)
        If String.IsNullOrEmpty(_Mietobjekt) Then
            _Mietobjekt = GetMietobjekt(adrNr)
        End If
    End Sub

    ''' <summary>
    ''' Reads the address and, if its remark Bem contains "Mietobjekt:" in any case, returns the
    ''' text after the first occurrence. Otherwise it builds the text from country code, postal
    ''' code, town and street.
    ''' </summary>
    Friend Function GetMietobjekt(ByVal adrNr As Integer) As String
        Dim adresse = AdressenUtils.LoadAdresse(adrNr)
        Dim idx = adresse.Bem.IndexOf("Mietobjekt:", StringComparison.InvariantCultureIgnoreCase)
        If idx < 0 Then
            Dim result = New Text.StringBuilder

            ' The country code and a hyphen are added only when a country code exists, giving
            ' "Alkz-PLZ OrtNam, Stra", or "PLZ OrtNam, Stra" without it.
            If Not String.IsNullOrEmpty(adresse.Alkz.Trim) Then
                result.Append(adresse.Alkz.Trim & "-")
            End If
            result.Append($"{adresse.PLZ} {adresse.OrtNam}, {adresse.Stra}")

            Return result.ToString.Trim
        End If

        ' Takes everything after the marker up to the end of the remark, including any later
        ' lines.
        Dim bemerkung = adresse.Bem.Substring(idx + "Mietobjekt:".Length).Trim
        ' Repeats until no double space is left, because one Replace pass turns three spaces into
        ' two. "Haus   3" becomes "Haus 3". Tabs and line breaks stay as they are.
        Do While InStr(bemerkung, "  ") > 0
            bemerkung = Replace(bemerkung, "  ", " ")
        Loop
        Return bemerkung.Trim
    End Function


    ''' <summary>
    ''' Two Nothing values count as equal, and one Nothing as unequal. Reading Mietobjekt may
    ''' trigger an address lookup on either instance, and reading Bevollmächtigter may create it.
    ''' </summary>
    Friend Shared Function AreEqual(ByVal stammdaten1 As ClsFokoStammdaten, ByVal stammdaten2 As ClsFokoStammdaten) As Boolean
        If stammdaten1 Is Nothing AndAlso stammdaten2 Is Nothing Then Return True
        If stammdaten1 Is Nothing OrElse stammdaten2 Is Nothing Then Return False

        ' VB string = treats Nothing and an empty string as equal. Auslandsangelegenheit and
        ' EinzelkostenSchuldner are not part of this comparison.
        Dim propertiesEqual = (stammdaten1.Mietobjekt = stammdaten2.Mietobjekt) AndAlso
                              (stammdaten1.AnzahlGläubiger = stammdaten2.AnzahlGläubiger) AndAlso
                              (stammdaten1.ÜberzahlungNachBgb = stammdaten2.ÜberzahlungNachBgb) AndAlso
                              (stammdaten1.Verbraucherdarlehen = stammdaten2.Verbraucherdarlehen) AndAlso
                              (stammdaten1.AnwaltVertrittSchuldner = stammdaten2.AnwaltVertrittSchuldner) AndAlso
                              (stammdaten1.EigeneAnsprüche = stammdaten2.EigeneAnsprüche) AndAlso
                              (stammdaten1.Zusatzbezeichnung = stammdaten2.Zusatzbezeichnung) AndAlso
                              (stammdaten1.Unterkonto = stammdaten2.Unterkonto) AndAlso
                              (stammdaten1.UnterAktennummer = stammdaten2.UnterAktennummer) AndAlso
                              (stammdaten1.AkteLfd = stammdaten2.AkteLfd) AndAlso
                              (stammdaten1.AkteJahrgang = stammdaten2.AkteJahrgang) AndAlso
                              (stammdaten1.Status = stammdaten2.Status) AndAlso
                              (stammdaten1.Gerichtskostenbefreiung = stammdaten2.Gerichtskostenbefreiung) AndAlso
                              (stammdaten1.Gerichtsstandsvereinbarung = stammdaten2.Gerichtsstandsvereinbarung) AndAlso
                              (stammdaten1.Fremdwährungskonto = stammdaten2.Fremdwährungskonto) AndAlso
                              (stammdaten1.Währung = stammdaten2.Währung)

        Dim pkasEqual = ParteiKraftAmtes.AreEqual(stammdaten1.PkaGläubiger, stammdaten2.PkaGläubiger) AndAlso
                        ParteiKraftAmtes.AreEqual(stammdaten1.PkaSchuldner, stammdaten2.PkaSchuldner)

        ' The participant lists must match in order, not just as sets.
        Dim beteiligteEqual = AreColFokoBeteiligteEqual(stammdaten1.Gläubiger, stammdaten2.Gläubiger) AndAlso
                              AreColFokoBeteiligteEqual(stammdaten1.Schuldner, stammdaten2.Schuldner)

        Dim titelEqual = AreTitelEqual(stammdaten1, stammdaten2)

        Dim bevollmaechtigterEqual = BevollmächtigterInfo.AreEqual(stammdaten1.Bevollmächtigter, stammdaten2.Bevollmächtigter)

        Return propertiesEqual AndAlso pkasEqual AndAlso beteiligteEqual AndAlso titelEqual AndAlso bevollmaechtigterEqual

    End Function

    ''' <summary>
    ''' Compares entries position by position, so the same titles in a different order count as
    ''' unequal.
    ''' </summary>
    Private Shared Function AreTitelEqual(ByVal stammdaten1 As ClsFokoStammdaten, ByVal stammdaten2 As ClsFokoStammdaten) As Boolean
        If stammdaten1.Titel.Count <> stammdaten2.Titel.Count Then Return False
        For i = 0 To stammdaten1.Titel.Count - 1
            If stammdaten1.Titel(i) <> stammdaten2.Titel(i) Then
                Return False
            End If
        Next
        Return True
    End Function

    ''' <summary>
    ''' Both lists must be non-null. Elements are compared pairwise by index with their own Equals.
    ''' </summary>
    Public Shared Function AreColFokoBeteiligteEqual(beteiligte1 As ColFokoBeteiligte, beteiligte2 As ColFokoBeteiligte) As Boolean
        If (beteiligte1.Count <> beteiligte2.Count) Then
            Return False
        End If

        For i As Int32 = 0 To (beteiligte1.Count - 1)
            If Not beteiligte1(i).Equals(beteiligte2(i)) Then
                Return False
            End If
        Next

        Return True
    End Function

    ''' <summary>
    ''' Goes through the Bevollmächtigter property, so the instance is created first if it is
    ''' Nothing.
    ''' </summary>
    Private Sub AdjustBevollmaechtigtenTyp()
        Bevollmächtigter.Typ = CType(If(AnwaltVertrittSchuldner, BevollmächtigterInfo.BevollmächtigterEnum.Schuldner, BevollmächtigterInfo.BevollmächtigterEnum.Gläubiger), BevollmächtigterInfo.BevollmächtigterEnum)
    End Sub

    ''' <summary>
    ''' Holds a PkaTyp, the address number it stands for and a name for one side. The defaults
    ''' OhnePKA, 0 and empty match what Clear restores.
    ''' </summary>
    Public Class ParteiKraftAmtes
        Public PkaTyp As PkaEnum = PkaEnum.OhnePKA
        Public VertrittAdressnummer As Integer = 0
        Public Bezeichnung As String = String.Empty

        Public Sub Clear()
            Me.PkaTyp = Selvolio.ZV.Core.ZvTypes.PkaEnum.OhnePKA
            Me.VertrittAdressnummer = 0
            Me.Bezeichnung = String.Empty
        End Sub

        ''' <summary>
        ''' Copies the three fields, so source must not be Nothing.
        ''' </summary>
        Public Sub Assign(ByVal source As ParteiKraftAmtes)
            Me.PkaTyp = source.PkaTyp
            Me.VertrittAdressnummer = source.VertrittAdressnummer
            Me.Bezeichnung = source.Bezeichnung
        End Sub

        Public Shared Function AreEqual(ByVal pka1 As ParteiKraftAmtes, ByVal pka2 As ParteiKraftAmtes) As Boolean
            If pka1 Is Nothing AndAlso pka2 Is Nothing Then Return True
            If pka1 Is Nothing OrElse pka2 Is Nothing Then Return False

            Return (pka1.PkaTyp = pka2.PkaTyp) AndAlso
                   (pka1.VertrittAdressnummer = pka2.VertrittAdressnummer) AndAlso
                   (pka1.Bezeichnung = pka2.Bezeichnung)
        End Function

    End Class

    ''' <summary>
    ''' Bevollmächtigung einer Adresse
    ''' </summary>
    Public Class BevollmächtigterInfo
        ''' <summary>
        ''' Read from the ZV settings on first use and then cached for all instances.
        ''' </summary>
        Private Shared ReadOnly Property AdressnummerSetting As Integer
            Get
                If Not _adressnummerSetting.HasValue Then
                    _adressnummerSetting = LibFactory.GetZvSettings.Values.BevollmaechtigterAdressnummer
                End If
                Return _adressnummerSetting.Value
            End Get
        End Property
        ''' <summary>
        ''' Nullable, so a configured value of 0 is cached as well.
        ''' </summary>
        Private Shared _adressnummerSetting As Integer?

        Private Shared ReadOnly Property BezeichnungSetting As String
            Get
                ' A Nothing setting is not cached and is read again on every access.
                If _bezeichnungSetting Is Nothing Then
                    _bezeichnungSetting = LibFactory.GetZvSettings.Values.BevollmaechtigterBezeichnung
                End If
                Return _bezeichnungSetting
            End Get
        End Property
        Private Shared _bezeichnungSetting As String = Nothing

        Public Enum BevollmächtigterEnum
            Unbekannt
            Gläubiger
            Schuldner
        End Enum

        ''' <summary>
        ''' Starts as Unbekannt, the first enum member. ClsFokoStammdaten replaces it through
        ''' AdjustBevollmaechtigtenTyp.
        ''' </summary>
        Public Typ As BevollmächtigterEnum
        Public Adressnummer As Integer = 0
        Public Property Bezeichnung As String

        ''' <summary>
        ''' Sets the address number to 0 and the name to empty, rather than to the configured values
        ''' that New uses.
        ''' </summary>
        Public Sub Clear()
            Me.Typ = BevollmächtigterEnum.Unbekannt
            Me.Adressnummer = 0
            Me.Bezeichnung = String.Empty
        End Sub

        Public Sub Assign(ByVal source As BevollmächtigterInfo)
            Me.Typ = source.Typ
            Me.Adressnummer = source.Adressnummer
            Me.Bezeichnung = source.Bezeichnung
        End Sub

        ''' <summary>
        ''' Each new instance starts with the configured address number and name, and the empty
        ''' string is overwritten at once.
        ''' </summary>
        Public Sub New()
            Me.Bezeichnung = String.Empty
            Me.Adressnummer = AdressnummerSetting
            Me.Bezeichnung = BezeichnungSetting
        End Sub

        ''' <summary>
        ''' Compares Typ, address number and name. VB string equality treats a Nothing name and an
        ''' empty name as equal.
        ''' </summary>
        Public Shared Function AreEqual(ByVal bevollmaechtigter1 As BevollmächtigterInfo, ByVal bevollmaechtigter2 As BevollmächtigterInfo) As Boolean
            If bevollmaechtigter1 Is Nothing AndAlso bevollmaechtigter2 Is Nothing Then Return True
            If bevollmaechtigter1 Is Nothing OrElse bevollmaechtigter2 Is Nothing Then Return False

            Return (bevollmaechtigter1.Typ = bevollmaechtigter2.Typ) AndAlso
                   (bevollmaechtigter1.Adressnummer = bevollmaechtigter2.Adressnummer) AndAlso
                   (bevollmaechtigter1.Bezeichnung = bevollmaechtigter2.Bezeichnung)
        End Function
    End Class

End Class
