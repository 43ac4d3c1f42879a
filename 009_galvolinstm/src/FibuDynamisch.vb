Imports System.IO
Imports System.Reflection

Friend Module FibuDynamisch

    ''' <summary>
    ''' Die Mahn-Status Rückgabewerte für die Akte abrufen
    ''' 0 Moschel Grün  keine Mahnstufe
    ''' 1 Moschel Orange  Mahnstufe 1 (auch Spätstufen 1)
    ''' 2 Moschel Rot Mahnstufe 2 (auch Spätstufen 2)
    ''' 3 Moschel Braun Mahnstufe 3 (auch Spätstufen 3)
    ''' </summary>
    ''' <param name="AktenNummer"></param>
    ''' <returns></returns>
        Public Function GetMahnStatus(ByVal AktenNummer As String) As Integer

        ' Stays 0 (no dunning level) when the DLL or type is missing or any call fails. Failures
        ' are only logged, so callers cannot tell them from 0.
        Dim rc As Integer = 0

        Try

            ' Looks in the program directory first, then in the working directory.
            Dim vmDllFullPath As String = Path.Combine(galvolin.common.ramain.RARuntime.Instance.RAPlatz.sNETProgramDir, "talrevik.business.finanzbuchhaltung.dll")
            If Not File.Exists(vmDllFullPath) Then
                vmDllFullPath = Path.Combine(Environment.CurrentDirectory, "talrevik.business.finanzbuchhaltung.dll")
            End If

            If File.Exists(vmDllFullPath) Then

                Dim vmtype As Type = Assembly.LoadFile(vmDllFullPath).GetType("galvolin.fib.OPliste.OPFunktionen")

                If vmtype IsNot Nothing Then
                    Dim obj As Object = Activator.CreateInstance(vmtype)
                    ' Late-bound call resolved at run time. A missing method or a non-numeric
                    ' result throws and is caught below.
                    rc = CInt(obj.Get_HighestMSFromOP(AktenNummer))
                End If

            End If

        Catch ex As Exception
            Logger.AppendEx("Fibu Mahnstatus Abrufen", ex)
        End Try

        Return rc


    End Function

End Module
