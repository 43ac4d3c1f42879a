' Converts between full data-pool folders and a short "\name" form relative to the workstation's
' data path, decides whether a pool lies outside that path, and lists the known pools. The current
' pool path and the data path are read from the runtime's workstation settings on every call, so
' nothing here holds them. getDatenPools builds a name-to-path dictionary once and keeps it in a
' shared field, and existPool and IsPoolValid look names up in it. GetShortPool and
' GetPoolPathFromShort go in opposite directions: short form for pools under the data path, last
' folder name for pools outside it.
Imports System.IO
Imports galvolin.bu.dms.General
Imports galvolin.common.ramain


Namespace RAM

    Public Class CDatenPool

        Private Shared ReadOnly Property modTracer As New CTraceNet("CDatenPool")
        ''' <summary>
        ''' Cache of pool keys to full paths. It is set only after a complete pass in getDatenPools,
        ''' and nothing in this class clears it.
        ''' </summary>
        Private Shared _dicDatenPools As Dictionary(Of String, String) = Nothing


        Public Shared ReadOnly Property sCurrPoolPath As String
            Get
                Return RARuntime.Instance.RAPlatz.sPoolPath
            End Get
        End Property

        Public Shared ReadOnly Property sCurrShortPool As String
            Get
                Return GetShortPool(CDatenPool.sCurrPoolPath)
            End Get
        End Property

        Public Shared ReadOnly Property sCurrPoolName As String
            Get
                ' Removes every backslash and space, so "\akten" gives "akten" and the
                ' single-space short form of the data path itself gives "".
                Return CDatenPool.sCurrShortPool.Replace("\", "").Replace(" ", "")
            End Get
        End Property

        Public Shared ReadOnly Property IsCurrentPoolExtern As Boolean
            Get
                Return IsExternalPool(CDatenPool.sCurrPoolPath)
            End Get
        End Property

        Public Shared Function IsPoolValid(poolpath As String) As Boolean
            Return CDatenPool.existPool(poolpath)
        End Function

        Public Shared Function GetShortPool(poolPath As String) As String
            Return GetShortPool(RARuntime.Instance.RAPlatz.sDatPath, poolPath)
        End Function

        ''' <summary>
        ''' Example with datPath "C:\Dat": "C:\Dat\Akten\" is lowered to "c:\dat\akten\", counts as
        ''' internal, loses the data path to become "\akten\", and ends as "\akten"; an external
        ''' "d:\ext\pool1" becomes "\pool1"; the data path itself becomes " ".
        ''' </summary>
        Public Shared Function GetShortPool(datPath As String, poolPath As String) As String
            If String.IsNullOrEmpty(poolPath) Then poolPath = RARuntime.Instance.RAPlatz.sPoolPath
            poolPath = poolPath.ToLower().Trim

            If CDatenPool.IsExternalPool(poolPath) Then
                If Not String.IsNullOrEmpty(poolPath) Then poolPath = RARuntime.Instance.RAGetLastPathElement(poolPath)
            Else
                ' Replace removes the data path wherever it occurs, not only as a prefix.
                ' The short form keeps "\" as its separator on every system.
                If Not String.IsNullOrEmpty(poolPath) Then poolPath = poolPath.Replace(Path.DirectorySeparatorChar, "\"c).Replace(datPath.ToLower.Replace(Path.DirectorySeparatorChar, "\"c), "")
            End If

            ' A single space, not an empty string, stands for the data path itself; callers that
            ' strip spaces turn it into "".
            If String.IsNullOrEmpty(poolPath) Or poolPath = "\" Then
                poolPath = " "
            Else
                If Not poolPath.StartsWith("\") Then poolPath = "\" & poolPath
            End If

            If poolPath.EndsWith("\") Then poolPath = poolPath.RALeft(poolPath.Length - 1)

            Return poolPath
        End Function


        ''' <summary>
        ''' Example with data path "C:\Dat": "\akten" loses its leading backslash and becomes
        ''' "c:\dat\akten". Empty input gives the current pool path, and an absolute path comes back
        ''' unchanged apart from its trailing separator and is not lowercased.
        ''' </summary>
        Public Shared Function GetPoolPathFromShort(shortpool As String) As String

            If String.IsNullOrEmpty(shortpool) Then
                Return RARuntime.Instance.RAPlatz.sPoolPath.ToLower()
            End If

            shortpool = shortpool.RANoNothing.Trim

            If Not String.IsNullOrEmpty(shortpool) Then
                If shortpool.EndsWith(Path.DirectorySeparatorChar) Then
                    shortpool = shortpool.Substring(0, shortpool.Length - 1)
                End If
            End If

            If CDatenPool.IsPathAbsolute(shortpool) Then
                Return shortpool
            End If

            If shortpool.StartsWith(Path.DirectorySeparatorChar) OrElse shortpool.StartsWith("\") Then
                shortpool = shortpool.RASubString(1)
            End If

            ' An external pool does not sit under the data path, so combining would give a wrong
            ' folder. Only the current external pool can be resolved, by matching its short form.
            If CDatenPool.IsCurrentPoolExtern Then
                If CDatenPool.GetShortPool(RARuntime.Instance.RAPlatz.sPoolPath).Equals(CDatenPool.GetShortPool(shortpool), StringComparison.CurrentCultureIgnoreCase) Then
                    Return RARuntime.Instance.RAPlatz.sPoolPath.ToLower()
                End If
            End If

            Return Path.Combine(RARuntime.Instance.RAPlatz.sDatPath, shortpool).ToLower()

        End Function

        ''' <summary>
        ''' Rooted and containing the volume separator means a drive path such as "c:\x". A rooted
        ''' path without a drive, such as "\akten", counts as relative here.
        ''' </summary>
        Public Shared Function IsPathAbsolute(path As String) As Boolean

            Return (UNC.IsUNCPath(path) OrElse (IO.Path.IsPathRooted(path) And path.Contains(IO.Path.VolumeSeparatorChar)))

        End Function

        ''' <summary>
        ''' One trailing separator of either kind is cut from both paths before they are compared.
        ''' "c:\dat\akten" is internal to "c:\dat". A bare name such as "akten" does not start with
        ''' the data path and so counts as external, which is why GetShortPool keeps only its last
        ''' element and short names still compare equal.
        ''' </summary>
        Public Shared Function IsExternalPool(poolpath As String) As Boolean

            Dim datpath As String = RARuntime.Instance.RAPlatz.sDatPath
            If datpath.EndsWith(Path.DirectorySeparatorChar) Then datpath = datpath.Substring(0, datpath.Length - 1)
            If datpath.EndsWith(Path.AltDirectorySeparatorChar) Then datpath = datpath.Substring(0, datpath.Length - 1)

            If poolpath.EndsWith(Path.DirectorySeparatorChar) Then poolpath = poolpath.Substring(0, poolpath.Length - 1)
            If poolpath.EndsWith(Path.AltDirectorySeparatorChar) Then poolpath = poolpath.Substring(0, poolpath.Length - 1)

            If poolpath.Equals(datpath, StringComparison.CurrentCultureIgnoreCase) Then Return False

            ' The separator added to the data path keeps "c:\dat2" from counting as inside
            ' "c:\dat".
            If Not poolpath.ToLower.StartsWith((datpath & Path.DirectorySeparatorChar).ToLower()) Then Return True

            Return False

        End Function

        Public Shared Function getPoolNameOnly(poolpath As String) As String
            Return CDatenPool.GetShortPool(poolpath).RANoNothing.Replace("\", "").Replace(" ", "")
        End Function

        ''' <summary>
        ''' The key is "hauptpool" for a leading main pool; otherwise it is the path with the data
        ''' path and all backslashes removed, so "c:\dat\a\b" gives "ab". If an exception is thrown,
        ''' the partly filled dictionary is returned but not cached, so the next call builds it
        ''' again.
        ''' </summary>
        Public Shared Function getDatenPools() As Dictionary(Of String, String)
            If CDatenPool._dicDatenPools IsNot Nothing Then
                Return CDatenPool._dicDatenPools
            End If

            Dim dicDatenPools = New Dictionary(Of String, String)

            Try

                Dim dpc = New DatenPoolCollection()
                Dim i = 0
                Dim strDatPath = RARuntime.Instance.RAPlatz.sDatPath.ToLower()

                For Each dpInfo As DatenPoolInfo In dpc

                    Dim strValue As String

                    ' i stays 0 only until the first key is added, so only an entry met before any
                    ' key has been added can become "hauptpool".
                    If i = 0 AndAlso dpInfo.sDatenPoolName.ToLower() = "hauptpool" Then
                        strValue = "hauptpool"
                    Else
                        strValue = dpInfo.sPath.ToLower().Replace(strDatPath, "").Replace("\", "")
                    End If

                    ' Entries whose key comes out empty, such as the data path itself, are left
                    ' out.
                    If strValue.RANoNothing.Length > 0 Then
                        i = 1

                        ' Duplicate keys get " (n)" added to the key that already collided. Two
                        ' pools that both reduce to "akten" give "akten" and "akten (1)", and a
                        ' third gives "akten (1) (2)", because i is reset to 1 for each entry.
                        While dicDatenPools.ContainsKey(strValue)
                            strValue = $"{strValue} ({i.ToString})"
                            i += 1
                        End While

                        dicDatenPools.Add(strValue, dpInfo.sPath)
                    End If

                Next

                CDatenPool._dicDatenPools = dicDatenPools
            Catch e As Exception
                modTracer.logErr(e.Message)
                modTracer.logErr(e)
            End Try

            Return dicDatenPools
        End Function

        ''' <summary>
        ''' The input is first reduced to a bare lowercase name, so "C:\Dat\Akten" is checked as
        ''' "akten". Empty input, or a name that reduces to empty such as the data path itself,
        ''' counts as existing.
        ''' </summary>
        Public Shared Function existPool(sPoolPathOrName As String) As Boolean

            Dim sPoolName = CDatenPool.getPoolNameOnly(sPoolPathOrName).RANoNothing.ToLower.Trim

            If String.IsNullOrEmpty(sPoolPathOrName) OrElse String.IsNullOrEmpty(sPoolName) Then Return True

            Dim dicDatenPools = CDatenPool.getDatenPools()
            If dicDatenPools IsNot Nothing AndAlso dicDatenPools.ContainsKey(sPoolName) Then Return True

            Return False

        End Function

    End Class

End Namespace
