' Looks up text and colour for EPK tags in the shared EPKTagCollection instance, captured once by
' the shared constructor. Each lookup normalizes the key with EPKTagDefinition.makeValidEPKTagKey
' and then queries the collection inside a SyncLock. Any exception is reported through
' ErrorMessage, and the method then returns its default: an empty string for text, black for
' colour.
Namespace Data
Public Class EPKTagInfoCenter

#Region "class definitions"
    Private Shared _epkTagColLock As New Object
    Private Shared _epkTagCol As EPKTagCollection
#End Region

#Region "Constructor"
    Shared Sub New()
        SyncLock _epkTagColLock
            _epkTagCol = EPKTagCollection.Instance
        End SyncLock
    End Sub
#End Region

#Region "properties"
    Public Shared ReadOnly Property TheEPKTagCollection() As EPKTagCollection
        Get
            Return _epkTagCol
        End Get
    End Property
#End Region

#Region "methods"
    Public Shared Function getEPKTagText(ByVal sEPKTag As String) As String
        Dim ret As String = String.Empty
        Try
            Dim epkItem As EPKTagItem = Nothing
            sEPKTag = EPKTagDefinition.makeValidEPKTagKey(sEPKTag)
            SyncLock _epkTagCol
                If _epkTagCol.TryGetValue(sEPKTag, epkItem) Then
                    ret = epkItem.Text
                End If
            End SyncLock
        Catch ex As Exception
            ErrorMessage(ex, True)
        End Try

        Return ret
    End Function

    ''' <summary>
    ''' Joins the normalized key and the item text with no separator; returns empty when the key is
    ''' unknown.
    ''' </summary>
    Public Shared Function getEPKTagCompleteText(ByVal sEPKTag As String) As String
        Dim ret As String = String.Empty
        Try
            Dim epkItem As EPKTagItem = Nothing
            sEPKTag = EPKTagDefinition.makeValidEPKTagKey(sEPKTag)
            SyncLock _epkTagCol
                If _epkTagCol.TryGetValue(sEPKTag, epkItem) Then
                    ret = sEPKTag & epkItem.Text
                End If
            End SyncLock
        Catch ex As Exception
            ErrorMessage(ex, True)
        End Try

        Return ret
    End Function


    ''' <summary>
    ''' Unknown keys, white or white-smoke entries and fully transparent colours (alpha 0) all come
    ''' back as black, so a visible colour is returned in each case.
    ''' </summary>
    Public Shared Function getEPKTagColor(ByVal sEPKTag As String) As System.Drawing.Color
        Dim ret As Color = Color.Black
        Try
            Dim epkItem As EPKTagItem = Nothing
            sEPKTag = EPKTagDefinition.makeValidEPKTagKey(sEPKTag)
            SyncLock _epkTagColLock
                If _epkTagCol.TryGetValue(sEPKTag, epkItem) Then
                    If epkItem.Color.Equals(Color.White) Or epkItem.Color.Equals(Color.WhiteSmoke) Then
                        'Hier wird vorrübergehend Schwarz als Farbe zurückgegeben.
                        'Grund dafür ist das weiß/hellgrau neue Dokumente/markierte Dokumente werden vom Datasourec
                        'als weiß/hellgrau signalisiert. Erst ein linksklick auf das Dokument zeigt die wirkliche 
                        'Farbe des EPK Tages an.
                        'Dieses Verhalten entspricht dem Original talrevik.
                        ret = Color.Black
                    Else
                        ret = epkItem.Color
                    End If
                    If ret.A = 0 Then
                        ret = Color.Black
                    End If
                End If

                ' Returning inside the SyncLock still releases the lock on exit.
                Return ret
            End SyncLock
        Catch ex As Exception
            ErrorMessage(ex, True)
        End Try

        Return ret
    End Function
#End Region
End Class
End Namespace
