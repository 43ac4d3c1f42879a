''' <summary>
''' this is a fall back for the case that the InfoText database table is missing.
''' It contains some of the info texts which where formerly provided in the
''' connection strings. This is not an exhausive list!!!
''' </summary>
''' <remarks>
''' The texts for 101 - 159 are mapped from their numbers to their
''' abbreviation. This is necessary for compatibility reasons for the eakte.
''' Therefore some of the definitions are fuzzy.
''' </remarks>
Friend Class InfoTextProviderStatic
    Implements IInfoTextProvider

    ''' <summary>
    ''' Built once on the first Read. Every later call returns the same dictionary instance, so
    ''' callers share it.
    ''' </summary>
    Private _data As New Lazy(Of Dictionary(Of Integer, String))(AddressOf GetStaticTexts)

    Public Function Read() As Dictionary(Of Integer, String) Implements IInfoTextProvider.Read
        Return _data.Value
    End Function

    Public Function ReadDataLastChangedDate() As DateTimeOffset Implements IInfoTextProvider.ReadDataLastChangedDate
        ' MinValue is returned because these texts have no change date.
        Return DateTimeOffset.MinValue
    End Function

    Private Function GetStaticTexts() As Dictionary(Of Integer, String)
        ' Adresshistorie der Adressenroutinen
        Dim adresshistory = New Dictionary(Of Integer, String) From {
            {54, "Wiedervorlage gelöscht"},
            {56, "Mahnlauf rückgängig"},
            {57, "1. Mahnung"},
            {58, "2. Mahnung"},
            {59, "3. Mahnung"},
            {75, "Aktenkonto löschen"},
            {76, "Telefonnotiz"},
            {77, "Akte abgelegt"},
            {78, "Akte reaktiviert"},
            {79, "Antrag Festsetzung Kindesunterhalt"},
            {93, "Zustellung (EDA)"},
            {94, "Nichtzustellung (EDA)"},
            {95, "Widerspruch (EDA)"},
            {96, "Antrag auf Neuzustellung (EDA)"},
            {97, "Abgabe an Prozessgericht (EDA)"},
            {98, "Rücknahme/Erledigterklärung für MB (EDA)"},
            {100, "Kurzbrief"},
            {159, "Kurzbrief"},
            {160, "Online-Recherche Anschriftenvorprüfung"},
            {161, "Online-Recherche Umzugsdatenbank"},
            {162, "Online-Recherche EMA"},
            {163, "Online-Recherche CEG"}
        }

        ' at the moment the definitions of 101 (excluded) to 159 are not available
        ' so we use the abbreviation instead
        Dim missing = Enumerable.Range(101, 159 - 101).ToDictionary(Function(nr) nr, Function(x) "KB")

        ' Range(101, 159 - 101) yields 58 numbers, 101 to 158, and 159 comes from the table above.
        ' ToDictionary throws on a duplicate key, so explicit keys must stay outside 101 to 158.
        Return adresshistory.Concat(missing).ToDictionary(
          Function(pair) pair.Key,
          Function(pair) pair.Value)
    End Function

End Class
