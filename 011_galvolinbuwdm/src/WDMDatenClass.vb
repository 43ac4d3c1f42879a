''' <summary>
''' Holds one named variable with its description, type, used flag, status flags and stored text,
''' plus a link to the owning colWdmDaten collection. Reading Value may first trigger the
''' collection's one-time initialization for virtual WDM variables. For amounts, the stored text has
''' the form "amount currency", and Value and Waehrung split and rejoin that form. Setting an
''' address variable looks the address up and writes its fields into sibling variables named
''' "&lt;Name&gt;.&lt;field&gt;" in the same collection. The Admin-prefixed members expose the
''' Friend setters only while gbAdmin is true and otherwise raise error 416.
''' </summary>
Public Class WDMDatenClass

    ''' <summary>
    ''' Member numbers are explicit and not contiguous: VAR_UNDEFINED is -1 and VAR_DATUM4 is -2, so
    ''' a check such as "value &gt;= 0" does not cover every member.
    ''' </summary>
    Public Enum VARTYPES
        VAR_UNDEFINED = -1
        VAR_TEXT = 0
        VAR_TEXT_MULTILINE = 1
        VAR_DATUM = 2
        VAR_DATUM4 = -2
        VAR_BETRAG = 3
        VAR_ADRESSE = 1000
        VAR_CHECKBOX = 99
        VAR_IFBEDINGUNG = 100
    End Enum

    Private msVarName As String
    Private msVarBeschreibung As String
    ''' <summary>
    ''' For VAR_BETRAG this holds the amount, optionally followed by a space and a currency code,
    ''' e.g. "1234,50 EUR".
    ''' </summary>
    Private msVarValue As String
    Private mlVarTyp As WDMDatenClass.VARTYPES
    Private mbUsed As Boolean
    ''' <summary>
    ''' A combination of VARSTAT flags. The Value getter compares it against one exact combination,
    ''' not against single bits.
    ''' </summary>
    Private mlStatus As VARSTAT
    ''' <summary>
    ''' The owning collection. It is used for the lazy initialization in the Value getter and as the
    ''' target of the address fan-out in the setter.
    ''' </summary>
    Private mpColDaten As colWdmDaten
    ''' <summary>
    ''' When true, the amount setter falls back to EUR. Every Value assignment resets it to False.
    ''' </summary>
    Private mbEuroKonvertierung As Boolean

    ''' <summary>
    ''' The name also serves as the prefix of the sibling variable names that the address setter
    ''' fills.
    ''' </summary>
    Public Property Name() As String
        Get
            Name = msVarName
        End Get
        Friend Set(value As String)
            msVarName = value
        End Set
    End Property

    ''' <summary>
    ''' Lets outside code change the description only while gbAdmin is true. Otherwise it raises
    ''' error 416 and the description stays unchanged.
    ''' </summary>
    Public WriteOnly Property AdminBeschreibung() As String
        Set(ByVal vNewValue As String)
            If Not gbAdmin Then
                'disabled option
                Err.Raise(416, , "Die Funktion AdminBeschreibung steht nur im Administrationsmodus zur Verfügung.")
                Exit Property
            End If
            Beschreibung = vNewValue
        End Set
    End Property

    Public Property Beschreibung() As String
        Get
            Beschreibung = msVarBeschreibung
        End Get
        Friend Set(value As String)
            msVarBeschreibung = value
        End Set
    End Property

    ''' <summary>
    ''' Returns the stored text as is. It skips the lazy initialization and the amount trimming that
    ''' Value applies.
    ''' </summary>
    Friend ReadOnly Property RawValue() As String
        Get
            Return msVarValue
        End Get
    End Property

    Public Property Value() As String
        Get
            ' The "=" comparison means the status must be exactly VIRTUAL Or WDMVAR. A status with
            ' any further flag set skips the initialization. mpColDaten must be set before this
            ' point.
            If mlStatus = (VARSTAT.VIRTUAL Or VARSTAT.WDMVAR) Then
                If Not mpColDaten.bWDMVarsInitialized Then
                    mpColDaten.InitializeWDMVars()
                End If
            End If

            Value = msVarValue
            ' For amounts, thousands dots are removed and the text is cut at the first space. For
            ' example, a stored "1.234,50 EUR" reads as "1234,50".
            If mlVarTyp = VARTYPES.VAR_BETRAG Then
                Value = Replace(Value, ".", "")
                Dim lPos As Integer = InStr(Value, " ")
                If lPos > 0 Then
                    Value = Trim(Left(Value, lPos - 1))
                End If
            End If
        End Get
        Set(value As String)
            Dim sValue As String
            Dim sWaehrung As String
            Dim lPos As Integer
            ' An empty input, or any non-amount type, takes the Else branch and is stored
            ' verbatim.
            If mlVarTyp = VARTYPES.VAR_BETRAG And Len(value) > 0 Then
                sValue = value
                sWaehrung = String.Empty
                ' Only the last comma is kept as the decimal separator. It is masked as "#", all
                ' other commas are removed, then the mask is restored. For example, "1,234,50"
                ' becomes "1,234#50", then "1234#50", then "1234,50". Dots are left for the getter
                ' to strip.
                lPos = InStrRev(sValue, ",")
                If lPos > 0 Then Mid(sValue, lPos, 1) = "#"
                sValue = Replace(sValue, ",", "")
                sValue = Replace(sValue, "#", ",")
                ' Keeps the old value's currency before it is overwritten. The getter yields the
                ' suffix after the first space, or EUR when there is none.
                If Len(msVarValue) > 0 Then sWaehrung = Waehrung
                msVarValue = sValue
                ' Because the getter falls back to EUR when there is no space, this branch runs
                ' only if the new text ends in a space with nothing after it. For example, "12 "
                ' becomes "12 EUR", or takes the previous currency. A new value without a suffix
                ' is stored without one.
                If Len(Waehrung) = 0 Then
                    If mbEuroKonvertierung Then
                        Waehrung = "EUR"
                    Else
                        If Len(sWaehrung) = 0 Then
                            Waehrung = "EUR"
                        Else
                            Waehrung = sWaehrung
                        End If
                    End If
                End If
                ' The euro flag applies to a single assignment.
                mbEuroKonvertierung = False
            Else
                mbEuroKonvertierung = False
                msVarValue = value
                If mlVarTyp = VARTYPES.VAR_ADRESSE Then
                    ' The fan-out runs only for non-virtual variables that have an owning
                    ' collection. Each sibling is assigned through its own Value setter, so that
                    ' sibling's type rules apply. For example, a variable named "Kunde" fills
                    ' "Kunde.PLZ".
                    If Not ((mlStatus And VARSTAT.VIRTUAL) = VARSTAT.VIRTUAL) Then
                        If Not mpColDaten Is Nothing Then
                            'alle weiteren Datenelemente setzen
                            Dim adr As galvolin.stm.Adresse = New galvolin.stm.Adresse
                            Dim adrcl As galvolin.stm.AdressenClass = New galvolin.stm.AdressenClass
                            ' The result is read only through adr.
                            Call adrcl.GetAdresse(value, adr, "", "", True, False)
                            With adr
                                mpColDaten.Item(msVarName & ".Adressnummer").Value = .Nr
                                mpColDaten.Item(msVarName & ".NName").Value = .Nam
                                mpColDaten.Item(msVarName & ".VName").Value = .Vor
                                mpColDaten.Item(msVarName & ".VNName").Value = .Vor_Nachname
                                mpColDaten.Item(msVarName & ".NVName").Value = .Nach_Vorname
                                mpColDaten.Item(msVarName & ".Strasse").Value = .Stra
                                mpColDaten.Item(msVarName & ".Ort").Value = .Ort
                                mpColDaten.Item(msVarName & ".OrtName").Value = .OrtNam
                                ' An empty country code is stored as "D".
                                mpColDaten.Item(msVarName & ".LKZ").Value = IIf(Len(.Alkz) = 0, "D", .Alkz).ToString
                                mpColDaten.Item(msVarName & ".AkademTitel").Value = .sAkademischerTitel
                                mpColDaten.Item(msVarName & ".AdressLayout").Value = modProgVars.GetAdressLayout(adr)

                                mpColDaten.Item(msVarName & ".Telefon").Value = .Tel
                                mpColDaten.Item(msVarName & ".Beruf").Value = .Ber
                                mpColDaten.Item(msVarName & ".Geb").Value = .gdat
                                mpColDaten.Item(msVarName & ".GebName").Value = .gnam
                                mpColDaten.Item(msVarName & ".GebOrt").Value = .sGeburtsOrt
                                mpColDaten.Item(msVarName & ".Staatsangehörigkeit").Value = .sStaatangehörigkeit
                                mpColDaten.Item(msVarName & ".PLZ").Value = .PLZ
                                mpColDaten.Item(msVarName & ".Fax").Value = .fax
                                mpColDaten.Item(msVarName & ".Mobiltelefon").Value = .sMobilTelefon
                                mpColDaten.Item(msVarName & ".PostfachPLZ").Value = .Postfach_PLZ
                                mpColDaten.Item(msVarName & ".PostfachNr").Value = .Postfach_Nr
                                mpColDaten.Item(msVarName & ".HandelRegisterNr").Value = adr.HandelRegisterNr
                                ' Stored as the true string whenever a register number is present.
                                mpColDaten.Item(msVarName & ".IstImHandelRegister").Value = modProgVars.ToBoolString(Len(adr.HandelRegisterNr) <> 0)
                                Dim cBank As galvolin.stm.clsBankverbindung = modProgVars.GetBankverbindung(adr)
                                Dim sBank As String = cBank.sBankname
                                mpColDaten.Item(msVarName & ".KontoNr").Value = cBank.sKontonummer
                                mpColDaten.Item(msVarName & ".BLZ").Value = cBank.sBankleitzahl
                                mpColDaten.Item(msVarName & ".KontoInhaber").Value = cBank.sKontoinhaber
                                mpColDaten.Item(msVarName & ".BName").Value = sBank
                                ' Any exception in this block is swallowed. BIC or IBAN may
                                ' already be written while ".Bank" keeps its previous value.
                                Try
                                    mpColDaten.Item(msVarName & ".BIC").Value = cBank.sBIC
                                    mpColDaten.Item(msVarName & ".IBAN").Value = cBank.sIBAN
                                    sBank = modMainWDM.ErgaenzeBankOrt(sBank, cBank.sBankOrt)
                                    ' If the bank name with its place is empty, ".Bank" is set to
                                    ' that empty text and no numbers are appended.
                                    If Len(sBank) > 0 Then
                                        ' If either BIC or IBAN is missing, the line is built from
                                        ' the sort code and account number, each only when
                                        ' present. If both are present, BIC and the formatted IBAN
                                        ' are used instead. The owner is appended in both cases
                                        ' when set.
                                        If Len(cBank.sBIC) = 0 Or Len(cBank.sIBAN) = 0 Then
                                            If Len(cBank.sBankleitzahl) > 0 Then
                                                sBank = sBank & ", BLZ " & modMainWDM.FormatiereBLZ(cBank.sBankleitzahl).Trim
                                            End If
                                            If Len(cBank.sKontonummer) > 0 Then
                                                sBank = sBank & ", Kto.-Nr. " & cBank.sKontonummer
                                            End If
                                        Else
                                            sBank = sBank & ", BIC " & cBank.sBIC
                                            'Siehe Kommentare in der Methode
                                            sBank = sBank & "," & BE_Lib.FormatIBAN(cBank.sIBAN)
                                        End If
                                        If Len(cBank.sKontoinhaber) > 0 Then
                                            sBank = sBank & ", Inhaber: " & cBank.sKontoinhaber
                                        End If
                                    End If

                                    'wg. Umbau Bankverb. 14.02.2007 WDM -(lt. Beschluss)-
                                    mpColDaten.Item(msVarName & ".Bank").Value = sBank
                                Catch ex As Exception
                                End Try

                                'Kommunikationsanlage: 07.06.2012 {
                                mpColDaten.Item(msVarName & ".Vorsteuer").Value = modProgVars.ToBoolString(.bVorsteuerabzug)
                                mpColDaten.Item(msVarName & ".VersNr").Value = .RSV
                                mpColDaten.Item(msVarName & ".Selbstbeteiligung").Value = .cSelbstbeteiligungsbetrag.ToString()
                                ' True string when the deductible amount is non-zero, e.g. 0 gives
                                ' false.
                                mpColDaten.Item(msVarName & ".HatSelbstbeteiligung").Value = modProgVars.ToBoolString(.cSelbstbeteiligungsbetrag <> 0)
                                'Kommunikationsanlage: 07.06.2012 }

                                mpColDaten.Item(msVarName & ".Briefanrede").Value = .IAnr
                                mpColDaten.Item(msVarName & ".AnrSchl").Value = .AnrSchl
                                mpColDaten.Item(msVarName & ".EMail").Value = .MAIL

                                'Anrede ist 1. ADRZEILE im Adressfeld oder sonst die Funktion???
                                Dim AnredeVar As String = IIf(Len(.Adr1) > 0, .Adr1, .Code).ToString
                                mpColDaten.Item(msVarName & ".Anrede").Value = AnredeVar
                                mpColDaten.Item(msVarName & ".AnredeNominativ").Value = BE_Lib.HerrnZuHerr(AnredeVar)

                                ' Only the first contact person is used, and only when the new
                                ' participant structure is enabled and at least one contact
                                ' exists.
                                If (modMainWDM.bUseNeueBeteiligtenStruktur) Then
                                    If Not (.colAnsprechpartnerIsNothing) Then
                                        If .colAnsprechpartner.Count > 0 Then
                                            Dim myVar As WDMDatenClass = Nothing
                                            ' TryGetValue lets these two siblings be absent,
                                            ' unlike the Item lookups above.
                                            If (mpColDaten.TryGetValue(msVarName & ".AnspAnrede", myVar)) Then
                                                myVar.Value = .colAnsprechpartner.item(0).sAnrede
                                            End If
                                            myVar = Nothing
                                            If (mpColDaten.TryGetValue(msVarName & ".AnspName", myVar)) Then
                                                myVar.Value = .colAnsprechpartner.item(0).sNachname
                                            End If
                                            myVar = Nothing
                                        End If
                                    End If
                                End If

                                mpColDaten.Item(msVarName & ".1AdrZeile").Value = .Adr1
                                mpColDaten.Item(msVarName & ".AdrZusatz").Value = .Zus

                                mpColDaten.Item(msVarName & ".Registergericht").Value = .Registergericht

                            End With

                        End If
                    End If
                End If
            End If

        End Set
    End Property

    ''' <summary>
    ''' Admin-only route to the Friend VarTyp setter. Changing the type does not convert an already
    ''' stored value.
    ''' </summary>
    Public WriteOnly Property AdminVarTyp() As VARTYPES
        Set(ByVal vNewValue As VARTYPES)
            If Not gbAdmin Then
                'disabled option
                Err.Raise(416, , "Die Funktion AdminVarTyp steht nur im Administrationsmodus zur Verfügung.")
                Exit Property
            End If
            VarTyp = vNewValue
        End Set
    End Property

    Public Property VarTyp() As VARTYPES
        Get
            VarTyp = mlVarTyp
        End Get
        Friend Set(value As VARTYPES)
            mlVarTyp = value
        End Set
    End Property

    ''' <summary>
    ''' Both reading and writing raise error 416 unless gbAdmin is true.
    ''' </summary>
    Public Property AdminUsed() As Boolean
        'Get-Property:
        Get
            If Not gbAdmin Then
                'disabled option
                Err.Raise(416, , "Die Funktion AdminUsed steht nur im Administrationsmodus zur Verfügung.")
            Else
                AdminUsed = Me.Used
            End If
        End Get

        'Let-Property:
        Set(value As Boolean)
            If Not gbAdmin Then
                'disabled option
                Err.Raise(416, , "Die Funktion AdminUsed steht nur im Administrationsmodus zur Verfügung.")
                Exit Property
            End If
            Used = value
        End Set

    End Property

    Friend Property Used() As Boolean
        'Get-Property:
        Get
            Used = Me.mbUsed
        End Get
        'Let-Property:
        Set(ByVal value As Boolean)
            Me.mbUsed = value
        End Set
    End Property

    Friend Property Status() As VARSTAT
        Get
            Return mlStatus
        End Get
        Set(value As VARSTAT)
            mlStatus = value
        End Set
    End Property

    ''' <summary>
    ''' Exposes the status as an Integer for admin use only. CType accepts any integer, including
    ''' combinations that VARSTAT does not name.
    ''' </summary>
    Public Property AdminStatus() As Integer
        Get
            'die neue Status-Eigenschaft darf nicht
            'aus einem VBA-Makro angesprochen werden !!!
            If Not gbAdmin Then
                'disabled option
                Err.Raise(416, , "Die Funktion AdminStatusNeu steht nur im Administrationsmodus zur Verfügung.")
            Else
                AdminStatus = Me.Status
            End If
        End Get

        Set(value As Integer)
            If Not gbAdmin Then
                'disabled option
                Err.Raise(416, , "Die Funktion AdminStatusNeu steht nur im Administrationsmodus zur Verfügung.")
                Exit Property
            End If
            Status = CType(value, VARSTAT)
        End Set
    End Property

    ''' <summary>
    ''' The Value getter uses this without a Nothing check for virtual WDM variables, so it has to
    ''' be assigned before such a read.
    ''' </summary>
    Friend Property MyColDaten() As colWdmDaten
        Get
            Return mpColDaten
        End Get
        Set(value As colWdmDaten)
            mpColDaten = value
        End Set
    End Property

    Public Property Waehrung() As String
        Get
            ' For non-amount types, or amounts without a space, the result is always EUR.
            ' Otherwise it is the stored text after the first space, e.g. "12 DEM" gives "DEM".
            Dim sWaehrung As String = "EUR"
            Dim lPos As Integer
            If mlVarTyp = VARTYPES.VAR_BETRAG Then
                If Len(msVarValue) > 0 Then
                    lPos = InStr(msVarValue, " ")
                    If lPos > 0 Then
                        sWaehrung = Mid(msVarValue, lPos + 1)
                        Select Case sWaehrung
                            Case "EUR"
                                sWaehrung = "EUR"
                            Case "DEM"
                                sWaehrung = "DEM"
                        End Select
                    End If
                End If
            End If
            Waehrung = sWaehrung
        End Get
        Set(value As String)
            Dim sValue As String
            Dim lPos As Integer
            ' Only amounts are affected. Input is upper-cased, so "€", "eur", "dm" and "DEM" are
            ' accepted and normalized to EUR or DEM. Any other code leaves the stored value
            ' unchanged.
            If mlVarTyp = VARTYPES.VAR_BETRAG Then
                sValue = UCase(value)
                Select Case sValue
                    Case "€", "EUR"
                        value = "EUR"
                    Case "DM", "DEM"
                        value = "DEM"
                    Case Else
                        'unbekannte Währung
                        Exit Property
                End Select
                lPos = InStr(msVarValue, " ")
                ' Replaces any existing suffix. For example, "1234,50 DEM" with "€" becomes
                ' "1234,50 EUR", while an empty value becomes " EUR", which the Value getter reads
                ' back as empty.
                If lPos > 0 Then msVarValue = Trim(Left(msVarValue, lPos - 1))
                msVarValue = msVarValue & " " & value
            End If
        End Set
    End Property
End Class
