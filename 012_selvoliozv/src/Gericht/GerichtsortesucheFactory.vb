' Central point for obtaining an IGerichtsortesuche. The creator delegate is chosen once and then
' invoked on each request, and each call yields a new COM-backed wrapper.
Namespace Gericht
  Public Module GerichtsortesucheFactory
    ''' <summary>
    ''' Lazy runs SelectCreateFunction only on first access; later calls reuse that delegate.
    ''' </summary>
    Private ReadOnly _createFunction As New Lazy(Of Func(Of IGerichtsortesuche))(AddressOf SelectCreateFunction)

    Private ReadOnly Property CreateFunction() As Func(Of IGerichtsortesuche)
      Get
        Return _createFunction.Value
      End Get
    End Property

    Public Function CreateGerichtsortesuche() As IGerichtsortesuche
      Return CreateFunction.Invoke()
    End Function

    Private Function SelectCreateFunction() As Func(Of IGerichtsortesuche)
      Return Function() New GerichtsortesucheVb6Wrapper()
    End Function
  End Module
End Namespace
