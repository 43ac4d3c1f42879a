' Data holders for file master data and participants (Beteiligte). clsTVAktenstammdaten and
' clsTVBeteiligtendaten are field-only classes, and BeteiligtenStrukturen nests value-type
' structures. clsTVBeteiligtenCollection keeps clsTVBeteiligtendaten under string keys. Apart from
' the collection's key handling there is no logic, so callers fill and read every field
' themselves.
Namespace TVBeteiligten

    ''' <summary>
    ''' Field-only class with no initializers: unset strings stay Nothing and lAktentyp holds the
    ''' enum's zero value.
    ''' </summary>
    Public Class clsTVAktenstammdaten
        Public sDollar6 As String
        Public sDollar7 As String
        Public sDollar8 As String
        Public sDollar10 As String
        Public sDollar10k As String
        Public sDollar10l As String  ' neues "10q"
        Public sDollar10s As String
        Public sDollar10q As String
        Public sDollar19 As String
        Public sDollar19k As String
        Public sDollar22 As String
        Public sDollar25 As String
        Public sDollarB As String
        Public sDollarAOrt As String
        Public sBedarfsvariable As String
        Public lAktentyp As stm.clsAkte.EnumAktentyp
        Public sBriefkopf As String
    End Class

    Public Class clsTVBeteiligtenCollection
        ''' <summary>
        ''' Keys are the decimal text of a number, so Item must be asked with the same number that
        ''' Add used.
        ''' </summary>
        Private mcol_Beteiligte As New Dictionary(Of String, clsTVBeteiligtendaten)

        ''' <summary>
        ''' A non-zero vlLfdNummer becomes the key; 0 uses the current entry count instead. Example:
        ''' on an empty collection, Add(x, 0) gives key "0", Add(y, 5) gives "5", and Add(z, 0)
        ''' gives "2". A key that already exists makes Dictionary.Add throw, and the catch drops
        ''' that entry silently.
        ''' </summary>
        Public Sub [Add](ByVal vcBeteiligter As clsTVBeteiligtendaten, ByVal vlLfdNummer As Int32)
            Try
                If vlLfdNummer <> 0 Then
                    mcol_Beteiligte.Add(vlLfdNummer.ToString, vcBeteiligter)
                Else
                    ' The Integer count is converted to String implicitly.
                    Dim sIndex As String = mcol_Beteiligte.Count
                    mcol_Beteiligte.Add(sIndex, vcBeteiligter)
                End If
            Catch
                ' damit's weiterläuft
            End Try
        End Sub

        ''' <summary>
        ''' An unknown number returns Nothing instead of throwing.
        ''' </summary>
        Public Function Item(ByVal iNummer As Int32) As clsTVBeteiligtendaten
            Dim objReturnWert As clsTVBeteiligtendaten = Nothing
            Try
                If mcol_Beteiligte.ContainsKey(iNummer.ToString) Then
                    objReturnWert = mcol_Beteiligte.Item(iNummer.ToString)
                End If
            Catch
                ' damit's weiterläuft
            End Try
            Return objReturnWert
        End Function

        Public ReadOnly Property Count() As Int32
            Get
                Count = mcol_Beteiligte.Count
            End Get
        End Property


        ''' <summary>
        ''' Leaves the dictionary Nothing, so it has to be the last call on the instance. Afterwards
        ''' Add and Item swallow the resulting exception (Add drops the entry, Item returns
        ''' Nothing), while Count would throw.
        ''' </summary>
        Private Sub DestroyCollection()
            mcol_Beteiligte.Clear()
            mcol_Beteiligte = Nothing
        End Sub

    End Class

    ''' <summary>
    ''' Field-only record of one participant; the Int32 fields default to 0 and the strings to
    ''' Nothing.
    ''' </summary>
    Public Class clsTVBeteiligtendaten
        ' speziell für RecordSet
        Public lAdressnummer As Int32
        Public lVertreterAdrNr As Int32
        Public sDollar1 As String
        Public sDollar2 As String
        Public sDollar2x As String  ' dto, für evtl. "itmBetreffZeilen.Text,"
        Public sDollar2k As String
        Public sDollar3 As String
        Public sDollar4 As String
        Public sDollar4a As String
        Public sDollar4b As String
        Public sDollar5 As String
        Public sDollar9 As String
        Public sDollar11 As String
        Public sDollar12 As String
        Public sDollar18 As String
        Public sDollar20 As String
        Public sDollar26 As String
        Public sDollarFRaute As String
        Public sDollarMRaute As String

        ' zusätzliches
        Public sDollar10 As String
        Public sDollar10s As String
        Public sDollar10q As String  ''' Januar 2017 Eckpunktepapier "bevorzugte Anschrift"
        Public sBeteiligtenKuerzel As String
        Public bGericht As Boolean
        Public sBeteiligtenArt As String
        Public sFunktion As String
        Public lAktenInfoStatusWert As Int32

        Public sDollar13 As String
        Public sDollar14 As String
        Public sDollar15 As String
        Public sDollar16 As String
        Public sDollar17 As String
        Public sDollarLK As String
        Public lAnsprechpartnerIndex As Int32
        Public sAnsprechpartnerIndexe As String

    End Class

    ''' <summary>
    ''' Only nests structures; being value types, they copy all their fields on each assignment or
    ''' ByVal pass.
    ''' </summary>
    Public Class BeteiligtenStrukturen

        Public Structure BeteiligtenRSdata
            Public iAdressNr As Integer
            Public iAdressNrBetWennVertreter As Integer
            Public sBetreff1 As String
            Public sBetreff2 As String
            Public sBetreff3 As String
            Public sKuerzel As String
            Public iBetArt As Integer
            Public iAnsprechpartnerIndex As Integer
            Public sAnsprechpartnerIndexe As String
            Public sAnzeigeNameAP As String
            Public sMail As String
            Public sFax As String
            Public sAdresseName As String
            Public sAdresseStrasse As String
            Public sAdressePLZundOrt As String
            Public iBriefkopf As Integer
            Public bAktenkurzDrehen As Boolean
            Public sAktennummer As String
        End Structure
        ''' <summary>
        ''' The PF fields carry the same values as TVPostfachdaten, flattened into this structure,
        ''' plus PFbVerwenden, which is an Int32 and not a Boolean.
        ''' </summary>
        Public Structure TVBeteiligterZurAkte
            Public lAdressNr As Int32
            Public sBetreff1 As String
            Public sBetreff2 As String
            Public sBetreff3 As String
            Public sRechtschutzbetreff As String
            Public lAnsprechpartnerIndex As Int32
            Public sAnsprechpartnerIndexe As String
            Public sZusatzkuerzel As String
            Public sStatus As String
            Public lAktenInfo As Int32
            Public bGericht As Boolean
            Public bIstRSV As Boolean
            ' undvolles Postfach zwischenspeichern
            Public PFbVerwenden As Int32
            Public PFsNummer As String
            Public PFsPLZStadt As String
            Public PFbVorhandenUndGelesen As Boolean
            Public PFsAnrede As String
            Public PFsName As String
            Public PFsAnschrift As String
            Public lAdressNrVertreter As Int32
        End Structure

        ''' <summary>
        ''' Same members as the PF block of TVBeteiligterZurAkte, without the PF prefix.
        ''' </summary>
        Public Structure TVPostfachdaten
            Public sNummer As String
            Public sPLZStadt As String
            Public bVorhandenUndGelesen As Boolean
            Public sAnrede As String
            Public sName As String
            Public sAnschrift As String
        End Structure
    End Class


End Namespace
