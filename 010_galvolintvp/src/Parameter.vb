' Maps each of three parameter constants to a fixed runtime data index and a marker substring,
' then reports whether the runtime value at that index contains the marker. GetParameter supplies
' the index and marker pair, and IsSet does the containment check. A number matching no Case
' leaves the entry unfilled, and IsSet treats an entry whose Number is 0 as undefined and returns
' False.
Imports galvolin.common.ramain

Friend Class Parameter
   Public Const EGVP_GK_AUS_PROPERTY = 1
   Public Const EAKTE_QUELLEN_PARAMETER = 2
   Public Const EGVP_LAYOUT = 3

   ' String, enthalten oder gleich
   Public Shared Function IsSet(paramNumber As Integer) As Boolean
      Dim aktParameter As TParameter = GetParameter(paramNumber)

      If aktParameter.Number = 0 Then
         ' Nicht Definiert
         Return False
      End If

      Dim flag As String = RARuntime.Instance.RADat(aktParameter.Number)

      ' A Nothing or empty value from RADat becomes an empty string so Contains can run; an empty
      ' flag then yields False for any of the non-empty markers.
      If flag = Nothing Then
         flag = String.Empty
      End If

      ' This is a substring test, not equality: a stored value with "9008" anywhere in it counts
      ' as set for EGVP_GK_AUS_PROPERTY.
      Dim result As Boolean = flag.Contains(aktParameter.value)

      Return result
   End Function

   Private Shared Function GetParameter(paramNumber As Integer) As TParameter
      Dim aktEntry = New TParameter()

      ' The first two constants read the same index 283 and differ only in their marker, so one
      ' stored value can set both.
      Select Case paramNumber
         Case EGVP_GK_AUS_PROPERTY
            aktEntry.Number = 283
            aktEntry.value = "9008"
         Case EAKTE_QUELLEN_PARAMETER
            aktEntry.Number = 283
            aktEntry.value = "A7362"
         Case EGVP_LAYOUT
            aktEntry.Number = 261
            aktEntry.value = "EL"
      End Select

      Return aktEntry
   End Function

End Class
