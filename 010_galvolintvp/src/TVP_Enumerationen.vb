' Enumerations and one small structure used across the library. System.Xml.Serialization supplies
' the XmlEnum attributes that fix the XML names of the Referenzart values.
Imports System.Xml.Serialization

''' <summary>
''' The values are distinct powers of two, so columns combine by Or. For example, Datei Or Datum Or
''' Signatur is 1 + 8 + 256 = 265, and a test uses And against a single flag.
''' </summary>
<Flags()>
Public Enum GridColumnType As Integer
    Datei = 1
    DokArt = 2
    Bemerkung = 4
    Datum = 8
    Stichtag = 16
    Druck = 32
    Status = 64
    Kopien = 128
    Signatur = 256
End Enum

Friend Enum IniItemTypeEnum As Integer
    GetKeys = 0
    GetValues = 1
    GetKeysAndValues = 2
End Enum

<Serializable()>
Public Enum Referenzart As Integer
    ''' <summary>
    ''' XmlSerializer writes the XmlEnum name, so the XML stays the same even if the member is
    ''' renamed.
    ''' </summary>
    <XmlEnum(Name:="XDOMEA")>
    XDOMEA = 0
    <XmlEnum(Name:="XJustiz")>
    XJustiz = 1
End Enum

<Serializable()>
Public Enum Referenzart2 As Integer
    <XmlEnum(Name:="XDOMEA")>
    XDOMEA = 0
    <XmlEnum(Name:="XJustiz")>
    XJustiz = 1
End Enum

<Obsolete("Verwende talrevik.rae.communication.elrev.dll")>
Public Enum SignaturLevel As Integer
    Qualifiziert = 0
    Fortgeschritten = 1
    KeineSignatur = 2
End Enum

''' <summary>
''' Pairs an Integer number with a string value. Friend keeps it inside this assembly.
''' </summary>
Friend Structure TParameter
    Public Number As Integer
    Public value As String
End Structure

Public Enum Vertraulichkeitssperre As Integer
    Nicht_geprueft = 0
    Nicht_verfuegbar = 1
    Nicht_eingerichtet = 2
    Pruefung_fehlerhaft = 3
    Eingerichtet_berechtigt = 4
    Geprueft_berechtigt = 5
    Eingerichtet_nicht_berechtigt = 6
End Enum

''' <summary>
''' Actions of EGVP.DoAction/EGVP3.DoAction: 1 signs, 2 signs and sends, 3 writes the ZIP.
''' </summary>
Public Enum MessageActions As Integer
    writeNoSend = 1
    writeAndSend = 2
    writeZIPNoSend = 3
End Enum

''' <summary>
''' Frame of the EGVP controls (their FrameStyle property); fsNone draws none.
''' </summary>
Public Enum FrameStyleType As Integer
    fsNone = 0
End Enum
