' Declares part of AktenverzeichnisIO, which implements IAktenverzeichnisIO and has a
' parameterless constructor.
Namespace Akten.Verzeichnisse

	Partial Public Class AktenverzeichnisIO
		Implements galvolin.define.zv.IAktenverzeichnisIO
		Sub New()
			MyBase.New
		End Sub

	End Class

End Namespace
