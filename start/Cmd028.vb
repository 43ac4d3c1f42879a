' One command that builds an Adressat from an address number and participant code, then prints the
' channel, route and flags derived from that address.
Imports Selvolio.Central.EVersand

''' <summary>Commands of 028_SelvolioCentralEVersand (E-Versand): the recipient of a dispatch with the channel read from its address.</summary>
Public Module Cmd028

    <Command("ev-adressat", "<adressnr> <beteiligtenkuerzel> [email] [beA-id]  recipient of a dispatch: channel from the address's delivery flags, route, enabled/selected, beA for courts (Adressat)")>
    Public Function EvAdressat(args As String()) As Integer
        Need(args, 2, "ev-adressat 0 GE1 """" DE.Justiz.1234")
        ' E-mail and id default to empty strings when omitted.
        Dim mail = If(args.Length > 2, args(2), "")
        Dim beaId = If(args.Length > 3, args(3), "")
        ' Only the address number, code, e-mail and id come from the arguments. The name is fixed
        ' and the other strings are empty.
        Dim a As New Adressat(CInt(args(0)), "Empfänger", "", args(1), "", mail, "", beaId, True, "", "", "")
        Console.WriteLine("Kanal: " & a.Channel.ToString() & "  Versandweg: " & a.Versandweg & "  aktiv: " & a.IsEnabled & "  gewählt: " & a.IsSelected &
                          "  beA: " & a.Bea & "  E-Mail: " & a.EMail & "  E-Brief: " & a.EBrief & "  verschlüsselt: " & a.Encrypted & "  Kürzel: " & a.Beteiligtenkuerzel)
        Return 0
    End Function

End Module
