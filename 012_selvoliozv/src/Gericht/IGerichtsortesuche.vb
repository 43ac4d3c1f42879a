' Defines the immutable results of the court lookup: a first/second-instance pair and a set of
' five court address numbers. Each value is nullable, so Nothing marks a number that was not
' found. The Shared Create factories turn string address numbers into integers via the
' AsNullableInt extension, and CreateEmpty returns all-Nothing results. ToString renders the
' values as one labelled line.
Imports selvolio.zv.Core.Extensions

Namespace Gericht
   Public Class Instanzgerichtsadressnummern
      Public ReadOnly Property ErsteInstanz As System.Nullable(Of Integer)
      Public ReadOnly Property ZweiteInstanz As System.Nullable(Of Integer)

      Public Sub New(ersteInstanz As Integer?, zweiteInstanz As Integer?)
         Me.ErsteInstanz = ersteInstanz
         Me.ZweiteInstanz = zweiteInstanz
      End Sub

      ''' <summary>
      ''' Leaves ZweiteInstanz Nothing; Create uses this when only one number remains.
      ''' </summary>
      Public Sub New(ersteInstanz As Integer?)
         Me.New(ersteInstanz, Nothing)
      End Sub


      ''' <summary>
      ''' Nothing values render as empty text; for example, ErsteInstanz 5 with no second instance
      ''' gives "1: 5; 2: ".
      ''' </summary>
      Public Overrides Function ToString() As String
         Return String.Format("1: {0}; 2: {1}", ErsteInstanz, ZweiteInstanz)
      End Function

      Public Shared Function CreateEmpty() As Instanzgerichtsadressnummern
         Return New Instanzgerichtsadressnummern(Nothing, Nothing)
      End Function

      ''' <summary>
      ''' Keeps both candidates in order when the first converts to a value. Otherwise the second
      ''' moves into ErsteInstanz and ZweiteInstanz stays Nothing, so conversions (Nothing, 7)
      ''' become (7, Nothing), and a first instance exists whenever either candidate converts.
      ''' </summary>
      Public Shared Function Create(candidate1 As String, candidate2 As String) As Instanzgerichtsadressnummern
         Dim adressnummerErstinstanz As Integer? = candidate1.AsNullableInt()
         Dim adressnummerZweiteInstanz As Integer? = candidate2.AsNullableInt()

         If adressnummerErstinstanz.HasValue Then
            Return New Instanzgerichtsadressnummern(adressnummerErstinstanz, adressnummerZweiteInstanz)
         Else
            Return New Instanzgerichtsadressnummern(adressnummerZweiteInstanz)
         End If
      End Function
   End Class

   Public Class Gerichtsadressnummern
      Public ReadOnly Property Landgericht As System.Nullable(Of Integer)
      Public ReadOnly Property Amtsgericht As System.Nullable(Of Integer)
      Public ReadOnly Property Mahngericht As System.Nullable(Of Integer)
      Public ReadOnly Property Arbeitsgericht As System.Nullable(Of Integer)
      Public ReadOnly Property GvzVerteilerstele As System.Nullable(Of Integer)

      Public Sub New(landgericht As Integer?, amtsgericht As Integer?, mahngericht As Integer?, arbeitsgericht As Integer?, gvzVerteilerstele As Integer?)
         Me.Landgericht = landgericht
         Me.Amtsgericht = amtsgericht
         Me.Mahngericht = mahngericht
         Me.Arbeitsgericht = arbeitsgericht
         Me.GvzVerteilerstele = gvzVerteilerstele
      End Sub

      Public Overrides Function ToString() As String
         ' The labels follow constructor order: Landgericht, Amtsgericht, Mahngericht,
         ' Arbeitsgericht, GvzVerteilerstele.
         Return String.Format("LG: {0}; AmtsG: {1}; MG: {2}; ArbG: {3}; GvzV: {4}", Landgericht, Amtsgericht, Mahngericht, Arbeitsgericht, GvzVerteilerstele)
      End Function

      Public Shared Function CreateEmpty() As Gerichtsadressnummern
         Return New Gerichtsadressnummern(Nothing, Nothing, Nothing, Nothing, Nothing)
      End Function

      Public Shared Function Create(landgericht As String, amtsgericht As String, mahngericht As String, arbeitsgericht As String, gvzVerteilerstele As String) As Gerichtsadressnummern
         ' Unlike the instance Create, nothing is shifted here, and each string maps to its own
         ' field.
         Return New Gerichtsadressnummern(landgericht.AsNullableInt(), amtsgericht.AsNullableInt(), mahngericht.AsNullableInt(), arbeitsgericht.AsNullableInt(), gvzVerteilerstele.AsNullableInt())
      End Function
   End Class
End Namespace
