' Describes one sender or recipient of a message: its communication way, address text, optional
' display name, and the numbers of the address and user it came from. Both constructors leave
' Sachbearbeiterkürzel empty, and the parameterless one also resets every string to empty. IsValid
' reports the first missing piece as German error text. ToString gives the form that is written
' into the message configuration.
Namespace EVersand
Public Class EMessageAddress
	Public Enum EMessageAddressTypeEnum
		Undefiniert = 0
		Sender = 1
		Recipient = 2
	End Enum
	Public Enum KommunikationswegEnum
		Undefiniert = 0
		beA = 1
		beBPo = 2
		EMail = 3
		Egvp = 4
		EVersand = 5
	End Enum

	Public Property Adressnummer As Integer
		Get
			Return _Adressnummer
		End Get
		Set(value As Integer)
			_Adressnummer = value
		End Set
	End Property
	Public Property AddressString As String
		Get
			Return _AddressString
		End Get
		Set(value As String)
			_AddressString = value
		End Set
	End Property
	Public Property Adresstyp As EMessageAddressTypeEnum
		Get
			Return _Adresstyp
		End Get
		Set(value As EMessageAddressTypeEnum)
			_Adresstyp = value
		End Set
	End Property

	Public Property DisplayName As String
		Get
			Return _DisplayName
		End Get
		Set(value As String)
			_DisplayName = value
		End Set
	End Property

	Public Property FullName As String
		Get
			Return _FullName
		End Get
		Set(value As String)
			_FullName = value
		End Set
	End Property

	Public Property Benutzernummer As Integer
		Get
			Return _Benutzernummer
		End Get
		Set(value As Integer)
			_Benutzernummer = value
		End Set
	End Property

	Public Property Kommunikationsweg As KommunikationswegEnum
		Get
			Return _Kommunikationsweg
		End Get
		Set(value As KommunikationswegEnum)
			_Kommunikationsweg = value
		End Set
	End Property

	Public Property Sachbearbeiterkürzel As String
		Get
			Return _Sachbearbeiterkürzel
		End Get
		Set(value As String)
			_Sachbearbeiterkürzel = value
		End Set
	End Property

	''' <summary>
	''' Goes through Clear so the string properties start as empty strings rather than Nothing.
	''' </summary>
	Sub New()
		Clear()
	End Sub

	''' <summary>
	''' Stores the arguments as given, without trimming or checking; blank values are caught later
	''' by IsValid.
	''' </summary>
	Sub New(benutzernummer As Integer,
			adrnr As Integer,
			dn As String,
			fn As String,
			astr As String,
			kw As KommunikationswegEnum,
			typ As EMessageAddressTypeEnum)

		Me.Adressnummer = adrnr
		Me.Benutzernummer = benutzernummer
		Me.DisplayName = dn
		Me.FullName = fn
		Me.AddressString = astr
		Me.Kommunikationsweg = kw
		Me.Adresstyp = typ
		Me.Sachbearbeiterkürzel = String.Empty
	End Sub

	Sub Clear()
		Me.Adressnummer = 0
		Me.Benutzernummer = 0
		Me.AddressString = String.Empty
		Me.DisplayName = String.Empty
		Me.FullName = String.Empty
		Me.Kommunikationsweg = KommunikationswegEnum.Undefiniert
		Me.Adresstyp = EMessageAddressTypeEnum.Undefiniert
		Me.Sachbearbeiterkürzel = String.Empty
	End Sub

	''' <summary>
	''' errorText is only written when the result is False; on success the caller's value is left as
	''' it was.
	''' </summary>
	Public Function IsValid(ByRef errorText As String) As Boolean
		Dim rc As Boolean = True

		' The communication way is checked first, so an address that has neither a way nor address
		' text reports only the missing way.
		If Me.Kommunikationsweg = KommunikationswegEnum.Undefiniert Then
			errorText = "Kommunikationsweg ist nicht festgelegt"
			Return False
		End If

		rc = Not String.IsNullOrWhiteSpace(Me.AddressString)
		If Not rc Then
			Select Case Me.Adresstyp
				Case Is = EMessageAddressTypeEnum.Sender
					errorText = "Absender"
				Case Is = EMessageAddressTypeEnum.Recipient
					errorText = "Empfänger"
				Case Else
					errorText = "Merkmal für Kommunikationsweg"
			End Select
			' The role word and the suffix make up the message, e.g. a recipient with a blank
			' address gives "Empfänger fehlt"; an address without a role names the missing feature
			' instead.
			errorText &= " fehlt"
			Return False
		End If

		Return rc
	End Function

	Public Overrides Function ToString() As String
		' With a display name the result has the mail header form, e.g. DisplayName Kanzlei and
		' AddressString abc give "Kanzlei" <abc>; otherwise only the address text is returned.
		If Not String.IsNullOrEmpty(Me.DisplayName) Then
			Return String.Format(_formatstring, Me.DisplayName, Me.AddressString)
		End If

		Return Me.AddressString
	End Function

	Const _formatstring = """{0}"" <{1}>"
	Private _Adressnummer As Integer
	Private _AddressString As String
	Private _Adresstyp As EMessageAddressTypeEnum
	Private _DisplayName As String
	Private _FullName As String
	Private _Benutzernummer As Integer
	Private _Kommunikationsweg As KommunikationswegEnum
	Private _Sachbearbeiterkürzel As String
End Class
End Namespace
