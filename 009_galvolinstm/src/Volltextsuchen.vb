''' <summary>
''' Defines two enums and one search helper. eArtVerknuepfung picks the link between the two search
''' terms. In sepType the combined values are sums of single bits: spaces 1, symbols 2,
''' ctrlCharacters 4 and digits 8, so spacesSymbolsAndCtrl is 1+2+4=7, and userDefined shares 0 with
''' specialSep. suchen copies its arguments into a new Volltextsuche form, maps Und to the first
''' radio button and Oder to the second, and always clears XpCheckButton6. It then calls the search
''' button handler directly with a dummy sender, triggers the "Ausblenden" toolbar action and only
''' then shows the form modally. It returns True after the dialog closes and False if any of these
''' steps throws.
''' </summary>
Friend Class Volltextsuchen

    Friend Enum eArtVerknuepfung
        Und
        Oder
    End Enum
	
	Friend Enum sepType As Integer
		
        specialSep = 0
        spacesOnly = 1 'Trenner = Space und Microkommata
        spacesAndSymbols = 3 'Trenner  = Space und Symbole
        spacesSymbolsAndCtrl = 7 'Trenner  = Space, Symbole und Steuerzeichen
        spacesSymbolsCtrlAndDigits = 15 'Trenner  = Space, Symbole, Steuerzeichen und Ziffern
        userDefined = specialSep
        spaces = 1
        symbols = 2
        ctrlCharacters = 4
        digits = 8
		
	End Enum
	
	
	Friend Function suchen(ByVal Suchbegriff1 As String, Optional ByVal bSucheInAdressen As Boolean = False, Optional ByVal bSucheInAkten As Boolean = False, Optional ByVal suchbegriff2 As String = "", Optional ByVal ArtVerknuepfung As eArtVerknuepfung = eArtVerknuepfung.Und, Optional ByVal bGross_Klein As Boolean = False, Optional ByVal bGanzesWord As Boolean = False, Optional ByVal bMitGO As Boolean = False, Optional ByVal JahrgangVon As String = "", Optional ByVal JahrgangBis As String = "", Optional ByVal bMitabgelegtenAkten As Boolean = False) As Boolean
        Try
            Dim DAs_Form_volltextsuche As New Volltextsuche
            DAs_Form_volltextsuche.XpTextBox1.Text = Suchbegriff1
            DAs_Form_volltextsuche.XpTextBox2.Text = suchbegriff2
            DAs_Form_volltextsuche.XpTextBox4.Text = JahrgangVon
            DAs_Form_volltextsuche.XpTextBox5.Text = JahrgangBis

            If ArtVerknuepfung = eArtVerknuepfung.Und Then
                DAs_Form_volltextsuche.XpRadioButton1.Checked = True
            Else
                DAs_Form_volltextsuche.XpRadioButton2.Checked = True
            End If
            DAs_Form_volltextsuche.XpCheckButton4.Checked = bGross_Klein
            DAs_Form_volltextsuche.XpCheckButton5.Checked = bGanzesWord
            DAs_Form_volltextsuche.XpCheckButton2.Checked = bSucheInAdressen
            DAs_Form_volltextsuche.XpCheckButton3.Checked = bMitGO
            DAs_Form_volltextsuche.XpCheckButton1.Checked = bSucheInAkten
            DAs_Form_volltextsuche.XpCheckButton7.Checked = bMitabgelegtenAkten
            DAs_Form_volltextsuche.XpCheckButton6.Checked = False
            Dim ea As EventArgs = New System.EventArgs
            Dim sender As System.Object = New System.Object
            DAs_Form_volltextsuche.XpButton1_Click(sender, ea)
            Dim te As New galvolin.ui.XPToolBar.XPToolBarClickEventArgs
            te.sToolName = "Ausblenden"
            DAs_Form_volltextsuche.XpToolBar2_ButtonClick(sender, te)
            DAs_Form_volltextsuche.ShowDialog()
            DAs_Form_volltextsuche = Nothing
            Return True
        Catch ex As Exception
            Return False
        End Try
	End Function

End Class
