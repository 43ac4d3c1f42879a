' Implements the court lookup by driving a registered COM component through late binding. Each
' public query goes through PerformOnGerichtsorteErmitteln, which creates a fresh COM instance,
' hands it to a private worker and releases it afterwards, even on exceptions. Both workers first
' set the shared address and title inputs, then their own query input, and call
' Gerichte_ermitteln. On success they read the result properties into the immutable result types,
' and on failure they return all-Nothing results.
Imports System.Runtime.InteropServices

Namespace Gericht
   Friend Class GerichtsortesucheVb6Wrapper
      Implements IGerichtsortesuche

      Private Const _progIDGerichtortesucheVb6 As String = "GoAdrDLL.Gerichtsorte"

      Public Function ErmittleInstanzgerichtsadressnummernAusAdressdatenUndStreitwert(plz As String, ortsname As String, strasse As String, streitwert As Double, fenstertitel As String) As Instanzgerichtsadressnummern Implements IGerichtsortesuche.ErmittleInstanzgerichtsadressnummernAusAdressdatenUndStreitwert
         Return PerformOnGerichtsorteErmitteln(Function(o) ErmittleInstanzgerichtsadressnummernIntern(o, plz, ortsname, strasse, streitwert, fenstertitel))
      End Function

      ''' <summary>
      ''' Calls on the Object parameter are late-bound and resolved at run time, so a misspelled
      ''' member name only fails when that line executes.
      ''' </summary>
      Private Shared Function ErmittleInstanzgerichtsadressnummernIntern(gerichtsorteErmitteln As Object, plz As String, ortsname As String, strasse As String, streitwert As Double, fenstertitel As String) As Instanzgerichtsadressnummern
         SetGeneralPropertiesToGerichtsorteErmitteln(gerichtsorteErmitteln, plz, ortsname, strasse, fenstertitel)

         gerichtsorteErmitteln.Gegenstandswert = streitwert

         If gerichtsorteErmitteln.Gerichte_ermitteln() Then
            Dim adrInstanzI As Integer = gerichtsorteErmitteln.AdrInstanzI
            Dim adrInstanzII As Integer = gerichtsorteErmitteln.AdrInstanzII

            ' Both instance numbers must be positive; if either is zero or negative, both are
            ' dropped and the separate address-number strings are used instead.
            If adrInstanzI > 0 AndAlso adrInstanzII > 0 Then
               Return New Instanzgerichtsadressnummern(ersteInstanz:=adrInstanzI, zweiteInstanz:=adrInstanzII)
            Else
               Dim adressNummerAmtgericht As String = gerichtsorteErmitteln.AdressNummer_Amtgericht
               Dim adressNummerLandgericht As String = gerichtsorteErmitteln.AdressNummer_Landgericht

               ' The Amtsgericht string is offered only when streitwert is below 5000: 4999.99
               ' passes it as the first candidate, while 5000 passes Nothing, and Create then
               ' decides whether the Landgericht number moves into first position.
               Return Instanzgerichtsadressnummern.Create(If(streitwert < 5000, adressNummerAmtgericht, Nothing), adressNummerLandgericht)
            End If
         Else
            Return Instanzgerichtsadressnummern.CreateEmpty()
         End If
      End Function

      Public Function ErmittleGerichtsadressnummernAusAdressdaten(plz As String, ortsname As String, strasse As String, besondereGerichtbarkeit As Boolean, fenstertitel As String) As Gerichtsadressnummern Implements IGerichtsortesuche.ErmittleGerichtsadressnummernAusAdressdaten
         Return PerformOnGerichtsorteErmitteln(Function(o) ErmittleGerichtsadressnummernIntern(o, plz, ortsname, strasse, besondereGerichtbarkeit, fenstertitel))
      End Function

      Private Function ErmittleGerichtsadressnummernIntern(gerichtsorteErmitteln As Object, plz As String, ortsname As String, strasse As String, besondereGerichtbarkeit As Boolean, fenstertitel As String) As Gerichtsadressnummern
         SetGeneralPropertiesToGerichtsorteErmitteln(gerichtsorteErmitteln, plz, ortsname, strasse, fenstertitel)

         ' Only this query sets the special-jurisdiction flag, whereas the instance query sets
         ' Gegenstandswert instead.
         gerichtsorteErmitteln.besondere_Gerichtsbarkeiten = besondereGerichtbarkeit

         If gerichtsorteErmitteln.Gerichte_ermitteln() Then
            Dim adressNummerLandgericht As String = gerichtsorteErmitteln.AdressNummer_Landgericht
            Dim adressNummerAmtgericht As String = gerichtsorteErmitteln.AdressNummer_Amtgericht
            Dim adressNummerMahngericht As String = gerichtsorteErmitteln.AdressNummer_Mahngericht
            Dim adressNummerArbeitsgericht As String = gerichtsorteErmitteln.AdressNummer_Arbeitsgericht
            Dim adressNummerGvzVerteilerstelle As String = gerichtsorteErmitteln.AdressNummer_GVZVerteilerstelle

            ' Each of the five strings is converted independently, so a conversion that yields no
            ' value affects only its own field.
            Return Gerichtsadressnummern.Create(landgericht:=adressNummerLandgericht, amtsgericht:=adressNummerAmtgericht, mahngericht:=adressNummerMahngericht, arbeitsgericht:=adressNummerArbeitsgericht, gvzVerteilerstele:=adressNummerGvzVerteilerstelle)
         Else
            Return Gerichtsadressnummern.CreateEmpty()
         End If
      End Function

      ''' <summary>
      ''' plz and ortsname are trimmed and must not be Nothing, because Trim on Nothing throws. The
      ''' street is not trimmed here but goes through GerichteManager.KorrigiereHausnummer.
      ''' </summary>
      Private Shared Sub SetGeneralPropertiesToGerichtsorteErmitteln(gerichtsorteErmitteln As Object, plz As String, ortsname As String, strasse As String, fenstertitel As String)
         ' A blank or missing title leaves Titel unchanged on the fresh instance.
         If String.IsNullOrWhiteSpace(fenstertitel) = False Then
            gerichtsorteErmitteln.Titel = fenstertitel
         End If

         gerichtsorteErmitteln.PLZVorgabe = plz.Trim
         gerichtsorteErmitteln.OrtVorgabe = ortsname.Trim
         gerichtsorteErmitteln.StrasseVorgabe = GerichteManager.KorrigiereHausnummer(strasse)
         gerichtsorteErmitteln.Programm = 0
      End Sub

      ''' <summary>
      ''' Uses one COM instance per call and never reuses it. The Finally block releases all runtime
      ''' references to it, forces a collection and waits for finalizers before the result is
      ''' returned or the exception propagates.
      ''' </summary>
      Private Function PerformOnGerichtsorteErmitteln(Of T)(func As Func(Of Object, T)) As T
         Dim ComObjectType As Type = Type.GetTypeFromProgID(_progIDGerichtortesucheVb6)

         ' GetTypeFromProgID returns Nothing when the ProgID is not registered, and that case is
         ' turned into an explicit error here.
         If ComObjectType Is Nothing Then
            Throw New InvalidOperationException(String.Format("Das Erstellen des COM-Objektes ""{0}"" schlug fehl!", _progIDGerichtortesucheVb6))
         End If

         Dim gerichtsorteErmitteln As Object = Activator.CreateInstance(ComObjectType)

         Try
            Return func.Invoke(gerichtsorteErmitteln)
         Finally
            Marshal.FinalReleaseComObject(gerichtsorteErmitteln)
            gerichtsorteErmitteln = Nothing
            GC.Collect()
            GC.WaitForPendingFinalizers()
         End Try
      End Function

      ''' <summary>
      ''' Performs the same registration check without creating an instance, so callers can test
      ''' availability before issuing queries.
      ''' </summary>
      Public Shared Function CanOperate() As Boolean
         Return Not (Type.GetTypeFromProgID(_progIDGerichtortesucheVb6) Is Nothing)
      End Function
   End Class
End Namespace
