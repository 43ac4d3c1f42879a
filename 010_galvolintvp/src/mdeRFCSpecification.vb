''' <summary>
''' RFC specification that starts with one memo field bound to the RFC_Spezifikation table and
''' selects it by default. Callers can add single-line string fields named after a data field.
''' canStoreFormat always reports True.
''' </summary>
Public Class mdeRFCSpecification
    Inherits Selvolio.Office.Controls.RFCSpecification

#Region "Konstruktor"
    Public Sub New()
        'Beschleunigter Ausdruck:
        formatexpression = "{0: #0.0}"

        'Hier kann die Anfangs-Formatierung der Spezifikation erfolgen
        'z.B.:
        Me.Format.MarginBottom = 3
        ' Margins of 5 left, right and top and 3 at the bottom are only starting values for the
        ' format.
        Me.Format.MarginLeft = 5
        Me.Format.MarginRight = 5
        Me.Format.MarginTop = 5

        'Spezifikationen:
        specifications = New Selvolio.Office.Controls.ElementSpecificationList

        'RFC_Spezifikation - Anzeigetext
        Dim oMemo As New Selvolio.Office.Controls.TextFormat_MemoField
        oMemo.SetDBFieldText(RAETVDatabaseFieldText.RFC_Spezifikation._memo)
        ' The memo's Name is the table name, while Tag and DataField both hold the column name.
        oMemo.Name = TVDatabaseName.RFC_Spezifikation.Tabelle
        oMemo.Tag = TVDatabaseName.RFC_Spezifikation.Spalte_memo
        oMemo.DataField = TVDatabaseName.RFC_Spezifikation.Spalte_memo


        'Spezifikationen zuweisen
        specifications.Add(oMemo)

        'Standardmäßig gewählte Spezifikation
        currentspecification = oMemo
    End Sub
#End Region


#Region "traditionelle Format-Property"

    ''' <summary>
    ''' Uses sFeldname for Name, Tag and DataField alike and appends after the memo, which remains
    ''' the current specification.
    ''' </summary>
    Public Sub AddSpecification(ByVal sFeldname As String, ByVal sFeldtext As String)
        Dim oTextFormat As New Selvolio.Office.Controls.TextFormat_SingleBox
        oTextFormat.InputType = New RInput_String
        oTextFormat.SetDBFieldText(sFeldtext)
        oTextFormat.Name = sFeldname
        oTextFormat.Tag = sFeldname
        oTextFormat.DataField = sFeldname
        Me.specifications.Add(oTextFormat)
    End Sub

#End Region


#Region "Settings und Bearbeitung der Formatierung"

    Public Overrides ReadOnly Property canStoreFormat() As Boolean
        Get
            Return True
        End Get
    End Property

#End Region

End Class
