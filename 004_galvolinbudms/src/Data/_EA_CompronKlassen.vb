' Provides two lookups for the insurance side of the web file. SchadenSparten is a fixed table of
' insurance lines keyed by three-digit number, in which the manager mode decides which lines are
' active. VersicherungsListe finds an insurer's name by numeric id in GDV.xml under the network
' path.
Imports System.Runtime.InteropServices
Imports galvolin.common.ramain
Imports Selvolio.Central.Ui.Dialogs
Imports galvolin.common.contracts
Imports talrevik.central.trace.utility
Imports Selvolio.EAkte.WebAkte.HelperServiceInterfaces
Imports Selvolio.EAkte.WebAkte.HelperServiceInterfaces.DataContracts
Namespace Data

    ''' <summary>
    ''' Keyed by the line number string, so each number can appear once. A repeated key would make
    ''' Add throw ArgumentException during construction.
    ''' </summary>
    Friend Class SchadenSparten
        Inherits Dictionary(Of String, Schadensparte)
        Public Class Schadensparte
            Public ReadOnly Property Nr As String
            Public ReadOnly Property Sparte As String
            Public ReadOnly Property Aktiv As Boolean
            Public Sub New(Nr As String, Sparte As String, Ativ As Boolean)
                Me.Nr = Nr
                Me.Sparte = Sparte
                Me.Aktiv = Ativ
            End Sub
        End Class
        Public Sub New(ManagerMode As WebAkte.EnumManagerMode)
            Call InitSchadensparten(ManagerMode)
        End Sub
        ''' <summary>
        ''' Only the active flag depends on the mode. In Schadenmanager mode, 051, 052, 053 and 059
        ''' are active. In Rechtschutzmanager mode, only 070 is active. In any other mode, none are.
        ''' Every entry is added in every mode.
        ''' </summary>
        Private Sub InitSchadensparten(eMode As WebAkte.EnumManagerMode)
            AddItem("030", "Allgemeine Unfallversicherung", False)
            AddItem("040", "Allgemeine Haftpflichtversicherung", False)
            AddItem("051", "Kraftfahrthaftpflichtversicherung", eMode = WebAkte.EnumManagerMode.Schadenmanager)
            AddItem("052", "Fahrzeugvollversicherung", eMode = WebAkte.EnumManagerMode.Schadenmanager)
            AddItem("053", "Fahrzeugteilversicherung", eMode = WebAkte.EnumManagerMode.Schadenmanager)
            AddItem("054", "Kraftfahrtunfallversicherung", False)
            AddItem("059", "Sonstige Kfz-Versicherung", eMode = WebAkte.EnumManagerMode.Schadenmanager)
            AddItem("080", "Feuerversicherung", False)
            AddItem("090", "Einbruchsdiebstahl- und Raubversicherung", False)
            AddItem("100", "Leitungswasser-Versicherung", False)
            AddItem("110", "Glasversicherung", False)
            AddItem("120", "Sturmversicherung", False)
            AddItem("130", "Verbundene Hausratversicherung", False)
            AddItem("140", "Verb. Wohngebäudeversicherung", False)
            AddItem("150", "Hagelversicherung", False)
            AddItem("160", "Tierversicherung", False)
            AddItem("170", "Technische Versicherung", False)
            AddItem("180", "Einhaitsversicherung", False)
            AddItem("290", "Sonstige Schadenversicherung", False)
            ' Added last, so it comes after 290 in the order the entries were added.
            AddItem("070", "Rechtschutzversicherung", eMode = WebAkte.EnumManagerMode.Rechtschutzmanager)
        End Sub

        Private Sub AddItem(sNr As String, sSparte As String, bAktiv As Boolean)
            MyBase.Add(sNr, New Schadensparte(sNr, sSparte, bAktiv))
        End Sub
    End Class


    Friend Class VersicherungsListe

        ''' <summary>
        ''' Returns String.Empty when the file is missing or no node matches. Otherwise it returns
        ''' the name of the first versicherung node whose id equals ID. The file is read again on
        ''' every call.
        ''' </summary>
        Public Function getVersicherung(ByVal ID As Integer) As String
            Dim xmlDoc As New Xml.XmlDocument
            Dim Containername As String = String.Empty
            Dim GDVPath As String = System.IO.Path.Combine(RARuntime.Instance.RAPlatz.sNetRAPath, "Benutzer\GDV.xml")
            Dim nodes As Xml.XmlNodeList

            ' RAFileExist reports a found file with a nonzero value, so a missing GDV.xml skips
            ' the lookup.
            If RARuntime.Instance.RAFileExist(GDVPath) <> 0 Then
                xmlDoc.Load(GDVPath)
                nodes = xmlDoc.SelectNodes("//xml/getVersicherungsListe/Versicherungsliste/versicherung")

                If nodes IsNot Nothing Then
                    For Each node As Xml.XmlNode In nodes
                        ' Stops at the first match, so if several nodes share an id, the earliest
                        ' one in document order wins.
                        If ID = node.getXMLNodeAttribute("id", "0").RAToInteger Then
                            Containername = node.getXMLNodeAttribute("name", Nothing).XMLtoString
                            Exit For
                        End If
                    Next
                End If
            End If
            nodes = Nothing
            Return Containername
        End Function
    End Class


End Namespace
