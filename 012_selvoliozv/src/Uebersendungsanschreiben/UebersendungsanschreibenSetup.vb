' Holds the options for one transmittal letter run and notifies bindings when any of them changes.
' Each setter compares the new value with the stored one and raises PropertyChanged only on a real
' change. The event fires after the field is updated, so handlers read the new value, and
' assigning the same value again stays silent. The property name in the event comes from
' CallerMemberName, so NotifyPropertyChanged must be called from inside the setter it reports.
Imports System.ComponentModel
Imports System.Runtime.CompilerServices
Imports selvolio.zv.EVersand

Namespace Uebersendungsanschreiben

Public Class UebersendungsanschreibenSetup
    Implements INotifyPropertyChanged

    ''' <summary>
    ''' Fields start at their type defaults: False for the flags, Nothing for the strings, and the
    ''' zero value for Ausgabeart.
    ''' </summary>
    Private _RechnungAnMandant As Boolean

    Public Property RechnungAnMandant As Boolean
        Get
            Return Me._RechnungAnMandant
        End Get
        Set(value As Boolean)
            ' The shared Equals compares the boxed values, so assigning an equal Boolean never
            ' triggers a notification.
            If Not Equals(Me._RechnungAnMandant, value) Then
                Me._RechnungAnMandant = value
                Me.NotifyPropertyChanged()
            End If
        End Set
    End Property

    Private _MitGiroCode As Boolean

    Public Property MitGiroCode As Boolean
        Get
            Return Me._MitGiroCode
        End Get
        Set(value As Boolean)
            If Not Equals(Me._MitGiroCode, value) Then
                Me._MitGiroCode = value
                Me.NotifyPropertyChanged()
            End If
        End Set
    End Property

    Private _BuchenInOpListe As Boolean
    ''' <summary>
    ''' Gibt an, ob die generierte Übersendung später automatisch in die Opl
    ''' gebucht werden soll.
    ''' </summary>
    ''' <value><c>True</c> for bucht in OPL</value>
    Public Property BuchenInOpListe As Boolean
        Get
            Return Me._BuchenInOpListe
        End Get
        Set(value As Boolean)
            If Not Equals(Me._BuchenInOpListe, value) Then
                Me._BuchenInOpListe = value
                Me.NotifyPropertyChanged()
            End If
        End Set
    End Property

    Private _OpKennzeichen As String

    Public Property OpKennzeichen As String
        Get
            Return Me._OpKennzeichen
        End Get
        Set(value As String)
            ' For strings, Nothing and an empty string are not equal here, so setting "" over
            ' Nothing raises an event.
            If Not Equals(Me._OpKennzeichen, value) Then
                Me._OpKennzeichen = value
                Me.NotifyPropertyChanged()
            End If
        End Set
    End Property

    Private _DruckeUeberweisungstraeger As Boolean

    Public Property DruckeUeberweisungstraeger As Boolean
        Get
            Return Me._DruckeUeberweisungstraeger
        End Get
        Set(value As Boolean)
            If Not Equals(Me._DruckeUeberweisungstraeger, value) Then
                Me._DruckeUeberweisungstraeger = value
                Me.NotifyPropertyChanged()
            End If
        End Set
    End Property

    Private _Ausgabeart As EVersandUtils.AusgabeartEnum
    Public Property Ausgabeart As EVersandUtils.AusgabeartEnum
        Get
            Return Me._Ausgabeart
        End Get
        Set(value As EVersandUtils.AusgabeartEnum)
            If Not Equals(Me._Ausgabeart, value) Then
                Me._Ausgabeart = value
                Me.NotifyPropertyChanged()
            End If
        End Set
    End Property

    Private _Textbaustein As String
    Public Property Textbaustein As String
        Get
            Return Me._Textbaustein
        End Get
        Set(value As String)
            If Not Equals(Me._Textbaustein, value) Then
                Me._Textbaustein = value
                Me.NotifyPropertyChanged()
            End If
        End Set
    End Property

    Private _Grussformel As String
    Public Property Grussformel As String
        Get
            Return Me._Grussformel
        End Get
        Set(value As String)
            If Not Equals(Me._Grussformel, value) Then
                Me._Grussformel = value
                Me.NotifyPropertyChanged()
            End If
        End Set
    End Property

    Public Event PropertyChanged As PropertyChangedEventHandler Implements INotifyPropertyChanged.PropertyChanged

    ''' <summary>
    ''' Callers omit the argument, and the compiler fills in the name of the calling property, for
    ''' example MitGiroCode from inside that setter.
    ''' </summary>
    Private Sub NotifyPropertyChanged(<CallerMemberName> Optional name As String = "")
        RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs(name))
    End Sub
End Class
End Namespace
