''' <summary>
''' Generic contract for storing a value and reading it back; callers dispose implementations when
''' done.
''' </summary>
Public Interface ITempDataRepository(Of T)
	Inherits IDisposable

	Sub Write(data As T)

	Function Read() As T

End Interface
