' Loads one address by number through a shared AdressenClass and lets the caller edit it. It then
' adjusts the derived location fields and writes the address back. UpdateAddress fixes the order:
' fetch, snapshot, caller edit, pre-save logic, save. Both the fetch and the save reject
' non-positive numbers.
Imports galvolin.common
Imports galvolin.common.disposable

Public Class AddressUpdater
   Implements IAddressUpdater

   ''' <summary>
   ''' Created on first access and reused for every later call on this instance, so both flags are
   ''' set once before any GetAdresse or PutAdresse.
   ''' </summary>
   Private _addressRoutines As New Lazy(Of AdressenClass)(
      Function() _
         New AdressenClass _
         With {
            .AdressDLL_KeinAustausch = True,
            .GetrennteAusgabedesNamens = True
         })

   Private ReadOnly Property addressRoutines As AdressenClass
      Get
         Return _addressRoutines.Value
      End Get
   End Property

   Sub UpdateAddress(ByVal addressNr As Integer,
                     ByVal modifyAddress As Action(Of Adresse)) Implements IAddressUpdater.UpdateAddress

      Dim address As Adresse = GetUpdateableAddress(addressNr)
      ' Shallow copy taken before the caller's edit. Without it, ApplyPreSaveLogic could not tell
      ' whether OrtNam, PLZ or Alkz changed.
      Dim unmodifiedAddress As Adresse = CType(address.MemberwiseClone(), Adresse)
      modifyAddress(address)
      ApplyPreSaveLogic(address, unmodifiedAddress)
      SaveModifiedAddress(address)
   End Sub

   Private Function GetUpdateableAddress(ByVal addressNr As Integer) As Adresse
      If addressNr <= 0 Then Throw New Exception("Invalid addressNr, must be positive > 0, but was: " & addressNr)

      Dim address As New Adresse()
      Dim strAddr As String = addressNr.ToString

      addressRoutines.GetAdresse(strAddr,
                                 address,
                                 String.Empty,
                                 String.Empty,
                                 True,
                                 True,
                                 Enums.ExceptionHandling.ReThrow)

      ' The lookup can return without filling the record, so a returned Nr that differs from the
      ' requested number is treated as not found.
      If Not address.Nr = strAddr Then Throw New Exception("could not get address with nr " & addressNr)

      ' A remembered first address line left on the shared instance replaces Adr1. It is then
      ' cleared so it cannot carry over into the next lookup.
      If Not String.IsNullOrEmpty(addressRoutines.sAdresszeile1Merker) Then

         address.Adr1 = addressRoutines.sAdresszeile1Merker
         addressRoutines.sAdresszeile1Merker = String.Empty

      End If
      Return address
   End Function

   Private Sub SaveModifiedAddress(ByVal modfiedAddress As Adresse)
      If modfiedAddress Is Nothing Then Throw New ArgumentNullException("modfiedAddress")

      If String.IsNullOrWhiteSpace(modfiedAddress.Nr) Then
         Throw New Exception("not allowed to save an address that has not address nr")
      End If

      Dim iAddrNr As Integer
      If Not Integer.TryParse(modfiedAddress.Nr, iAddrNr) Then Throw New Exception("could Not parse addressNr to int, was: " & modfiedAddress.Nr)

      If iAddrNr <= 0 Then Throw New Exception("Invalid addressNr, only addressnr > 0 are allowed, was: " & iAddrNr)

      Dim bUebernahme As Boolean = False
      Dim bGOAnzeigen As Boolean = False

      addressRoutines.PutAdresse(modfiedAddress, bUebernahme, bGOAnzeigen)

   End Sub

   Private Sub ApplyPreSaveLogic(ByVal modifiedAddress As Adresse, ByVal unmodifiedAddress As Adresse)

      If modifiedAddress.OrtNam <> unmodifiedAddress.OrtNam OrElse
         modifiedAddress.PLZ <> unmodifiedAddress.PLZ OrElse
         modifiedAddress.Alkz <> unmodifiedAddress.Alkz Then

         ' PLZ is written back after Ort is assigned, so any change the Ort assignment makes to
         ' PLZ is undone.
         Dim plz As String = modifiedAddress.PLZ

         modifiedAddress.Ort = Me.GetCombinedLocation(modifiedAddress)

         modifiedAddress.PLZ = plz

      End If

      ' Runs after Ort was built, so a cleared Alkz still appears as the prefix inside Ort.
      If galvolin.common.ramain.RARuntime.Instance.RAEVal(modifiedAddress.Alkz) > 0 Then modifiedAddress.Alkz = String.Empty

   End Sub

   ''' <summary>
   ''' Example: PLZ "12345", OrtNam "Town" and Alkz "D" give "D-12345 Town"; with an empty Alkz the
   ''' result is "12345 Town".
   ''' </summary>
   Private Function GetCombinedLocation(ByVal address As Adresse) As String
      Dim ort As String = address.PLZ & " " & address.OrtNam
      If Not String.IsNullOrEmpty(address.Alkz) Then ort = address.Alkz & "-" & ort
      Return ort
   End Function

End Class
