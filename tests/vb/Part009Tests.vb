Imports galvolin.stm
Imports Xunit

''' <summary>009_galvolinstm (master data): file numbers, IBAN check, addresses and name search in file mode.</summary>
Public Class Part009Tests

    <Fact>
    Public Sub FileNumberSplitsIntoNumberYearAndKey()
        Dim c As New AktenNrConvert With {.Akte = "17/24"}
        Assert.Equal(17, c.AktenNummer)
        Assert.Equal(2024, c.AktenJahrgang)
        Assert.Equal(2024000017, c.AkteToInt)
    End Sub

    <Fact>
    Public Sub FileNumberYearsBelow50AreThisCenturyAndFormatKeepsTwoDigits()
        Dim c As New AktenNrConvert With {.Akte = "5/98"}
        Assert.Equal(1998, c.AktenJahrgang)
        Assert.Equal("5/98", c.Akte)
        c.Akte = "7"
        Assert.Equal(0, c.AktenJahrgang)
        c.Akte = "x/1"
        Assert.Equal(7, c.AktenNummer)
        Assert.Equal(2001, c.AktenJahrgang)
    End Sub

    <Fact>
    Public Sub IbanCheckAcceptsAValidIban()
        Assert.Equal(clsIBANValidation.ReturnType.IsValid, clsIBANValidation.CheckIBAN("DE89 3704 0044 0532 0130 00"))
    End Sub

    <Fact>
    Public Sub IbanCheckNamesEachFault()
        Assert.Equal(clsIBANValidation.ReturnType.WrongChecksum, clsIBANValidation.CheckIBAN("DE88370400440532013000"))
        Assert.Equal(clsIBANValidation.ReturnType.UnknownCountryCode, clsIBANValidation.CheckIBAN("QQ89370400440532013000"))
        Assert.Equal(clsIBANValidation.ReturnType.WrongLength, clsIBANValidation.CheckIBAN("DE8937040044053201300"))
        Assert.Equal(clsIBANValidation.ReturnType.WrongStructure, clsIBANValidation.CheckIBAN("DEX9370400440532013000"))
    End Sub
End Class
