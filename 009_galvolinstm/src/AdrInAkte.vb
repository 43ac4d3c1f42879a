' Reads and maintains the links between address numbers and case files. Each link is an Akte row
' whose AdrRelID points to an AdrRel row holding the address number. Every constructor creates the
' AdrrelDS object adrAkt and copies its database kind into m_Konvertierung. Most methods branch on
' that kind: eAkteSQL reads go to an Akten_SQL object built from m_AlternativerPoolPath, and other
' kinds run SQL text built here through adrAkt. The Get_Akten overloads replace colAkten with a
' fresh list and return its count, so callers read colAkten right after the call.
' Insert_Relation_AkteAdr(clsAkte) rewrites all rows of one case under a named lock, and
' Get_Anzahl_AlterAkten fills the counters behind Anzahl_Akten, Sum_AktenAlter and AVG_Alter.
Imports System.Data.Common
Imports System.Windows.Forms
Imports galvolin.common.datenbank
Imports galvolin.common.ramain
Imports galvolin.common.contracts

''' <summary>
''' Holds one AdrrelDS connection object for its lifetime, and Dispose releases it. The Get_Akten
''' results are kept in the public colAkten list and are only valid until the next read call
''' replaces that list.
''' </summary>
Public Class AdrInAkte
    Implements IDisposable

    ''' <summary>
    ''' Column list for reads from the Akte table. The Get_Akten overloads write the same list out
    ''' inline in their Fill_Data calls, and the row readers below look these names up, so a renamed
    ''' or added column must be changed in every copy.
    ''' </summary>
    Const SelectAkte As String = "SELECT AktenNr,Akte.AdrRelID, AktenKurz,Aktenlang, Sachbearbeiter, Referat," &
                                 "dtAnlageDatum,KennZeichen, Kürzel,[position],lAktentyp "
    ''' <summary>
    ''' Maps the tblAkten and tblAktenBeteiligte columns onto the Akte column names through aliases,
    ''' so the row reader in Get_Akten(Long) can use one set of names. The "$" is replaced with an
    ''' address condition inside the subquery that picks the case numbers. AdrRelID is not selected,
    ''' and the creation date comes back as dtanlage rather than dtAnlageDatum, which is why that
    ''' reader skips both fields for this query. Rows are ordered by year, running number and
    ''' sub-file.
    ''' </summary>
    Const SelectAkte_SQLAkten As String = "SELECT saktennummer as AktenNr, saktenkurzbezeichnung as AktenKurz," &
    "saktenbezeichnung as AktenLang,saktenkennzeichen as KennZeichen,dtAblage,iAblagenummer,sadresskennzeichen as kürzel, yaktenart as laktentyp, saktensachbearbeiter as Sachbearbeiter,ireferat as Referat,iBeteiligtenart as Position,dtanlage,cgegenstandswert," & "iaktenjahrgang as lAktenjahr,iLaufendenummer as lAktennummer,yIDUnterakte as lUnterakte " & "FROM tblAkten " & "INNER JOIN tblAktenBeteiligte ON tblAktenBeteiligte.GUIDAkte=tblAkten.GUIDAkte " & " INNER JOIN tblAdressen ON tblAktenBeteiligte.iadressnummer=tblAdressen.iadressnummer " & "where saktennummer in (SELECT saktennummer from tblakten inner join tbladressen on tblAdressen.GUIDAdresse=tblAktenBeteiligte.GUIDAdresse  " & "where $ group by saktennummer) order by laktenjahr,lAktennummer,lUnterakte"

    ''' <summary>
    ''' Table fragment for Akte queries; the Fill_Data calls below spell out the same " from Akte "
    ''' text inline.
    ''' </summary>
    Const FromAkte As String = " from Akte "
    ''' <summary>
    ''' Data access object that runs all SQL reads, inserts, updates and deletes in this class. Its
    ''' Konvertierungslevel decides which SQL dialect and column names are used. Each constructor
    ''' sets it, and Get_AdressID creates one if it is still Nothing.
    ''' </summary>
    Private adrAkt As AdrrelDS
    ''' <summary>
    ''' Sum of case ages in months, written only by Get_Anzahl_AlterAkten. It keeps its old value
    ''' when that call finds no data.
    ''' </summary>
    Private m_Sum_Aktenalter As Long = 0
    ''' <summary>
    ''' Number of cases counted by the last successful Get_Anzahl_AlterAkten call. It is the divisor
    ''' in AVG_Alter.
    ''' </summary>
    Private m_CountAkten As Long = 0
    ''' <summary>
    ''' Copy of adrAkt.Konvertierungslevel taken in the constructor. Get_Akten(Long) and
    ''' Insert_NewRelation_AktAdr read the live value on adrAkt instead.
    ''' </summary>
    Private m_Konvertierung As AdrrelDS.eKindofDB
    ''' <summary>
    ''' Handed as the third argument to adrAkt.Insert_Data when Insert_NewAdr creates a new AdrRel
    ''' row.
    ''' </summary>
    Private m_AdrRel_ohne_Close As Boolean
    ''' <summary>
    ''' When True, Insert_Relation_AkteAdr treats the lock as taken without calling Sperren. It
    ''' still calls Entsperren when it finishes.
    ''' </summary>
    Private m_KonvertierungSQLToFile As Boolean = False 'dieses Flag kann bei aufruhrfunktionen genutzt werden, um die rückgeberdaten nicht zu sperren...
    ''' <summary>
    ''' Pool identifier for Akten_SQL. When empty, the parameterless Akten_SQL constructor is used;
    ''' otherwise the value is passed to Akten_SQL(PoolPfad). The path-taking constructors set it,
    ''' in the normalised form they compute.
    ''' </summary>
    Private m_AlternativerPoolPath As String = String.Empty
    ''' <summary>
    ''' Result list of the last Get_Akten or Get_UnteraktenZurHauptAkte call. Each of those calls
    ''' assigns a new list, so a reference a caller keeps from an earlier call still shows the
    ''' earlier rows.
    ''' </summary>
    Public colAkten As List(Of adrAkte)

    ''' <summary>
    ''' Numeric codes stored in Akte.[Position]. The value 0 has two names, and Get_Akten(Integer,
    ''' ...) treats it as "no position filter". Delete_OldData groups the codes into ranges: 1 to 4
    ''' plus 24 and 25, then 5 to 8, then 9 to 23, with 31 placed by its lParentIDUB.
    ''' </summary>
    Public Enum Beteiligtenposition
        eNichtdefiniert = 0
        ''' <summary>
        ''' Same value as eNichtdefiniert, so a Select Case or comparison cannot tell the two names
        ''' apart.
        ''' </summary>
        eBeteiligungEgal = 0
        eMandant = 1
        eRechtschutz = 2
        eGegner_Vertreter = 3
        eGegner = 4
        eKorr1 = 5
        eKorr2 = 6
        eKorr3 = 7
        eKorr4 = 8
        eBeteil1 = 9 'Vermieter/Vertreter
        eBeteil2 = 10 'Vermieter
        ' Der Wert 11 war ein Fehler (Hotfix0138)
        eBeteil3 = 12 'Vermieter-Vertreter
        eBeteil4 = 13
        eBeteil5 = 14
        eBeteil6 = 15
        eBeteil7 = 16
        eBeteil8 = 17
        eBeteil9 = 18
        eBeteil10 = 19
        eBeteil11 = 20
        eBeteil12 = 21
        eBeteil13 = 22
        eBeteil14 = 23
        ''' <summary>
        ''' Codes 24 and 25 are removed together with the 1 to 4 group when Delete_OldData is called
        ''' with eBeteiligter.eMandant.
        ''' </summary>
        eInstanz1 = 24
        eInstanz2 = 25
        eWeiterBeteiligt = 26
        eSonstUnterbet_Mandant = 27
        eSonstUnterbet_Gegner = 28
        eKorranwalt = 29
        eInstanz_Behoerde = 30
        ''' <summary>
        ''' Position written for every representative row that Insert_Relation_AkteAdr adds from the
        ''' Get_AllVertreter chain. Convert_Beteiligtenart_To_Position also maps
        ''' RABeteiligtenArt.eWeitereBeteiligte to this code.
        ''' </summary>
        eVertreter = 31
        ''' <summary>
        ''' Codes 32 to 34 have no names here. The older-numbering branch of Get_Akten(Integer, ...)
        ''' lists them as explicit cases that leave Aktenbezug empty.
        ''' </summary>
        eSonstigerUnterbeteiligterWeitererBeteiligter = 35 ' seit 2022-01-01
        ''' <summary>
        ''' Alias with the same value as eMandant.
        ''' </summary>
        Mandant = eMandant
    End Enum
    ''' <summary>
    ''' Selects which position range Delete_OldData removes for a case. Any other value, such as the
    ''' 0 passed by Insert_Relation_AkteAdr, matches no case there and adds no range condition.
    ''' </summary>
    Public Enum eBeteiligter
        eMandant = 1
        eKorrepondenz = 2
        eWeitereBeteiligter = 3
    End Enum

    ''' <summary>
    ''' Only eLaufendeAkten (0) and eAbgelegteAkten (-1) add an Akte.Art condition in the query
    ''' builders below. eAlleAkten and aktenstatus_alle (both 2) add none, and aktiv and Opened
    ''' share the value 0.
    ''' </summary>
    Public Enum eAktenstatus
        aktiv = eLaufendeAkten
        eLaufendeAkten = 0
        ' The names SELVOLIO.Central (030) reads case files by.
        Opened = eLaufendeAkten
        Both = eAlleAkten
        eAbgelegteAkten = -1
        eAlleAkten = 2
        aktenstatus_alle = 2
    End Enum
    ''' <summary>
    ''' Write-only switch for m_KonvertierungSQLToFile. It has to be set before
    ''' Insert_Relation_AkteAdr(clsAkte) runs to have an effect.
    ''' </summary>
    Public WriteOnly Property KonvertierungSQLToFile() As Boolean
        Set(ByVal value As Boolean)
            m_KonvertierungSQLToFile = value
        End Set
    End Property
    ''' <summary>
    ''' Value from the last Get_Anzahl_AlterAkten call, in months summed over all counted cases.
    ''' </summary>
    Public ReadOnly Property Sum_AktenAlter() As Long
        Get
            Return m_Sum_Aktenalter
        End Get
    End Property
    Public ReadOnly Property Anzahl_Akten() As Long
        Get
            Return m_CountAkten
        End Get
    End Property
    ''' <summary>
    ''' Average case age in months, rounded to two decimals. FormatNumber produces a rounded string,
    ''' which is converted back to Double on return. Example: a sum of 250 months over 3 cases gives
    ''' 83.333…, stored as 83.33. If the count or the sum is zero, the result stays 0.
    ''' </summary>
    Public ReadOnly Property AVG_Alter() As Double
        Get
            Dim db As Double
            If m_CountAkten > 0 And m_Sum_Aktenalter > 0 Then
                db = FormatNumber(m_Sum_Aktenalter / m_CountAkten, 2)
            End If
            Return db
        End Get
    End Property
    ''' <summary>
    ''' Write-only switch that Insert_NewAdr passes to adrAkt.Insert_Data.
    ''' </summary>
    Public WriteOnly Property AdrRel_ohne_Close() As Boolean
        Set(ByVal value As Boolean)
            m_AdrRel_ohne_Close = value
        End Set
    End Property
    ''' <summary>
    ''' Follows a chain of representatives starting at one address and collects every representative
    ''' number found along the way, without duplicates. Each address's Ver field holds a comma list,
    ''' optionally starting with "A". The first entry of that list becomes the next address to read,
    ''' and every positive entry is collected. Example: address 500 has Ver "A12,15", so 12 and 15
    ''' are collected and address 12 is read next. If 12 has Ver "15", 15 is skipped as a duplicate
    ''' and 15 is read next. If 15 has an empty Ver, the chain ends with {12,15}.
    ''' </summary>
    Private Function Get_AllVertreter(ByVal Adresse As Integer) As Integer()
        Dim i As Integer = 0, AdrNr As Integer
        Dim AkAdresse As String
        Dim Vertreter() As String = {""}
        ' Starts as a one-element array holding 0. The first representative found overwrites that
        ' slot, so a result of {0} means no representative was found, which is what
        ' Insert_Relation_AkteAdr checks for.
        Dim Vertreters(0) As Integer
        Dim loopend As Long = 0, ArrayIdx As Long = -1
        Dim Adressen As New AdressenClass, Adr As New Adresse

        AdrNr = Adresse
        Dim A As Integer, j As Integer
        Try
            While AdrNr > 0
                'Abbruchbedingung zur Vertreter-Alternative
                If loopend > 30 Then
                    Exit While
                End If
                loopend += 1

                Adressen.GetAdresse(AdrNr, Adr)
                ' When the looked-up address has no positive number, AdrNr is not changed. The
                ' next pass reads the same address again, until the pass limit ends the loop.
                If RAToDouble(Adr.Nr) > 0 Then
                    AkAdresse = Adr.Ver
                    If AkAdresse.Length > 0 Then
                        ' A leading "A" in the Ver text is not part of the number list and is
                        ' removed before splitting.
                        If RASubString(AkAdresse, 0, 1) = "A" Then
                            AkAdresse = RASubString(AkAdresse, 1)
                        End If
                        ' Each element must convert with CInt. A non-numeric entry throws, and the
                        ' catch below shows a message and returns the numbers collected up to that
                        ' point.
                        Vertreter = Split(AkAdresse, ",")

                        For j = 0 To Vertreter.GetUpperBound(0)
                            'Vertreter werden wieder ausgewertet.

                            If j = 0 Then
                                'Hiermit wird die nächste Adrsse gesucht. Nämlich der nächste Vertreter und von diesem wiederum, die Vertreter....
                                AdrNr = CInt(Vertreter(0))
                            End If

                            'soeben erstellt: Rekursive Suche: Wenn die Adresse nicht im Internen Adressfeld ist... wird spätestens der nächste Vertreter gesucht.
                            i = CInt(Vertreter(j))
                            If i > 0 Then
                                ' The array is sorted before every search because
                                ' Array.BinarySearch only gives correct answers on sorted data.
                                ' Elements appended after the last search are not sorted again
                                ' before the array is returned.
                                If Vertreters IsNot Nothing Then
                                    'Hartes sortieren....
                                    System.Array.Sort(Vertreters)
                                    ArrayIdx = System.Array.BinarySearch(Vertreters, i)
                                End If

                                ' A negative index from BinarySearch means the number is not yet
                                ' in the array. It is appended at position A, the count of numbers
                                ' added so far, so the first append replaces the placeholder 0.
                                If ArrayIdx < 0 Then
                                    ReDim Preserve Vertreters(A)
                                    Vertreters.SetValue(i, A)
                                    A += 1
                                End If
                            End If
                        Next
                    Else
                        ' An address without representatives ends the chain.
                        AdrNr = 0
                    End If
                End If
            End While

        Catch ex As Exception
            ' Errors are shown in a dialog rather than passed on, so the caller receives whatever
            ' was collected before the failure.
            MessageBox.Show(ex.Message + vbCr + "Zeile: " + CStr(Erl()), "Get_AllVertreter", MessageBoxButtons.OK,
                            MessageBoxIcon.Error, MessageBoxDefaultButton.Button1)
        End Try

        Return Vertreters
    End Function
    ''' <summary>
    ''' Returns the Adrrel_ID of the last row in colAkten whose trimmed case number equals the
    ''' trimmed Akte, or 0 if there is none. Insert_Relation_AkteAdr only tests the result for &gt;
    ''' 0. As a side effect, colAkten is replaced.
    ''' </summary>
    Private Function Exist_Data(ByVal Akte As String, Optional ByVal adr As Long = 0,
                                Optional ByVal Beteiligte As Beteiligtenposition = Beteiligtenposition.eNichtdefiniert) As Long
        'Return: 0 (Daten nicht vorhanden); 1 (Daten vorhanden)

        Dim db As Long = 0
        ' This call fills colAkten with all cases, but the Get_Akten call below builds colAkten
        ' anew before the list is searched.
        If adr = 0 Then
            Me.Get_Akten(eAktenstatus.eAlleAkten, False)
        End If
        Try
            ' The overload with a position argument filters by address and, unless the position is
            ' 0, by position. The case-number match is then done in memory on the rows it returns.
            If Me.Get_Akten(adr, Beteiligte, eAktenstatus.eAlleAkten) > 0 Then
                Dim treffer = From R As adrAkte In Me.colAkten Where R.Akte.Trim = Akte.Trim Select R
                For Each adrAkteKennung In treffer
                    db = adrAkteKennung.Adrrel_ID
                Next
            End If

        Catch ex As Exception
            MessageBox.Show(ex.ToString, "AdrRel", MessageBoxButtons.OK, MessageBoxIcon.Error, MessageBoxDefaultButton.Button1)
        End Try
        Return db
    End Function
    ''' <summary>
    ''' Looks up the AdrRel.ID that belongs to an address number. It returns the ID from the last
    ''' row read, or 0 when the address has no AdrRel row. Insert_NewAdr, Insert_NewRelation_AktAdr
    ''' and Update_Relation_AktAdr use this to decide between reusing a row and inserting one.
    ''' </summary>
    Private Function Get_AdressID(ByVal Adresse As Integer) As Integer
        Dim adrrel_read As DbDataReader
        Dim db As Integer = 0
        Dim TmpStr As String = ""
        ' Creates the data object on demand, with the same arguments as the parameterless
        ' constructor.
        If adrAkt Is Nothing Then adrAkt = New AdrrelDS("AdrRel", , False, False, True)

        TmpStr = "Select ID, AdrNr from Adrrel Where AdrNr = " & Adresse
        adrrel_read = adrAkt.Fill_Data(TmpStr)
        Try
            If adrrel_read.HasRows Then
                While adrrel_read.Read
                    db = CInt(adrrel_read("ID").ToString())
                End While
            End If
            adrrel_read.Close()

        Catch ex As Exception
            MessageBox.Show(ex.ToString, "AdrRel", MessageBoxButtons.OK, MessageBoxIcon.Error, MessageBoxDefaultButton.Button1)
        End Try

        Return db
    End Function
    ''' <summary>
    ''' Turns a participant kind from the case data into the numeric code stored in Akte.[Position]
    ''' by Insert_Relation_AkteAdr. Kinds without a match become 0 (eNichtdefiniert), and
    ''' eWeitereBeteiligte becomes eVertreter (31).
    ''' </summary>
    Private Function Convert_Beteiligtenart_To_Position(ByVal beteiligtenart As RABeteiligtenArt) As Beteiligtenposition
        Select Case beteiligtenart
            Case RABeteiligtenArt.eMandant
                Convert_Beteiligtenart_To_Position = Beteiligtenposition.eMandant
            Case RABeteiligtenArt.eGegner
                Convert_Beteiligtenart_To_Position = Beteiligtenposition.eGegner
            Case RABeteiligtenArt.eRechtschutz
                Convert_Beteiligtenart_To_Position = Beteiligtenposition.eRechtschutz
            Case RABeteiligtenArt.eSonstUnterbet_Mandant
                Convert_Beteiligtenart_To_Position = Beteiligtenposition.eSonstUnterbet_Mandant
            Case RABeteiligtenArt.eGegner_Vertreter
                Convert_Beteiligtenart_To_Position = Beteiligtenposition.eGegner_Vertreter
            Case RABeteiligtenArt.eSonstUnterbet_Gegner
                Convert_Beteiligtenart_To_Position = Beteiligtenposition.eSonstUnterbet_Gegner
            Case RABeteiligtenArt.eWeiterBeteiligt
                Convert_Beteiligtenart_To_Position = Beteiligtenposition.eWeiterBeteiligt
            Case RABeteiligtenArt.eKorranwalt
                Convert_Beteiligtenart_To_Position = Beteiligtenposition.eKorranwalt
            Case RABeteiligtenArt.eInstanz_Behoerde
                Convert_Beteiligtenart_To_Position = Beteiligtenposition.eInstanz_Behoerde
            Case RABeteiligtenArt.eWeitereBeteiligte
                Convert_Beteiligtenart_To_Position = Beteiligtenposition.eVertreter
            Case Else
                Convert_Beteiligtenart_To_Position = Beteiligtenposition.eNichtdefiniert
        End Select
    End Function

    ''' <summary>
    ''' Loads the cases of one address into colAkten and returns how many rows were read. It
    ''' branches on adrAkt.Konvertierungslevel. For eAkteSQL it runs SelectAkte_SQLAkten directly
    ''' through adrAkt, not through Akten_SQL; for other kinds it joins Akte with AdrRel. This
    ''' overload has no exception handling, so a failing read or cast goes to the caller.
    ''' </summary>
    Public Function Get_Akten(ByVal Adrnummer As Long) As Long
        ' Rückgabe (long= Anzahl der gefundenen Akten)
        Dim adr As DbDataReader
        Dim Add_Akte As New adrAkte
        Dim SelectAkte As String
        Dim db As Long = 0
        colAkten = New List(Of adrAkte)


        If adrAkt.Konvertierungslevel = AdrrelDS.eKindofDB.eAkteSQL Then
            ' The address condition replaces the "$" placeholder inside the subquery. The outer
            ' query returns rows for every case number that subquery selects, and each row gets
            ' Adrnummer as its Adresse below.
            adr = adrAkt.Fill_Data(SelectAkte_SQLAkten.Replace("$", "iadressnummer=" & Adrnummer.ToString))
        Else
            ' Example for Adrnummer 120: " INNER JOIN AdrRel ON Akte.adrRelID = AdrRel.ID Where
            ' adrRel.AdrNr = 120 ORDER BY lAktenjahr,lAktennummer,lUnterakte".
            SelectAkte = " INNER JOIN AdrRel ON Akte.adrRelID = AdrRel.ID" &
            " Where adrRel.AdrNr = " & Adrnummer.ToString & " ORDER BY lAktenjahr,lAktennummer,lUnterakte"
            adr = adrAkt.Fill_Data("SELECT AktenNr,Akte.AdrRelID, AktenKurz,Aktenlang, Sachbearbeiter, Referat," &
                                   "dtAnlageDatum,KennZeichen, Kürzel,[position],lAktentyp " &
                                   " from Akte " & SelectAkte)
        End If

        If adr Is Nothing Then
            Return 0
        End If

        If adr IsNot Nothing Then
            If adr.HasRows Then
                While adr.Read
                    Add_Akte = New adrAkte
                    With Add_Akte
                        ' The tblAkten query does not return columns named AdrRelID or
                        ' dtAnlageDatum, so these two fields are only read for the Akte table.
                        If adrAkt.Konvertierungslevel <> AdrrelDS.eKindofDB.eAkteSQL Then
                            .Adrrel_ID = adr.Item("AdrRelID")
                            .Anlagedatum = adr.Item("dtAnlageDatum")
                        End If
                        .Akte = adr.Item("AktenNr").ToString
                        .Aktenkurzbezeichnung = adr.Item("Aktenkurz").ToString
                        .Aktenlangbezeichnung = adr.Item("Aktenlang")
                        .Adresse = Adrnummer
                        .Referat = adr.Item("Referat")
                        .SB = adr.Item("Sachbearbeiter")
                        .Aktenkennzeichen = adr.Item("Kennzeichen").ToString
                        .KorrKennzeichen = adr.Item("Kürzel").ToString
                        ' The conversion stage decides how the raw position number is read. At the
                        ' newer stage it is an RABeteiligtenArt value; otherwise it is a
                        ' Beteiligtenposition code. The same stored number can therefore produce
                        ' different labels depending on the stage.
                        If RARuntime.Instance.RAbWelcherKonvertierungsStand(Konvertierungsstand.Haendler20220101) = True Then
                            Select Case CType(adr.Item("position"), RABeteiligtenArt)
                                Case RABeteiligtenArt.eMandant
                                    .Aktenbezug = "Mandant"
                                Case RABeteiligtenArt.eRechtschutz
                                    .Aktenbezug = "Rechtsschutz"
                                Case RABeteiligtenArt.eKorranwalt
                                    .Aktenbezug = "Korrespondenzanwalt"
                                Case RABeteiligtenArt.eSonstUnterbet_Mandant
                                    .Aktenbezug = "Unterbeteiligter Mandant"
                                Case RABeteiligtenArt.eGegner
                                    .Aktenbezug = "Gegner"
                                Case RABeteiligtenArt.eGegner_Vertreter
                                    .Aktenbezug = "Gegnerbevollmächtigter"
                                Case RABeteiligtenArt.eSonstUnterbet_Gegner
                                    .Aktenbezug = "Unterbeteiligter Gegner"
                                Case RABeteiligtenArt.eWeitereBeteiligte
                                    .Aktenbezug = "Weiterer Beteiligter"
                                Case RABeteiligtenArt.eInstanz_Behoerde
                                    .Aktenbezug = "Behörde/Gericht"
                                Case RABeteiligtenArt.eVertreter
                                    .Aktenbezug = "Beteiligtenvertreter"
                                Case Else
                                    .Aktenbezug = String.Empty
                            End Select
                        Else
                            'Beteiligtenpositionen bis 2022
                            Select Case CType(adr.Item("position"), Beteiligtenposition)
                                Case Beteiligtenposition.eMandant
                                    .Aktenbezug = "Mandant"
                                Case Beteiligtenposition.eRechtschutz
                                    .Aktenbezug = "Rechtsschutz"
                                Case Beteiligtenposition.eKorranwalt
                                    .Aktenbezug = "Korrespondenzanwalt"
                                Case Beteiligtenposition.eSonstUnterbet_Mandant
                                    .Aktenbezug = "Unterbeteiligter Mandant"
                                Case Beteiligtenposition.eGegner
                                    .Aktenbezug = "Gegner"
                                Case Beteiligtenposition.eGegner_Vertreter
                                    .Aktenbezug = "Gegnerbevollmächtigter"
                                Case Beteiligtenposition.eSonstUnterbet_Gegner
                                    .Aktenbezug = "Unterbeteiligter Gegner"
                                Case Beteiligtenposition.eWeiterBeteiligt
                                    .Aktenbezug = "Weiterer Beteiligter"
                                Case Beteiligtenposition.eInstanz_Behoerde
                                    .Aktenbezug = "Behörde/Gericht"
                                Case Beteiligtenposition.eVertreter
                                    .Aktenbezug = "Beteiligtenvertreter"
                                Case Else
                                    .Aktenbezug = String.Empty
                            End Select
                        End If
                        ' Val turns the stored case type into a number before matching. 1, 2 and 3
                        ' become the letters R, N and I, and any other value gives an empty
                        ' Aktenart.
                        Select Case CInt(Val(adr.Item("lAktenTyp")))
                            Case 1
                                .Aktenart = "R"
                            Case 2
                                .Aktenart = "N"
                            Case 3
                                .Aktenart = "I"
                            Case Else
                                .Aktenart = String.Empty
                        End Select

                    End With
                    colAkten.Add(Add_Akte)
                End While
                ' The count is only set when the reader had rows, so an empty result returns 0
                ' together with an empty colAkten.
                db = colAkten.Count
            End If
            adr.Close()

            Return db
        End If

    End Function

    ''' <summary>
    ''' Loads the cases of one address, optionally limited by position and case status, into
    ''' colAkten and returns the row count. In the eAkteSQL branch only the status and address reach
    ''' Akten_SQL.ADRInAkte_LiefereAktenNeu, and Art_Beteiligte is not applied. The other branch
    ''' builds the WHERE clause from all three arguments.
    ''' </summary>
    Public Function Get_Akten(ByVal Adrnummer As Integer, ByVal Art_Beteiligte As Beteiligtenposition, Optional ByVal Aktenstatus As eAktenstatus = eAktenstatus.eAlleAkten) As Long
        Dim adr As DbDataReader
        Dim Add_Akte As New adrAkte
        Dim SelectAkte As String
        Dim db As Long = 0
        colAkten = New List(Of adrAkte)
        If m_Konvertierung = AdrrelDS.eKindofDB.eAkteSQL Then
            Dim PoolPfad As String = Me.m_AlternativerPoolPath
            Dim sAkten As Akten_SQL
            If String.IsNullOrEmpty(PoolPfad) Then
                sAkten = New Akten_SQL()
            Else
                sAkten = New Akten_SQL(PoolPfad)
            End If
            adr = sAkten.ADRInAkte_LiefereAktenNeu(Aktenstatus, 0, Adrnummer)
        Else

            SelectAkte = " INNER JOIN AdrRel ON Akte.adrRelID = AdrRel.ID" &
            " Where (adrRel.[AdrNr] = " & Adrnummer.ToString & ")"

            ' A position of 0 (eNichtdefiniert or eBeteiligungEgal) adds no condition. Example:
            ' address 120 with eGegner yields "Where (adrRel.[AdrNr] = 120) AND (Akte.[Position] =
            ' 4)".
            If Art_Beteiligte <> Beteiligtenposition.eNichtdefiniert Then
                SelectAkte = SelectAkte & " AND (Akte.[Position] = " & Art_Beteiligte & ")"
            End If

            ' For an eSQL database, Art is compared with the numbers 0 (running) and 1 (archived).
            ' For other kinds, the Boolean text "False" or "True" is appended instead.
            ' eAbgelegteAkten therefore gives "Akte.Art = 1" on eSQL and "Akte.Art = True"
            ' otherwise.
            If Aktenstatus <> eAktenstatus.eAlleAkten Then
                SelectAkte = SelectAkte & " AND (Akte.Art = "
                If m_Konvertierung = AdrrelDS.eKindofDB.eSQL Then
                    Select Case Aktenstatus
                        Case eAktenstatus.eLaufendeAkten
                            SelectAkte = SelectAkte & "0"
                        Case eAktenstatus.eAbgelegteAkten
                            SelectAkte = SelectAkte & "1"
                    End Select
                Else
                    SelectAkte = SelectAkte & (Aktenstatus <> eAktenstatus.eLaufendeAkten).ToString
                End If
                SelectAkte = SelectAkte & ")"
            End If
            adr = adrAkt.Fill_Data("SELECT AktenNr,Akte.AdrRelID, AktenKurz,Aktenlang, Sachbearbeiter, Referat," &
                                   "dtAnlageDatum,KennZeichen, Kürzel,[position],lAktentyp " &
                                   " from Akte " & SelectAkte)
        End If

        If adr IsNot Nothing Then
            ' Try/Finally without Catch: errors reach the caller, but the reader is closed either
            ' way.
            Try
                If adr.HasRows Then
                    While adr.Read
                        Add_Akte = New adrAkte
                        With Add_Akte
                            .Adrrel_ID = adr.Item("AdrRelID")
                            .Akte = adr.Item("AktenNr").ToString
                            .Aktenkurzbezeichnung = adr.Item("AktenKurz").ToString
                            .Aktenlangbezeichnung = adr.Item("AktenLang").ToString
                            .Anlagedatum = adr.Item("dtAnlageDatum")
                            .Adresse = Adrnummer
                            .Referat = adr.Item("Referat").ToString
                            .SB = adr.Item("Sachbearbeiter").ToString
                            .Aktenkennzeichen = adr.Item("KennZeichen").ToString
                            .KorrKennzeichen = adr.Item("Kürzel").ToString
                            If RARuntime.Instance.RAbWelcherKonvertierungsStand(Konvertierungsstand.Haendler20220101) = True Then
                                Select Case CType(adr.Item("Position"), RABeteiligtenArt)
                                    ' These two values, and 32 to 34 in the older branch, have
                                    ' empty case bodies. Select Case takes the first match, so
                                    ' Aktenbezug stays unset for them, just as for values no case
                                    ' matches. The check after the Select turns that into an empty
                                    ' string.
                                    Case RABeteiligtenArt.eVermieter
                                    Case RABeteiligtenArt.eBeteiligter
                                    Case RABeteiligtenArt.eMandant
                                        .Aktenbezug = "Mandant"
                                    Case RABeteiligtenArt.eRechtschutz
                                        .Aktenbezug = "Rechtsschutz"
                                    Case RABeteiligtenArt.eKorranwalt
                                        .Aktenbezug = "Korrespondenzanwalt"
                                    Case RABeteiligtenArt.eSonstUnterbet_Mandant
                                        .Aktenbezug = "Unterbeteiligter Mandant"
                                    Case RABeteiligtenArt.eGegner
                                        .Aktenbezug = "Gegner"
                                    Case RABeteiligtenArt.eGegner_Vertreter
                                        .Aktenbezug = "Gegnerbevollmächtigter"
                                    Case RABeteiligtenArt.eSonstUnterbet_Gegner
                                        .Aktenbezug = "Unterbeteiligter Gegner"
                                    ' Both participant kinds get the same label.
                                    Case RABeteiligtenArt.eWeiterBeteiligt, RABeteiligtenArt.eWeitereBeteiligte
                                        .Aktenbezug = "Weiterer Beteiligter"
                                    Case RABeteiligtenArt.eInstanz_Behoerde
                                        .Aktenbezug = "Behörde/Gericht"
                                    Case RABeteiligtenArt.eVertreter
                                        .Aktenbezug = "Beteiligtenvertreter"
                                    Case RABeteiligtenArt.eSonstigerUnterbeteiligterWeitererBeteiligter
                                        .Aktenbezug = "Unterbeteiligter Weitere"
                                End Select
                            Else
                                'Beteiligtenpositionen bis 2022
                                Select Case CType(adr.Item("position"), Beteiligtenposition)
                                    Case Beteiligtenposition.eMandant
                                        .Aktenbezug = "Mandant"
                                    Case Beteiligtenposition.eRechtschutz
                                        .Aktenbezug = "Rechtsschutz"
                                    Case Beteiligtenposition.eKorranwalt
                                        .Aktenbezug = "Korrespondenzanwalt"
                                    Case Beteiligtenposition.eSonstUnterbet_Mandant
                                        .Aktenbezug = "Unterbeteiligter Mandant"
                                    Case Beteiligtenposition.eGegner
                                        .Aktenbezug = "Gegner"
                                    Case Beteiligtenposition.eGegner_Vertreter
                                        .Aktenbezug = "Gegnerbevollmächtigter"
                                    Case Beteiligtenposition.eSonstUnterbet_Gegner
                                        .Aktenbezug = "Unterbeteiligter Gegner"
                                    Case Beteiligtenposition.eWeiterBeteiligt
                                        .Aktenbezug = "Weiterer Beteiligter"
                                    Case Beteiligtenposition.eInstanz_Behoerde
                                        .Aktenbezug = "Behörde/Gericht"
                                    Case Beteiligtenposition.eVertreter
                                        .Aktenbezug = "Beteiligtenvertreter"

                                    Case Beteiligtenposition.eSonstigerUnterbeteiligterWeitererBeteiligter
                                        .Aktenbezug = "Unterbeteiligter Weitere"

                                    Case CType(32, Beteiligtenposition)
                                    Case CType(33, Beteiligtenposition)
                                    Case CType(34, Beteiligtenposition)

                                End Select
                            End If

                            ' There is no Case Else above, so unmatched positions leave Aktenbezug
                            ' unset. This makes the field an empty string, as in the other
                            ' overloads.
                            If String.IsNullOrEmpty(.Aktenbezug) Then
                                .Aktenbezug = String.Empty
                            End If

                            ' Here the value goes through CType instead of Val as in the other
                            ' readers, so lAktenTyp must convert to Integer for the row to load.
                            Select Case CType(adr.Item("lAktenTyp"), Integer)
                                Case 1
                                    .Aktenart = "R"
                                Case 2
                                    .Aktenart = "N"
                                Case 3
                                    .Aktenart = "I"
                            End Select

                            ' Type numbers other than 1, 2 and 3 match no case; this sets Aktenart
                            ' to an empty string for them.
                            If String.IsNullOrEmpty(.Aktenart) Then
                                .Aktenart = String.Empty
                            End If

                        End With
                        colAkten.Add(Add_Akte)
                    End While
                    db = colAkten.Count
                End If


            Finally
                adr.Close()
            End Try
        End If
        Return db
    End Function
    ''' <summary>
    ''' Loads all cases of one Referat into colAkten and returns the row count. For eAkteSQL the
    ''' Referat must convert with CInt, because it is passed as a number with address 0. Otherwise a
    ''' blank Referat adds no WHERE clause and every Akte row is loaded. Single quotes are doubled
    ''' so the value stays inside the SQL string literal.
    ''' </summary>
    Public Function Get_Akten(ByVal Referat As String) As Long
        Dim adr As DbDataReader
        Dim Add_Akte As New adrAkte
        Dim Criteria As String = ""
        Dim db As Long = 0
        colAkten = New List(Of adrAkte)
        If m_Konvertierung = AdrrelDS.eKindofDB.eAkteSQL Then
            Dim PoolPfad As String = Me.m_AlternativerPoolPath
            Dim sAkten As Akten_SQL
            If String.IsNullOrEmpty(PoolPfad) Then
                sAkten = New Akten_SQL()
            Else
                sAkten = New Akten_SQL(PoolPfad)
            End If
            adr = sAkten.ADRInAkte_LiefereAktenNeu(eAktenstatus.eAlleAkten, CInt(Referat), 0)
        Else
            If Referat.Trim.Length > 0 Then
                Criteria = " Where (Akte.Referat = '" & Referat.Trim.Replace("'", "''") & "')"
            End If
            adr = adrAkt.Fill_Data("SELECT AktenNr,Akte.AdrRelID, AktenKurz,Aktenlang, Sachbearbeiter, Referat," &
                                   "dtAnlageDatum,KennZeichen, Kürzel,[position],lAktentyp " &
                                   " from Akte " & Criteria)
        End If
        If adr IsNot Nothing Then
            Try
                If adr.HasRows Then
                    While adr.Read
                        Add_Akte = New adrAkte
                        With Add_Akte
                            ' Adrrel_ID is converted with CLng, so a null AdrRelID in any row
                            ' raises an error. The catch below then shows it, and the method
                            ' returns 0 with colAkten holding the rows read so far.
                            .Adrrel_ID = CLng(adr.Item("AdrRelID"))
                            .Akte = adr.Item("AktenNr").ToString
                            .Aktenkurzbezeichnung = adr.Item("Aktenkurz").ToString
                            .Aktenlangbezeichnung = adr.Item("Aktenlang").ToString
                            .Anlagedatum = adr.Item("dtAnlageDatum")
                            ' These rows are not tied to one requested address, unlike the
                            ' address-based overloads.
                            .Adresse = Nothing
                            .Referat = adr.Item("Referat").ToString
                            .SB = adr.Item("Sachbearbeiter").ToString
                            .Aktenkennzeichen = adr.Item("Kennzeichen").ToString
                            ' The Contains test on the schema table decides between reading the
                            ' column and leaving the field empty. The same pattern is used below
                            ' for position and lAktenTyp.
                            If adr.GetSchemaTable.Columns.Contains("Kürzel") = True Then
                                .KorrKennzeichen = adr.Item("Kürzel").ToString
                            Else
                                .KorrKennzeichen = String.Empty
                            End If
                            If adr.GetSchemaTable.Columns.Contains("position") = True Then
                                If RARuntime.Instance.RAbWelcherKonvertierungsStand(Konvertierungsstand.Haendler20220101) = True Then
                                    Select Case CType(adr.Item("position"), RABeteiligtenArt)
                                        Case RABeteiligtenArt.eMandant
                                            .Aktenbezug = "Mandant"
                                        Case RABeteiligtenArt.eRechtschutz
                                            .Aktenbezug = "Rechtsschutz"
                                        Case RABeteiligtenArt.eKorranwalt
                                            .Aktenbezug = "Korrespondenzanwalt"
                                        Case RABeteiligtenArt.eSonstUnterbet_Mandant
                                            .Aktenbezug = "Unterbeteiligter Mandant"
                                        Case RABeteiligtenArt.eGegner
                                            .Aktenbezug = "Gegner"
                                        Case RABeteiligtenArt.eGegner_Vertreter
                                            .Aktenbezug = "Gegnerbevollmächtigter"
                                        Case RABeteiligtenArt.eSonstUnterbet_Gegner
                                            .Aktenbezug = "Unterbeteiligter Gegner"
                                        Case RABeteiligtenArt.eWeitereBeteiligte
                                            .Aktenbezug = "Weiterer Beteiligter"
                                        Case RABeteiligtenArt.eInstanz_Behoerde
                                            .Aktenbezug = "Behörde/Gericht"
                                        Case RABeteiligtenArt.eVertreter
                                            .Aktenbezug = "Beteiligtenvertreter"
                                        Case Else
                                            .Aktenbezug = String.Empty
                                    End Select
                                Else
                                    'Beteiligtenpositionen bis 2022
                                    Select Case CType(adr.Item("position"), Beteiligtenposition)
                                        Case Beteiligtenposition.eMandant
                                            .Aktenbezug = "Mandant"
                                        Case Beteiligtenposition.eRechtschutz
                                            .Aktenbezug = "Rechtsschutz"
                                        Case Beteiligtenposition.eKorranwalt
                                            .Aktenbezug = "Korrespondenzanwalt"
                                        Case Beteiligtenposition.eSonstUnterbet_Mandant
                                            .Aktenbezug = "Unterbeteiligter Mandant"
                                        Case Beteiligtenposition.eGegner
                                            .Aktenbezug = "Gegner"
                                        Case Beteiligtenposition.eGegner_Vertreter
                                            .Aktenbezug = "Gegnerbevollmächtigter"
                                        Case Beteiligtenposition.eSonstUnterbet_Gegner
                                            .Aktenbezug = "Unterbeteiligter Gegner"
                                        Case Beteiligtenposition.eWeiterBeteiligt
                                            .Aktenbezug = "Weiterer Beteiligter"
                                        Case Beteiligtenposition.eInstanz_Behoerde
                                            .Aktenbezug = "Behörde/Gericht"
                                        Case Beteiligtenposition.eVertreter
                                            .Aktenbezug = "Beteiligtenvertreter"
                                        Case Else
                                            .Aktenbezug = String.Empty
                                    End Select
                                End If
                            Else
                                .Aktenbezug = String.Empty
                            End If

                            'Konvertierung2
                            If adr.GetSchemaTable.Columns.Contains("lAktenTyp") = True Then
                                Select Case CInt(Val(adr.Item("lAktenTyp")))
                                    Case 1
                                        .Aktenart = "R"
                                    Case 2
                                        .Aktenart = "N"
                                    Case 3
                                        .Aktenart = "I"
                                    Case Else
                                        .Aktenart = String.Empty
                                End Select
                            Else
                                .Aktenart = String.Empty
                            End If
                        End With
                        colAkten.Add(Add_Akte)
                    End While
                    db = colAkten.Count
                End If
            Catch ex As Exception
                ' db is only set after the loop, so an error while reading returns 0 even if some
                ' rows were already added to colAkten.
                MessageBox.Show(ex.ToString, "AdrRel: Get_Akten(Referat)", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Finally
                adr.Close()
            End Try
        End If
        Return db
    End Function
    ''' <summary>
    ''' Loads every case, optionally filtered by status, into colAkten and returns the count.
    ''' Because one case has an Akte row per participant, a case with three participants gives three
    ''' entries. With AktenNichtMehrfachLiefern set they are reduced to one per case number, and the
    ''' returned count is taken after that reduction.
    ''' </summary>
    Public Function Get_Akten(ByVal Aktenstatus As eAktenstatus, Optional ByVal AktenNichtMehrfachLiefern As Boolean = False) As Long
        Dim adr As DbDataReader
        Dim Add_Akte As New adrAkte
        Dim Criteria As String = ""
        Dim db As Long = 0
        colAkten = New List(Of adrAkte)

        If m_Konvertierung = AdrrelDS.eKindofDB.eAkteSQL Then
            Dim PoolPfad As String = Me.m_AlternativerPoolPath
            Dim sAkten As Akten_SQL
            If String.IsNullOrEmpty(PoolPfad) Then
                sAkten = New Akten_SQL()
            Else
                sAkten = New Akten_SQL(PoolPfad)
            End If
            adr = sAkten.ADRInAkte_LiefereAktenNeu(Aktenstatus, 0, 0)
        Else

            ' This builds the same status condition as Get_Akten(Integer, ...), but as the whole
            ' WHERE clause, since there is no address join.
            If Aktenstatus <> eAktenstatus.eAlleAkten Then
                Criteria = " Where (Akte.Art = "
                If m_Konvertierung = AdrrelDS.eKindofDB.eSQL Then
                    Select Case Aktenstatus
                        Case eAktenstatus.eLaufendeAkten
                            Criteria = Criteria & "0"
                        Case eAktenstatus.eAbgelegteAkten
                            Criteria = Criteria & "1"
                    End Select
                Else
                    Criteria = Criteria & (Aktenstatus <> eAktenstatus.eLaufendeAkten).ToString
                End If
                Criteria = Criteria & ")"
            End If
            adr = adrAkt.Fill_Data("SELECT AktenNr,Akte.AdrRelID, AktenKurz,Aktenlang, Sachbearbeiter, Referat," &
                                   "dtAnlageDatum,KennZeichen, Kürzel,[position],lAktentyp " &
                                   " from Akte " & Criteria)
        End If
        If adr IsNot Nothing Then
            Try
                If adr.HasRows Then
                    While adr.Read
                        Add_Akte = New adrAkte
                        With Add_Akte
                            .Adrrel_ID = CLng(adr.Item("AdrRelID"))
                            .Akte = adr.Item("AktenNr").ToString
                            .Aktenkurzbezeichnung = adr.Item("Aktenkurz").ToString
                            .Aktenlangbezeichnung = adr.Item("Aktenlang").ToString
                            .Anlagedatum = adr.Item("dtAnlageDatum")
                            .Adresse = Nothing
                            .Referat = adr.Item("Referat").ToString
                            ' Pads a one-character Referat to two digits, for example "7" becomes
                            ' "07", to match the Format(lReferat, "00") form written by the insert
                            ' and update methods. Only this overload pads.
                            If .Referat.Length < 2 Then .Referat = .Referat.PadLeft(2, CChar("0"))
                            .SB = adr.Item("Sachbearbeiter").ToString
                            .Aktenkennzeichen = adr.Item("Kennzeichen").ToString
                            If adr.GetSchemaTable.Columns.Contains("Kürzel") = True Then
                                .KorrKennzeichen = adr.Item("Kürzel").ToString
                            Else
                                .KorrKennzeichen = String.Empty
                            End If
                            If adr.GetSchemaTable.Columns.Contains("position") = True Then
                                If RARuntime.Instance.RAbWelcherKonvertierungsStand(Konvertierungsstand.Haendler20220101) = True Then
                                    Select Case CType(adr.Item("position"), RABeteiligtenArt)

                                        Case RABeteiligtenArt.eMandant
                                            .Aktenbezug = "Mandant"
                                        Case RABeteiligtenArt.eRechtschutz
                                            .Aktenbezug = "Rechtsschutz"
                                        Case RABeteiligtenArt.eKorranwalt
                                            .Aktenbezug = "Korrespondenzanwalt"
                                        Case RABeteiligtenArt.eSonstUnterbet_Mandant
                                            .Aktenbezug = "Unterbeteiligter Mandant"
                                        Case RABeteiligtenArt.eGegner
                                            .Aktenbezug = "Gegner"
                                        Case RABeteiligtenArt.eGegner_Vertreter
                                            .Aktenbezug = "Gegnerbevollmächtigter"
                                        Case RABeteiligtenArt.eSonstUnterbet_Gegner
                                            .Aktenbezug = "Unterbeteiligter Gegner"
                                        Case RABeteiligtenArt.eWeitereBeteiligte
                                            .Aktenbezug = "Weiterer Beteiligter"
                                        Case RABeteiligtenArt.eInstanz_Behoerde
                                            .Aktenbezug = "Behörde/Gericht"
                                        Case RABeteiligtenArt.eVertreter
                                            .Aktenbezug = "Beteiligtenvertreter"
                                        Case Else
                                            .Aktenbezug = String.Empty
                                    End Select
                                Else
                                    'Beteiligtenpositionen bis 2022
                                    Select Case CType(adr.Item("position"), Beteiligtenposition)
                                        Case Beteiligtenposition.eMandant
                                            .Aktenbezug = "Mandant"
                                        Case Beteiligtenposition.eRechtschutz
                                            .Aktenbezug = "Rechtsschutz"
                                        Case Beteiligtenposition.eKorranwalt
                                            .Aktenbezug = "Korrespondenzanwalt"
                                        Case Beteiligtenposition.eSonstUnterbet_Mandant
                                            .Aktenbezug = "Unterbeteiligter Mandant"
                                        Case Beteiligtenposition.eGegner
                                            .Aktenbezug = "Gegner"
                                        Case Beteiligtenposition.eGegner_Vertreter
                                            .Aktenbezug = "Gegnerbevollmächtigter"
                                        Case Beteiligtenposition.eSonstUnterbet_Gegner
                                            .Aktenbezug = "Unterbeteiligter Gegner"
                                        Case Beteiligtenposition.eWeiterBeteiligt
                                            .Aktenbezug = "Weiterer Beteiligter"
                                        Case Beteiligtenposition.eInstanz_Behoerde
                                            .Aktenbezug = "Behörde/Gericht"
                                        Case Beteiligtenposition.eVertreter
                                            .Aktenbezug = "Beteiligtenvertreter"
                                        Case Else
                                            .Aktenbezug = String.Empty
                                    End Select
                                End If

                            Else
                                .Aktenbezug = String.Empty
                            End If

                            'Konvertierung2
                            If adr.GetSchemaTable.Columns.Contains("lAktenTyp") = True Then
                                Select Case CInt(Val(adr.Item("lAktenTyp")))
                                    Case 1
                                        .Aktenart = "R"
                                    Case 2
                                        .Aktenart = "N"
                                    Case 3
                                        .Aktenart = "I"
                                    Case Else
                                        .Aktenart = String.Empty
                                End Select
                            Else
                                .Aktenart = String.Empty
                            End If
                        End With
                        colAkten.Add(Add_Akte)
                    End While

                    ' Enumerable.Distinct with adrAkteComparer keeps the first row met for each
                    ' exact case-number string. Which participant's row survives therefore depends
                    ' on the order the reader returned the rows in.
                    If AktenNichtMehrfachLiefern Then
                        Dim rDistinct = colAkten.Distinct(New adrAkteComparer)
                        colAkten = rDistinct.ToList()
                    End If

                    db = colAkten.Count
                End If
            Catch ex As Exception
                MessageBox.Show(ex.ToString, "AdrRel", MessageBoxButtons.OK, MessageBoxIcon.Error, MessageBoxDefaultButton.Button1)
            Finally
                adr.Close()
            End Try

        End If
        Return db
    End Function

    ''' <summary>
    ''' Loads the cases of one Sachbearbeiter into colAkten and returns the count. In the Akte
    ''' branch the status condition is only added when a name is given. A blank name therefore loads
    ''' every Akte row, whatever Aktenstatus says.
    ''' </summary>
    Public Function Get_Akten(ByVal Sachbearbeiter As String, ByVal Aktenstatus As eAktenstatus) As Long
        ''5. Get_Akten(<Sachbearbeiter>,<Aktenstatus>)
        Dim adr As DbDataReader
        Dim Add_Akte As New adrAkte
        Dim Criteria As String = ""
        Dim db As Long = 0
        colAkten = New List(Of adrAkte)
        If m_Konvertierung = AdrrelDS.eKindofDB.eAkteSQL Then
            Dim PoolPfad As String = Me.m_AlternativerPoolPath
            Dim sAkten As Akten_SQL
            If String.IsNullOrEmpty(PoolPfad) Then
                sAkten = New Akten_SQL()
            Else
                sAkten = New Akten_SQL(PoolPfad)
            End If
            adr = sAkten.ADRInAkte_LiefereSachbearbeiterAktenNeu(Aktenstatus, Sachbearbeiter)
        Else
            If Sachbearbeiter.Trim.Length > 0 Then
                ' Doubling single quotes keeps the name inside the SQL string literal. Example:
                ' O'Neil becomes 'O''Neil'.
                Criteria = " Where (Akte.Sachbearbeiter = '" & Sachbearbeiter.Trim.Replace("'", "''") & "')"
                If Aktenstatus <> eAktenstatus.eAlleAkten Then
                    Criteria = Criteria & " AND (Akte.Art = "
                    If m_Konvertierung = AdrrelDS.eKindofDB.eSQL Then
                        Select Case Aktenstatus
                            Case eAktenstatus.eLaufendeAkten
                                Criteria = Criteria & "0"
                            Case eAktenstatus.eAbgelegteAkten
                                Criteria = Criteria & "1"
                        End Select
                    Else
                        Criteria = Criteria & (Aktenstatus <> eAktenstatus.eLaufendeAkten).ToString
                    End If
                    Criteria = Criteria & ")"
                End If
            End If
            adr = adrAkt.Fill_Data("SELECT AktenNr,Akte.AdrRelID, AktenKurz,Aktenlang, Sachbearbeiter, Referat," &
                                   "dtAnlageDatum,KennZeichen, Kürzel,[position],lAktentyp " &
                                   " from Akte " & Criteria)
        End If
        If adr IsNot Nothing Then
            Try
                If adr.HasRows Then
                    While adr.Read
                        Add_Akte = New adrAkte
                        With Add_Akte
                            .Adrrel_ID = CLng(adr.Item("AdrRelID"))
                            .Akte = adr.Item("AktenNr").ToString
                            .Aktenkurzbezeichnung = adr.Item("Aktenkurz").ToString
                            .Aktenlangbezeichnung = adr.Item("Aktenlang").ToString
                            .Anlagedatum = adr.Item("dtAnlageDatum")
                            .Adresse = Nothing
                            .Referat = adr.Item("Referat").ToString
                            .SB = adr.Item("Sachbearbeiter").ToString
                            .Aktenkennzeichen = adr.Item("Kennzeichen").ToString
                            If adr.GetSchemaTable.Columns.Contains("Kürzel") = True Then
                                .KorrKennzeichen = adr.Item("Kürzel").ToString
                            Else
                                .KorrKennzeichen = String.Empty
                            End If
                            If adr.GetSchemaTable.Columns.Contains("position") = True Then
                                If RARuntime.Instance.RAbWelcherKonvertierungsStand(Konvertierungsstand.Haendler20220101) = True Then
                                    Select Case CType(adr.Item("position"), RABeteiligtenArt)
                                        Case RABeteiligtenArt.eMandant
                                            .Aktenbezug = "Mandant"
                                        Case RABeteiligtenArt.eRechtschutz
                                            .Aktenbezug = "Rechtsschutz"
                                        Case RABeteiligtenArt.eKorranwalt
                                            .Aktenbezug = "Korrespondenzanwalt"
                                        Case RABeteiligtenArt.eSonstUnterbet_Mandant
                                            .Aktenbezug = "Unterbeteiligter Mandant"
                                        Case RABeteiligtenArt.eGegner
                                            .Aktenbezug = "Gegner"
                                        Case RABeteiligtenArt.eGegner_Vertreter
                                            .Aktenbezug = "Gegnerbevollmächtigter"
                                        Case RABeteiligtenArt.eSonstUnterbet_Gegner
                                            .Aktenbezug = "Unterbeteiligter Gegner"
                                        Case RABeteiligtenArt.eWeitereBeteiligte
                                            .Aktenbezug = "Weiterer Beteiligter"
                                        Case RABeteiligtenArt.eInstanz_Behoerde
                                            .Aktenbezug = "Behörde/Gericht"
                                        Case RABeteiligtenArt.eVertreter
                                            .Aktenbezug = "Beteiligtenvertreter"
                                        Case Else
                                            .Aktenbezug = String.Empty
                                    End Select
                                Else
                                    'Beteiligtenpositionen bis 2022
                                    Select Case CType(adr.Item("position"), Beteiligtenposition)
                                        Case Beteiligtenposition.eMandant
                                            .Aktenbezug = "Mandant"
                                        Case Beteiligtenposition.eRechtschutz
                                            .Aktenbezug = "Rechtsschutz"
                                        Case Beteiligtenposition.eKorranwalt
                                            .Aktenbezug = "Korrespondenzanwalt"
                                        Case Beteiligtenposition.eSonstUnterbet_Mandant
                                            .Aktenbezug = "Unterbeteiligter Mandant"
                                        Case Beteiligtenposition.eGegner
                                            .Aktenbezug = "Gegner"
                                        Case Beteiligtenposition.eGegner_Vertreter
                                            .Aktenbezug = "Gegnerbevollmächtigter"
                                        Case Beteiligtenposition.eSonstUnterbet_Gegner
                                            .Aktenbezug = "Unterbeteiligter Gegner"
                                        Case Beteiligtenposition.eWeiterBeteiligt
                                            .Aktenbezug = "Weiterer Beteiligter"
                                        Case Beteiligtenposition.eInstanz_Behoerde
                                            .Aktenbezug = "Behörde/Gericht"
                                        Case Beteiligtenposition.eVertreter
                                            .Aktenbezug = "Beteiligtenvertreter"
                                        Case Else
                                            .Aktenbezug = String.Empty
                                    End Select
                                End If

                            Else
                                .Aktenbezug = String.Empty
                            End If

                            If adr.GetSchemaTable.Columns.Contains("lAktenTyp") = True Then
                                Select Case CInt(Val(adr.Item("lAktenTyp")))
                                    Case 1
                                        .Aktenart = "R"
                                    Case 2
                                        .Aktenart = "N"
                                    Case 3
                                        .Aktenart = "I"
                                    Case Else
                                        .Aktenart = String.Empty
                                End Select
                            Else
                                .Aktenart = String.Empty
                            End If

                        End With
                        colAkten.Add(Add_Akte)
                    End While
                    db = colAkten.Count
                End If
            Catch ex As Exception
                MessageBox.Show(ex.ToString, "AdrRel", MessageBoxButtons.OK, MessageBoxIcon.Error, MessageBoxDefaultButton.Button1)
            Finally
                adr.Close()
            End Try
        End If
        Return db
    End Function

    ''' <summary>
    ''' Returns the address numbers from tblAdressen below 89001 or above 200000, as strings. It
    ''' always queries through adrAkt, whatever the database kind. Any exception is swallowed, so
    ''' the list holds what was read before the error, possibly nothing.
    ''' </summary>
    Public Function LstOFAdressen() As List(Of String)
        Dim adrList As New List(Of String)

        Try
            Dim sRead As DbDataReader = Nothing
            sRead = adrAkt.Fill_Data("SELECT iAdressnummer FROM tblAdressen where iadressnummer <89001 or iadressnummer>200000")
            Using sRead
                If sRead.HasRows Then
                    While sRead.Read
                        adrList.Add(sRead("iAdressnummer").ToString)
                    End While
                End If
            End Using
        Catch ex As Exception
            'kein catch, bei leeren datenbehälter exception
        End Try

        Return adrList
    End Function

    ''' <summary>
    ''' Returns, as strings, the address numbers that appear in at least one case with position 1,
    ''' the numeric code of eMandant. The eAkteSQL branch asks Akten_SQL.Get_Mandanten; the other
    ''' branch groups AdrRel numbers joined to Akte. There is no Catch, so query errors reach the
    ''' caller.
    ''' </summary>
    Public Function Get_Mandanten() As List(Of String)
        Dim mandantenbuffer As New List(Of String) 'ListBox
        Dim sRead As System.Data.Common.DbDataReader = Nothing

        Dim bExternesKommando As Boolean = False
        Try
            Dim lookup As String

            If m_Konvertierung = AdrrelDS.eKindofDB.eAkteSQL Then
                Dim PoolPfad As String = Me.m_AlternativerPoolPath
                Dim sAkten As Akten_SQL
                If String.IsNullOrEmpty(PoolPfad) Then
                    sAkten = New Akten_SQL()
                Else
                    sAkten = New Akten_SQL(PoolPfad)
                End If
                ' Marks the reader as coming from Akten_SQL. That is the only case in which the
                ' Finally block below closes it.
                bExternesKommando = True
                sRead = sAkten.Get_Mandanten()

            Else
                lookup = "SELECT distinct AdrRel.AdrNr FROM AdrRel INNER JOIN Akte ON AdrRel.ID = Akte.AdrRelID WHERE [Akte.Position]=1 group by Adrrel.AdrNr"
                sRead = adrAkt.Fill_Data(lookup)
            End If

            If sRead IsNot Nothing Then
                If sRead.HasRows Then
                    While sRead.Read
                        'Mandantenadressen einlesen
                        mandantenbuffer.Add(sRead("AdrNr").ToString)
                    End While
                End If
            End If
        Finally
            If bExternesKommando AndAlso sRead IsNot Nothing Then
                sRead.Close()
            End If
        End Try
        Return mandantenbuffer
    End Function
    ''' <summary>
    ''' Returns the distinct positive address numbers linked to cases whose year lies in the
    ''' inclusive range abJahrgang to bisJahrgang. aktenStatus is only passed on in the eAkteSQL
    ''' branch; the Akte query does not filter by status.
    ''' </summary>
    Public Function Get_Beteiligte(ByVal abJahrgang As Integer, ByVal bisJahrgang As Integer, ByVal aktenStatus As eAktenstatus) As List(Of String)
        Dim lsbuffer As New List(Of String) 'ListBox
        Dim sRead As System.Data.Common.DbDataReader = Nothing

        Dim bExternesKommando As Boolean = False
        Try
            Dim lookup As String

            If m_Konvertierung = AdrrelDS.eKindofDB.eAkteSQL Then
                Dim PoolPfad As String = Me.m_AlternativerPoolPath
                Dim sAkten As Akten_SQL
                If String.IsNullOrEmpty(PoolPfad) Then
                    sAkten = New Akten_SQL()
                Else
                    sAkten = New Akten_SQL(PoolPfad)
                End If
                bExternesKommando = True
                sRead = sAkten.Get_Beteiligte(abJahrgang, bisJahrgang, aktenStatus)

            Else
                lookup = "select distinct adrRel.[AdrNr] from AdrRel INNER JOIN Akte ON Akte.adrRelID = AdrRel.ID" &
                " Where AdrNr>0 and lAktenjahr>=" & abJahrgang.ToString & " and lAktenjahr<=" & bisJahrgang.ToString
                sRead = adrAkt.Fill_Data(lookup)
            End If

            If sRead IsNot Nothing Then
                If sRead.HasRows Then
                    While sRead.Read
                        lsbuffer.Add(sRead("AdrNr").ToString)
                    End While
                End If
            End If
        Finally
            If bExternesKommando AndAlso sRead IsNot Nothing Then
                sRead.Close()
            End If
        End Try
        Return lsbuffer
    End Function
    ''' <summary>
    ''' Counts distinct case numbers, optionally limited to a year range and a status. A bis year of
    ''' 0 means the current year. The year and status conditions are only added when AbJahrgang lies
    ''' between 1970 and the current year. Otherwise, for example with 0 or 1960, every distinct
    ''' AktenNr in Akte is counted.
    ''' </summary>
    Public Function Get_AnzahlAkten(ByVal AbJahrgang As Integer, Optional ByVal Aktenstatus As eAktenstatus = eAktenstatus.eAlleAkten,
                                    Optional ByVal iBisJahrgang As Integer = 0) As Integer
        Dim adr As DbDataReader
        Dim Criteria As String = ""
        Dim SelectAkte As String = ""
        Dim db As Integer = 0
        If iBisJahrgang = 0 Then
            iBisJahrgang = Now.Year
        End If
        If m_Konvertierung = AdrrelDS.eKindofDB.eAkteSQL Then
            Dim PoolPfad As String = Me.m_AlternativerPoolPath
            Dim sAkten As Akten_SQL
            If String.IsNullOrEmpty(PoolPfad) Then
                sAkten = New Akten_SQL()
            Else
                sAkten = New Akten_SQL(PoolPfad)
            End If
            db = sAkten.ADRInAkte_AnzahlAkten(AbJahrgang, iBisJahrgang, Aktenstatus)
        Else
            ' The count runs over a DISTINCT subquery aliased as test, so a case with several
            ' participant rows is counted once.
            SelectAkte = "Select Count(test.AktenNr) as Anzahl from (Select Distinct AktenNr from Akte "
            If AbJahrgang >= 1970 And AbJahrgang <= Year(Now.Date) Then
                Criteria = " Where (Akte.lAktenjahr >=" & AbJahrgang & ") and (Akte.lAktenjahr <=" & iBisJahrgang & ")"
                If Aktenstatus <> eAktenstatus.eAlleAkten Then
                    Criteria = Criteria & " AND (Akte.Art = "
                    If m_Konvertierung = AdrrelDS.eKindofDB.eSQL Then
                        Select Case Aktenstatus
                            Case eAktenstatus.eLaufendeAkten
                                Criteria = Criteria & "0"
                            Case eAktenstatus.eAbgelegteAkten
                                Criteria = Criteria & "1"
                        End Select
                    Else
                        Criteria = Criteria & (Aktenstatus <> eAktenstatus.eLaufendeAkten).ToString
                    End If
                    Criteria = Criteria & ")"
                End If
            End If
            SelectAkte = SelectAkte & Criteria & ") as test"
            adr = adrAkt.Fill_Data(SelectAkte)

            Try
                If adr.HasRows Then
                    While adr.Read
                        db = adr.Item("Anzahl")
                    End While
                End If
            Catch ex As Exception
                MessageBox.Show(ex.ToString, "AdrRel", MessageBoxButtons.OK, MessageBoxIcon.Error, MessageBoxDefaultButton.Button1)
            End Try
            adr.Close()
        End If
        Return db
    End Function

    ''' <summary>
    ''' Fills m_CountAkten and m_Sum_Aktenalter and returns True when figures were obtained. In the
    ''' eAkteSQL branch the counters are only taken over when Akten_SQL reports success. In the Akte
    ''' branch the sum is the month difference between each creation date and today, added over all
    ''' matching rows, and the count is the number of rows. That branch applies only a lower year
    ''' limit.
    ''' </summary>
    Public Function Get_Anzahl_AlterAkten(Optional ByVal abJahrgang As Integer = 0, Optional ByVal Aktenstatus As eAktenstatus = eAktenstatus.eAlleAkten) As Boolean 'ByRef schleife 20141124
        Dim adr As DbDataReader
        Dim Criteria As String = ""
        Dim SelectAkte As String = ""
        Dim db As Long = 0 'ByRef schleife 20141124
        Dim bResult As Boolean = False
        If m_Konvertierung = AdrrelDS.eKindofDB.eAkteSQL Then
            Dim PoolPfad As String = Me.m_AlternativerPoolPath
            Dim sAkten As Akten_SQL
            If String.IsNullOrEmpty(PoolPfad) Then
                sAkten = New Akten_SQL()
            Else
                sAkten = New Akten_SQL(PoolPfad)
            End If
            Dim alteralike As Integer
            ' The counters are taken from db and alteralike as they stand after the call, and only
            ' when the call returns True. Otherwise the previous values stay.
            If sAkten.ADRinAkte_LiefereAnzahl_und_Alter(db, alteralike, abJahrgang, Aktenstatus) Then
                m_CountAkten = db
                m_Sum_Aktenalter = alteralike
                bResult = True
            End If
        Else
            ' Today's date is written into the SQL text as a quoted string in its default text
            ' form.
            SelectAkte = "SELECT Sum(DateDiff('m',Akte.dtAnlageDatum,'" & Now.Date & "')) AS AktenAlter, count(art) AS Anzahl FROM Akte "
            If abJahrgang >= 1970 And abJahrgang <= Year(Now.Date) Then
                Criteria = " Where (Akte.lAktenjahr >=" & abJahrgang & ")"
                If Aktenstatus <> eAktenstatus.eAlleAkten Then
                    Criteria = Criteria & " AND (Akte.Art = "
                    If m_Konvertierung = AdrrelDS.eKindofDB.eSQL Then
                        Select Case Aktenstatus
                            Case eAktenstatus.eLaufendeAkten
                                Criteria = Criteria & "0"
                            Case eAktenstatus.eAbgelegteAkten
                                Criteria = Criteria & "1"
                        End Select
                    Else
                        Criteria = Criteria & (Aktenstatus <> eAktenstatus.eLaufendeAkten).ToString
                    End If
                    Criteria = Criteria & ")"
                End If
            End If
            SelectAkte = SelectAkte & Criteria
            adr = adrAkt.Fill_Data(SelectAkte)

            Try
                If adr.HasRows Then
                    While adr.Read
                        ' The aggregate query returns one row even when nothing matches. In that
                        ' case the count 0 is stored first, and the null sum then makes CLng
                        ' throw. The error is shown, and False is returned with m_CountAkten
                        ' already set to 0.
                        m_CountAkten = CLng(adr.Item("Anzahl"))
                        m_Sum_Aktenalter = CLng(adr.Item("AktenAlter"))
                    End While
                    bResult = True
                End If
            Catch ex As Exception
                MessageBox.Show(ex.ToString, "AdrRel", MessageBoxButtons.OK, MessageBoxIcon.Error, MessageBoxDefaultButton.Button1)
            End Try
            adr.Close()
        End If
        Return bResult
    End Function

    ''' <summary>
    ''' Counts the Akte rows linked to one address through AdrRel, one per case and position. The
    ''' eAkteSQL branch passes the address to Akten_SQL with Referat 0 and all statuses.
    ''' </summary>
    Public Function Get_Count_ADRRelation(ByVal Adresse As Long) As Long
        Dim adr As DbDataReader
        Dim Criteria As String = ""
        Dim SelectAkte As String = ""
        Dim db As Long = 0
        If m_Konvertierung = AdrrelDS.eKindofDB.eAkteSQL Then
            Dim PoolPfad As String = Me.m_AlternativerPoolPath
            Dim sAkten As Akten_SQL
            If String.IsNullOrEmpty(PoolPfad) Then
                sAkten = New Akten_SQL()
            Else
                sAkten = New Akten_SQL(PoolPfad)
            End If
            db = sAkten.AdRInAkte_Count_Verküpfungen(Adresse, 0, eAktenstatus.eAlleAkten)
        Else
            SelectAkte = "select Count(adrrelid)as Anzahl from Akte "
            SelectAkte = SelectAkte & "Inner Join Adrrel on Adrrel.Id=Akte.adrRelid "
            ' The opening parenthesis here is closed by the ")" appended on the next line, giving
            ' for example " Where(adrrel.adrnr= 120)".
            Criteria = " Where(adrrel.adrnr= " & Adresse
            SelectAkte = SelectAkte & Criteria & ")"
            adr = adrAkt.Fill_Data(SelectAkte)
            Try
                If adr.HasRows Then
                    While adr.Read
                        db = CLng(adr.Item("Anzahl").ToString)
                    End While
                End If
            Catch ex As Exception
                MessageBox.Show(ex.ToString, "AdrRel", MessageBoxButtons.OK, MessageBoxIcon.Error, MessageBoxDefaultButton.Button1)
            End Try
            adr.Close()
        End If
        Return db
    End Function

    ''' <summary>
    ''' Returns the main case and its sub-files as adrAkte entries ordered by sub-file number, and
    ''' stores the same list in colAkten. If there are no rows the list is empty; on an error the
    ''' result is Nothing. The reader is closed and the adrAkt connection is closed in every path
    ''' through the Finally block.
    ''' </summary>
    Public Function Get_UnteraktenZurHauptAkte(ByVal sAktenNr As String) As List(Of adrAkte)
        Dim adrRead As System.Data.Common.DbDataReader = Nothing
        Dim Add_Akte As New adrAkte
        Dim SelectAkte As String = ""
        Dim Criteria As String = ""
        Dim Aktenjahrgang As Integer = 0
        Dim iLaufendeNummer As Integer = 0
        colAkten = New List(Of adrAkte)
        If m_Konvertierung = AdrrelDS.eKindofDB.eAkteSQL Then
            Dim aktennr As String = sAktenNr
            Dim bydummy As Byte = 0
            ' trenneAkte splits the case number into running number and year for the tblAkten
            ' query. The third output is not used.
            Call modMain_akten.trenneAkte(aktennr, iLaufendeNummer, Aktenjahrgang, bydummy)
            SelectAkte = "select sAktennummer as AktenNr,sAktenKurzbezeichnung as Aktenkurz," _
                        & "sAktenbezeichnung as Aktenlang,yIDUnterakte as lUnterakte,saktenkennzeichen as kennzeichen from tblAkten " _
                        & " where iaktenjahrgang=" & Aktenjahrgang.ToString & " and iLaufendeNummer=" & iLaufendeNummer.ToString & " order by yIDUnterakte"
            ' The eAkteSQL branch queries tblAkten through adrAkt as well, not through Akten_SQL.
            adrRead = adrAkt.Fill_Data(SelectAkte & Criteria)
        Else
            SelectAkte = "SELECT DISTINCT AktenNr,AktenKurz, AktenLang, lUnterAkte, Kennzeichen FROM Akte"
            ' The LIKE pattern matches every AktenNr that begins with the given text, so longer
            ' numbers sharing that prefix are returned too.
            Criteria = " WHERE AktenNr LIKE '" & sAktenNr.Replace("'", "''") & "%' ORDER BY lUnterAkte"
            adrRead = adrAkt.Fill_Data(SelectAkte & Criteria)
        End If
        Try
            If adrRead IsNot Nothing AndAlso adrRead.HasRows Then
                Dim aktenroutinen = New clsAktenroutinen
                While adrRead.Read
                    Add_Akte = New adrAkte
                    With Add_Akte
                        .Akte = adrRead.Item("AktenNr").ToString
                        .Unterakte = 0
                        ' A null sub-file number keeps the 0 set just above.
                        If adrRead.Item("lUnterakte") IsNot DBNull.Value Then
                            .Unterakte = adrRead.Item("lUnterakte")
                        End If

                        ' A temporary clsAkte carries the descriptions through the trust check.
                        ' The conversion stage decides which pair of description properties is
                        ' filled and read back afterwards.
                        Dim clsAkte = New clsAkte()
                        clsAkte.sAktennummer = .Akte
                        Dim kurzbez As String = adrRead.Item("Aktenkurz").ToString
                        Dim langbez As String = adrRead.Item("Aktenlang").ToString
                        If RARuntime.Instance.RAbWelcherKonvertierungsStand(Konvertierungsstand.Haendler20220101) = True Then
                            clsAkte.sAktenkurzbezeichnung_1 = kurzbez
                            clsAkte.sAktenlangbezeichnung_1 = langbez
                        Else
                            clsAkte.sAktenkurzbezeichnung = kurzbez
                            clsAkte.sAktenlangbezeichnung = langbez
                        End If
                        aktenroutinen.VertrauensstellungenPruefen(clsAkte)

                        ' When the case has a Vertrauensstellung and the current user lacks the
                        ' Aktendaten permission, the descriptions are taken from clsAkte as
                        ' VertrauensstellungenPruefen left them. Otherwise the values read from
                        ' the database are used.
                        If clsAkte.Vertrauensstellung.Vorhanden AndAlso clsAkte.Vertrauensstellung.BerechtigungenAktuellerBenutzer.Aktendaten = False Then
                            If RARuntime.Instance.RAbWelcherKonvertierungsStand(Konvertierungsstand.Haendler20220101) = True Then

                                kurzbez = clsAkte.sAktenkurzbezeichnung_1
                                langbez = clsAkte.sAktenlangbezeichnung_1
                            Else
                                kurzbez = clsAkte.sAktenkurzbezeichnung
                                langbez = clsAkte.sAktenlangbezeichnung
                            End If

                        End If

                        .Aktenkurzbezeichnung = kurzbez
                        .Aktenlangbezeichnung = langbez
                        .Aktenkennzeichen = adrRead.Item("Kennzeichen").ToString
                    End With
                    colAkten.Add(Add_Akte)
                End While

                Dim db As Long = colAkten.Count
            End If
            Return colAkten
        Catch ex As Exception
            MessageBox.Show(ex.ToString, "AdrRel", MessageBoxButtons.OK, MessageBoxIcon.Error, MessageBoxDefaultButton.Button1)
            Return Nothing
        Finally
            If adrRead IsNot Nothing Then adrRead.Close()
            Me.adrAkt.closeConnection()
        End Try
    End Function
    ''' <summary>
    ''' Deletes the Akte rows of one case number for one participant group. eMandant removes
    ''' positions 1 to 4, 24 and 25. eKorrepondenz removes 5 to 8, and eWeitereBeteiligter removes 9
    ''' to 23. In each group, rows with position 31 are removed when their lParentIDUB lies in the
    ''' group's range. Any other value adds no range, so all rows of the case go. The result is True
    ''' unless Delete_Data throws.
    ''' </summary>
    Public Function Delete_OldData(ByVal sAktennr As String, ByVal Beteiligter As eBeteiligter) As Boolean
        Dim Sql As String = "DELETE FROM Akte WHERE "
        Dim db As Boolean = True
        Select Case Beteiligter
            Case eBeteiligter.eMandant
                Sql = Sql & "((Akte.Position > 0 AND Akte.Position < 5) OR Akte.Position = 24 OR Akte.Position = 25 " &
                "OR (Akte.Position = 31 AND Akte.lParentIDUB > 0 AND Akte.lParentIDUB < 5)) AND "
            Case eBeteiligter.eKorrepondenz
                Sql = Sql & "((Akte.Position > 4 AND Akte.Position < 9) OR (Akte.Position = 31 AND Akte.lParentIDUB > 4 AND Akte.lParentIDUB < 9)) AND "
            Case eBeteiligter.eWeitereBeteiligter
                Sql = Sql & "((Akte.Position > 8 AND Akte.Position < 24) OR (Akte.Position = 31 AND Akte.lParentIDUB > 8 AND Akte.lParentIDUB < 24)) AND "
        End Select
        ' Example for eKorrepondenz and case "5-24": "DELETE FROM Akte WHERE ((Akte.Position > 4
        ' AND Akte.Position < 9) OR (...)) AND Akte.AktenNr = '5-24'".
        Sql = Sql & "Akte.AktenNr = '" & sAktennr.Replace("'", "''") & "'"
        adrAkt.Delete_Data(Sql)
        Return db
    End Function

    ''' <summary>
    ''' Removes the AdrRel rows of one address and returns what Delete_Data returns. Akte rows that
    ''' refer to those IDs are not touched here.
    ''' </summary>
    Public Function Delete_Adr(ByVal adr As Long) As Long
        Dim Sql As String = "DELETE FROM AdrRel WHERE AdrNr= " & adr
        Dim db As Long = 0

        db = adrAkt.Delete_Data(Sql)
        Return db
    End Function
    ''' <summary>
    ''' With the default argument the condition becomes "Position = 0". Only rows stored with
    ''' position 0 are removed, unlike Get_Akten, where 0 means no position filter.
    ''' </summary>
    Public Function Delete_Relation_AdrAkt(ByVal adr As Long, ByVal Akte As String, Optional ByVal RABeteiligter As Beteiligtenposition = Beteiligtenposition.eNichtdefiniert) As Long
        'Löscht die Relation zwischen Adresse und Akte
        Dim Sql As String = "DELETE FROM Akte WHERE (AdrRelID in(Select ID from Adrrel Where AdrNr = " & adr & "))" &
        "AND (AktenNr = '" & Akte.Replace("'", "''") & "') And (Akte.Position = " & RABeteiligter & ")"
        Dim db As Long = 0
        db = adrAkt.Delete_Data(Sql)
        Return db
    End Function

    ''' <summary>
    ''' Removes the Akte rows whose AdrRelID is among the AdrRel IDs selected by the case-number
    ''' condition. The AdrRel rows themselves stay.
    ''' </summary>
    Public Function Delete_Relation_AdrAkt(ByVal Akte As String) As Long
        'löscht nur die relation der akte

        Dim Sql As String = "DELETE FROM Akte WHERE (AdrRelID in(Select ID from Adrrel Where(AktenNr = '" & Akte.Replace("'", "''") & "')))"
        Dim db As Long = 0
        db = adrAkt.Delete_Data(Sql)
        Return db
    End Function

    ''' <summary>
    ''' Returns the AdrRel ID of an address, creating the row first when Get_AdressID finds none.
    ''' For a new row the result is whatever Insert_Data returns for that insert. Errors are shown
    ''' and leave the value unchanged.
    ''' </summary>
    Public Function Insert_NewAdr(ByVal adr As Integer) As Integer
        Dim tmpSQL As String = "", daten_id As Integer = 0
        daten_id = Me.Get_AdressID(adr)
        Try
            If daten_id = 0 Then
                tmpSQL = "Insert into AdrRel (AdrNr) Values(" & adr & ")"
                daten_id = adrAkt.Insert_Data(tmpSQL, True, Me.m_AdrRel_ohne_Close)
            End If

        Catch ex As Exception
            MessageBox.Show(ex.ToString, "AdrRel", MessageBoxButtons.OK, MessageBoxIcon.Error, MessageBoxDefaultButton.Button1)
        End Try
        Return daten_id
    End Function
    ''' <summary>
    ''' Writes one Akte row for a case and an address. It first makes sure an AdrRel row exists and
    ''' uses its ID as AdrRelID. The return value is the ExecuteNonQuery result, normally 1, not the
    ''' AdrRel ID. It is 0 when no AdrRel ID could be obtained or an error occurred.
    ''' Insert_Relation_AkteAdr adds these results up.
    ''' </summary>
    Private Function Insert_NewRelation_AktAdr(ByVal Akte As clsAkte, ByVal Adresse As Integer,
                                               ByVal Korrkürzel As String,
                                               ByVal Beteiligter As Beteiligtenposition, Optional ByVal Ansprechpartner As Integer = 0,
                                               Optional ByVal Unterbeteiligter As Integer = 0, Optional ByVal ParentID As Integer = 0) As Integer
        Dim befehl As DbCommand
        Dim db As Integer = 0, Einfügen As String = String.Empty
        Dim newconn As Boolean = False
        Try

            db = Me.Get_AdressID(Adresse) '(AdrNr)

            If db = 0 Then
                'Neuen Eintrag in AdrRel
                db = Me.Insert_NewAdr(Adresse)
            End If
            ' Without a positive AdrRel ID nothing is inserted and 0 is returned.
            If db > 0 Then
                ' The connection is only opened here if it was closed, and newconn records that,
                ' so the close below leaves a caller's open connection alone.
                If adrAkt.DBConnection.State = ConnectionState.Closed Then
                    adrAkt.DBConnection.Open()
                    newconn = True
                End If
                Dim destinationDbType As AdrrelDS.eKindofDB = adrAkt.Konvertierungslevel
                Einfügen = "Insert INTO Akte (AdrRelID,AktenNr,Aktenkurz,AktenLang,Kennzeichen,Sachbearbeiter,Referat,[Position],Art,Notarakte,Kürzel,Beteiligtenart,dtAnlagedatum,lAktentyp,sBemerkung,lAktenjahr,lAktennummer, lUnterakte,"
                ' Access and the other database kinds name the contact and parent columns
                ' differently. The VALUES placeholders keep the same names for both.
                If destinationDbType = AdrrelDS.eKindofDB.eAccess Then    'typeOfDB
                    'Achtung Einfügen muss mit Value abgeschlossen werden.
                    Einfügen = Einfügen & "lAnsprechpartner,lParentIDUB"
                Else
                    Einfügen = Einfügen & "yAnsprechpartner,iParentIDUB"
                End If

                Einfügen = Einfügen & ")"
                Einfügen = Einfügen & "VALUES(@AdrRelID,@AktenNr,@Aktenkurz,@AktenLang,@Kennzeichen,@Sachbearbeiter,@Referat,@Position,@Art,@Notarakte,@Kürzel,@Beteiligtenart,@dtAnlagedatum,@lAktentyp,@sBemerkung,@lAktenjahr,@lAktennummer,@lUnterakte,@lAnsprechpartner,@lParentIDUB)"
                befehl = adrAkt.CmdCommand
                With befehl
                    .CommandText = Einfügen
                    .CommandType = CommandType.Text
                    ' CmdCommand is the shared command of adrAkt, so parameters from an earlier
                    ' call must be cleared before adding this call's set.
                    .Parameters.Clear()
                    ' Parameters are added in the same order as the column list. OleDb binds by
                    ' position, so inserting a parameter out of order would shift the values into
                    ' the wrong columns.
                    Me.AddNewParameter(destinationDbType, .Parameters, "@AdrRelID", DbType.Int32, 2, ParameterDirection.Input, "AdrRelID", Data.DataRowVersion.Current, db)
                    Me.AddNewParameter(destinationDbType, .Parameters, "@AktenNr", DbType.String, 255, ParameterDirection.Input, "AktenNr", Data.DataRowVersion.Current, Akte.sAktennummer)
                    ' Apostrophes are stripped from the descriptions; the long text and the remark
                    ' also lose NUL characters.
                    Me.AddNewParameter(destinationDbType, .Parameters, "@Aktenkurz", DbType.String, 255, ParameterDirection.Input, "Aktenkurz", Data.DataRowVersion.Current, Akte.sAktenkurzbezeichnung.Trim.Replace("'", ""))
                    Me.AddNewParameter(destinationDbType, .Parameters, "@AktenLang", DbType.String, 255, ParameterDirection.Input, "AktenLang", Data.DataRowVersion.Current, Akte.sAktenlangbezeichnung.Replace(Chr(0), "").Trim.Replace("'", ""))
                    Me.AddNewParameter(destinationDbType, .Parameters, "@Kennzeichen", DbType.String, 255, ParameterDirection.Input, "Kennzeichen", Data.DataRowVersion.Current, Akte.sAktenkennzeichen.Trim)
                    Me.AddNewParameter(destinationDbType, .Parameters, "@Sachbearbeiter", DbType.String, 255, ParameterDirection.Input, "@Sachbearbeiter", Data.DataRowVersion.Current, Akte.sAktensachbearbeiter.Trim)
                    ' Referat is written as two digits, for example 7 as "07".
                    ' Get_Akten(eAktenstatus, ...) pads read values the same way.
                    Me.AddNewParameter(destinationDbType, .Parameters, "@Referat", DbType.String, 255, ParameterDirection.Input, "@Referat", Data.DataRowVersion.Current, Format(Akte.lReferat, "00"))
                    Me.AddNewParameter(destinationDbType, .Parameters, "@Position", DbType.Int32, 2, ParameterDirection.Input, "Position", Data.DataRowVersion.Current, Beteiligter)
                    Me.AddNewParameter(destinationDbType, .Parameters, "@Art", DbType.Boolean, 1, ParameterDirection.Input, "Art", Data.DataRowVersion.Current, Akte.bAkteIstAbgelegt)
                    Me.AddNewParameter(destinationDbType, .Parameters, "@Notarakte", DbType.Boolean, 1, ParameterDirection.Input, "Notarakte", Data.DataRowVersion.Current, Akte.bNotarAkte)
                    Me.AddNewParameter(destinationDbType, .Parameters, "@Kürzel", DbType.String, 4, ParameterDirection.Input, "Kürzel", Data.DataRowVersion.Current, Korrkürzel)
                    Me.AddNewParameter(destinationDbType, .Parameters, "@Beteiligtenart", DbType.Int32, 2, ParameterDirection.Input, "Beteiligtenart", Data.DataRowVersion.Current, Unterbeteiligter)
                    ' The creation date is handed over as a short date string, so the provider
                    ' converts it to the date type.
                    Me.AddNewParameter(destinationDbType, .Parameters, "@dtAnlagedatum", DbType.Date, 9, ParameterDirection.Input, "dtAnlagedatum", Data.DataRowVersion.Current, Akte.dtAnlagedatum.ToShortDateString)
                    Me.AddNewParameter(destinationDbType, .Parameters, "@lAktenTyp", DbType.Int32, 2, ParameterDirection.Input, "lAktenTyp", Data.DataRowVersion.Current, Akte.lAktenTyp)
                    Me.AddNewParameter(destinationDbType, .Parameters, "@sBemerkung", DbType.String, 255, ParameterDirection.Input, "sBemerkung", Data.DataRowVersion.Current, Akte.sAktenBemerkung.Replace(Chr(0), "").Trim.Replace("'", ""))
                    Me.AddNewParameter(destinationDbType, .Parameters, "@lAktenJahr", DbType.Int32, 2, ParameterDirection.Input, "lAktenJahr", Data.DataRowVersion.Current, Akte.lAktenJahrgang)
                    Me.AddNewParameter(destinationDbType, .Parameters, "@lAktenNummer", DbType.Int32, 2, ParameterDirection.Input, "lAktenNummer", Data.DataRowVersion.Current, Akte.lLaufendenummer)
                    ' Val turns the sub-file text into a number: "" gives 0 and "2" gives 2.
                    Me.AddNewParameter(destinationDbType, .Parameters, "@lUnterakte", DbType.Int32, 2, ParameterDirection.Input, "lUnterakte", Data.DataRowVersion.Current, CInt(Val(Akte.sUnterakte)))
                    If destinationDbType = AdrrelDS.eKindofDB.eAccess Then    'typeOfDB
                        Me.AddNewParameter(destinationDbType, .Parameters, "@lAnsprechpartner", DbType.Int32, 2, ParameterDirection.Input, "lAnsprechpartner", Data.DataRowVersion.Current, Ansprechpartner)
                        Me.AddNewParameter(destinationDbType, .Parameters, "@lParentIDUB", DbType.Int32, 2, ParameterDirection.Input, "lParentIDUB", Data.DataRowVersion.Current, ParentID)
                    ElseIf destinationDbType = AdrrelDS.eKindofDB.eSQL Then
                        Me.AddNewParameter(destinationDbType, .Parameters, "@lAnsprechpartner", DbType.Int32, 2, ParameterDirection.Input, "yAnsprechpartner", Data.DataRowVersion.Current, Ansprechpartner)
                        Me.AddNewParameter(destinationDbType, .Parameters, "@lParentIDUB", DbType.Int32, 2, ParameterDirection.Input, "iParentIDUB", Data.DataRowVersion.Current, ParentID)
                    End If
                    ' From here db holds the number of affected rows instead of the AdrRel ID.
                    db = .ExecuteNonQuery

                End With
                befehl = Nothing
                If newconn Then
                    adrAkt.closeConnection()

                End If
            End If
            Return db
        Catch ex As Exception
            ' Failures are logged, shown together with the INSERT text, and answered with 0, which
            ' adds nothing to the caller's total.
            LogDatei("AdrrelDS.Insert_NewRelation_AktAdr() ex: " & ex.ToString, LogDateien.Stammdaten, AktionLog.Kopieren,
                     StatusLog.Fehler)
            MsgBox(ex.Message & vbCr & Einfügen, MsgBoxStyle.OkOnly, "Insert_data")
            Return 0
        End Try
    End Function

    ''' <summary>
    ''' Writes one case-address link. If Exist_Data finds a row for this case, address and position,
    ''' the case fields are updated through Update_Relation_AktAdr. Otherwise a row is inserted,
    ''' using the Kennzeichen of the last participant in the case with this address number, or an
    ''' empty one.
    ''' </summary>
    Public Function Insert_Relation_AkteAdr(ByVal Akte As clsAkte, ByVal Adresse As Integer,
                                            ByVal Beteiligter As Beteiligtenposition) As Integer
        Dim db As Integer = 0
        Dim Korrkürzel As String = ""

        If Me.Exist_Data(Akte.sAktennummer, Adresse, Beteiligter) > 0 Then
            db = Me.Update_Relation_AktAdr(Akte, Adresse, Beteiligter)
        Else
            Dim treffer = From R As clsAktenbeteiligter In Akte.colAktenbeteiligte Where R.lAdressnummer = Adresse Select R
            For Each kennung In treffer
                Korrkürzel = kennung.sKennzeichen.ToString
            Next

            db = Me.Insert_NewRelation_AktAdr(Akte, Adresse, Korrkürzel, Beteiligter)
        End If

        Return db
    End Function

    ''1. Insert_Relation_AkteAdr(<Aktenname>,<Adresse>)
    ''10 Insert_Relation_AkteAdr(<Aktenname>,<Adresse>,<Beteiligter>) 

    Public Function Insert_Relation_AkteAdr(ByVal Akte As clsAkte) As Integer
        'Speichert Akten und die entsprechneden Beteiligten in Akte und Adrel
        Dim db As Integer = 0, Dbtemp As Integer = 0

        ' Rewrites all Akte rows of one case. Under the "adrrel" lock it deletes every existing
        ' row of the case number and inserts one row per participant. For participants whose
        ' address is below 89001 or above 199999, it also adds a row for each representative found
        ' by Get_AllVertreter. It returns the total number of inserted rows, or 0 when it ends
        ' early or the lock is given up.
        Dim Adresse As Integer = 0
        Dim Beteiligter As RABeteiligtenArt
        Dim Beteiligtenrelation As Integer = 0
        Dim Unterbeteiligter As Integer = 0
        Dim Korrkürzel As String = ""

        Dim AdrRel As Integer = 0
        Dim Vertreters(0) As Integer
        Dim iVertreter As Integer = 1
        Dim j As Integer = 0
        Dim Beteiligte As clsAktenbeteiligter
        'wenn in generic ADRACTE_LiefereAkte_CONVERTED keine adresszeilen gefunden wurden.
        'hab ich hier den speziellen code für die neue konvertierungs-tabellen übersprungen

        If RARuntime.Instance.RAbWelcherKonvertierungsStand(Konvertierungsstand.Haendler20220101) = True And m_Konvertierung = AdrrelDS.eKindofDB.eAkteSQL Then
            ' At the newer conversion stage with an eAkteSQL database, nothing is locked, deleted
            ' or written.
            Return 0
        End If

        Dim Adressen As New AdressenClass, Adr As New Adresse
        Dim SperreProgramm As String = "adrrel"
        Dim objSperre As New SperrenClass
        ' The lock is kept in its own subdirectory, as set on SperrenClass.
        objSperre.bMitEigenemUnterverzeichnis = True
        Dim anzAbbrüche As Integer
        ' Retries the lock. After each failure it sleeps 100 ms while anzAbbrüche is 10 or less,
        ' which gives eleven waits of about 1.1 s in total. The next failure shows the lock
        ' holder's information and asks whether to try again.
        Do
            Dim locked = True

            If Not Me.m_KonvertierungSQLToFile Then locked = objSperre.Sperren(SperreProgramm)
            'Alle Einträge zu diesem Akteninfo löschen
            If locked Then
                ' Passing 0 matches none of the eBeteiligter cases in Delete_OldData, so every
                ' existing row of this case number is removed before the new set is written.
                Me.Delete_OldData(Akte.sAktennummer, 0)
                'Akte neu einfügen
                'Beteiligte Speichern
                'Wenn Akte keine Beteiligten hat, muss sie trotzdem angelegt werden!!!!
                If Akte.colAktenbeteiligte.Count = 0 Then
                    ' A case without participants still gets one row, with address 0, an empty
                    ' Kürzel and position 0. Insert_NewRelation_AktAdr finds or creates an AdrRel
                    ' row with AdrNr 0 for it.
                    Dbtemp = Me.Insert_NewRelation_AktAdr(Akte, Adresse, Korrkürzel, 0)
                End If
                Dim counter As Integer = 0
                For counter = 0 To Akte.colAktenbeteiligte.Count - 1
                    Beteiligte = Akte.colAktenbeteiligte.Item(counter)

                    Adresse = Beteiligte.lAdressnummer
                    Beteiligter = Beteiligte.lBeteiligtenArt
                    Beteiligtenrelation = Beteiligte.lRangfolge
                    Unterbeteiligter = Beteiligte.lAnsprechpartnerNr

                    ' The arguments line up as follows: lAnsprechpartnerNr goes to the contact
                    ' column, lRangfolge goes to the Beteiligtenart column, and lUnterbeteiligte
                    ' goes to the parent column that Delete_OldData reads for position 31.
                    Dbtemp = Me.Insert_NewRelation_AktAdr(Akte, Adresse, Beteiligte.sKennzeichen,
                                                          Convert_Beteiligtenart_To_Position(Beteiligter),
                                                          Unterbeteiligter, Beteiligtenrelation, Beteiligte.lUnterbeteiligte)
                    db = db + Dbtemp

                    ' Representatives are only looked up for addresses outside 89001 to 199999.
                    If Adresse < 89001 Or Adresse > 199999 Then
                        Adressen.GetAdresse(Adresse.ToString, Adr)
                        If Val(Adr.Nr) > 0 Then
                            'Nur die Adressdaten der Arp-Datei übernehmen
                            Vertreters = Get_AllVertreter(Adr.Nr)
                            If Vertreters IsNot Nothing AndAlso Vertreters.Length > 0 Then
                                ' A first element of 0 is the placeholder Get_AllVertreter returns
                                ' when it found no representative.
                                If Vertreters(0) > 0 Then

                                    For j = 0 To Vertreters.GetUpperBound(0)
                                        AdrRel = Vertreters(j)
                                        ' Each representative row gets position 31. Its
                                        ' Beteiligtenart is iVertreter, a counter shared by all
                                        ' participants of the case that grows by the insert
                                        ' result. Example: two representatives of the first
                                        ' participant get 1 and 2, and one representative of the
                                        ' second participant gets 3.
                                        Dbtemp = Me.Insert_NewRelation_AktAdr(Akte, AdrRel, "", Beteiligtenposition.eVertreter, , iVertreter) 'Vertreter werden iauch hier 1 gesetzt
                                        iVertreter = iVertreter + Dbtemp
                                        db = db + Dbtemp
                                    Next j

                                    Vertreters = Nothing
                                End If
                            End If
                        End If
                    End If
                Next
                ' Released after every participant is written, also when the lock was skipped
                ' because KonvertierungSQLToFile is set.
                objSperre.Entsperren(SperreProgramm)

                Exit Do
            Else
                If anzAbbrüche > 10 Then
                    Dim traceText As String = objSperre.SperrInfoLesen(SperreProgramm)

                    ' The style value 1 Or 4 equals 5, the Retry/Cancel button set, which is why
                    ' the result is compared with Retry. Cancel leaves the loop without writing
                    ' anything, and the method returns 0.
                    If MsgBox(traceText, MsgBoxStyle.OkCancel Or MsgBoxStyle.YesNo Or MsgBoxStyle.SystemModal, "ErweiterteBeteiligteInAdrRel") = MsgBoxResult.Retry Then
                        'zurück in schleife
                        anzAbbrüche = 0
                    Else
                        Exit Do
                    End If
                Else
                    Global.galvolin.common.ramain.RARuntime.Instance.RABSleep(100)
                    anzAbbrüche += 1
                End If
            End If
        Loop

        Insert_Relation_AkteAdr = db
    End Function

    ''' <summary>
    ''' Creates a provider-specific parameter: OleDbParameter for Access, and SqlParameter for every
    ''' other database kind. SourceColumn and SourceVersion only matter when the command is used by
    ''' a data adapter; a plain ExecuteNonQuery uses the Value.
    ''' </summary>
    Private Sub AddNewParameter(ByVal kindOfDb As AdrrelDS.eKindofDB, ByVal Parameters As DbParameterCollection, ByVal parameterName As String, ByVal dbType As System.Data.DbType,
                                ByVal size As Integer, ByVal direction As System.Data.ParameterDirection, ByVal sourceColumn As String, ByVal SourceVersion As System.Data.DataRowVersion,
                                Optional ByVal Value As Object = Nothing)

        If kindOfDb = AdrrelDS.eKindofDB.eAccess Then
            Dim para As New System.Data.OleDb.OleDbParameter()
            para.ParameterName = parameterName
            para.DbType = dbType
            para.Size = size
            para.Direction = direction
            para.SourceColumn = sourceColumn
            para.SourceVersion = SourceVersion
            para.SourceColumnNullMapping = False
            para.Value = Value
            Parameters.Add(para)
        Else
            Dim para As New System.Data.SqlClient.SqlParameter()
            para.ParameterName = parameterName
            para.DbType = dbType
            para.Size = size
            para.Direction = direction
            para.SourceColumn = sourceColumn
            para.SourceVersion = SourceVersion
            para.SourceColumnNullMapping = False
            para.Value = Value
            Parameters.Add(para)
        End If
    End Sub

    ' 3. Update_Akte(<Akte>
    Public Function Update_Akte(ByVal Akte As clsAkte) As Integer

        ' With address 0, Update_Relation_AktAdr updates every row of the case number, whatever
        ' address or position those rows belong to.
        Return Me.Update_Relation_AktAdr(Akte, 0)
    End Function
    ''' <summary>
    ''' Updates the descriptive fields of a case's Akte rows and returns what Update_Data returns.
    ''' With adr 0 it updates all rows of the case number. With an address that has an AdrRel row,
    ''' it only updates rows with that AdrRelID and the given position. With an address that has no
    ''' AdrRel row, it runs no update and returns 0.
    ''' </summary>
    Friend Function Update_Relation_AktAdr(ByVal Akte As clsAkte, Optional ByVal adr As Integer = 0,
                                           Optional ByVal Beteiligter As Beteiligtenposition = Beteiligtenposition.eNichtdefiniert) As Integer
        Dim adrius As Integer = 0

        Dim Criteria As String = ""
        Dim db As Integer = 0
        'Update Akte
        Criteria = "Update Akte Set Aktenkurz = '" & Akte.sAktenkurzbezeichnung.Trim.Replace("'", "''") & "'"
        Criteria = Criteria & ",AktenLang = '" & Akte.sAktenlangbezeichnung.Trim.Replace("'", "''") & "'"
        Criteria = Criteria & ",Kennzeichen = '" & Akte.sAktenkennzeichen.Trim.Replace("'", "''") & " '"
        Criteria = Criteria & ",Sachbearbeiter = '" & Akte.sAktensachbearbeiter.Trim.Replace("'", "''") & " '"
        Criteria = Criteria & ",Referat = '" & Format(Akte.lReferat, "00") & "'"
        ' The Boolean is concatenated as the text True or False, and the date as its default
        ' string form.
        Criteria = Criteria & ",Art = " & Akte.bAkteIstAbgelegt
        Criteria = Criteria & ",dtAnlagedatum = '" & Akte.dtAnlagedatum & "'"
        Criteria = Criteria & ",sBemerkung ='" & Akte.sAktenBemerkung.Trim.Replace("'", "''") & "'"

        If adr > 0 Then
            adrius = Get_AdressID(adr)
        End If
        If adrius > 0 Then
            Criteria = Criteria & " Where AktenNr = '" & Akte.sAktennummer.Replace("'", "''") & "' AND AdrRelID = " & adrius & " AND Position = " & Beteiligter
        ElseIf adr = 0 Then
            Criteria = Criteria & " Where AktenNr = '" & Akte.sAktennummer.Replace("'", "''") & "'"
        End If

        If adrius > 0 Or adr = 0 Then
            db = adrAkt.Update_Data(Criteria)
        End If
        'Hier fehlen die Vertreter

        Return db
    End Function
    ''' <summary>
    ''' Uses the default data pool. m_AlternativerPoolPath stays empty, so Akten_SQL is created with
    ''' its parameterless constructor.
    ''' </summary>
    Public Sub New()
        'Add constructor for new interface
        MyBase.New()
        adrAkt = New AdrrelDS("AdrRel", , False, False, True)
        m_Konvertierung = adrAkt.Konvertierungslevel
    End Sub
    ''' <summary>
    ''' Creates for use in Testmode
    ''' </summary>
    ''' <param name="DatenPoolKuerzel">Ends with adr and must be a poolnamen</param>
    ''' <remarks></remarks>

    Public Sub New(DatenPoolKuerzel As String)
        ' The same identifier goes unchanged both to AdrrelDS and to the Akten_SQL pool setting.
        MyBase.New
        adrAkt = New AdrrelDS("AdrRel", DatenPoolKuerzel, False, False, True)
        m_Konvertierung = adrAkt.Konvertierungslevel
        m_AlternativerPoolPath = DatenPoolKuerzel 'xxxx\adr
    End Sub
    ''' <summary>
    ''' AdrrelDS receives the path as given; only the pool identifier for Akten_SQL is normalised.
    ''' Before the PoolPfadKorrektur stage, "adr" is appended unless the lower-cased path already
    ''' ends with it. At that stage, the main pool path maps to empty, meaning the default
    ''' Akten_SQL. Any other path loses the data-path prefix and all backslashes. Example: data path
    ''' "d:\radata\" and path "d:\radata\k1\" give "k1". An empty remainder becomes a single space,
    ''' so the Akten_SQL(PoolPfad) constructor is still used.
    ''' </summary>
    Public Sub New(ByVal AndererDatenpath As String, ByVal bAdrrelMdb As Boolean)
        'Add constructor for new interface
        MyBase.New()
        adrAkt = New AdrrelDS("AdrRel", AndererDatenpath, bAdrrelMdb, False, True)
        m_Konvertierung = adrAkt.Konvertierungslevel
        Dim s As String = AndererDatenpath.ToLower

        'Änderung Testdatenbank
        ' Testdatenbank ist unter A:\RAData\xxxx\adr Dateien liegen unger ! + LogIn erfolgt anders
        ' RAPFad ist unter A:\RAData\rapool aber LogIn ist korrekt!
        ' untere Logik ist falsch, LogDatei damit auch, es entsteht ein falscher Name Adrrelacc_rapool.log !
        'Nur das Datenbankkürzel absplitten.
        If galvolin.common.ramain.RARuntime.Instance.RAbWelcherKonvertierungsStand(Konvertierungsstand.PoolPfadKorrektur) = False Then
            'Hier wird überprüft ob am Ende adr bzw. \adr vorhanden ist:
            If s.Length > 0 Then
                If Not s.EndsWith("adr") Then
                    ' Path.Combine adds the separator, for example "d:\radata\k1" becomes
                    ' "d:\radata\k1\adr".
                    s = System.IO.Path.Combine(s, "adr")
                End If
            End If
        Else
            If s.Length > 0 Then
                If s = galvolin.common.ramain.RARuntime.Instance.RAPlatz.sPoolPath.ToLower Then
                    s = String.Empty
                Else
                    s = s.Replace(galvolin.common.ramain.RARuntime.Instance.RAPlatz.sDatPath.ToLower, "") 'datpath entfernen. hier steht ja der ganze pfad drin.
                    s = s.Replace("\", "")
                    If s.Length = 0 Then
                        s = " "
                    End If
                End If
            End If
        End If
        m_AlternativerPoolPath = s
    End Sub
    ''' <summary>
    ''' Normalises the path by the same rules as the constructor above. Here AdrrelDS also receives
    ''' the normalised value, so both data objects use the same identifier.
    ''' </summary>
    Public Sub New(ByVal NeueSchnittstelle As Boolean, ByVal AlternativerDatenpath As String)
        'Add constructor for new interface
        MyBase.New()
        'Nur das Datenbankkürzel absplitten.
        AlternativerDatenpath = AlternativerDatenpath.ToLower
        If galvolin.common.ramain.RARuntime.Instance.RAbWelcherKonvertierungsStand(Konvertierungsstand.PoolPfadKorrektur) = False Then
            'Hier wird überprüft ob am Ende adr bzw. \adr vorhanden ist:
            If AlternativerDatenpath.Length > 0 Then
                If Not AlternativerDatenpath.EndsWith("adr") Then
                    AlternativerDatenpath = System.IO.Path.Combine(AlternativerDatenpath, "adr")
                End If
            End If
        Else
            If AlternativerDatenpath.Length > 0 Then
                If AlternativerDatenpath = galvolin.common.ramain.RARuntime.Instance.RAPlatz.sPoolPath.ToLower Then
                    AlternativerDatenpath = String.Empty
                Else
                    AlternativerDatenpath = AlternativerDatenpath.Replace(galvolin.common.ramain.RARuntime.Instance.RAPlatz.sDatPath.ToLower, "") 'datpath entfernen. hier steht ja der ganze pfad drin.
                    AlternativerDatenpath = AlternativerDatenpath.Replace("\", "")
                    If AlternativerDatenpath.Length = 0 Then
                        AlternativerDatenpath = " "
                    End If
                End If
            End If
        End If
        adrAkt = New AdrrelDS("AdrRel", AlternativerDatenpath, False, False, True)
        m_Konvertierung = adrAkt.Konvertierungslevel
        m_AlternativerPoolPath = AlternativerDatenpath
    End Sub

    ''' <summary>
    ''' Errors from releasing adrAkt are ignored, so Dispose does not throw.
    ''' </summary>
    Public Sub Dispose() Implements System.IDisposable.Dispose
        Try
            adrAkt.Dispose()
        Catch ex As Exception

        End Try

        Try
            GC.SuppressFinalize(Me)
        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Equality used by Distinct in Get_Akten(eAktenstatus, ...). Two rows are equal when their
    ''' Akte strings match exactly, case and spaces included, and the hash code comes from that same
    ''' string so that equal rows share a bucket.
    ''' </summary>
    Private Class adrAkteComparer
        Implements IEqualityComparer(Of adrAkte)
        Public Overloads Function Equals(ByVal x As adrAkte, ByVal y As adrAkte) As Boolean Implements IEqualityComparer(Of adrAkte).Equals
            Return x.Akte.Equals(y.Akte)
        End Function
        Public Overloads Function GetHashCode(ByVal obj As adrAkte) As Integer Implements IEqualityComparer(Of adrAkte).GetHashCode
            Return obj.Akte.GetHashCode
        End Function
    End Class

End Class
