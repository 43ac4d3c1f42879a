' Holds the settings for one file attached to an outgoing message and turns them into one
' attachment line. ToString checks that the file exists, then puts option letters built from the
' flags in front of the filename. A missing file resets every field. The Description is kept but
' is not written into that line.
Namespace EVersand
Public Class AttachmentProperties
	Public Property Description As String
		Get
			Return _Description
		End Get
		Set(value As String)
			_Description = value.Trim
		End Set
	End Property

	Public Property EncryptAttachment As Boolean
		Get
			Return _EncryptAttachment
		End Get
		Set(value As Boolean)
			_EncryptAttachment = value
		End Set
	End Property

	Public Property Filename As String
		Get
			Return _Filename
		End Get
		Set(value As String)
			_Filename = value
		End Set
	End Property

	Public Property MainDocument As Boolean
		Get
			Return _MainDocument
		End Get
		Set(value As Boolean)
			_MainDocument = value
		End Set
	End Property

	Public Property SaveInDMS As Boolean
		Get
			Return _SaveInDMS
		End Get
		Set(value As Boolean)
			_SaveInDMS = value
		End Set
	End Property

	Public Property SignAttachment As Boolean
		Get
			Return _SignAttachment
		End Get
		Set(value As Boolean)
			_SignAttachment = value
		End Set
	End Property

	Sub New()
		Clear()
	End Sub
	Sub Clear()
		_Description = String.Empty
		_EncryptAttachment = False
		_Filename = String.Empty
		_MainDocument = False
		_SaveInDMS = False
		_SignAttachment = False
	End Sub
	Public ReadOnly Property IsValid As Boolean
		Get
			' Valid only when Filename is non-blank and names an existing file; a blank name
			' returns False before the disk is touched.
			Return If(String.IsNullOrWhiteSpace(Filename), False, IO.File.Exists(Filename))
		End Get
	End Property
	Overrides Function ToString() As String
		' A missing file resets the whole object through Clear, so the flags are lost and any
		' later call also returns an empty string.
		If Not IsValid() Then
			Clear()
			Return String.Empty
		End If

		Dim options = String.Empty
		If _MainDocument Then options += "M"
		If _EncryptAttachment Then options += "E"
		' Signing and DMS storage are written as their negation: U and S appear when the flag is
		' off. Example: main document, not encrypted, signed, not saved gives "MS|C:\a.pdf"; all
		' flags at their defaults give "US|C:\a.pdf".
		If Not _SignAttachment Then options += "U"
		If Not _SaveInDMS Then options += "S"

		If Not String.IsNullOrEmpty(options) Then
			Dim lines As IList(Of String) = New List(Of String)
			lines.Add(options)
			lines.Add(Filename)
			Return String.Join("|", lines.ToArray)
		End If

		Return Filename
	End Function

	Private _Description As String = String.Empty
	Private _EncryptAttachment As Boolean = False
	Private _Filename As String = String.Empty
	Private _MainDocument As Boolean
	Private _SaveInDMS As Boolean = False
	Private _SignAttachment As Boolean = False
End Class
End Namespace
