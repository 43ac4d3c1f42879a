' Wraps a galvolin.stm.Adresse record for binding and display, reading and writing most properties
' straight through to it while normalizing some values on the way out: the salutation key is
' parsed into an enum, a leading "D-" is cut from the place line and the country code "D" reads as
' empty. The constructors fix the address type and the _vertreter flag, which ToString later uses
' to choose a representative label. Shared functions build one-line texts from the record's name
' parts, Zus, Stra, Ort and optionally GDat. No setter raises PropertyChanged, so callers invoke
' Changed after editing.
Imports System.ComponentModel
Imports selvolio.zv.Adressenliste
Imports galvolin.stm
Imports System.Text

Namespace Adressen
    Public Class UiAdresse : Implements INotifyPropertyChanged

#Region "Fields"
        ''' <summary>
        ''' Set only by the constructors; ToStringInternal treats it and a gesetzlicherVertreter
        ''' type alike, so either one yields the "vertr. d. " prefix.
        ''' </summary>
        Private ReadOnly _vertreter As Boolean
        ''' <summary>
        ''' Backing record for the address properties; the parameterless constructor creates a new
        ''' Adresse, the others take a passed or loaded one.
        ''' </summary>
        Private ReadOnly _adr As galvolin.stm.Adresse
        ''' <summary>
        ''' Stays Hauptadresse unless a constructor gets isVertreter = True or an explicit type.
        ''' </summary>
        Private ReadOnly _adresstyp As EnumAdressTyp = EnumAdressTyp.Hauptadresse
#End Region

#Region "Properties"

        <Browsable(False)>
        Public ReadOnly Property Address As galvolin.stm.Adresse
            Get
                Return _adr
            End Get
        End Property

        ''' <summary>
        ''' The shared GetAddressAsString overload for UiAdresse appends this value's ToString text
        ''' in parentheses when that text is non-empty.
        ''' </summary>
        <Browsable(False)>
        Public Property Tag As Object

        <Browsable(False)>
        Public ReadOnly Property Adresstyp As EnumAdressTyp
            Get
                Return _adresstyp
            End Get
        End Property

        <Browsable(False)>
        Public ReadOnly Property IsEmpty As Boolean
            Get
                ' The place counts after "D-" stripping, so an Ort of "D-" alone (length 2, not
                ' stripped) is still content and the address is not empty.
                Return (Me.Name.Trim.Length + Me.StraßeHausnummer.Trim.Length + Me.PostleitzahlOrt.Trim.Length) = 0
            End Get
        End Property

        Public Property Anrede As AdressTypes.AnredeSchlüssel
            Get
                Dim intAnrede As Integer
                ' A non-numeric or empty key falls back to IndividuelleBriefanrede; any parsed
                ' integer is cast as is. The setter stores the member's integer as a decimal
                ' string, so a write then read returns the same member.
                If Integer.TryParse(_adr.AnrSchl, intAnrede) Then
                    Return CType(intAnrede, AdressTypes.AnredeSchlüssel)
                Else
                    Return AdressTypes.AnredeSchlüssel.IndividuelleBriefanrede
                End If
            End Get
            Set(value As AdressTypes.AnredeSchlüssel)
                _adr.AnrSchl = CStr(CInt(value))
            End Set
        End Property

        Public ReadOnly Property AnredeAsString As String
            Get
                ' Sonstige gives an empty string; every other key goes through
                ' AdressenUtils.AnredeschlüsselToString.
                If Anrede = AdressTypes.AnredeSchlüssel.Sonstige Then
                    Return String.Empty
                Else
                    Return AdressenUtils.AnredeschlüsselToString(Anrede)
                End If
            End Get
        End Property

        Public Property Name As String
            Get
                Dim builder As New Text.StringBuilder
                ' Parts are trimmed and empty ones skipped, so single spaces separate the rest:
                ' title "Dr.", empty first name, "von" and "Name" give "Dr. von Name". The setter
                ' writes Vor_Nachname instead, so what reads back depends on how Adresse fills
                ' these four parts from it.
                Dim strings As String() = {_adr.sAkademischerTitel.Trim, _adr.Vor.Trim, _adr.sAdelsprädikat.Trim, _adr.Nam.Trim}
                For Each str As String In strings
                    If Not (String.IsNullOrEmpty(str)) Then
                        builder.AppendFormat("{0} ", str)
                    End If
                Next
                Return builder.ToString.Trim
            End Get
            Set(value As String)
                _adr.Vor_Nachname = value
            End Set
        End Property

        Public Property Adresszusatz As String
            Get
                Return _adr.Zus
            End Get
            Set(value As String)
                _adr.Zus = value
            End Set
        End Property

        ''' <summary>
        ''' Funktion, Beteiligtenart and RollenNummer live only in this wrapper and are never
        ''' written to the Adresse record.
        ''' </summary>
        Public Property Funktion As String

        ''' <summary>
        ''' Grund für die Aufnahme der Adresse in die Adressenliste eines Antrags.
        ''' </summary>
        Public Property Beteiligtenart As EnumBeteiligtenart = EnumBeteiligtenart.Beteiligter

        <DisplayName("Straße, Hausnummer")>
        Public Property StraßeHausnummer As String
            Get
                Return _adr.Stra
            End Get
            Set(value As String)
                _adr.Stra = value
            End Set
        End Property

        <DisplayName("Postleitzahl, Ort")>
        Public Property PostleitzahlOrt As String
            Get
                ' The prefix is cut only when something follows it: "D-12345 Ort" reads as "12345
                ' Ort", while "D-" alone comes back unchanged. The setter stores the value without
                ' adding a prefix.
                If Not (String.IsNullOrEmpty(_adr.Ort)) AndAlso _adr.Ort.StartsWith("D-") _
                    AndAlso _adr.Ort.Length > 2 Then
                    Return _adr.Ort.Substring(2)
                Else
                    Return _adr.Ort
                End If
            End Get
            Set(value As String)
                _adr.Ort = value
            End Set
        End Property

        Public Property Land As String
            Get
                ' Only "D" reads as empty; the setter stores the value verbatim, so assigning an
                ' empty string stores empty, not "D".
                If (_adr.Alkz = "D") Then
                    Return String.Empty
                Else
                    Return _adr.Alkz
                End If
            End Get
            Set(value As String)
                _adr.Alkz = value
            End Set
        End Property

        <Browsable(False)>
        Public Property RollenNummer As Integer = 0

#End Region

#Region "Enums"
        Public Enum EnumAdressTyp
            Hauptadresse
            gesetzlicherVertreter
            Bevollmächtigter
        End Enum

        Public Enum EnumBeteiligtenart
            Beteiligter
            AnwaltInEigenerSache
            PKA
        End Enum
#End Region

#Region "Methods"
        Public Sub New()
            ' Keeps the default Hauptadresse type and a False _vertreter flag.
            _adr = New galvolin.stm.Adresse
        End Sub

        Public Sub New(adr As galvolin.stm.Adresse, Optional isVertreter As Boolean = False)
            _adr = adr
            _vertreter = isVertreter
            If (isVertreter) Then
                _adresstyp = EnumAdressTyp.gesetzlicherVertreter
            End If
        End Sub

        Public Sub New(adrNr As Integer, Optional isVertreter As Boolean = False)
            ' Loads the record by number through AdressenUtils.LoadAdresse; otherwise it matches
            ' the overload taking an Adresse.
            _adr = AdressenUtils.LoadAdresse(adrNr)
            _vertreter = isVertreter
            If (isVertreter) Then
                _adresstyp = EnumAdressTyp.gesetzlicherVertreter
            End If
        End Sub

        Public Sub New(adrNr As Integer, typ As EnumAdressTyp)
            _adr = AdressenUtils.LoadAdresse(adrNr)
            _adresstyp = typ
            ' Deriving the flag from the type keeps both in step, so Bevollmächtigter leaves
            ' _vertreter False.
            _vertreter = (typ = EnumAdressTyp.gesetzlicherVertreter)
        End Sub

        Public Sub New(adr As galvolin.stm.Adresse, typ As EnumAdressTyp)
            _adr = adr
            _adresstyp = typ
            _vertreter = (typ = EnumAdressTyp.gesetzlicherVertreter)
        End Sub

        Public Event PropertyChanged(sender As Object, e As PropertyChangedEventArgs) Implements INotifyPropertyChanged.PropertyChanged

        ''' <summary>
        ''' Reports "Address" as a whole changed, since the setters raise nothing themselves; bound
        ''' views refresh only after this call.
        ''' </summary>
        Public Sub Changed()
            RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs("Address"))
        End Sub

        Public Shared Function GetAddressAsString(adr As UiAdresse, delimiter As String, Optional mitGeburtsdatum As Boolean = False) As String
            ' Formats with salutation via the Adresse overload, then appends the Tag text, e.g. a
            ' Tag of 7 adds " (7)".
            Dim result = GetAddressAsString(adr.Address, delimiter, mitGeburtsdatum)
            If (Not (adr.Tag Is Nothing)) Then

                Dim tag As String = adr.Tag.ToString
                If (Not (String.IsNullOrEmpty(tag))) Then
                    result += String.Format(" ({0})", tag)
                End If
            End If
            Return result
        End Function

        Private Shared Function GetAddressAsStringInternal(adr As galvolin.stm.Adresse, delimiter As String, Optional mitGeburtsdatum As Boolean = False,
                                                           Optional mitAnrede As Boolean = True) As String
            Dim result As New StringBuilder
            ' The salutation is skipped when mitAnrede is False or the key is
            ' IndividuelleBriefanrede or Sonstige; otherwise String.Format writes the enum's name,
            ' not AnredeschlüsselToString's text.
            Dim anrede = AdressenUtils.GetAnredeschlüsselFromNumeric(adr.AnrSchl)

            If (mitAnrede) AndAlso (Not ({AdressTypes.AnredeSchlüssel.IndividuelleBriefanrede, AdressTypes.AnredeSchlüssel.Sonstige}.Contains(anrede))) Then
                result.Append(String.Format("{0} ", anrede))
            End If

            ' Titel, Vor, Von, Nachname
            result.Append(GetFullName(adr))

            ' Each further part gets the delimiter and a space before it, so ", " yields "Name,
            ' Zus, Stra, Ort". Ort is used raw here, so a "D-" prefix stays, unlike in
            ' PostleitzahlOrt.
            If Not String.IsNullOrEmpty(adr.Zus) Then
                result.Append(String.Format("{0} {1}", delimiter, adr.Zus))
            End If
            If Not String.IsNullOrEmpty(adr.Stra) Then
                result.Append(String.Format("{0} {1}", delimiter, adr.Stra))
            End If
            If Not String.IsNullOrEmpty(adr.Ort) Then
                result.Append(String.Format("{0} {1}", delimiter, adr.Ort))
            End If
            ' The birth date is added only when requested and GDat parses as a date; it is written
            ' as stored.
            If (mitGeburtsdatum) AndAlso (Not String.IsNullOrEmpty(adr.GDat)) _
                AndAlso (IsDate(adr.GDat)) Then
                result.Append(String.Format("{0} geboren am {1}", delimiter, adr.GDat))
            End If

            Return result.ToString
        End Function

        Public ReadOnly Property VollerName As String
            Get
                Return GetFullName(_adr)
            End Get
        End Property

        ''' <summary>
        ''' Unlike the Name property, parts are not trimmed and Nam is appended even when empty, so
        ''' a record holding only a title yields that title plus a trailing space.
        ''' </summary>
        Private Shared Function GetFullName(adr As Adresse) As String
            Dim result As New Text.StringBuilder
            If Not (String.IsNullOrEmpty(adr.sAkademischerTitel)) Then
                result.Append(String.Format("{0} ", adr.sAkademischerTitel))
            End If
            ' Vorname
            If Not (String.IsNullOrEmpty(adr.Vor)) Then
                result.Append(String.Format("{0} ", adr.Vor))
            End If
            ' Adelsprädikat
            If Not (String.IsNullOrEmpty(adr.sAdelsprädikat)) Then
                result.Append(String.Format("{0} ", adr.sAdelsprädikat))
            End If
            ' Nachname
            result.Append(adr.Nam)
            Return result.ToString
        End Function

        Public Shared Function GetShortAddressAsString(adr As galvolin.stm.Adresse, delimiter As String) As String
            ' Omits both salutation and birth date.
            Return GetAddressAsStringInternal(adr, delimiter, False, False)
        End Function

        Public Shared Function GetAddressAsString(adr As galvolin.stm.Adresse, delimiter As String, Optional mitGeburtsdatum As Boolean = False) As String
            Return GetAddressAsStringInternal(adr, delimiter, mitGeburtsdatum, True)
        End Function

        Public Overrides Function ToString() As String
            ' Anschrift gives the same text without the representative prefix; neither includes
            ' salutation, birth date or Tag.
            Return ToStringInternal(True)
        End Function

        Public ReadOnly Property Anschrift As String
            Get
                Return ToStringInternal(False)
            End Get
        End Property

        Private Function ToStringInternal(mitVertreterzusatz As Boolean) As String
            Dim prefix As String = String.Empty
            If (mitVertreterzusatz) Then
                ' For Bevollmächtigter the label ends in "r " when AdressenUtils.IsMaskulin
                ' accepts the salutation key, otherwise in " ", giving "Bevollmächtigter " or
                ' "Bevollmächtigte ".
                If (_vertreter OrElse _adresstyp = EnumAdressTyp.gesetzlicherVertreter) Then
                    prefix = "vertr. d. "
                ElseIf (_adresstyp = EnumAdressTyp.Bevollmächtigter) Then
                    prefix = "Bevollmächtigte" + If(AdressenUtils.IsMaskulin(_adr.AnrSchl), "r ", " ")
                End If
            End If
            Return prefix & GetAddressAsStringInternal(_adr, ", ", False, False)
        End Function

#End Region

    End Class

End Namespace
