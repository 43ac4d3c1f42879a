' Holds WebAkte access data (server, URL, SSL flag, login, password and KanzleiID) plus an
' IDatenPoolInfo array whose entries can refer back to a WebAkteZugang.
Option Strict On
Option Explicit On
Option Compare Binary

Namespace Data

  Public Interface IWebAkteZugang
    Property Server As String

    Property URL As String

    Property SSL As Boolean

    Property Login As String

    Property PWD As String

    Property KanzleiID As String

    Property DatenPoolCollection As IDatenPoolInfo()

  End Interface
End Namespace
