Imports System.ComponentModel
Imports Selvolio.ZV.Definitions

Namespace PropertyGrid

''' <summary>
''' Konverter für die Darstellung der gespeicherten Katalognummer 
''' aus dem Katalogegister (Registerkarte mit DirtyForm welche PropertyGrid besitzt)
''' </summary>
Public Class KatalognummernConverter
    Inherits TypeConverter

    ''' <summary>
    ''' Maps catalogue numbers to names. It is filled by CreateDefaultKatalog, which the constructor
    ''' calls.
    ''' </summary>
    Private _Katalognummern As IDictionary(Of Integer, String)
    ''' <summary>
    ''' Dropdown entries in the form "NN - name", the same format ConvertTo produces, so a chosen
    ''' entry converts back.
    ''' </summary>
    Private _Defaultvalues As IList = New List(Of String)()


    ''' <summary>
    ''' Kann aus einem anderen Objekt in ein String-Objekt umgewandelt werden?
    ''' </summary>
    ''' <param name="context">Kontext</param>
    ''' <param name="sourceType">zu konvertierender Typ</param>
    ''' <returns>true, wenn umwandlung möglich (in unserem Fall wird immer true zurückgegeben 
    ''' [bei Datentyp string wird immer true zurückgegeben und bei anderen Datentypen wird true zurück gegeben wenn die 
    ''' Basisimplementierung (base.CanConvertFrom()) auch true zurückgibt])</returns>
    Public Overrides Function CanConvertFrom(context As ITypeDescriptorContext, sourceType As Type) As Boolean
        If sourceType Is GetType(String) Then
            Return True

        End If
        Return MyBase.CanConvertFrom(context, sourceType)
    End Function


    ''' <summary>
    ''' Kann aus einem String-Objekt in ein anderes Objekt umgewandelt werden?
    ''' </summary>
    ''' <param name="context">Kontext</param>
    ''' <param name="destinationType">zu konvertierender Typ</param>
    ''' <returns>true, wenn umwandlung möglich (in unserem Fall wird immer true zurückgegeben 
    ''' [bei Datentyp string wird immer true zurückgegeben und bei anderen Datentypen wird true zurück gegeben wenn die 
    ''' Basisimplementierung (base.CanConvertTo()) auch true zurückgibt])</returns>
    Public Overrides Function CanConvertTo(context As ITypeDescriptorContext, destinationType As Type) As Boolean
        If destinationType Is GetType(String) Then
            Return True

        End If
        Return MyBase.CanConvertTo(context, destinationType)
    End Function


    ''' <summary>
    ''' Wird dieser Wert als true zurückgegeben, ermöglicht damit die Anzeige des Pfeilsymbols um 
    ''' die Dropdownliste angezeigt werden zu 'erzwingen', wenn eine Liste (ICollection) angeboten wird
    ''' und anderer Datentypen
    ''' </summary>
    ''' <param name="context">Kontext</param>
    ''' <returns>true, wenn standartliste zurück gegeben wird</returns>
    Public Overrides Function GetStandardValuesSupported(context As ITypeDescriptorContext) As Boolean
        Return True

    End Function

    ''' <summary>
    ''' Wird dieser Wert als true zurückgegeben, ermöglicht damit die Anzeige des Pfeilsymbols um 
    ''' die Dropdownliste angezeigt werden zu 'verhindern', wenn eine Liste (ICollection) angeboten wird
    ''' und anderer Datentypen
    ''' </summary>
    ''' <param name="context">Kontext</param>
    ''' <returns>true, wenn standartliste zurück gegeben wird</returns>
    Public Overrides Function GetStandardValuesExclusive(context As ITypeDescriptorContext) As Boolean
        ' True restricts input to the list entries; free text cannot be typed in the grid.
        Return True

    End Function


    ''' <summary>
    ''' Standartmässig immer die selbst definierte Liste als Quelle zurückgeben
    ''' </summary>
    ''' <param name="context">Kontext</param>
    ''' <returns>Liste</returns>
    Public Overrides Function GetStandardValues(context As ITypeDescriptorContext) As StandardValuesCollection

        ' CreateDefaultKatalog appends to the list, so it is only called while the list is empty;
        ' otherwise entries would be duplicated. An empty catalogue is reloaded on every call.
        If _Defaultvalues.Count = 0 Then
            CreateDefaultKatalog()
        End If

        Return New StandardValuesCollection(_Defaultvalues)
    End Function


    ''' <summary>
    ''' Konvertierung in Katalognummer
    ''' </summary>
    ''' <param name="context">Kontext</param>
    ''' <param name="culture">Cultur</param>
    ''' <param name="value">Wert der konvertiert werden soll</param>
    ''' <returns>konvertierte Katalognummer</returns>
    Public Overrides Function ConvertFrom(context As ITypeDescriptorContext, culture As System.Globalization.CultureInfo, value As Object) As Object
        If TypeOf value Is String Then

            ' An empty string clears the value to Nothing.
            If String.IsNullOrEmpty(value.ToString()) Then
                Return Nothing
            End If

            Try
                ' The number is read from the first three characters: "05 - Name" gives "05 ",
                ' which Integer.Parse accepts with its trailing space as 5. Text shorter than
                ' three characters throws and is caught below.
                Dim Nummer As Integer = Integer.Parse(value.ToString().Substring(0, 3))

                If Me._Katalognummern.Keys.Contains(Nummer) Then
                    'Nummer ausgeben
                    Return Nummer
                Else
                    Throw New NotImplementedException("Katalognummer wird nicht unterstützt")
                End If
            Catch ex As Exception
                ' The message box is shown, then execution falls through to the base conversion,
                ' which for a plain TypeConverter rejects a string with NotSupportedException.
                MsgBox(ex.Message)
            End Try

        End If
        'Standardkonvertierung durchführen
        Return MyBase.ConvertFrom(context, culture, value)
    End Function


    ''' <summary>
    ''' Konvertierung in Katalogname
    ''' </summary>
    ''' <param name="context">Kontext</param>
    ''' <param name="culture">Cultur</param>
    ''' <param name="value">Wert der konvertiert werden soll</param>
    ''' <param name="destinationType">Datentyp der konvertiert werden soll</param>
    ''' <returns>konvertierten Katalogname</returns>
    Public Overrides Function ConvertTo(context As ITypeDescriptorContext, culture As System.Globalization.CultureInfo, value As Object, destinationType As Type) As Object
        If destinationType Is GetType(String) Then
            ' A catalogue number is shown with at least two digits, e.g. 7 becomes "07 - name". An
            ' Integer not in the catalogue goes to the base conversion.
            If TypeOf value Is Integer AndAlso Me._Katalognummern.ContainsKey(CInt(value)) Then
                Return String.Format("{0:00} - {1}", value, Me._Katalognummern(CInt(value)))
            ElseIf TypeOf value Is String Then

                ' A string is re-read from its first three characters and reformatted. Unknown
                ' numbers yield Nothing, not the base conversion.
                Try
                    'Wenn die Nummer in der Katalognummernmliste ist, dann nummerTextZurückgeben, 
                    'ansonsten Nothing zurück geben
                    Dim Nummer As Integer = Integer.Parse(value.ToString().Substring(0, 3))

                    If Me._Katalognummern.ContainsKey(Nummer) Then
                        Return String.Format("{0:00} - {1}", Nummer, Me._Katalognummern.Item(Nummer))
                    End If
                    Return Nothing
                Catch ex As Exception
                    MsgBox(ex.Message)
                    Return Nothing
                End Try

            End If
        End If
        'Standardkonvertierung durchführen
        Return MyBase.ConvertTo(context, culture, value, destinationType)
    End Function

    ''' <summary>
    ''' Erzeuge die Defaultliste mit den selbst definierten Katalognummern
    ''' </summary>
    Private Sub CreateDefaultKatalog()

        ' The dictionary is replaced, while the display list is appended to.
        _Katalognummern = LibFactory.GetMbKatalog()

        For Each item In _Katalognummern
            _Defaultvalues.Add(String.Format("{0:00} - {1}", item.Key, item.Value))
        Next item

    End Sub


    ''' <summary>
    ''' Konstructor
    ''' </summary>

    Public Sub New()
        CreateDefaultKatalog()
    End Sub

End Class


End Namespace
