' Wraps a class reached through the COMReflection base, which is constructed with a library name
' and class name. Each property reads or writes a member of that object by its name string, either
' through the inherited default indexer or through PropertyValueBoolean. The two methods invoke
' members by name without arguments.
Namespace kurzbrief
  Friend Class AltVClass_OBSOLETE
    Inherits COMReflection

    Public Sub New()
      MyBase.New("Wiedervorlagen_32bit", "AltVClass")
    End Sub

    Public Property AkteGleichAnzeigen() As Boolean
      Get
        Return Me.PropertyValueBoolean("AkteGleichAnzeigen")
      End Get
      Set(ByVal Value As Boolean)
        Me.PropertyValueBoolean("AkteGleichAnzeigen") = Value
      End Set
    End Property

    Public Property AkteGleichAnzeigenAktennummer() As String
      Get
        ' ToString is called on whatever the indexer returns.
        Return Me("AkteGleichAnzeigenAktennummer").ToString
      End Get
      Set(ByVal Value As String)
        Me("AkteGleichAnzeigenAktennummer") = Value
      End Set
    End Property

    Public Property Aufrufender_Prozess() As String
      Get
        Return Me("Aufrufender_Prozess").ToString
      End Get
      Set(ByVal Value As String)
        Me("Aufrufender_Prozess") = Value
      End Set
    End Property

    Public Property ServiceProvider() As Object
      Get
        Return Me("ServiceProvider")
      End Get
      Set(ByVal Value As Object)
        Me("ServiceProvider") = Value
      End Set
    End Property

    Public Sub Preload()
      ' Passes Nothing as the argument list, so the member is called without arguments.
      MyBase.ExecuteMethod("Preload", Nothing)
    End Sub

    Public Sub Terminate()
      MyBase.ExecuteMethod("Terminate", Nothing)
    End Sub

    ''' <summary>
    ''' Read-only here; no setter forwards a value to the wrapped object.
    ''' </summary>
    Public ReadOnly Property TerminateFlag() As Boolean
      Get
        Return Me.PropertyValueBoolean("TerminateFlag")
      End Get
    End Property

    Public ReadOnly Property WVChanged() As Boolean
      Get
        Return Me.PropertyValueBoolean("WVChanged")
      End Get
    End Property
  End Class
End Namespace
