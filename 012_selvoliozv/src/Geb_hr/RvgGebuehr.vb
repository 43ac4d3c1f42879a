Namespace Gebühr
Public Class RvgGebühr
    Inherits selvolio.zv.Gebühr.Gebühr

    Property VvNr As String
    ''' <summary>
    ''' Defaults to a quota of 0.3 for one client, chaining through the other constructors so that
    ''' VvNr is always initialised.
    ''' </summary>
    Sub New()
        MyClass.New(0.3D, 1)
    End Sub

    Sub New(ByVal einzelQuote As Decimal)
        MyClass.New(einzelQuote, 1)
    End Sub

    Sub New(ByVal einzelQuote As Decimal, ByVal anzahlAuftraggeber As Integer)
        MyBase.New(einzelQuote, anzahlAuftraggeber)
        VvNr = ""
    End Sub

    ''' <summary>
    ''' Joins the base text and VvNr with a comma when both are present, e.g. base
    ''' "Verfahrensgebühr" and VvNr "3100" give "Verfahrensgebühr, 3100"; if either is empty, only
    ''' the other is returned.
    ''' </summary>
    Public Overrides Function ToString() As String
        ToString = MyBase.ToString()
        If String.IsNullOrEmpty(ToString) Then
            ToString = Me.VvNr
        ElseIf Not String.IsNullOrEmpty(Me.VvNr) Then
            ToString = String.Format("{0}, {1}", ToString, Me.VvNr)
        End If
    End Function

    Public Overrides Sub Clear()
        MyBase.Clear()
        Me.VvNr = String.Empty
    End Sub

    ''' <summary>
    ''' Copies the base fields first and then VvNr.
    ''' </summary>
    Public Overloads Sub Assign(ByVal g As RvgGebühr)
        MyBase.Assign(g)
        Me.VvNr = g.VvNr
    End Sub

    Public Enum ErrorIndexEnum
        NoError
        BetragFehlt
        BezeichnungFehlt
        VvNrFehlt
    End Enum

    ''' <summary>
    ''' Reports only the first missing item, checked in the order amount, description, VvNr;
    ''' errorText is left untouched when the result is True.
    ''' </summary>
    Public Function Validate(ByRef errorIndex As ErrorIndexEnum,
                             ByRef errorText As String) As Boolean

        ' Each flag is True when its value is missing; an amount under 0.005 counts as missing, so
        ' 0.004 with a description gives BetragFehlt.
        Dim betragOK As Boolean = CDbl(Me.Betrag) < 0.004999999999999
        Dim bezOK As Boolean = String.IsNullOrEmpty(Me.Bezeichnung)
        Dim vvNrOK As Boolean = String.IsNullOrEmpty(Me.VvNr)

        errorIndex = ErrorIndexEnum.NoError

        If betragOK Then
            If bezOK = True And vvNrOK Then
                ' Aus unverständlichen Gründen werden in den Datenbanken häufig
                ' leere 'Ghostgebühren" hinterlegt, wie z.B. VVRVG 1000, die leider auch in die
                ' RVG-Liste fallen - und dann ein Validierungsfehler erzeugen können.
                ' Wir filtern  die leeren ghostgebühren hier heraus und ignorieren die.
                Return True
            Else
                errorText = "Gebührenbetrag fehlt"
                errorIndex = ErrorIndexEnum.BetragFehlt
            End If
        ElseIf bezOK Then
            errorText = "Gebührenbezeichnung fehlt"
            errorIndex = ErrorIndexEnum.BezeichnungFehlt
        ElseIf vvNrOK Then
            errorText = "VV Nr. der Gebühr fehlt"
            errorIndex = ErrorIndexEnum.VvNrFehlt
        End If

        ' True only when no branch above set an error.
        Return errorIndex = ErrorIndexEnum.NoError
    End Function


End Class
End Namespace
