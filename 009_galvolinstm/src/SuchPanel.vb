''' <summary>
''' Exposes the panel's search options as plain properties, each reading and writing one check
''' button, radio button or text box directly, so callers never touch the controls themselves. The
''' second search-term box shows the placeholder "Suchbegriff 2" in grey italics while it is empty
''' and unfocused. The focus handlers swap between placeholder and normal styling, and the
''' Suchbegriff2 getter hides the placeholder from callers.
''' </summary>
Friend Class SuchPanel


    Public Property SuchenInAdressen() As Boolean

        'RAVM-1348
        Get
            Return XpCheckButton2.Checked
        End Get
        Set(ByVal value As Boolean)
            XpCheckButton2.Checked = value
        End Set
    End Property
    Public Property SuchenInAkten() As Boolean

        'RAVM-1348
        Get
            Return XpCheckButton1.Checked
        End Get
        Set(ByVal value As Boolean)
            XpCheckButton1.Checked = value
        End Set
    End Property
    ' GEÄNDERT RAVM-921 Füge in der Notiztafel die Suche in DMS ein
    Public Property SuchenInDMS() As Boolean

        Get
            Return XpCheckButton6.Checked
        End Get
        Set(ByVal value As Boolean)
            XpCheckButton6.Checked = value
        End Set
    End Property
    ''' <summary>
    ''' GEÄNDERT RAVM-921 Füge in der Notiztafel die Suche in DMS ein
    ''' </summary>
    Public Property SuchenInAbgelegteAkten() As Boolean

        Get
            Return XpCheckButton7.Checked
        End Get
        Set(ByVal value As Boolean)
            XpCheckButton7.Checked = value
        End Set
    End Property
    Public Property MitGerichtsorte() As Boolean
        'RAVM-1348
        Get
            Return XpCheckButton3.Checked
        End Get
        Set(ByVal value As Boolean)
            XpCheckButton3.Checked = value
        End Set
    End Property
    Public Property GroßKleinSchreibung() As Boolean
        'RAVM-1348
        Get
            Return XpCheckButton4.Checked
        End Get
        Set(ByVal value As Boolean)
            XpCheckButton4.Checked = value
        End Set
    End Property
    Public Property NurGanzeWorte() As Boolean
        'RAVM-1348
        Get
            Return XpCheckButton5.Checked
        End Get
        Set(ByVal value As Boolean)
            XpCheckButton5.Checked = value
        End Set
    End Property
    ''' <summary>
    ''' Und and Oder read separate radio buttons, so setting one to False does not by itself set the
    ''' other to True.
    ''' </summary>
    Public Property Und() As Boolean
        'RAVM-1348
        Get
            Return XpRadioButton1.Checked
        End Get
        Set(ByVal value As Boolean)
            XpRadioButton1.Checked = value
        End Set
    End Property
    Public Property Oder() As Boolean
        'RAVM-1348
        Get
            Return XpRadioButton2.Checked
        End Get
        Set(ByVal value As Boolean)
            XpRadioButton2.Checked = value
        End Set
    End Property
    Public Property VonJahr() As String
        'RAVM-1348
        Get
            ' The year is returned as raw text with no check, so it may be empty or non-numeric
            ' and callers must parse it themselves.
            Return XpTextBox4.Text
        End Get
        Set(ByVal value As String)
            XpTextBox4.Text = value
        End Set
    End Property
    Public Property BisJahr() As String
        'RAVM-1348
        Get
            Return XpTextBox5.Text
        End Get
        Set(ByVal value As String)
            XpTextBox5.Text = value
        End Set
    End Property

    Public Property Suchbegriff2() As String
        'RAVM-1348

        Get
            ' Returning "" for the placeholder keeps it from being used as a search term, but text
            ' the user actually types as "Suchbegriff 2" is also returned as "".
            If TextBox1.Text = "Suchbegriff 2" Then
                Return ""
            Else
                Return TextBox1.Text
            End If
        End Get
        Set(ByVal value As String)
            ' The setter does not change the styling, so setting "" while unfocused leaves the box
            ' blank until it next loses focus.
            TextBox1.Text = value
        End Set
    End Property


    Private Sub setTextmitFocus()
        ' Regular black text marks real input, as opposed to the placeholder style set below.
        TextBox1.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        TextBox1.ForeColor = SystemColors.ControlText
    End Sub

    Private Sub setTextohneFocus()
        ' Italic grey text marks the box as showing the placeholder.
        TextBox1.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, Drawing.FontStyle.Italic, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        TextBox1.ForeColor = SystemColors.ControlDark
    End Sub

    Private Sub txtSuchen_GotFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles TextBox1.GotFocus
        ' Only the placeholder is cleared, so text the user typed earlier is kept when the box
        ' regains focus.
        If TextBox1.Text = "Suchbegriff 2" Then
            TextBox1.Clear()
        End If
        setTextmitFocus()
    End Sub

    Private Sub txtSuchen_LostFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles TextBox1.LostFocus
        ' Only an empty box gets the placeholder back; any other text keeps the regular style set
        ' on focus.
        If String.IsNullOrEmpty(TextBox1.Text) = True Then
            TextBox1.Text = "Suchbegriff 2"
            setTextohneFocus()
        End If

    End Sub


End Class
