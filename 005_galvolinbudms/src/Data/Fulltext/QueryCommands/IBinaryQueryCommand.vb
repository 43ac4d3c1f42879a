' Declares a query command with two operand commands, so query expressions nest into a tree of
' IQueryCommand nodes.
Option Strict On
Option Explicit On
Option Compare Binary

Namespace Data.Fulltext.QueryCommands
  ''' <summary>
  ''' Zweistellige Operation
  ''' </summary>
  ''' <remarks></remarks>
  Public Interface IBinaryQueryCommand
    Inherits IQueryCommand

    Property FirstOperand() As IQueryCommand
    Property SecondOperand() As IQueryCommand

  End Interface
End Namespace
