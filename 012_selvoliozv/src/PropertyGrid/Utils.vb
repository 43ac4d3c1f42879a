Option Strict On

Imports System.Reflection
Imports System.Windows.Forms

Namespace PropertyGrid
''' <summary>
''' Hier werden mehrere Hilfsfunktionen bereitsgestellt
''' </summary>
Public Class Utils

    ''' <summary>
    ''' Bewegt die Spaltentrennlinie um die übergebene Zahl (x) 
    ''' </summary>
    Public Shared Sub MoveSplitter(ByRef grid As System.Windows.Forms.PropertyGrid, ByVal x As Integer)
        ' Reads the PropertyGrid's non-public "gridView" field and calls its non-public
        ' MoveSplitterTo by reflection. If these framework internals change, InvokeMember throws
        ' at run time.
        Dim GridView As Object = GetType(System.Windows.Forms.PropertyGrid).InvokeMember("gridView", BindingFlags.Instance Or BindingFlags.NonPublic Or BindingFlags.GetField, Nothing, grid, Nothing)
        GridView.[GetType]().InvokeMember("MoveSplitterTo", BindingFlags.Instance Or BindingFlags.NonPublic Or BindingFlags.InvokeMethod, Nothing, GridView, New Object() {x})
    End Sub
End Class

End Namespace
