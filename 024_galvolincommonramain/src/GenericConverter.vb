''' <summary>
''' Methoden-Sammlung für generische Typ-Konvertierungen.
''' </summary>
Public NotInheritable Class GenericConverter

    ' A single instance of this class creates itself
    Private Shared m_Instance As New GenericConverter()

    ' Prevent instantiation of this class
    Private Sub New()
    End Sub

    ''' <summary>
    ''' Gets the single instance of this class.
    ''' </summary>
    ''' <value>The instance.</value>
    Public Shared ReadOnly Property Instance As GenericConverter
        Get
            Return m_Instance
        End Get
    End Property

    ''' <summary>
    ''' Liefert einen Wert einen bestimmten Datentyps zurück.
    ''' </summary>
    ''' <typeparam name="T">Datentyp des Rückgabe-Wertes</typeparam>
    ''' <param name="value">Wert, der konvertiert werden soll.</param>
    ''' <returns>Rückgabewert</returns>
    ''' <exception cref="System.FormatException">value ist nciht formatierbar.</exception>
    ''' <exception cref="System.ArgumentNullException">value ist null.</exception>
    Public Function Parse(Of T As IConvertible)(ByVal value As String) As T
        ' With Nothing as provider the current culture decides the format, e.g. "1,5" as Double
        ' gives 1.5 under a German culture.
        Return Parse(Of T)(value, Nothing)
    End Function

    ''' <summary>
    ''' Liefert einen Wert einen bestimmten Datentyps zurück.
    ''' </summary>
    ''' <typeparam name="T">Datentyp des Rückgabe-Wertes</typeparam>
    ''' <param name="value">Wert, der konvertiert werden soll.</param>
    ''' <param name="provider">Ein Format-Provider oder Nothing (System.Globalization.CurrentCulture wird verwendet).</param>
    ''' <returns>Rückgabewert</returns>
    ''' <exception cref="System.FormatException">value ist nciht formatierbar.</exception>
    ''' <exception cref="System.ArgumentNullException">value ist null.</exception>
    Public Function Parse(Of T As IConvertible)(ByVal value As String, ByVal provider As IFormatProvider) As T
        ' Convert.ChangeType already returns a boxed T, and CType only unboxes it.
        Return CType(Convert.ChangeType(value, GetType(T), provider), T)
    End Function

    ''' <summary>
    ''' Liefert einen Wert einen bestimmten Datentyps zurück.
    ''' </summary>
    ''' <param name="value">Wert, der konvertiert werden soll.</param>
    ''' <param name="expectedType">Name des Datentyps. Muss den vollständigen Namespace/Assembly inkludieren. Z.B.: System.Int32, mscorlib</param>
    ''' <returns>Rückgabewert</returns>
    ''' <exception cref="System.FormatException">value ist nciht formatierbar.</exception>
    ''' <exception cref="System.ArgumentNullException">value ist null.</exception>
    Public Function Parse(ByVal value As String, ByVal expectedType As String) As Object
        Return Parse(value, expectedType, Nothing)
    End Function

    ''' <summary>
    ''' Liefert einen Wert einen bestimmten Datentyps zurück.
    ''' </summary>
    ''' <param name="value">Wert, der konvertiert werden soll.</param>
    ''' <param name="expectedType">Name des Datentyps. Muss den vollständigen Namespace/Assembly inkludieren. Z.B.: System.Int32, mscorlib</param>
    ''' <param name="provider">Ein Format-Provider oder Nothing (System.Globalization.CurrentCulture wird verwendet).</param>
    ''' <returns>Rückgabewert</returns>
    ''' <exception cref="System.FormatException">value ist nciht formatierbar.</exception>
    ''' <exception cref="System.ArgumentNullException">value ist null.</exception>
    Public Function Parse(ByVal value As String, ByVal expectedType As String, ByVal provider As IFormatProvider) As Object
        ' The name is matched case-insensitively, and an unknown name yields Nothing instead of an
        ' error. ChangeType then throws ArgumentNullException for the missing type.
        Dim typ As Type = Type.GetType(expectedType, False, True)
        ' The value comes back boxed as Object, so callers must cast it themselves.
        Return Convert.ChangeType(value, typ, provider)
    End Function

    ''' <summary>
    ''' Versucht einen Wert in den angeforderten Datentyp zu konvertieren. Liefert den Typ-Default zurück bei Fehler.
    ''' </summary>
    ''' <typeparam name="T">Datentyp des Rückgabe-Wertes</typeparam>
    ''' <param name="value">Wert, der konvertiert werden soll.</param>
    ''' <returns>Rückgabewert oder Standard-Wert für den angeforderten Datentyp.</returns>
    Public Function TryParse(Of T As IConvertible)(ByVal value As String) As T
        Return TryParse(Of T)(value, Nothing)
    End Function

    ''' <summary>
    ''' Versucht einen Wert in den angeforderten Datentyp zu konvertieren. Liefert den Typ-Default zurück bei Fehler.
    ''' </summary>
    ''' <typeparam name="T">Datentyp des Rückgabe-Wertes</typeparam>
    ''' <param name="value">Wert, der konvertiert werden soll.</param>
    ''' <param name="provider">Ein Format-Provider oder Nothing (System.Globalization.CurrentCulture wird verwendet).</param>
    ''' <returns>Rückgabewert oder Standard-Wert für den angeforderten Datentyp.</returns>
    Public Function TryParse(Of T As IConvertible)(ByVal value As String, ByVal provider As IFormatProvider) As T
        Try
            ' Any exception ends in the default of T, including overflow such as "70000" for
            ' Short.
            Return CType(Convert.ChangeType(value, GetType(T), provider), T)
        Catch
            ' For value types this is the type default, e.g. 0 for Integer. A failed conversion
            ' therefore cannot be told apart from an input of "0".
            Return Nothing
        End Try
    End Function

End Class
