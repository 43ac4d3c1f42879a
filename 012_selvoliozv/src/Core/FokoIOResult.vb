Imports selvolio.zv.Akten
Imports Selvolio.zv.Foko
Imports Selvolio.ZV.Core
Namespace Core
''' <summary>
''' Dieses Objekt wird als Rückmeldung für Schreib- und Ladeoperatioen der Foko - Familie geliefert. 
''' Es definiert die ZvNummer des jeweiligen Kontos, das Ergebnis der Schreiboperation, sowie optional 
''' das jeweils zugehörige Forderungskonto.
''' </summary>
''' <remarks>
''' Das Fokoobjekt ist sowohl als Möglichkeit gedacht, das Erstellen von Folgeoperationen per
''' Backgroundworker zu beschleunigen, als auch eine Ladeoperation auf einer anschließend erstellten
''' Fokokopie durchführen zu können. Puristen werden allerdings anmerken, dass der FokoTransporter
''' jeweils im Schreibvorgang fertig zusammenstellt werden sollte, unabhängig vom Geschwindigkeitsvorteil. 
''' </remarks>
Public Class FokoIOResult
	''' <summary>
	''' All three references are set only in the constructor and never replaced afterwards.
	''' </summary>
	Private ReadOnly _zvAktennummer As ZvAktennummer
	Private ReadOnly _result As OperationResult
	Private ReadOnly _foko As Forderungskonto

	Public ReadOnly Property ZvAktennummer As ZvAktennummer
		Get
			Return _zvAktennummer
		End Get
	End Property

	Public ReadOnly Property Result As OperationResult
		Get
			Return _result
		End Get
	End Property

	Public ReadOnly Property Foko As Forderungskonto
		Get
			Return _foko
		End Get
	End Property

	Public Overrides Function ToString() As String
		Return [String].Format("{0}: {1}", Me.ZvAktennummer.AsAnzeige, Me.Result)
	End Function
	''' <summary>
	''' ZvAktennummer and Result are checked here, so they are never Nothing. Foko stays Nothing
	''' when it is not passed, so callers must check it before use.
	''' </summary>
	Public Sub New(zvAktennummer As ZvAktennummer, result As OperationResult, Optional foko As Forderungskonto = Nothing)
		If zvAktennummer Is Nothing Then
			Throw New ArgumentNullException("zvAktennummer")
		End If
		If result Is Nothing Then
			Throw New ArgumentNullException("result")
		End If
		_zvAktennummer = zvAktennummer
		_result = result
		_foko = foko
	End Sub
End Class
End Namespace
