''' <summary>
''' Verwaltungsklasse für dynamische Einstellungen
''' </summary>
<Runtime.InteropServices.Guid("F9144610-4130-4fad-9CAC-ADAD3B624164"), _
Runtime.InteropServices.InterfaceType(Runtime.InteropServices.ComInterfaceType.InterfaceIsIDispatch)>
Public Interface _Settings

    ''' <summary>
    ''' Values holds all settings as one string, not as a keyed list.
    ''' </summary>
    <Runtime.InteropServices.DispId(1)> Property Values() As String
    <Runtime.InteropServices.DispId(2)> Property Path() As String

    ''' <summary>
    ''' Save and Load take no arguments and each return a Boolean flag.
    ''' </summary>
    <Runtime.InteropServices.DispId(3)> Function Save() As Boolean
    <Runtime.InteropServices.DispId(4)> Function Load() As Boolean

End Interface
