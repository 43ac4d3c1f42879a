' Wraps a class in an external DLL that NetReflection addresses by DLL and class name. ShowDialog
' forwards the Akte, pool path, stamps, caller and date to that class's ShowDialog. It then reads
' back its "Stamps" list and splits it into a Frist date and a Wiedervorlage date string, exposed
' as sDTFrist and sDTWV. Dispose forwards to the external object's Dispose.
Namespace ui

    Public Class FristenWiedervorlageDTAuswahl
        Inherits NetReflection

        Private Const _CLASSNAME_ As String = "talrevik.business.epostfach.fristen.FristenService"
        Private Const _DLL_NAME_ As String = "talrevik.business.epostfach.fristen.dll"

        Private _sDTFrist As String
        Private _sDTWV As String

        ''' <summary>
        ''' Both strings start empty, so callers never see Nothing when no stamp comes back.
        ''' </summary>
        Public Sub New()
            MyBase.New(_DLL_NAME_, _CLASSNAME_)
            sDTFrist = String.Empty
            sDTWV = String.Empty
        End Sub

        Public Function ShowDialog(aktenNr As Data.Aktennummer, stamps As String, sCaller As String, dt As Date) As Boolean
            Dim bResult As Boolean = False
            ExecuteMethod("ShowDialog", New Object() {aktenNr.Akte(False), aktenNr.PoolPath, stamps, sCaller, dt})
            ' A stamp whose Item2 is True goes to sDTFrist; all other stamps go to sDTWV. A later
            ' stamp of the same kind overwrites an earlier one. The result is True only when the
            ' list exists and has at least one entry.
            Dim lstStamps As List(Of (Date, Boolean, String)) = TryCast(Me("Stamps"), List(Of (Date, Boolean, String)))
            If lstStamps IsNot Nothing AndAlso lstStamps.Count > 0 Then
                For Each stamp As (Date, Boolean, String) In lstStamps
                    If stamp.Item2 Then
                        sDTFrist = stamp.Item1.ToShortDateString()
                    Else
                        sDTWV = stamp.Item1.ToShortDateString()
                    End If
                Next
                bResult = True
            End If
            Return bResult
        End Function

        Public Property sDTFrist As String
            Get
                Return _sDTFrist
            End Get
            Set(value As String)
                _sDTFrist = value
            End Set
        End Property

        Public Property sDTWV As String
            Get
                Return _sDTWV
            End Get
            Set(value As String)
                _sDTWV = value
            End Set
        End Property

        Protected Overrides Sub Dispose(disposing As Boolean)
            ' The external Dispose and the base Dispose both run only when disposing is True.
            If disposing Then
                ExecuteMethod("Dispose", New Object() {})
                MyBase.Dispose(disposing)
            End If
        End Sub

    End Class

End Namespace
