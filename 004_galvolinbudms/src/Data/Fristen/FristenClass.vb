' Finds the nearest open deadline for an aktennummer through a calendar component reached by
' reflection. One shared wrapper is created once, and only when the component's DLL is in the
' program folder and an instance could be built. Otherwise GetFrist always returns Date.MaxValue.
' Each returned item is wrapped as _RMFrist, which reads DueDate and Status by name.
Imports Microsoft.VisualBasic.ControlChars
Imports System.IO
Imports galvolin.common.out
Imports galvolin.common.ramain.StringExtensions
Imports galvolin.common.ramain

Namespace Data.Fristen
Friend Class _FristenClass
  Inherits NetReflection

  Public Const DLL As String = "selvolio.calendar.dataservices.dll"

  Private Shared _FristenClassInstance As _FristenClass

  Public Sub New(ByVal objectInstance As Object)
    MyBase.New(objectInstance)
  End Sub

  Public Sub New()
    MyBase.New(DLL, "Selvolio.Calendar.DataServices.FristenClass")
  End Sub

  Private Function _GetFristen(ByVal aktennummer As String) As IEnumerable(Of _RMFrist)
    ' Wraps every object of the returned sequence in an _RMFrist.
    Return CType(ExecuteMethod("GetFristen", aktennummer), IEnumerable).Cast(Of Object).Select(Function(item) New _RMFrist(item))
  End Function

  ''' <summary>
  ''' Any failure here leaves the shared instance Nothing instead of letting the type initializer
  ''' throw, which would make every later use of the class fail.
  ''' </summary>
  Shared Sub New()
    Try
      If File.Exists(RARuntime.Instance.RAPlatz.sNETProgramDir.CombinePath(DLL)) Then
        _FristenClassInstance = New _FristenClass
        If _FristenClassInstance.BaseInstance Is Nothing Then
          Try
            _FristenClassInstance.Dispose()
          Catch ex As Exception
          End Try
          _FristenClassInstance = Nothing
        End If
      End If
    Catch ex As Exception
      _FristenClassInstance = Nothing
    End Try
  End Sub

  Public Shared Function GetFrist(ByVal aktennummer As String) As Date
    If _FristenClassInstance IsNot Nothing Then
      Try
        Dim _fristEnumerable As IEnumerable(Of _RMFrist) = _FristenClassInstance._GetFristen(aktennummer)
        If _fristEnumerable IsNot Nothing AndAlso _fristEnumerable.Count > 0 Then
          Try
            Dim _today As Date = Date.Today
            ' Keeps items whose Status is 0 and whose DueDate is today or later. With not-started
            ' items due yesterday, in 3 days and in 10 days, Min returns the one due in 3 days.
            Dim _nextfrist As IEnumerable(Of _RMFrist) = _fristEnumerable.Select(Function(frist) frist).Where(Function(frist) frist.NotStarted And frist.DueDate >= _today)
            If _nextfrist IsNot Nothing AndAlso _nextfrist.Count > 0 Then
              Return _nextfrist.Min(Function(item) item.DueDate)
            End If
          Finally
            ' The reflection wrappers are disposed whether or not a date was found.
            For Each _frist As _RMFrist In _fristEnumerable
              _frist.Dispose()
            Next
          End Try
        End If
      Catch ex As Exception
        ' Errors are reported and the call falls through to Date.MaxValue, the "no deadline"
        ' result.
        Call galvolin.bu.Tools.ErrorMessage(ex)
      End Try
    End If
    Return Date.MaxValue
  End Function

End Class

Class _RMFrist
  Inherits NetReflection
  Public Sub New(ByVal objectInstance As Object)
    MyBase.New(objectInstance)
  End Sub
  Public Sub New()
    MyBase.New("jaldelia.selvolio.calendar.gui.dll", "Selvolio.Calendar.v2.Data.RmFrist")
  End Sub

  Public Property DueDate As Date
    Get
      Return PropertyValue("DueDate")
    End Get
    Set(ByVal value As Date)
      PropertyValue("DueDate") = value
    End Set
  End Property

  Public ReadOnly Property NotStarted As Boolean
    Get
      ' Status 0 is the only value treated as not started.
      Return CInt(Me.PropertyValue("Status")).Equals(0)
    End Get
  End Property

End Class
End Namespace
