' Declares the handler signature for progress-change events, taking a sender and
' ProgressChangedEventArgs.
Imports System.ServiceModel
Public Delegate Sub ProgressChangedEventHandler(sender As Object,
         e As ProgressChangedEventArgs)
