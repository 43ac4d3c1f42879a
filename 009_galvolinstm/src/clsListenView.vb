''' <summary>
''' Builds the SELECT column list over tblAdressen for an address list view. Direkt and
''' AlleAdressdaten select every column with tblAdressen.*, while the other view types walk the
''' Columns collection and map each column type to a field expression or a typed empty constant,
''' aliased by its mapping name. Setting eViewType calls Columns.InitViewColumns with the new type,
''' so the type is set before CreateSelectClause is used; Columns is created on first access.
''' </summary>
Public Class clsListenView

#Region "Felder"

#Region "Scoped"

  Private _eViewType As eViewTypes = eViewTypes.Direkt
  Private _Columns As clsListenColumns

#End Region
#End Region

#Region "Eigenschaften"

#Region "Scoped"

  Public Enum eViewTypes
	Direkt = 0
	Benutzerdefiniert = 1
	AdressListe = 2
	TelefonListe = 3
	GeburtstagsListe = 4
	AehnlicheAdressenListe = 5
	AlleAdressdaten = 6
End Enum

  Public Property eViewType As eViewTypes
    Get
      Return _eViewType
    End Get
    Set(ByVal Wert As eViewTypes)
      _eViewType = Wert
      ' Runs on every assignment, even when the value is unchanged.
      Me.Columns.InitViewColumns(_eViewType)
    End Set
  End Property

  Public ReadOnly Property Columns As clsListenColumns
    Get
      If _Columns Is Nothing Then
        _Columns = New clsListenColumns
      End If
      Return _Columns
    End Get
  End Property

#End Region

#End Region

#Region "Methoden"

#Region "Scoped"

  Friend Function CreateSelectClause() As String
    Dim sSelect As String = String.Empty

    If (Me._eViewType = eViewTypes.Direkt) Or Me._eViewType = eViewTypes.AlleAdressdaten Then    '2011-04-29: alle adressfelder mit Stern -> damit automatisch indexspalte immer dabei, wenn ein feld nach einem neuen system-update einen delta-view ergibt
      sSelect = "tblAdressen.*"
      If Me._eViewType = eViewTypes.AlleAdressdaten Then
        ' Adds an empty varchar column named Vertreter after all address fields.
        sSelect &= ",CONVERT(varchar(255), '') as Vertreter"
      End If
    Else
      ' Before the loop, NewColumn is called for ctIndex and ctGUID and the returned columns are
      ' marked hidden.
      Me.Columns.NewColumn(clsListenColumns.eColTypes.ctIndex).bHidden = True
      Me.Columns.NewColumn(clsListenColumns.eColTypes.ctGUID).bHidden = True

      ' The order of the collection becomes the order of the SELECT list.
      For Each lstCol As clsListenColumn In Me.Columns
        Select Case lstCol.eColType
          Case clsListenColumns.eColTypes.ctAdrNr
            sSelect &= "tblAdressen.iAdressNummer"
          Case clsListenColumns.eColTypes.ctAdrAktVerkuepfung
            ' Column types without a tblAdressen field get constants of a fixed SQL type, so the
            ' result still has that column with a usable type.
            sSelect &= "CONVERT(smallint, 0)"
          Case clsListenColumns.eColTypes.ctAdrKzn1
            sSelect &= "tblAdressen.sAdressKennzeichen"
          Case clsListenColumns.eColTypes.ctAdrKzn2
            sSelect &= "tblAdressen.sAdressKennzeichen2"
          Case clsListenColumns.eColTypes.ctAdrName
            sSelect &= "tblAdressen.sNachname"
          Case clsListenColumns.eColTypes.ctAdrVorname
            sSelect &= "tblAdressen.sVorname"
          Case clsListenColumns.eColTypes.ctAdrNameVorname
            sSelect &= "tblAdressen.sNachname + ', ' + tblAdressen.sVorname"
          Case clsListenColumns.eColTypes.ctAdrGeburtstag
            sSelect &= "CONVERT(CHAR(10), tblAdressen.dtGeburtstag, 104)"
          Case clsListenColumns.eColTypes.ctAdrStrasse
            sSelect &= "tblAdressen.[sStraße]"
          Case clsListenColumns.eColTypes.ctAdrOrt
            sSelect &= "tblAdressen.sOrt"
          Case clsListenColumns.eColTypes.ctAdrPLZ
            sSelect &= "tblAdressen.sPLZ"
          Case clsListenColumns.eColTypes.ctAdrTelefon
            sSelect &= "tblAdressen.sTelefon"
          Case clsListenColumns.eColTypes.ctAdrTelefon2
            sSelect &= "tblAdressen.sTelefon2"
          Case clsListenColumns.eColTypes.ctAdrFax
            sSelect &= "tblAdressen.sTelefax"
          Case clsListenColumns.eColTypes.ctAdrMobil
            sSelect &= "tblAdressen.sMobiltelefon"
          Case clsListenColumns.eColTypes.ctAdrEMail
            sSelect &= "tblAdressen.sEMail"
          Case clsListenColumns.eColTypes.ctAdrHomepage
            sSelect &= "tblAdressen.sHomepage"
          Case clsListenColumns.eColTypes.ctAdrZusatz
            sSelect &= "tblAdressen.sAdresszusatz"
          Case clsListenColumns.eColTypes.ctAdrBankverbdg
            sSelect &= "CONVERT(varchar(255), '')"
          Case clsListenColumns.eColTypes.ctAdrVertreter
            sSelect &= "CONVERT(varchar(255), '')"
          Case clsListenColumns.eColTypes.ctAdrAnsprecher
            sSelect &= "CONVERT(varchar(255), '')"
          Case clsListenColumns.eColTypes.ctIndex
            sSelect &= "tblAdressen.iAdressNummer"
          Case clsListenColumns.eColTypes.ctGUID
            sSelect &= "tblAdressen.GUIDAdresse "
          Case clsListenColumns.eColTypes.ctBankVerbdgID
            sSelect &= "CONVERT(int, 0)"
          ' The range covers every enum value from ctBankVerbdgIBAN to ctBankVerbdgBank by numeric
          ' value.
          Case clsListenColumns.eColTypes.ctBankVerbdgIBAN To clsListenColumns.eColTypes.ctBankVerbdgBank
            sSelect &= "CONVERT(varchar(255), '')"
          Case clsListenColumns.eColTypes.ctBankStandard
            sSelect &= "CONVERT(bit, 0)"
          Case clsListenColumns.eColTypes.ctAnsprecherID
            sSelect &= "CONVERT(int, 0)"
          ' Any other column type yields an empty varchar(1).
          Case Else
            sSelect &= "CONVERT(varchar(1), '')"
        End Select
        ' Without a mapping name the expression is left unaliased.
        If lstCol.sMappingName.Length > 0 Then
          sSelect &= " AS [" & lstCol.sMappingName & "]"
        End If
        sSelect &= ", "
      Next

      ' Removes the separator after the last column; an empty collection leaves "".
      If sSelect.EndsWith(", ") Then sSelect = sSelect.Substring(0, sSelect.Length - 2)
    End If

    Return sSelect
  End Function

#End Region

#End Region

End Class
