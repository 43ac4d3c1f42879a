Option Strict On
Option Explicit On
Option Compare Binary

Namespace Data.Fulltext.QueryCommands
  ''' <summary>
  ''' Fester Text als Operand
  ''' </summary>
  ''' <remarks></remarks>
  Public Interface ISimpleTextQueryCommand
    Inherits IQueryCommand

    ''' <summary>
    ''' Leaf of a query tree: unlike binary commands, it holds no operands.
    ''' </summary>
    Property Text() As String

  End Interface
End Namespace
