''' <summary>
''' Collection mit den Klassen (clsBankverbindung) der Bankverbidnung
''' </summary>
Public Class colBankverbindung
    Inherits List(Of clsBankverbindung)

    ''' <summary>
    ''' fügt der Buchgsverbindung eine neue hinzu, und gibt die Verbindung zurück
    ''' </summary>
    ''' <param name="Bankverbindung">Klasse mit den neuen Werten</param>
    Public Function AddCls(ByRef Bankverbindung As clsBankverbindung) As clsBankverbindung

        ' Liste durchlaufen und checken, ob Eintrag schon vorhanden ist
        Dim blnVorhanden As Boolean
        ' Declared outside the loop so that after Exit For it still holds the matching entry,
        ' which is then returned.
        Dim clsbankvtmp As clsBankverbindung = Nothing
        blnVorhanden = False

        For Each clsbankvtmp In Me.ToList

            With clsbankvtmp
                ' A match with a bank name needs equal bank name, Bankleitzahl and Kontonummer.
                ' That alone is enough when the incoming entry has a Bankleitzahl or Kontonummer
                ' but neither IBAN nor BIC. Otherwise the IBAN must also match, and so must the
                ' mandate reference while bMandatsRefNrPruefen is True. Without a bank name, only
                ' the IBAN and mandate reference are compared. Reading sIBAN and sBIC here can
                ' derive values on both objects.
                If Len(Bankverbindung.sBankname) > 0 Then

                    If .sBankname = Bankverbindung.sBankname AndAlso .sBankleitzahl = Bankverbindung.sBankleitzahl AndAlso .sKontonummer = Bankverbindung.sKontonummer Then

                        If Len(Bankverbindung.sBankleitzahl) = 0 And Len(Bankverbindung.sKontonummer) = 0 Then
                            If ((Not Bankverbindung.bMandatsRefNrPruefen) Or .sMandatsRefNr = Bankverbindung.sMandatsRefNr) AndAlso .sIBAN = Bankverbindung.sIBAN Then
                                blnVorhanden = True
                            End If
                        ElseIf Len(Bankverbindung.sIBAN) = 0 AndAlso Len(Bankverbindung.sBIC) = 0 Then
                            blnVorhanden = True
                        Else
                            If ((Not Bankverbindung.bMandatsRefNrPruefen) Or .sMandatsRefNr = Bankverbindung.sMandatsRefNr) AndAlso .sIBAN = Bankverbindung.sIBAN Then
                                blnVorhanden = True
                            End If
                        End If

                    End If
                Else
                    If ((Not Bankverbindung.bMandatsRefNrPruefen) Or .sMandatsRefNr = Bankverbindung.sMandatsRefNr) AndAlso .sIBAN = Bankverbindung.sIBAN Then
                        blnVorhanden = True
                    End If
                End If

                If blnVorhanden = True Then Exit For

            End With
        Next

        If blnVorhanden = True Then
            ' On a match the existing entry is returned; nothing is added and bGeändert is left
            ' unchanged.
            Return clsbankvtmp
        End If

        ' wurde eine Standard-Bankverbindung uebergeben und gibt es bereits einen Std - neue nicht als Std uebernehmen
        If Bankverbindung.bStandardwert Then
            Dim clsBVtmpLoop As clsBankverbindung = Nothing
            For Each clsBVtmpLoop In Me.ToList
                If clsBVtmpLoop.bStandardwert Then
                    Bankverbindung.bStandardwert = False
                    Exit For
                End If
            Next
        End If

        Dim clsBVtmp As New clsBankverbindung
        With clsBVtmp
            .sBankname = Bankverbindung.sBankname
            .sBankleitzahl = Bankverbindung.sBankleitzahl
            .sKontonummer = Bankverbindung.sKontonummer
            .bStandardwert = Bankverbindung.bStandardwert
            .sBankOrt = Bankverbindung.sBankOrt
            .sKontoinhaber = Bankverbindung.sKontoinhaber
            .bHauptEintrag = Bankverbindung.bHauptEintrag
            ' Reading the source's sIBAN and sBIC may first derive them from Bankleitzahl and
            ' Kontonummer; the copy receives the results through its setters.
            .sIBAN = Bankverbindung.sIBAN
            .sBIC = Bankverbindung.sBIC
            .sBemerkung = Bankverbindung.sBemerkung
            .sMandatsRefNr = Bankverbindung.sMandatsRefNr
            .sMandatsDatum = Bankverbindung.sMandatsDatum
            .bFirmenlastschrift = Bankverbindung.bFirmenlastschrift
        End With
        m_bGeändert = True
        ' Für DB-Zurückschreibung merken
        Me.Add(clsBVtmp)
        ' Returns the new copy, not the argument.
        Return clsBVtmp
    End Function

    Private m_bGeändert As Boolean
    Public Property bGeändert() As Boolean
        Get
            bGeändert = m_bGeändert
        End Get
        Set(ByVal Value As Boolean)
            m_bGeändert = Value
        End Set
    End Property

    ''' <summary>
    ''' gibt die zu verwendende Bankverbindung zurück
    ''' </summary>        
    Public Function StandardBankVerbindung() As clsBankverbindung

        Dim bvTemp As clsBankverbindung = Nothing

        ' Returns the first entry with bStandardwert. With no default, the loop variable still
        ' holds the last entry, so entries A, B, C give C. An empty list gives Nothing.
        For Each bvTemp In Me.ToList
            If bvTemp.bStandardwert Then
                StandardBankVerbindung = bvTemp
                Return StandardBankVerbindung
            End If
        Next
        StandardBankVerbindung = bvTemp
    End Function

    Public Sub New()

    End Sub

End Class
