' Describes one configurable OCR engine setting with a name, a display name, a value type, a
' default and an optional list of choices. The current value is not kept in the object: Value
' reads and writes it through RMEnvironment.OcrSettingsProvider, keyed by the owning engine and
' the setting name. The owning engine is held by a weak reference, so a setting does not keep its
' engine alive even though the engine lists its settings. Once that engine has been collected,
' reading or writing Value throws. Setting Value raises PropertyChanged so that bound views
' refresh.
Imports System.ComponentModel
Imports galvolin.common
Imports System.Collections.Generic

Public Class OcrEngineSetting
    Implements INotifyPropertyChanged

    Sub New(iOcrEngineInfo As WeakReference(Of IOcrEngineInfo), name As String, displayName As String, valueType As Type, defaultValue As Object, settingType As OcrSettingType, settingSelectionList As IEnumerable(Of OcrSettingSelectionItem))
        _IOcrEngineInfo = iOcrEngineInfo
        _Name = name
        _DisplayName = displayName
        _ValueType = valueType
        ' The default arrives as Object but is stored as String, so it is converted to text on
        ' assignment.
        _DefaultValue = defaultValue
        _SettingType = settingType
        _SettingSelectionList = settingSelectionList
    End Sub

    ''' <summary>
    ''' Weak, so that the engine and its settings do not keep each other alive.
    ''' </summary>
    Private _IOcrEngineInfo As WeakReference(Of IOcrEngineInfo)

    Private _Name As String
    Private _DisplayName As String
    Private _ValueType As Type
    Private _DefaultValue As String

    Private _SettingType As OcrSettingType '(value, selection)
    ''' <summary>
    ''' Only meaningful when SettingType is Selection; it supplies the choices offered for the
    ''' value.
    ''' </summary>
    Private _SettingSelectionList As IEnumerable(Of OcrSettingSelectionItem) 'OcrSettingType = Selection

    Public ReadOnly Property Name As String
        Get
            Return _Name
        End Get
    End Property

    Public ReadOnly Property DisplayName As String
        Get
            Return _DisplayName
        End Get
    End Property

    Public ReadOnly Property ValueType As Type
        Get
            Return _ValueType
        End Get
    End Property

    Public Property Value As String
        Get
            Dim engineInfo As IOcrEngineInfo = Nothing
            ' The engine may have been collected, since only a weak reference is held; in that
            ' case the value cannot be looked up and an exception is thrown.
            If Not _IOcrEngineInfo.TryGetTarget(engineInfo) Then
                Throw New NullReferenceException($"Das Objekt vom Typ {NameOf(IOcrEngineInfo)}, auf das verwiesen wird, existiert nicht mehr.")
            End If

            ' The value is looked up under the engine and this setting's name, with DefaultValue
            ' passed along to the provider.
            Return RMEnvironment.OcrSettingsProvider.GetSetting(engineInfo, Me.Name, Me.DefaultValue)
        End Get
        Set(value As String)
            Dim engineInfo As IOcrEngineInfo = Nothing
            If Not _IOcrEngineInfo.TryGetTarget(engineInfo) Then
                Throw New NullReferenceException($"Das Objekt vom Typ {NameOf(IOcrEngineInfo)}, auf das verwiesen wird, existiert nicht mehr.")
            End If

            ' The new value is stored in the provider, not in this object.
            RMEnvironment.OcrSettingsProvider.SetSetting(engineInfo, Me.Name, value)

            ' Raised only after the provider call returns, so a failing SetSetting sends no change
            ' notification.
            RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs("Value"))
        End Set
    End Property

    Public ReadOnly Property DefaultValue As String
        Get
            Return _DefaultValue
        End Get
    End Property

    Public ReadOnly Property SettingType As OcrSettingType
        Get
            Return _SettingType
        End Get
    End Property

    Public ReadOnly Property SettingSelectionList As IEnumerable(Of OcrSettingSelectionItem)
        Get
            Return _SettingSelectionList
        End Get
    End Property

    Public Event PropertyChanged As PropertyChangedEventHandler Implements INotifyPropertyChanged.PropertyChanged

End Class

''' <summary>
''' One choice in a selection setting: the text shown to the user paired with the value that is
''' stored.
''' </summary>
Public Class OcrSettingSelectionItem

    Sub New(displayValue As String, value As String)
        _DisplayValue = displayValue
        _Value = value
    End Sub

    Private _DisplayValue As String
    Private _Value As String

    Public ReadOnly Property DisplayValue As String
        Get
            Return _DisplayValue
        End Get
    End Property

    Public ReadOnly Property Value As String
        Get
            Return _Value
        End Get
    End Property

End Class
