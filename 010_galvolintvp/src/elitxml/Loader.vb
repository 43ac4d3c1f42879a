Imports System.Resources
Imports System.Xml
Imports System.Xml.Serialization
Imports System.IO.Compression
Imports System.Collections.Generic
Imports Selvolio.Central.UI.EAFileBrowser
Imports Selvolio.Office.Backstage

Namespace elitxml
Public Class Loader
#Region "Private Konstanten"

    Private Const ZIP_FILE_ID_BYTES As Integer = 4

    ''' <summary>
    ''' Gibt die Versionsnummern zurück, mit der in dieser Ergehungschicht 
    ''' gearbeitet werden kann. 
    ''' </summary>
    ''' <value>String, leserlicher Versionstext (Vx.y.z)</value>
    Public Shared ReadOnly Property AllowedElitXMLVersions() As List(Of String)
        Get
            Dim _verlist As New List(Of String)(New String() {"V1.4.3", "V2.0.0", "V2.2.2", "V3.0.3", "V3.0.4"})
            Return _verlist
        End Get
    End Property

    ''' <summary>
    ''' Gibt zurück, die Default-Version mit welcher ein Dokument erstellt wird, mit dem das VerfahrensObjekt arbeitet. 
    ''' </summary>
    ''' <value>String, leserlicher Versionstext (Vx.y.z)</value>
    Public Shared ReadOnly Property DefaultVersionElitXML() As String
        Get
            Return "V3.0.4"
        End Get
    End Property

    ''zipfiledateiname is constant 
    Private Const DOKMGR_ZIP_FILENAME As String = "dokumentenliste.xml"

#End Region
End Class
End Namespace
