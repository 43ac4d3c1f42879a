' Reads and writes the case-account archiving settings through the shared runtime's profile
' functions, using each enum value's number as the key in one INI section. Print and delete
' settings for the case account go to the account INI file, and the rest go to the global INI
' file. GetValue supplies a default for each setting and carries the two newer print settings over
' from the older direct-print key until a marker is set. SetValue sets that marker whenever either
' new print setting is written.
Imports galvolin.fib.database
Imports galvolin.fib.ComFunktionen

Namespace Aktenkonto
Public Class clsAktDelSettings

    ''' <summary>
    ''' The numeric values are the stored keys, so renumbering a member would orphan values already
    ''' saved.
    ''' </summary>
    Public Enum TypeOfSetting
        MitPrüfungDerAktenkonten = 1
        AuslagenWert = 2
        GebührenWert = 3
        AktenkontoDirektDrucken = 4
        AktenkontoInBriefdateiDrucken = 5
        AktenkontoBeiAktenablageLöschen = 6
        AuslagenWertSchalterIstGesetzt = 7
        GebührenWertSchalterIstGesetzt = 8
        vr_WertSchalterIstGesetzt = 9
        VR_Wert = 10
        GebührenWertGuthaben = 11
        AuslagenAbschreibung = 12
        AktenkontoDirektDrucken_neu = 13
        ForderungskontoDirektDrucken_neu = 14 'das Pendant für die Forderungen zu "AktenkontoDirektDrucken_neu"
        WertUmgespeichert = 15
    End Enum

    ''' <summary>
    ''' This is the runtime singleton, fetched in the constructor, and every profile read and write
    ''' goes through it.
    ''' </summary>
    Dim RAMain As common.ramain.RARuntime
    Const GLOBAL_INI = "GLOBAL.INI"
    Const RAAKBUCH_INI = "RAAKBUCH.INI"
    Const INI_SECTION = "AKTENABLAGE" 'vormals "ALLGEMEIN"

    Sub New()
        RAMain = common.ramain.RARuntime.Instance
    End Sub

    Public Sub SetValue(iType As TypeOfSetting, vValue As String)
        Select Case iType
            Case TypeOfSetting.AktenkontoDirektDrucken, TypeOfSetting.AktenkontoInBriefdateiDrucken, TypeOfSetting.AktenkontoBeiAktenablageLöschen
                RAMain.RAPutProfile(INI_SECTION, iType, vValue, RAAKBUCH_INI)
            Case TypeOfSetting.AktenkontoDirektDrucken_neu, TypeOfSetting.ForderungskontoDirektDrucken_neu
                RAMain.RAPutProfile(INI_SECTION, iType, vValue, RAAKBUCH_INI)
                ' Writing either new setting marks the migration as done, so GetValue stops
                ' falling back to key 4 for both of them; the one not yet written then reads its
                ' own default "1".
                RAMain.RAPutProfile(INI_SECTION, TypeOfSetting.WertUmgespeichert, "1", RAAKBUCH_INI)
            Case Else
                RAMain.RAPutProfile(INI_SECTION, iType, vValue, GLOBAL_INI)
        End Select
    End Sub

    Public Function GetValue(iType As TypeOfSetting) As String
        Dim retWert As String = ""

        Select Case iType
            Case TypeOfSetting.AuslagenWert
                retWert = RAMain.RAGetProfile(INI_SECTION, iType, "10", GLOBAL_INI)
            Case TypeOfSetting.VR_Wert
                retWert = RAMain.RAGetProfile(INI_SECTION, iType, "0", GLOBAL_INI)
            Case TypeOfSetting.GebührenWert
                retWert = RAMain.RAGetProfile(INI_SECTION, iType, "50", GLOBAL_INI)
            Case TypeOfSetting.GebührenWertGuthaben
                retWert = RAMain.RAGetProfile(INI_SECTION, iType, "50", GLOBAL_INI)
            Case TypeOfSetting.AuslagenAbschreibung
                ' This setting has no default, so an absent entry yields an empty string.
                retWert = RAMain.RAGetProfile(INI_SECTION, iType, "", GLOBAL_INI)
            Case TypeOfSetting.MitPrüfungDerAktenkonten, TypeOfSetting.AuslagenWertSchalterIstGesetzt,
                 TypeOfSetting.vr_WertSchalterIstGesetzt, TypeOfSetting.GebührenWertSchalterIstGesetzt
                retWert = RAMain.RAGetProfile(INI_SECTION, iType, "1", GLOBAL_INI)
            Case TypeOfSetting.AktenkontoDirektDrucken, TypeOfSetting.AktenkontoBeiAktenablageLöschen
                retWert = RAMain.RAGetProfile(INI_SECTION, iType, "1", RAAKBUCH_INI)
            Case TypeOfSetting.AktenkontoInBriefdateiDrucken
                retWert = RAMain.RAGetProfile(INI_SECTION, iType, "1", RAAKBUCH_INI)
                ' A stored "0" is turned into "1" when runtime data slot 264 is non-empty; And
                ' evaluates both operands.
                If retWert = "0" And RAMain.RADat(264).Length > 0 Then
                    retWert = "1"
                End If

            Case TypeOfSetting.AktenkontoDirektDrucken_neu, TypeOfSetting.ForderungskontoDirektDrucken_neu
                'Default noch "1", da neu
                If (RAMain.RAGetProfile(INI_SECTION, TypeOfSetting.WertUmgespeichert, "0", RAAKBUCH_INI) = "1") Then
                    retWert = RAMain.RAGetProfile(INI_SECTION, iType, "1", RAAKBUCH_INI)
                Else
                    'wenn die Werte noch nicht umgespeichert wurden,
                    'dann die Daten aus der alten "Direktdrucken-Eigenschaft" holen und in die neuen Werte übertragen
                    retWert = RAMain.RAGetProfile(INI_SECTION, 4, "1", RAAKBUCH_INI)
                End If
        End Select
        ' Types no case handles, such as WertUmgespeichert, return an empty string.
        Return retWert
    End Function

End Class
End Namespace
