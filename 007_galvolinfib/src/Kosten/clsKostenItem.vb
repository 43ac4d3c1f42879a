' Represents one cost booking on a case file and renders it for display, copying and export. The
' TypeKey getter derives the key from Type and SubType by searching the clsKostenArten singleton,
' and the TypeKey setter sets Type and SubType from the key, so the two descriptions stay in step.
' CompareTo orders items by file value and then by day. CopyTo writes this item's values into
' another clsKostenItem, adding extra groups only when both sides implement the matching
' interface. ToArray builds a ten-slot string array and, for some cost types, casts Me to its
' concrete subclass, so Type must match the runtime class for those types. Type and SubType carry
' XmlIgnore, so after an XML round trip they are restored only through the TypeKey setter.
Imports System.Xml.Serialization
Imports System.Xml.XPath
Imports System.ComponentModel
Imports galvolin.common
Imports galvolin.common.Types
Imports galvolin.common.ramain
Imports galvolin.business.stammdaten

Namespace Kosten
    ''' <summary>
    ''' CompareTo provides the IComparable ordering, and the display properties further down provide
    ''' IExtendedProperties, so every instance can be used as a CopyTo target that needs those
    ''' members.
    ''' </summary>
    <Serializable()>
    Public Class clsKostenItem
        Implements IKostenItem

        Implements IComparable
        Implements IExtendedProperties

        ''' <summary>
        ''' Owning cost data. TypeName uses its ListOfKostenarten to look up the cost type, and
        ''' ToArray passes it to the Hebegebuehr it creates. It stays Nothing after the
        ''' parameterless constructor, and TypeName then returns "&lt;unbekannt&gt;".
        ''' </summary>
        Private m_Parent As IKostenDaten
        ''' <summary>
        ''' Zugehoerige Kostendaten
        ''' </summary>
        <Browsable(False)>
        <XmlIgnore()>
        Public Property Parent As IKostenDaten
            Get
                Return m_Parent
            End Get
            Set(value As IKostenDaten)
                m_Parent = value
            End Set
        End Property

        ''' <summary>
        ''' Platzhalter fuer eine Object welches zur
        ''' verknuepfung dieses Items benutzt werden kann.
        ''' </summary>
        ''' <remarks>
        ''' Dieses Feld wird nicht serialisiert.
        ''' </remarks>
        <Browsable(False)>
        <XmlIgnore()>
        Public Property Tag() As Object

        ''' <summary>
        ''' Name des Pools
        ''' </summary>
        <Browsable(False)>
        <XmlIgnore()>
        Public Property Poolname() As String

        ''' <summary>
        ''' Needed by XmlSerializer. Field initializers run before this body, so _DZ, _Datum and
        ''' _State already hold their defaults here, and Parent stays Nothing.
        ''' </summary>
        Public Sub New()
            Tag = Nothing
            Poolname = String.Empty
        End Sub

        ''' <summary>
        ''' ByRef is not used to write back to the caller: the constructor only stores the reference
        ''' in m_Parent.
        ''' </summary>
        Public Sub New(ByRef Parent As IKostenDaten)
            Tag = Nothing
            Poolname = String.Empty
            m_Parent = Parent
        End Sub


        ''' <summary>
        ''' <see cref="IKostenItem.ID"/>
        ''' </summary>
        Friend Property ID() As String Implements IKostenItem.ID
            Get
                Return _Id
            End Get
            Set(value As String)
                _Id = value
            End Set
        End Property
        ''' <summary>
        ''' Aktennummer
        ''' </summary>
        Public Property Akte() As String Implements IKostenItem.Akte
            Get
                Return _Akte
            End Get
            Set(value As String)
                _Akte = value
            End Set
        End Property

        ''' <summary>
        ''' <see cref="IKostenItem.AktenValue"/>
        ''' </summary>
        Private ReadOnly Property AktenValue() As Integer Implements IKostenItem.AktenValue
            Get
                ' Numeric form of the file number from AkteToVal. CompareTo uses it as the primary
                ' sort key.
                Return AkteToVal(_Akte)
            End Get
        End Property

        ''' <summary>
        ''' Kurzbezeichnung der Akte
        ''' </summary>
        <DisplayName("Aktenkurzbezeichnung")>
        <XmlIgnore()>
        Public Property Aktenkurzbez() As String Implements IKostenItem.Aktenkurzbez
            Get
                Return _Aktenkurzbez
            End Get
            Set(value As String)
                _Aktenkurzbez = value
            End Set
        End Property

        ''' <summary>
        ''' Sachbearbeiter
        ''' </summary>
        Public Property SB() As String Implements IKostenItem.SB
            Get
                Return _SB
            End Get
            Set(value As String)
                _SB = value
            End Set
        End Property

        Private Function GetSBName() As String Implements IKostenItem.GetSBName
            Throw New NotImplementedException
        End Function

        ''' <summary>
        ''' Datum der Buchung
        ''' </summary>
        Public Overridable Property Datum() As Date Implements IKostenItem.Datum
            Get
                ' The getter drops the time part and the setter keeps it. A value set with a time
                ' of 14:30 is read back as midnight of the same day, so CompareTo and ToArray only
                ' ever see whole days.
                Return _Datum.Date
            End Get
            Set(value As Date)
                _Datum = value
            End Set
        End Property
        ''' <summary>
        ''' Nummer der Rechnung in welchem das Kosten verarbeitet wurde
        ''' </summary>        
        <Browsable(False)>
        Public Property RgNr() As String Implements IKostenItem.RgNr
            Get
                Return _RgNr
            End Get
            Set(value As String)
                _RgNr = value
            End Set
        End Property
        ''' <summary>
        ''' Enum Kostenart (Typ) z.B. Kopien, Porto, ...
        ''' </summary>
        <Browsable(False)>
        <XmlIgnore()>
        Public Property Type() As eKostenArt Implements IKostenItem.Type
            Get
                Return _Type
            End Get
            Set(value As eKostenArt)
                _Type = value
            End Set
        End Property

        ''' <summary>
        ''' Enum Kostenart (Untertyp) z.B. Faxkopien, ...
        ''' </summary>
        <Browsable(False)>
        <XmlIgnore()>
        Public Property SubType() As eKostenUnterart Implements IKostenItem.SubType
            Get
                Return _SubType
            End Get
            Set(value As eKostenUnterart)
                _SubType = value
            End Set
        End Property

        ''' <summary>
        ''' Anzeigeart des Betrages bestimmter Kosten.
        ''' </summary>
        <Browsable(False)>
        <XmlIgnore()>
        Public Property DisplayBetragType() As eKostenDisplayArt Implements IKostenItem.DisplayBetragType
            Get
                Return _DisplayBetragType
            End Get
            Set(value As eKostenDisplayArt)
                _DisplayBetragType = value
            End Set
        End Property

        ''' <summary>
        ''' An empty _TypeKey means the key is not resolved yet. The TypeKey getter fills it on
        ''' first read and keeps the result in the field.
        ''' </summary>
        Private _TypeKey As String = String.Empty
        Private _TypeName As String = String.Empty
        ''' <summary>
        ''' Key der Kostenart (talrevik.business.stammdaten.clsKostenArt).
        ''' </summary>        
        <DisplayName("Kostenart")>
        Public Overridable Property TypeKey() As String Implements IKostenItem.TypeKey
            Get
                ' The search runs only while the key is empty, and the first cost type whose eType
                ' and eSubType both match wins. If nothing matches, the key stays empty and the
                ' search repeats on the next read.
                If _TypeKey.Length = 0 Then
                    For Each kostenart As clsKostenArt In clsKostenArten.SingletonInstance
                        If kostenart.eType = _Type And kostenart.eSubType = _SubType Then
                            ' Online costs can be booked under the Honorarauslagen key instead.
                            ' This needs the Aktenkonto/KBlatt_OnlineHs flag in global.ini and an
                            ' entry assembly whose name starts with "rmo.".
                            If _Type.Equals(eKostenArt.dtOnline) Then
                                If RAMain.RAGetProfileBoolean("Aktenkonto", "KBlatt_OnlineHs", False, "global.ini") Then
                                    ' Without an entry assembly the null-conditional chain yields
                                    ' Nothing, which the If treats as False, so the normal key is
                                    ' used.
                                    If System.Reflection.Assembly.GetEntryAssembly?.GetName().Name.StartsWith("rmo.") Then
                                        _TypeKey = clsKostenArten.SingletonInstance.
                                            Single(Function(x) x.eType.Equals(eKostenArt.dtHonorarauslagen)).sKey
                                        Exit For
                                    End If
                                End If
                            End If
                            ' Normal case: the matching cost type's own key is cached and the loop
                            ' stops.
                            _TypeKey = kostenart.sKey
                            Exit For
                        End If
                    Next
                End If
                Return _TypeKey
            End Get
            Set(value As String)
                ' Nothing becomes an empty string so the getter's Length check cannot fail. An
                ' empty key also makes the next read search for the key again.
                Dim newValue As String = value
                If newValue Is Nothing Then newValue = String.Empty
                _TypeKey = newValue
                ' The key is stored first and then looked up. When a cost type matches, Type and
                ' SubType follow it. An unknown key is kept as given, and Type and SubType keep
                ' their earlier values.
                Dim r = From o As clsKostenArt In clsKostenArten.SingletonInstance Where o.sKey.Equals(newValue) Select o
                Dim kostenart As clsKostenArt = r.FirstOrDefault
                If Not kostenart Is Nothing Then
                    Type = kostenart.eType
                    SubType = kostenart.eSubType
                End If
            End Set
        End Property

        ''' <summary>
        ''' Ausgeschriebene Bezeichnung der Kostenart
        ''' </summary>
        <Browsable(False)>
        Private ReadOnly Property TypeName() As String Implements IKostenItem.TypeName
            Get
                ' The lookup uses the parent's ListOfKostenarten, not the clsKostenArten singleton
                ' that TypeKey uses, so the name depends on which parent the item belongs to.
                If Not m_Parent Is Nothing Then
                    Dim kostenart As clsKostenArt = m_Parent.ListOfKostenarten.FirstOrDefault(
                        Function(x) x.eType.Equals(_Type) And x.eSubType.Equals(_SubType))
                    If Not kostenart Is Nothing Then Return kostenart.sText
                End If
                Return "<unbekannt>"
            End Get
        End Property

        ''' <summary>
        ''' Text der Kosten
        ''' </summary>
        <DisplayName("Bemerkung")>
        Public Overridable Property Text() As String Implements IKostenItem.Text
            Get
                ' Both the getter and the setter flatten line breaks: Environment.NewLine becomes
                ' "|" and a tab becomes a space. For example, "a", a newline, "b", a tab and "c"
                ' are read back as "a|b c".
                Return _Text.Replace(Environment.NewLine, "|").Replace(vbTab, " ")
            End Get
            Set(value As String)
                _Text = value.Replace(Environment.NewLine, "|").Replace(vbTab, " ")
            End Set
        End Property

        ''' <summary>
        ''' Berechnung der Gebühr.
        ''' Z. B. 15 Mehrwertsteuer Porto.
        ''' </summary>
        <XmlIgnore()>
        Public Overridable Property Berechnung() As String Implements IKostenItem.Berechnung
            Get
                Return _Berechnung
            End Get
            Set(value As String)
                _Berechnung = value
            End Set
        End Property

        ''' <summary>
        ''' Betrag der Kosten
        ''' </summary>
        <Browsable(False)>
        Public Overridable Property Betrag() As Decimal Implements IKostenItem.Betrag
            Get
                ' The amount is held as a Double and converted to and from Decimal on each access.
                ' DisplayBetrag and ToArray's copy branch read the Double field or the Decimal
                ' property respectively.
                Return CDec(_Betrag)
            End Get
            Set(value As Decimal)
                _Betrag = CDbl(value)
            End Set
        End Property

        ''' <summary>
        ''' Betrag formatiert für das Rechnungslayout
        ''' </summary>
        <DisplayName("Stück/Netto")>
        Public Overridable ReadOnly Property DisplayBetrag() As String Implements IKostenItem.DisplayBetrag
            Get
                ' For copies and e-files the amount is a count unless Berechnung contains
                ' "Kosten:". A field value of 12 shows as "12" without the marker and as "12.00"
                ' with it. N2 uses the current culture's separators, so 1234.5 shows as "1,234.50"
                ' under en-US.
                If Type = eKostenArt.dtKopie Or Type = eKostenArt.dtEDatei Then
                    If Berechnung.Contains("Kosten:") Then
                        Return _Betrag.ToString("N2")
                    Else
                        Return _Betrag.ToString("0")
                    End If
                Else
                    Return _Betrag.ToString("N2")
                End If
            End Get
        End Property

        ''' <summary>
        ''' Währung der Kosten
        ''' </summary>
        <Browsable(False)>
        Private Property Waehrung() As eWaehrung Implements IKostenItem.Waehrung
            Get
                Return _Waehrung
            End Get
            Set(value As eWaehrung)
                _Waehrung = value
            End Set
        End Property

        ''' <summary>
        ''' Diktatzeichen
        ''' </summary>
        Public Property DZ() As String Implements IKostenItem.DZ
            Get
                Return _DZ
            End Get
            Set(value As String)
                _DZ = value
            End Set
        End Property

        ''' <summary>
        ''' Status der Kosten 
        ''' </summary>
        Friend Property State() As eKostenState Implements IKostenItem.State
            Get
                Return _State
            End Get
            Set(value As eKostenState)
                _State = value
            End Set
        End Property

        ''' <summary>
        ''' Both keys sort in descending order. If this item's AktenValue is 5 and the other's is 3,
        ''' the result is -1 and this item comes first. With equal file values, the later day comes
        ''' first. obj must be a clsKostenItem, or the CType throws.
        ''' </summary>
        Public Function CompareTo(obj As Object) As Integer Implements IComparable.CompareTo
            Dim other As clsKostenItem = CType(obj, clsKostenItem)
            Dim value = other.AktenValue
            If value < AktenValue Then Return -1
            If value > AktenValue Then Return 1
            Dim o2 = other.Datum
            If o2 < Datum Then Return -1
            If o2 > Datum Then Return 1
            Return 0
        End Function

        ''' <summary>
        ''' Item must be a clsKostenItem or a subclass, or the DirectCast below throws. TypeKey is
        ''' copied before Type and SubType, and those two then overwrite whatever the key setter
        ''' derived, so the source's Type wins even when the key came from the online override.
        ''' </summary>
        Private Sub CopyTo(Item As IKostenItem) Implements IKostenItem.CopyTo
            ' Werte fuer clsKostenitem
            Item.ID = ID
            Item.Akte = Akte
            Item.Aktenkurzbez = Aktenkurzbez
            Item.Datum = Datum
            Item.SB = SB
            Item.DZ = DZ
            Item.TypeKey = TypeKey
            Item.Text = Text
            Item.Betrag = Betrag
            Item.Berechnung = Berechnung
            Item.Waehrung = Waehrung
            Item.RgNr = RgNr
            Item.State = State
            Item.Type = Type
            Item.SubType = SubType
            Item.DisplayBetragType = DisplayBetragType
            ' The target's Type is already set here. If it is dtKopie, the MwStSatz, MwStBetrag
            ' and BruttoBetrag setters ignore the value and the target keeps its previous amounts.
            Item.MwStSatz = MwStSatz
            With DirectCast(Item, clsKostenItem)
                ' Werte fuer clsKostenItemEx
                .Aktenbezeichnung = Aktenbezeichnung
                .SachbearbeiterName = SachbearbeiterName
                .AktensachbearbeiterName = AktensachbearbeiterName
                .Mandant = Mandant
                .Referat = Referat
                .MwStBetrag = MwStBetrag
                .BruttoBetrag = BruttoBetrag
                .abgerechnet = abgerechnet
                .Min = Min
                .Mindestzeit = Mindestzeit
                .Honorarschl = Honorarschl
                ' clsKostenItem implements IExtendedProperties itself, so this test holds for
                ' every target that passed the DirectCast.
                If GetType(IExtendedProperties).IsAssignableFrom(Item.GetType) Then
                    ' .Honorarschl is the value just copied from this item. For a time-fee source
                    ' with a non-empty key, the rate is rebuilt as key=amount: key "A" with amount
                    ' 150 gives "A=150.00", formatted by the current culture.
                    If GetType(IZHProperties).IsAssignableFrom(Me.GetType) And .Honorarschl.Length > 0 Then
                        .Stundensatz = DirectCast(Me, IZHProperties).HonorarSchluessel & "=" & DirectCast(Me, IZHProperties).HonorarBetrag.ToString("N2")
                    ElseIf GetType(IExtendedProperties).IsAssignableFrom(Me.GetType) Then
                        .Stundensatz = Stundensatz
                    End If
                End If
                .von = von
                .bis = bis
                ' Werte fuer clsKopienitem
                If GetType(IKopienProperties).IsAssignableFrom(Item.GetType) _
                    And GetType(IKopienProperties).IsAssignableFrom(Me.GetType) Then
                    DirectCast(Item, IKopienProperties).Anzahl = DirectCast(Me, IKopienProperties).Anzahl
                    DirectCast(Item, IKopienProperties).KopieBetrag = DirectCast(Me, IKopienProperties).KopieBetrag
                    DirectCast(Item, IKopienProperties).GroupName = DirectCast(Me, IKopienProperties).GroupName
                ElseIf GetType(IHebeGebProperties).IsAssignableFrom(Item.GetType) _
                And GetType(IHebeGebProperties).IsAssignableFrom(Me.GetType) Then
                    DirectCast(Item, IHebeGebProperties).Geschaeftswert = DirectCast(Me, IHebeGebProperties).Geschaeftswert
                    DirectCast(Item, IHebeGebProperties).Notariat = DirectCast(Me, IHebeGebProperties).Notariat
                End If
            End With
        End Sub

        ''' <summary>
        ''' Aktenbezeichnung
        ''' </summary>
        <DisplayName("Aktenbezeichnung")>
        <XmlIgnore()>
        Public Property Aktenbezeichnung() As String Implements IExtendedProperties.Aktenbezeichnung
            Get
                Return _Aktenbez
            End Get
            Set(value As String)
                _Aktenbez = value
            End Set
        End Property

        ''' <summary>
        ''' Aktensachbearbeiter
        ''' </summary>
        <DisplayName("AktSB")>
        <XmlIgnore()>
        Public Property AktensachbearbeiterName() As String Implements IExtendedProperties.AktensachbearbeiterName
            Get
                Return _AktenSBName
            End Get
            Set(value As String)
                _AktenSBName = value
            End Set
        End Property

        ''' <summary>
        ''' Mandant
        ''' </summary>
        <XmlIgnore()>
        Public Property Mandant() As String Implements IExtendedProperties.Mandant
            Get
                Return _Mandant
            End Get
            Set(value As String)
                _Mandant = value
            End Set
        End Property

        ''' <summary>
        ''' Sachbearbeitername
        ''' </summary>
        <DisplayName("Sachbearbeiter")>
        <XmlIgnore()>
        Public Property SachbearbeiterName() As String Implements IExtendedProperties.SachbearbeiterName
            Get
                Return _SBName
            End Get
            Set(value As String)
                _SBName = value
            End Set
        End Property

        ''' <summary>
        ''' Referat
        ''' </summary>
        <DisplayName("Ref.")>
        <XmlIgnore()>
        Public Property Referat() As String Implements IExtendedProperties.Referat
            Get
                ' Numeric references are padded to two digits, so "7" becomes "07" and "123" stays
                ' "123". Values that do not parse, such as "A1", are returned unchanged.
                Dim iRef As Integer = 0
                If Integer.TryParse(_Ref, iRef) Then
                    Return iRef.ToString("00")
                Else
                    Return _Ref
                End If
            End Get
            Set(value As String)
                _Ref = value
            End Set
        End Property

        ''' <summary>
        ''' Bruttobetrag 
        ''' </summary>
        <DisplayName("Brutto €")>
        <XmlIgnore()>
        Public Property BruttoBetrag As Decimal Implements IExtendedProperties.BruttoBetrag
            Get
                Return m_BruttoBetrag
            End Get
            Set(value As Decimal)
                ' Copy items never store a gross amount. This setter, and the MwSt amount and MwSt
                ' rate setters below, depend on _Type being set before the value arrives.
                If _Type <> eKostenArt.dtKopie Then
                    m_BruttoBetrag = value
                End If
            End Set
        End Property

        ''' <summary>
        ''' MwSt.Betrag
        ''' </summary>
        <DisplayName("MwSt. €")>
        <XmlIgnore()>
        Public Property MwStBetrag As Decimal Implements IExtendedProperties.MwStBetrag
            Get
                Return m_MwstBetrag
            End Get
            Set(value As Decimal)
                If _Type <> eKostenArt.dtKopie Then
                    m_MwstBetrag = value
                End If
            End Set
        End Property

        ''' <summary>
        ''' MwSt.Satz 
        ''' </summary>
        <Browsable(False)>
        Public Property MwStSatz() As Single Implements IKostenItem.MwStSatz
            Get
                Return m_MwStSatz
            End Get
            Set(value As Single)
                If _Type <> eKostenArt.dtKopie Then
                    m_MwStSatz = value
                End If
            End Set
        End Property

        ''' <summary>
        ''' Flag, der kennzeichnet ob die Position abgewrchnet wurde
        ''' </summary>
        <DisplayName("abg.")>
        <XmlIgnore()>
        Public Overridable Property abgerechnet() As Boolean Implements IExtendedProperties.abgerechnet
            Get
                ' Mirrors only the keStateBilled bit of State. Setting the property sets or clears
                ' that bit and leaves every other flag as it was.
                Return ((State And eKostenState.keStateBilled) = eKostenState.keStateBilled)
            End Get
            Set(value As Boolean)
                If value = True Then
                    State = State Or eKostenState.keStateBilled
                Else
                    State = State And Not eKostenState.keStateBilled
                End If
            End Set
        End Property

        ''' <summary>
        ''' Bei Zeithonoraren Uhrzeit bis
        ''' Bei Reisekosten der Start des Reisezeitraumes
        ''' </summary>
        <DisplayName("bis/Fkt.")>
        <XmlIgnore()>
        Public Property bis() As String Implements IExtendedProperties.bis
            Get
                Return m_bis
            End Get
            Set(value As String)
                m_bis = value
            End Set
        End Property

        ''' <summary>
        ''' Bei Zeithonoraren Uhrzeit von
        ''' Bei Reisekosten der Endes des Reisezeitraumes
        ''' </summary>
        <DisplayName("von/KM")>
        <XmlIgnore()>
        Public Property von() As String Implements IExtendedProperties.von
            Get
                Return m_von
            End Get
            Set(value As String)
                m_von = value
            End Set
        End Property

        ''' <summary>
        ''' Honorarschluessel
        ''' </summary>
        <DisplayName("HS")>
        <XmlIgnore()>
        Public Property Honorarschl() As String Implements IExtendedProperties.Honorarschl
            Get
                Return m_HS
            End Get
            Set(value As String)
                m_HS = value
            End Set
        End Property

        ''' <summary>
        ''' Anzahl Minuten
        ''' </summary>
        <Browsable(False)>
        <XmlIgnore()>
        Public Property Min() As Integer Implements IExtendedProperties.Min
            Get
                Return m_Min
            End Get
            Set(value As Integer)
                m_Min = value
            End Set
        End Property

        ''' <summary>
        ''' Anzahl Minuten formatiert
        ''' </summary>
        <DisplayName("Min.")>
        <XmlIgnore()>
        Public ReadOnly Property DisplayMin() As String
            Get
                ' Items of type dtNothing show the minutes through Zeitsumme; every other type
                ' shows the raw integer.
                If _Type = eKostenArt.dtNothing Then
                    Return Zeitsumme(m_Min)
                Else
                    Return m_Min.ToString
                End If
            End Get
        End Property

        ''' <summary>
        ''' Mindestzeit
        ''' </summary>
        <Browsable(False)>
        <XmlIgnore()>
        Public Property Mindestzeit() As Integer Implements IExtendedProperties.Mindestzeit
            Get
                Return m_iMindestzeit
            End Get
            Set(value As Integer)
                m_iMindestzeit = value
            End Set
        End Property

        ''' <summary>
        ''' Stundensatz als formatierte Zeichenkette.
        ''' <example>Brutto, Netto=150,00 €</example>
        ''' </summary>
        <XmlIgnore()>
        Public Property Stundensatz() As String Implements IExtendedProperties.Stundensatz
            Get
                Return m_sStundensatz
            End Get
            Set(value As String)
                m_sStundensatz = value
            End Set
        End Property

        Private _Id As String = String.Empty
        
        Private _Akte As String = String.Empty
        
        Private _Aktenkurzbez As String = String.Empty
        
        Private _SB As String = String.Empty
        

        ''' <summary>
        ''' Defaults to the day the object is created.
        ''' </summary>
        Private _Datum As Date = Now.Date
        

        Private _RgNr As String = String.Empty
        

        ''' <summary>
        ''' dtNothing makes ToArray skip all formatting, so a new item with no type yields an array
        ''' whose slots are Nothing.
        ''' </summary>
        Private _Type As eKostenArt = eKostenArt.dtNothing
        
        Private _SubType As eKostenUnterart = eKostenUnterart.dtsDefault
        

        Private _DisplayBetragType As eKostenDisplayArt = eKostenDisplayArt.Default


        Private _Text As String = String.Empty
        

        Private _Berechnung As String = String.Empty


        Private _Betrag As Double = 0


        Private _Waehrung As eWaehrung = eWaehrung.wgEUR


        ''' <summary>
        ''' Taken from the current user's RAclsBenutzer instance whenever an item is constructed,
        ''' including during deserialization, before any stored value is assigned.
        ''' </summary>
        Private _DZ As String = RAclsBenutzer.Instance.sDiktatzeichen


        ''' <summary>
        ''' The initial state is a fixed flag combination written as a raw number. abgerechnet and
        ''' ToArray test single bits of it.
        ''' </summary>
        Private _State As eKostenState = CType(134, eKostenState)


        Private _Aktenbez As String = String.Empty


        Private _AktenSBName As String = String.Empty


        Private _Mandant As String = String.Empty


        Private _SBName As String = String.Empty


        Private _Ref As String = String.Empty

        Private m_BruttoBetrag As Decimal = 0
        
        Private m_MwstBetrag As Decimal = 0
        
        Private m_MwStSatz As Single = 0
        
        Private m_bis As String = String.Empty
        
        Private m_von As String = String.Empty
        
        Private m_HS As String = String.Empty
        
        Private m_Min As Integer = 0
        
        Private m_iMindestzeit As Integer = 0
        
        Private m_sStundensatz As String = String.Empty


        ''' <summary>
        ''' Array für die alte "Special.vbs"
        ''' </summary>
        Public Function ToArray() As String() Implements IKostenItem.ToArray
            ' Slots 0 to 9 hold, in order: the file in brackets, the date with an optional invoice
            ' reference, the type key, the text, a rate or key, SB with DZ, two type-specific
            ' fields, the amount, and an extra field. Slots that no branch fills remain Nothing.
            Dim sRet(9) As String
            Dim bWoSt As Boolean = True
            ' Reads the value of RADat(2) as a percentage. The "0" prefix makes an empty value
            ' parse as 0, and "19" becomes "019", which gives 19/100 = 0.19.
            Dim dblMwStSatz As Decimal = CDec(Single.Parse("0" & RAMain.RADat(2)) / 100)

            ' A deleted item returns ten empty strings, whatever its type.
            If (State And eKostenState.keStateDeleted) = eKostenState.keStateDeleted Then
                ' Wenn die Kosten gelöscht wurden die ToStr aller Pos. löschen
                For Each s As String In sRet
                    sRet(Array.IndexOf(sRet, s)) = String.Empty
                Next
            ElseIf Type > eKostenArt.dtNothing Then
                ' Wenn es sich um keine Notiz oder nicht abgrechenbare Kosten handelt
                If Akte.Length > 0 Then
                    ' Parentheses mark a position that is not billable and not yet invoiced. File
                    ' "123/20" with the billable bit clear and no RgNr gives "[(123/20)]"; with an
                    ' RgNr it gives "[123/20]".
                    If (State And eKostenState.keStateBillable) = 0 And RgNr.Length = 0 Then
                        sRet(0) = "[(" & Akte & ")]"
                    Else
                        sRet(0) = "[" & Akte & "]"
                    End If
                    ' In a custom format "/" is the culture's date separator, so under de-DE this
                    ' prints, for example, "05.03.21".
                    sRet(1) = Datum.ToString("dd/MM/yy")
                    ' The invoice reference is written as a date if RgNr parses as one, or else as
                    ' a seven-digit number, so "5" becomes "0000005". Text that is neither makes
                    ' Integer.Parse throw.
                    If RgNr.Length > 0 Then
                        Dim iTmpDat As Date
                        If Date.TryParse(RgNr, iTmpDat) Then
                            sRet(1) &= "|" & iTmpDat.ToString("dd/MM/yy")
                        Else
                            sRet(1) &= "|" & Integer.Parse(RgNr).ToString("0000000")
                        End If
                    End If

                    sRet(2) = TypeKey
                    sRet(3) = String.Empty
                    sRet(4) = String.Empty
                    ' VB string comparison treats Nothing as equal to "", so a DZ of Nothing adds
                    ' no "|" suffix.
                    sRet(5) = SB & If(DZ <> String.Empty, "|" & DZ, String.Empty)
                    sRet(6) = String.Empty
                    sRet(7) = String.Empty
                    sRet(8) = String.Empty
                    sRet(9) = String.Empty

                    ' Spezialbehandlung fuer Speziell verrechenbare. Reisen, Kopien und ZH
                    Select Case Type
                        Case eKostenArt.dtReise
                            ' A dtReise item must really be a Reisekosten instance, or this CType
                            ' throws.
                            Dim r As Reisekosten = CType(Me, Reisekosten)
                            If SubType = eKostenUnterart.dtsPorto Then
                                sRet(3) = Text
                                ' A rate below 1 is taken as a fraction and changed to a
                                ' percentage in the stored property itself, so 0.19 becomes 19.
                                ' Replacing "," makes the decimal separator a dot under every
                                ' culture.
                                If MwStSatz < 1 Then
                                    MwStSatz *= 100
                                End If
                                sRet(4) = MwStSatz.ToString("G").Replace(",", ".")
                            Else
                                sRet(3) = Text
                                sRet(4) = r.KMSatz.ToString("0.00##").Replace(",", ".")
                                sRet(6) = r.Kilometer.ToString
                            End If
                            ' Slot 7 holds the cost share as numerator/denominator.
                            sRet(7) = CStr(r.AnteilZaehler) & "/" & CStr(r.AnteilNenner)
                        Case eKostenArt.dtKopie
                            Dim k As Kopien = CType(Me, Kopien)
                            sRet(3) = Text
                            ' Slot 7 splits the copies into black-and-white and colour: Anzahl 10
                            ' with AnzahlFarbe 3 gives "7|3". Slot 8 falls back to the count when
                            ' KopieBetrag is zero or less.
                            sRet(7) = (k.Anzahl - k.AnzahlFarbe).ToString & "|" & k.AnzahlFarbe.ToString
                            sRet(8) = If(k.KopieBetrag <= Decimal.Zero, k.Anzahl.ToString, FormatValue(k.KopieBetrag, Datum))
                            sRet(9) = "<Group>" & k.GroupName & "</Group>"
                        Case eKostenArt.dtHebegebuehr
                            ' A fresh Hebegebuehr is filled through CopyTo. Geschaeftswert and
                            ' Notariat reach it only if this item implements IHebeGebProperties;
                            ' otherwise the new object's own defaults are written.
                            Dim k As New Hebegebuehr(m_Parent)
                            CopyTo(k)
                            sRet(3) = k.Geschaeftswert.ToString("0.00##").Replace(",", ".")
                            ' Unlike the Porto branch, the rate is multiplied by 100 without
                            ' checking whether it is already a percentage.
                            sRet(4) = (MwStSatz * 100).ToString("G").Replace(",", ".")
                            sRet(9) = k.Notariat
                        Case eKostenArt.dtTelefon,
                             eKostenArt.dtHonorarauslagen

                            sRet(3) = Text.Replace(Environment.NewLine, "|")
                            sRet(4) = (MwStSatz * 100).ToString("G").Replace(",", ".")
                        Case eKostenArt.dtZeithonorar
                            Dim z As Zeithonorar = CType(Me, Zeithonorar)
                            sRet(3) = Text.Replace(Environment.NewLine, "|")
                            sRet(4) = z.HonorarSchluessel
                            ' The time is taken by priority: time units if positive, then the
                            ' duration's time part, then the from/to times in slots 6 and 7. The
                            ' comparisons with Nothing test against the type's default value.
                            If z.ZeitEinheit > 0 Then
                                sRet(6) = z.ZeitEinheit.ToString("0.00").Replace(",", ".")
                            ElseIf z.ZeitDauer > Nothing Then
                                sRet(6) = z.ZeitDauer.ToString("G").Substring(11, 5)
                            ElseIf z.ZeitVon > Nothing Or z.ZeitBis > Nothing Then
                                sRet(6) = z.ZeitVon.ToString("HH:mm")
                                sRet(7) = z.ZeitBis.ToString("HH:mm")
                            End If
                            ' A time fee that is not billable gets parentheses added, so "[123]"
                            ' becomes "[(123)]", unless the billable check above already added
                            ' them.
                            If Not z.Abrechenbar AndAlso Not sRet(0).Contains("(") Then
                                sRet(0) = sRet(0).Replace("[", "[(").Replace("]", ")]")
                            End If
                        Case Else
                            sRet(3) = Text
                    End Select

                    ' Fills slot 8 with the amount. Copies already set it above and time fees
                    ' leave it empty. Because bWoSt is set to True above, telephone costs take the
                    ' same path as the Case Else.
                    Select Case Type
                        Case eKostenArt.dtZeithonorar, eKostenArt.dtKopie
                        Case eKostenArt.dtTelefon
                            If bWoSt Then
                                sRet(8) = FormatValue(Betrag, Datum)
                            Else
                                sRet(8) = FormatValue(Betrag * (1 + dblMwStSatz), Datum)
                            End If
                        Case Else
                            sRet(8) = FormatValue(Betrag, Datum)
                    End Select
                ElseIf Akte = String.Empty And RAMain.RADat(52).Contains("M") Then
                    Select Case Type
                        Case eKostenArt.dtPorto,
                             eKostenArt.dtAuslage,
                             eKostenArt.dtTelefon
                            ' Permanently sets the keStateOhneAktenbezug flag on the item, not
                            ' only in the output.
                            State = State Or eKostenState.keStateOhneAktenbezug
                            ' Unlike the file branch, only the billable bit decides here: a
                            ' billable item gives "[]", any other gives "[()]", and RgNr is not
                            ' considered.
                            sRet(0) = If((State And eKostenState.keStateBillable) <> 0, "[", "[(") & String.Empty & If((State And eKostenState.keStateBillable) <> 0, "]", ")]")
                            sRet(1) = Datum.ToString("dd/MM/yy")
                            If RgNr.Length > 0 Then
                                Dim iTmpDat As Date
                                If Date.TryParse(RgNr, iTmpDat) Then
                                    sRet(1) &= "|" & iTmpDat.ToString("dd/MM/yy")
                                Else
                                    sRet(1) &= "|" & Integer.Parse(RgNr).ToString("0000000")
                                End If
                            End If
                            sRet(2) = TypeKey
                            sRet(3) = Text
                            sRet(4) = String.Empty
                            sRet(5) = SB & If(DZ <> String.Empty, "|" & DZ, String.Empty)
                            sRet(6) = String.Empty
                            sRet(7) = String.Empty

                            sRet(9) = String.Empty
                            sRet(8) = FormatValue(Betrag, Datum)
                    End Select
                End If
            End If

            Return sRet
        End Function

        ''' <summary>
        ''' Writes the amount with two decimals and a dot; 12.5 becomes "12.50". Dates from a fixed
        ''' cutoff onward also get the character returned by RAToAnsi appended, while earlier dates
        ''' get the plain number.
        ''' </summary>
        Private Function FormatValue(decValue As Decimal, dtValue As Date) As String
            If dtValue < #1/1/2002# Then
                Return decValue.ToString("0.00").Replace(",", ".")
            Else
                Return decValue.ToString("0.00").Replace(",", ".") & RAMain.RAToAnsi(Chr(238))
            End If
        End Function

    End Class

End Namespace
