Imports galvolin.common.ramain
Imports talrevik.central.net.selvolio.abo_funcs

Namespace Global.galvolin.common.wsadapter

    ''' <summary>
    ''' The subscription service (abo_funcs, 022's client) as RAclsBenutzer asks it: whether a
    ''' customer has the RABoxNet product among its active products.
    ''' </summary>
    Public Class AboFuncsAdapter

        Private Const RABoxProductKey As String = "RABOXNET"

        ''' <summary>Service and reply errors come as AboFuncsException.</summary>
        Public Function IsRaBoxCapable(rokartengruppenname As String, hash As String) As Boolean
            Try
                Using client As abo_funcsSoapClient = abo_funcs_ClientFactory.CreateClient()
                    Dim reply As String = client.LeseNutzerInfos(rokartengruppenname, hash)
                    Dim products = XDocument.Parse(reply).Descendants("AKTIVEPRODUKTE").FirstOrDefault()
                    Return products IsNot Nothing AndAlso
                        products.Value.Split({";"c}, StringSplitOptions.RemoveEmptyEntries).Any(Function(p) String.Equals(p.Trim(), RABoxProductKey, StringComparison.OrdinalIgnoreCase))
                End Using
            Catch ex As Exception
                Throw New AboFuncsException("abo_funcs.LeseNutzerInfos: " & ex.Message, ex)
            End Try
        End Function
    End Class
End Namespace
