' Runs a stored list of late-bound COM method calls and saves or restores that list as XML. Each
' nested call finds a COM class by its ProgID, creates an instance and invokes a named method with
' string arguments. The callback's Invoke runs the calls in list order and reports success as a
' Boolean. The factory either creates an empty callback or reads one back from a file written by
' Serialize.
Namespace Callback

    <Serializable>
    Public Class GenericCOMCallBack
        Implements ICallback

        <Serializable>
        Public Class COMMethodCall

            Public Property COMClassProgID As String
            Public Property MethodName As String
            Public Property CallParameters As String()

            Public Sub Invoke()
                Try


                    ' GetTypeFromProgID returns Nothing rather than throwing when the ProgID is
                    ' not registered, which is why the Else branch below exists.
                    Dim comType As Type = System.Type.GetTypeFromProgID(Me.COMClassProgID)


                    If comType IsNot Nothing Then
                        Dim instance As Object = Activator.CreateInstance(comType)
                        ' InvokeMember expects an Object array, so each string argument is copied
                        ' into one; every argument therefore reaches the COM method as a string.
                        Dim objParams As Object() = Array.ConvertAll(Of String, Object)(Me.CallParameters, Function(item) item)
                        ' The method name is matched case-insensitively, and both instance and
                        ' static members are considered.
                        comType.InvokeMember(Me.MethodName, Reflection.BindingFlags.IgnoreCase Or Reflection.BindingFlags.Public Or Reflection.BindingFlags.Instance Or Reflection.BindingFlags.Static Or Reflection.BindingFlags.InvokeMethod, Nothing, instance, objParams)
                        instance = Nothing
                    Else
                        Dim e As New ArgumentNullException(Me.COMClassProgID + " ist nicht registriert")
                        galvolin.bu.Tools.ErrorMessage(e, True)
                        Throw e
                    End If

                Catch ex As Exception
                    Tools.ErrorMessage(ex, True)
                    ' The exception is reported and then rethrown, so the owning callback's Invoke
                    ' sees the failure.
                    Throw ex
                End Try

            End Sub

        End Class

        Public Property CallBackCreator As CallBackCreator Implements ICallback.CallBackCreator


        Public Property FileExtension As String Implements ICallback.FileExtension

        Public Property FileName As String Implements ICallback.FileName

        Public Sub CleanUp() Implements ICallback.CleanUp

        End Sub

        Public ReadOnly Property ID As String Implements ICallback.ID
            Get
                Return Me._ID
            End Get
        End Property

        Public Function Invoke() As Boolean Implements ICallback.Invoke
            If COMMethodCallList IsNot Nothing AndAlso COMMethodCallList.Count > 0 Then
                ' Calls run in list order, and the first one that throws ends the loop with False.
                ' For example, if the second of three calls fails, the third is never run.
                For Each _comMethodcall As COMMethodCall In COMMethodCallList
                    Try
                        _comMethodcall.Invoke()
                    Catch ex As Exception
                        Return False
                    End Try

                Next
            End If
            ' A Nothing or empty list counts as success.
            Return True
        End Function

        Public Sub Serialize(file As String) Implements ICallback.Serialize
            XMLFileSerialization.SerializeType(Of GenericCOMCallBack)(Me, file)
        End Sub

        Public Sub New()

            Me.CallBackCreator = New CallBackCreator
            ' This must match the factory's FileExtension so that saved files can be paired with
            ' GenericCOMCallBackFactory.
            Me.FileExtension = ".comcallback"
            ' Every new instance gets a fresh GUID as its ID.
            Me._ID = Guid.NewGuid.ToString
            Me.COMMethodCallList = New List(Of COMMethodCall)
        End Sub

        Private _ID As String
        Public COMMethodCallList As List(Of COMMethodCall)
    End Class

    Public Class GenericCOMCallBackFactory
        Implements ICallBackFactory

        ''' <summary>
        ''' The parameters are ignored, and the result always has an empty call list.
        ''' </summary>
        Public Function CreateInstance(ParamArray parameters() As Object) As ICallback Implements ICallBackFactory.CreateInstance
            Return New GenericCOMCallBack
        End Function

        Public Function CreateInstance(filename As String) As ICallback Implements ICallBackFactory.CreateInstance
            Dim comCallBack As GenericCOMCallBack = XMLFileSerialization.DeserializeType(Of GenericCOMCallBack)(filename)
            Return comCallBack
        End Function

        Public ReadOnly Property FileExtension As String Implements ICallBackFactory.FileExtension
            Get
                Return ".comcallback"
            End Get
        End Property

        Public ReadOnly Property Name As String Implements ICallBackFactory.Name
            Get
                Return Me.GetType.ToString
            End Get
        End Property

    End Class

End Namespace
