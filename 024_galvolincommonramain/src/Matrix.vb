' Keeps T values for X/Y positions in a dictionary keyed by text, so only assigned cells use
' memory; DimX and DimY are stored but never checked against positions.
Imports System.Collections.Generic

Public Class Matrix(Of T)

 Private _DimX As Integer
 Private _DimY As Integer
 Private _Dict As Dictionary(Of String, T)

 Public Sub New(ByVal dimX As Integer, ByVal dimY As Integer)
  With Me
   ._DimX = dimX
   ._DimY = dimY
   ._Dict = New Dictionary(Of String, T)
  End With
 End Sub

 Public Property Value(ByVal positionX As Integer, ByVal positionY As Integer) As T
  Get
   ' Reading a cell that was never set throws KeyNotFoundException instead of returning a default.
   Return Me._Dict(Me.GetKey(positionX, positionY))
  End Get
  Set(ByVal value As T)
   Me._Dict(Me.GetKey(positionX, positionY)) = value
  End Set
 End Property

 Private Function GetKey(ByVal positionX As Integer, ByVal positionY As Integer) As String
  ' The colon keeps keys distinct: (1, 23) gives "1:23", while (12, 3) gives "12:3".
  Return String.Format("{0}:{1}", positionX, positionY)
 End Function

 Public ReadOnly Property DimX() As Integer
  Get
   Return Me._DimX
  End Get
 End Property

 Public ReadOnly Property DimY() As Integer
  Get
   Return Me._DimY
  End Get
 End Property

End Class
