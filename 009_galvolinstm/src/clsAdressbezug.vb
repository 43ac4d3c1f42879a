' Picks an SQL-backed or a file-backed iclsAdressbezug once, at construction. Every interface call
' and the NeuerDatenPath property are then forwarded to that single instance. The SQL variant is
' used only when the runtime reports the Adressen_Auf_SQL conversion state and the caller has not
' passed True to switch it off.
Imports galvolin.common.extensions

Public Class clsAdressbezug
   Implements iclsAdressbezug

   Private m_bAdressen_Auf_SQL_Temporär_abgeschaltet As Boolean

   ''' <summary>
   ''' Vertr, WVertr and AP take the values 1, 2 and 3. The long names are aliases of the same
   ''' values, so both spellings compare equal.
   ''' </summary>
   Public Enum eBezugsart
      Vertr = 1
      WVertr
      AP
      Vertreter = Vertr
      Gegenvertreter = WVertr
      Ansprechpartner = AP
   End Enum

   ''' <summary>
   ''' Reads and writes pass straight through, so the value is held by the chosen implementation.
   ''' </summary>
   Public Property NeuerDatenPath As String Implements iclsAdressbezug.NeuerDatenPath
      Get
         Return m_clsAdressbezug.NeuerDatenPath
      End Get
      Set(value As String)
         m_clsAdressbezug.NeuerDatenPath = value
      End Set
   End Property

   Private WithEvents m_clsAdressbezug As iclsAdressbezug

   Public Sub New(Optional ByVal bAdressen_Auf_SQL_Temporär_abgeschaltet As Boolean = False) 'normal False
      ' Evaluated only here, so a later change of the conversion state does not switch an existing
      ' instance.
      If galvolin.common.ramain.RARuntime.Instance.RAbWelcherKonvertierungsStand(galvolin.common.contracts.Konvertierungsstand.Adressen_Auf_SQL) And Not bAdressen_Auf_SQL_Temporär_abgeschaltet Then
         m_clsAdressbezug = New clsAdressbezugSQL
      Else

         m_clsAdressbezug = New clsAdressbezugFile
      End If
   End Sub

   Public Function Fill(iSuchAdressnummer As Integer) As System.Collections.Generic.List(Of clsAdrbezugItem) Implements iclsAdressbezug.Fill
      Return m_clsAdressbezug.Fill(iSuchAdressnummer)
   End Function

   Public Function Add(iAdressnummer As Integer, iBezugsadresse As Integer, Bezugsart As clsAdressbezug.eBezugsart, Optional bRemove As Boolean = False) As Boolean Implements iclsAdressbezug.Add
      Return m_clsAdressbezug.Add(iAdressnummer, iBezugsadresse, Bezugsart, bRemove)
   End Function

   Public Function ReorgAdd(iAdressnummer As Integer, iBezugsadresse As Integer, Bezugsart As clsAdressbezug.eBezugsart) As Boolean Implements iclsAdressbezug.ReorgAdd
      Return m_clsAdressbezug.ReorgAdd(iAdressnummer, iBezugsadresse, Bezugsart)
   End Function

   Public Function ReorgSave() As Boolean Implements iclsAdressbezug.ReorgSave
      Return m_clsAdressbezug.ReorgSave()
   End Function


   Public Function IsRequestAuthorized(EMailAddress As String, ByVal PoolPath As String) As Integer Implements iclsAdressbezug.IsRequestAuthorized
      Return m_clsAdressbezug.IsRequestAuthorized(EMailAddress, PoolPath)
   End Function

End Class
