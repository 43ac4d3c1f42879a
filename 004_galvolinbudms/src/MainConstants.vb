''' <summary>
''' Defines carriage-return, line-feed and tab characters from their character codes, plus a -1
''' error code, for shared use.
''' </summary>
Friend Module MainConstants
  Public ReadOnly vbLf As Char = Convert.ToChar(10)
  Public ReadOnly vbCr As Char = Convert.ToChar(13)
	Public ReadOnly vbCrLf As String = vbCr & vbLf
  Public ReadOnly vbTab As Char = Convert.ToChar(9)

  Public ReadOnly CB_ERR As Integer = -1
End Module
