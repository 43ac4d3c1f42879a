' Holds the values for a single letter, namely the recipient address number, the subject choice,
' the target E-file subfolder and whether the invoice column may be shown, and reports changes
' through INotifyPropertyChanged. Each setter stores the value and raises PropertyChanged with its
' own name only when the value differs from the current one.
Imports System.ComponentModel
Imports System.Runtime.CompilerServices
Imports Selvolio.ZV.Core

Namespace Uebersendungsanschreiben

Public Class UebersendungsanschreibenValues
    Implements INotifyPropertyChanged

    Private _AdressnummerEmpfaenger As Integer
    Public Property AdressnummerEmpfaenger As Integer
        Get
            Return Me._AdressnummerEmpfaenger
        End Get
        Set(value As Integer)
            ' A recipient that is not yet set stays 0, and assigning 0 again raises nothing.
            If Not Equals(Me._AdressnummerEmpfaenger, value) Then
                Me._AdressnummerEmpfaenger = value
                Me.NotifyPropertyChanged()
            End If
        End Set
    End Property

    Private _Betreffauswahl As Betreffauswahl
    Public Property Betreffauswahl As Betreffauswahl
        Get
            Return Me._Betreffauswahl
        End Get
        Set(ByVal value As Betreffauswahl)
            If Not Equals(Me._Betreffauswahl, value) Then
                Me._Betreffauswahl = value
                Me.NotifyPropertyChanged()
            End If
        End Set
    End Property

    Private _UnterordnerEakteId As String
    ''' <summary>
    ''' Ist der Zielunterordner der Uebersendung in der E-Akte
    ''' </summary>
    ''' <value>The unterordner eakte identifier.</value>
    Public Property UnterordnerEakteId As String
        Get
            Return Me._UnterordnerEakteId
        End Get
        Set(value As String)
            If Not Equals(Me._UnterordnerEakteId, value) Then
                Me._UnterordnerEakteId = value
                Me.NotifyPropertyChanged()
            End If
        End Set
    End Property

    ''' <summary>
    ''' Unlike the other fields, this one starts as True, so the Rechnung an Mandant column is
    ''' offered until a caller switches it off. Setting True on a fresh instance therefore raises no
    ''' event.
    ''' </summary>
    Private _CanHaveRechnungAnMandant As Boolean = True


    ''' <summary>
    ''' Propterty gibt darueber Auskunft, ob die "Rechnung an Mandant" Spalte
    ''' eingeblendet werden kann. 
    ''' </summary>
    ''' <value><c>True</c> spalte <c>Rechnung an Mandant</c> kann eingeblendet werden</value>
    Public Property CanHaveRechnungAnMandant As Boolean
        Get
            Return Me._CanHaveRechnungAnMandant
        End Get
        Set(value As Boolean)
            If Not Equals(Me._CanHaveRechnungAnMandant, value) Then
                Me._CanHaveRechnungAnMandant = value
                Me.NotifyPropertyChanged()
            End If
        End Set
    End Property

    Public Event PropertyChanged As PropertyChangedEventHandler Implements INotifyPropertyChanged.PropertyChanged


    ''' <summary>
    ''' CallerMemberName supplies the name of the calling property, which is the name that bindings
    ''' match on.
    ''' </summary>
    Private Sub NotifyPropertyChanged(<CallerMemberName> Optional name As String = "")
        RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs(name))
    End Sub
End Class
End Namespace
