' Moves the archive to SQL Server through a COM component and reports the resulting conversion
' level back to the caller of Convert. Convert decides from the target and current levels whether
' the move is due. The private helper first checks the runtime's recorded conversion state before
' it creates the COM object.
Namespace Data.Maintainance.MDB

    Public Class ConvertToSQLServer

        Implements galvolin.common.contracts.IConvert

        Private Shared Function AArchiv_auf_SQL_VB6() As Boolean

            ' The move runs only while the runtime does not report NACH_SQL_VERSETZT; otherwise
            ' the function falls through to False, and Convert then yields -1.
            If Not galvolin.common.ramain.RARuntime.Instance.RAbWelcherKonvertierungsStand(galvolin.common.contracts.Konvertierungsstand.NACH_SQL_VERSETZT) Then
                Try
                    ComObjects.CreateObject("EAkte.ClassEloAkt").AArchiv_auf_SQL()

                    Return True

                Catch ex As Exception
                    Tools.ErrorMessage(ex)
                    Return False

                Finally

                End Try
            End If

            Return False
        End Function

        ''' <summary>
        ''' Anwenden der Konvertierungarbeiten
        ''' </summary>
        Public Function Convert(iKonvertierungsstandSoll As Integer, iKonvertierungsstandIst As Integer) As Integer Implements galvolin.common.contracts.IConvert.Convert

            ' Example: target 1 with current 0 runs the move and returns 1, or -1 if it fails;
            ' current 2 skips the move and returns 2 unchanged.
            If iKonvertierungsstandSoll >= 0 _
                AndAlso iKonvertierungsstandIst <= 0 Then
                If AArchiv_auf_SQL_VB6() Then
                    Convert = iKonvertierungsstandSoll
                Else
                    Convert = -1
                End If
            Else
                Convert = iKonvertierungsstandIst
            End If

        End Function


    End Class

End Namespace
