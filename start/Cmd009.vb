' Drives the master-data classes from the console: case-file number splitting and parsing, IBAN
' checks, case-file locking and two listings. Each command builds one object from its arguments,
' prints the derived properties, and sets the exit code from a success value. The lock command
' runs a fixed sequence of lock, info, competing lock, unlock and re-check, using separate
' instances to show the lock from outside.
Imports galvolin.stm

''' <summary>Commands of 009_galvolinstm (master data): file numbers (AktenNrConvert, clsAktennummer), IBAN check, case-file locks.</summary>
Public Module Cmd009

    <Command("stm-aktennr", "<nummer/jahr>  case-file number split into number, year and sort key (AktenNrConvert)")>
    Public Function AktenNr(args As String()) As Integer
        Need(args, 1, "stm-aktennr 17/24")
        ' The number is assigned through Akte, and the split values are read back from the same
        ' instance.
        Dim c As New AktenNrConvert With {.Akte = args(0)}
        Console.WriteLine("Nummer: " & c.AktenNummer & "  Jahrgang: " & c.AktenJahrgang & "  Akte: " & c.Akte & "  Schlüssel: " & c.AkteToInt)
        Return 0
    End Function

    <Command("stm-aktenparse", "<aktennummer>  parses a file number with sub-file and party (clsAktennummer), e.g. 123/24-2M1")>
    Public Function AktenParse(args As String()) As Integer
        Need(args, 1, "stm-aktenparse 123/24-2M1")
        Dim a As New clsAktennummer(args(0), True, True)
        Console.WriteLine("OK: " & a.OK & "  Nummer: " & a.LaufendeNummer & "  Jahrgang: " & a.Jahrgang & "  Unterakte: " & a.UnteraktenNummer &
                          "  Beteiligter: " & a.BeteiligtenArt & a.BeteiligtenNummer & "  Hauptakte: " & a.GetAktennummerHauptakte() & "  Voll: " & a.GetAktennummerFull())
        ' Exit code 1 when the parser reports not OK.
        Return If(a.OK, 0, 1)
    End Function

    <Command("stm-iban", "<iban>  IBAN check (clsIBANValidation, and clsIBAN.PruefeIBAN without ERIC)")>
    Public Function Iban(args As String()) As Integer
        Need(args, 1, "stm-iban ""DE89 3704 0044 0532 0130 00""")
        Dim r = clsIBANValidation.CheckIBAN(args(0))
        Console.WriteLine("Prüfung: " & r.ToString())
        ' clsIBAN is disposable; silent mode is set before the check runs.
        Using i As New clsIBAN(True)
            i.bSilentMode = True
            Console.WriteLine("PruefeIBAN: " & i.PruefeIBAN(args(0)))
        End Using
        ' Only the IsValid result gives exit code 0; the PruefeIBAN output is printed but does not
        ' affect it.
        Return If(r = clsIBANValidation.ReturnType.IsValid, 0, 1)
    End Function

    <Command("stm-sperre", "<aktennr>  locks a case file in the pool (SperrenClass.Sperren), shows the lock info, a second lock attempt, and unlocks")>
    Public Function Sperre(args As String()) As Integer
        Need(args, 1, "stm-sperre 17/24")
        Dim s As New SperrenClass()
        ' The first lock uses instance s; the same s releases it below.
        Dim ok = s.Sperren(args(0))
        Console.WriteLine("Gesperrt: " & ok & "  Info: " & s.SperrInfoLesen(args(0)))
        Dim fehler As String = Nothing
        ' A fresh instance tries the same number; the reason comes back through fehler.
        Console.WriteLine("Zweite Sperre: " & New SperrenClass().Sperren(args(0), fehler) & "  " & fehler)
        ' A third instance checks the state after s has unlocked.
        Console.WriteLine("Entsperrt: " & s.Entsperren(args(0)) & "  Gesperrt danach: " & New SperrenClass().IstGesperrt(args(0)))
        ' Only the first lock decides the exit code.
        Return If(ok, 0, 1)
    End Function

    <Command("stm-referate", "  lists the pool's departments (Referate) with their VAT proposal (colReferate, pr\referate)")>
    Public Function Referate(args As String()) As Integer
        Dim col As New colReferate()
        For Each r In col
            ' PadRight aligns the VAT proposal in one column.
            Console.WriteLine(r.Referat & "  " & r.Kontobezeichnung.PadRight(24) & r.mehrwertsteuervorschlag)
        Next
        Console.WriteLine(col.Count & " Referate")
        ' An empty list gives exit code 1.
        Return If(col.Count > 0, 0, 1)
    End Function

    <Command("stm-sachbearbeiter", "  lists the case workers with their file, follow-up and calendar codes and user number (colSachbearbeiter, standard\sbtermin.txt)")>
    Public Function SachbearbeiterListe(args As String()) As Integer
        Dim col As New Sachbearbeiter.colSachbearbeiter()
        For i = 0 To col.Count - 1
            Dim sb = col(i)
            ' PadRight(3) and PadRight(6) keep the code columns aligned.
            Console.WriteLine(sb.AktenSachbearbeiter & "  " & sb.WiedervorlagenSachbearbeiter.PadRight(3) & sb.KalenderSachbearbeiter.PadRight(6) & sb.Vorname.Trim() & " " & sb.Name.Trim() & "  Benutzer " & sb.iBenutzerNr)
        Next
        Console.WriteLine(col.Count & " Sachbearbeiter")
        Return If(col.Count > 0, 0, 1)
    End Function
End Module
