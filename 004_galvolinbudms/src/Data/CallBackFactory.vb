Imports galvolin.bu.dms.Callback

Namespace Data
    ''' <summary>
    ''' The callback factories of the DMS (every ICallBackFactory of this assembly with a public
    ''' parameterless constructor), by ICallBackFactory.Name; the first of one name wins.
    ''' </summary>
    Friend NotInheritable Class CallBackFactory
        Public Shared ReadOnly Property Factory As Dictionary(Of String, ICallBackFactory) = CreateFactories()

        Private Shared Function CreateFactories() As Dictionary(Of String, ICallBackFactory)
            Dim factories = From t In GetType(CallBackFactory).Assembly.GetTypes()
                            Where GetType(ICallBackFactory).IsAssignableFrom(t) AndAlso Not t.IsAbstract AndAlso t.GetConstructor(Type.EmptyTypes) IsNot Nothing
                            Select DirectCast(Activator.CreateInstance(t), ICallBackFactory)
            Dim result As New Dictionary(Of String, ICallBackFactory)
            For Each f In factories
                If Not result.ContainsKey(f.Name) Then result.Add(f.Name, f)
            Next
            Return result
        End Function
    End Class
End Namespace
