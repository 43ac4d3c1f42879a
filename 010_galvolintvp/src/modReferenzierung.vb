' Reads XML register notices from a folder into a COM-visible list of HRAItem records.
' HRACollection.Fill deserializes each *.xml file into XJustiz_Daten through XmlFunctions. For
' each file that returns 0, it appends an HRAItem with the document number taken from the file
' name, the notice type, the legal entity's name, a status and the path. ReferenzItem is a
' separate holder that pairs a participant type with an address number and a reference address
' number.
Imports galvolin.stm

Friend Class ReferenzItem

    Private mBeteiligtenart As galvolin.stm.RABeteiligtenArt
    Private mAdressnummer As Integer
    Private mReferenzAdressnummer As Integer


    Sub New(ByVal beteiligtenArt As RABeteiligtenArt, ByVal adressNummer As Integer, ByVal referenzAdressNummer As Integer)
        Me.Adressnummer = adressNummer
        Me.BeteiligtenArt = beteiligtenArt
        Me.ReferenzAdressnummer = referenzAdressNummer
    End Sub

    Public Property BeteiligtenArt As RABeteiligtenArt
        Set(ByVal value As RABeteiligtenArt)
            mBeteiligtenart = value
        End Set
        Get
            BeteiligtenArt = mBeteiligtenart
        End Get
    End Property

    Public Property Adressnummer As Integer
        Set(ByVal value As Integer)
            mAdressnummer = value
        End Set
        Get
            Adressnummer = mAdressnummer
        End Get
    End Property

    Public Property ReferenzAdressnummer As Integer
        Set(ByVal value As Integer)
            mReferenzAdressnummer = value
        End Set
        Get
            ReferenzAdressnummer = mReferenzAdressnummer
        End Get
    End Property
End Class

<ComClass(HRAItem.ClassId, HRAItem.InterfaceId, HRAItem.EventsId), _
System.Runtime.InteropServices.ProgId("SELVOLIO.NET.WIN.EHR.HRAItem")> _
Public Class HRAItem

#Region "COM GUIDs"
    ''' <summary>
    ''' ComClass uses these three constants as the COM class, interface and event interface
    ''' identifiers, so changing them changes the identity that registered COM clients bind to.
    ''' </summary>
    Public Const ClassId As String = "4463E269-15AB-46c3-9733-1B1388BD604A"
    Public Const InterfaceId As String = "8C45C8F4-17D7-49b5-8842-2412E7FFFB6F"
    Public Const EventsId As String = "C9ADABB0-5A9D-4f39-A921-A0731D31FD18"
#End Region
    Private _UrkundenNr As String
    Private _AktenNr As String


    Private _Rechtstraeger As String
    Private _Mitteilungsart As String
    Private _Status As Integer
    Private _File As String

    Public Property UrkundenNr As String
        Get
            UrkundenNr = _UrkundenNr
        End Get
        Set(value As String)
            ' Keeps only the text after the last backslash; with no backslash LastIndexOf gives
            ' -1, so the whole string is kept, and a Nothing value throws here. Example:
            ' "D:\in\HRA_12_3.xml" becomes "HRA/12/3".
            value = value.Substring(value.LastIndexOf("\") + 1)
            value = value.Replace("_", "/")
            value = value.Replace(".xml", "")
            _UrkundenNr = value
        End Set
    End Property

    Public Property AktenNr As String
        Get
            AktenNr = _AktenNr
        End Get
        Set(value As String)
            _AktenNr = value
        End Set
    End Property

    Public Property Rechtstraeger As String
        Get
            Rechtstraeger = _Rechtstraeger
        End Get
        Set(value As String)
            _Rechtstraeger = value
        End Set
    End Property

    Public Property Mitteilungsart As String
        Get
            Mitteilungsart = _Mitteilungsart
        End Get
        Set(value As String)
            _Mitteilungsart = value
        End Set
    End Property

    Public Property Status As Integer
        Get
            Status = _Status
        End Get
        Set(value As Integer)
            _Status = value
        End Set
    End Property
    Public Property File As String
        Get
            File = _File
        End Get
        Set(value As String)
            _File = value
        End Set
    End Property
End Class

<ComClass(HRACollection.ClassId, HRACollection.InterfaceId, HRACollection.EventsId),
System.Runtime.InteropServices.ProgId("SELVOLIO.NET.WIN.EHR.HRACollection")> _
Public Class HRACollection
    Inherits ArrayList

#Region "COM GUIDs"
    Public Const ClassId As String = "DA694FE7-3589-486f-B55F-A5EF238C34C1"
    Public Const InterfaceId As String = "951332C7-BFFB-428C-A922-5D4B16F24AAD"
    Public Const EventsId As String = "1913AF8A-5225-4d99-89BB-1CD259227810"
#End Region

    ''' <summary>
    ''' Appends to the existing contents without clearing them, so calling it twice for the same
    ''' folder lists each file twice; a missing folder leaves the list unchanged.
    ''' </summary>
    Public Sub Fill(ByVal sPath As String)

        Dim xml As New XmlFunctions
        If IO.Directory.Exists(sPath) Then
            ' Only the given folder is searched, not its subfolders.
            Dim files() As String = IO.Directory.GetFiles(sPath, "*.xml")
            For i As Integer = files.GetLowerBound(0) To files.GetUpperBound(0)
                ' A fresh XJustiz_Daten for each file keeps data read from one file out of the
                ' next.
                Dim xjustiz As New XJustiz_Daten
                xml.Path = files(i)
                ' Files whose deserialization returns anything other than 0 are skipped and
                ' produce no item.
                If xml.xml_deserialize(xjustiz) = 0 Then

                    Dim item As HRAItem = Me.Add
                    ' The UrkundenNr setter strips the directory again and also removes ".xml", so
                    ' the stored value is the bare file name with underscores turned into slashes.
                    item.UrkundenNr = files(i).Substring(files(i).LastIndexOf("\") + 1).Replace("_", "/")

                    item.AktenNr = "??"
                    ' Only the first register entry supplies the notice type; with no entries
                    ' Mitteilungsart stays Nothing.
                    If xjustiz.Fachdaten_RegisterCollection.Count > 0 Then
                        item.Mitteilungsart = xjustiz.Fachdaten_RegisterCollection(0).Mitteilungsart.Value
                    End If

                    For Each Beteiligter As XKernDaten.Beteiligung In xjustiz.Grunddaten.Verfahrensdaten.BeteiligungCollection
                        For Each Rolle As XKernDaten.Rolle In Beteiligter.RolleCollection
                            ' Every role of every participant is checked and a later match
                            ' overwrites an earlier one, so the last "Rechtsträger" in collection
                            ' order wins; with no match Rechtstraeger stays Nothing.
                            If Rolle.Rollenbezeichnung.Bezeichnung = "Rechtsträger" Then
                                item.Rechtstraeger = Beteiligter.Beteiligter.Organisation.Bezeichnung.Bezeichnung_Aktuell
                            End If
                        Next
                    Next


                    ' Every item built by Fill gets status 1.
                    item.Status = 1
                    item.File = files(i)
                    item = Nothing
                End If

            Next

        End If

    End Sub

    Public Shadows ReadOnly Property Count() As Integer
        Get
            Count = MyBase.Count
        End Get
    End Property

    Private Shadows Function Add(ByVal obj As HRAItem) As HRAItem
        MyBase.Add(obj)
        Add = obj
    End Function

    ''' <summary>
    ''' Creates an empty HRAItem, stores it and returns the same reference, which Fill then fills in
    ''' place.
    ''' </summary>
    Private Shadows Function Add() As HRAItem
        Add = Add(New HRAItem)
    End Function

    Private Shadows Sub Insert(ByVal index As Integer, ByVal obj As HRAItem)
        MyBase.Insert(index, obj)
    End Sub

    Private Shadows Sub Remove(ByVal obj As HRAItem)
        MyBase.Remove(obj)
    End Sub

    Public Shadows Property Item(ByVal index As Integer) As HRAItem
        Get
            ' CType throws InvalidCastException if the stored element is not an HRAItem, and an
            ' index outside 0 to Count-1 throws from ArrayList.
            Item = CType(MyBase.Item(index), HRAItem)
        End Get
        Set(ByVal Value As HRAItem)
            MyBase.Item(index) = Value
        End Set
    End Property
End Class
