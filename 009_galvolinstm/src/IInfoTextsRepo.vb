''' <summary>The info texts of one pool by their number (InfoTextsRepo, InfoTextsReposByPool).</summary>
Public Interface IInfoTextsRepo
    Default ReadOnly Property Item(infoNr As Integer) As String
End Interface
