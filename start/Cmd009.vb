Imports galvolin.stm

''' <summary>Commands of 009_galvolinstm (master data): file numbers, IBAN check, addresses and name search in file mode.</summary>
Public Module Cmd009

    <Command("stm-aktennr", "<nummer/jahr>  case-file number split into number, year and sort key (AktenNrConvert)")>
    Public Function AktenNr(args As String()) As Integer
        Need(args, 1, "stm-aktennr 17/24")
        Dim c As New AktenNrConvert With {.Akte = args(0)}
        Console.WriteLine("Nummer: " & c.AktenNummer & "  Jahrgang: " & c.AktenJahrgang & "  Akte: " & c.Akte & "  Schlüssel: " & c.AkteToInt)
        Return 0
    End Function

    <Command("stm-iban", "<iban>  IBAN check (clsIBANValidation, and clsIBAN.PruefeIBAN without ERIC)")>
    Public Function Iban(args As String()) As Integer
        Need(args, 1, "stm-iban ""DE89 3704 0044 0532 0130 00""")
        Dim r = clsIBANValidation.CheckIBAN(args(0))
        Console.WriteLine("Prüfung: " & r.ToString())
        Using i As New clsIBAN(True)
            i.bSilentMode = True
            Console.WriteLine("PruefeIBAN: " & i.PruefeIBAN(args(0)))
        End Using
        Return If(r = clsIBANValidation.ReturnType.IsValid, 0, 1)
    End Function
End Module
