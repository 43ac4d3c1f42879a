' Wraps a length-limited string key and derives its foreground color and description from the
' shared DKSKeyCollection. Shared state (the sorted display list, a descriptions dictionary and an
' image cache, each with its own lock) is built by the shared constructor and rebuilt by init
' whenever the collection raises Changed. Every value an instance holds passes through makeValid,
' and disposing the internal _lifeCycleObj instance tears the shared state down through reset.
Imports System.Drawing


Namespace Data
Public Class CDKSKuerzel
    Inherits galvolin.bu.dms.Data.CDKSPrefixBase(Of String)


#Region "Private constants"

    Private Shared _generalLock As New Object
    Private Shared _dksKeyColLock As New Object
    Private Const C_STORING_PREFIX As String = "@"      'Kuerzel

#End Region 'Private constants


#Region "Private variables"

    Private _sKuerzel As String = String.Empty
    

    ''' <summary>
    ''' WithEvents attaches the Handles clause of _dksKeyCol_Changed as soon as the shared
    ''' constructor assigns the collection.
    ''' </summary>
    Private Shared WithEvents _dksKeyCol As DKSKeyCollection
    Private Shared _lst4DisplayLock As New Object
    Private Shared _lst4Display As Generic.List(Of galvolin.bu.dms.Data.CDKSPrefixBase(Of String))
    Private Shared _dicDescriptionsLock As New Object
    Private Shared _dicDescriptions As Generic.Dictionary(Of String, String)
    Private Shared _dicImageCacheLock As New Object
    Private Shared _dicImageCache As Generic.Dictionary(Of String, Image)

    Private Const C_DKS_NONE As String = ""

    ''' <summary>
    ''' Holds one X per allowed key character, kept in step by TheWidestValueText.
    ''' </summary>
    Private Shared _theWidestValueText As String

    ''' <summary>
    ''' The only instance whose Dispose clears the shared lists and caches.
    ''' </summary>
    Private Shared _lifeCycleObj As CDKSKuerzel = New CDKSKuerzel

#End Region 'Private variables


#Region "Constructor"

    Public Sub New()
        MyBase.New(String.Empty)

    End Sub


    ''' <summary>
    ''' A missing value becomes an empty string before validation, but the base constructor still
    ''' receives the original argument.
    ''' </summary>
    Public Sub New(ByVal sValue As String)
        MyBase.New(sValue)

        If (String.IsNullOrEmpty(sValue)) Then
            sValue = String.Empty
        End If

        Me._sKuerzel = Me.makeValid(sValue)
    End Sub

#End Region 'Constructor


#Region "ICDKSPrefix"

    Public Overrides Property TheValue() As String
        Get
            Return Me._sKuerzel
        End Get
        Set(ByVal Value As String)
            Me._sKuerzel = Me.makeValid(Value)

            Me.raisePropertyChanged(Me.TheValue.GetType.Name)
        End Set
    End Property
    Public Overrides ReadOnly Property TheDisplayImage() As Image
        Get
            Return Nothing
        End Get
    End Property
    ''' <summary>
    ''' Falls back to black when the key is unknown, the lookup throws, the item color is White or
    ''' WhiteSmoke, or its alpha is 0; the setter ignores assignments.
    ''' </summary>
    Public Overrides Property TheDisplayForeColor() As Drawing.Color
        Get
            Dim clForeColor As Color = Color.Black
            SyncLock CDKSKuerzel._dksKeyColLock
                Try
                    Dim itm As DKSKeyItem = Nothing
                    If CDKSKuerzel._dksKeyCol.TryGetValue(Me.TheValue, itm) Then
                        If (itm.Color.Equals(Color.White) Or itm.Color.Equals(Color.WhiteSmoke)) Then
                            clForeColor = Drawing.Color.Black
                        Else
                            clForeColor = itm.Color
                        End If
                        If (clForeColor.A = 0) Then
                            clForeColor = Drawing.Color.Black
                        End If
                    End If
                Catch ex As Exception
                    Tools.ErrorMessage(ex, True)
                End Try
            End SyncLock

            Return clForeColor
        End Get
        Set(ByVal value As Drawing.Color)
            'noting to do; readonly!
        End Set
    End Property
    ''' <summary>
    ''' Returns the item text, or an empty string when the key is absent or the lookup throws.
    ''' </summary>
    Public Overrides ReadOnly Property TheDescription() As String
        Get
            SyncLock CDKSKuerzel._dksKeyColLock
                Dim sDescription As String = String.Empty
                Try
                    Dim itm As DKSKeyItem = Nothing
                    If CDKSKuerzel._dksKeyCol.TryGetValue(Me.TheValue, itm) Then
                        sDescription = itm.Text
                    End If
                Catch ex As Exception
                    Tools.ErrorMessage(ex, True)
                End Try

                Return sDescription
            End SyncLock
        End Get
    End Property
    Friend Overrides ReadOnly Property TheWidestValueText() As String
        Get
            ' Rebuilt only when the maximum key length has changed since it was last built; a
            ' maximum of 4 yields "XXXX".
            If Not (CDKSKuerzel._theWidestValueText.Length = DKSDefinition.TheMaxDKSKeyLen) Then
                CDKSKuerzel._theWidestValueText = String.Empty

                For i As Integer = 1 To DKSDefinition.TheMaxDKSKeyLen
                    CDKSKuerzel._theWidestValueText = CDKSKuerzel._theWidestValueText & "X"
                Next
            End If

            Return CDKSKuerzel._theWidestValueText
        End Get
    End Property
    Friend Overrides ReadOnly Property TheMinWidthInPixel() As Integer
        Get
            Return 0
        End Get
    End Property
    Friend Overrides ReadOnly Property TheMinHeightInPixel() As Integer
        Get
            Return 0
        End Get
    End Property

    ''' <summary>
    ''' After base normalisation the value is cut to TheMaxDKSKeyLen, e.g. "ABCDEF" becomes "ABCD"
    ''' for a maximum of 4; without a limit nothing is cut and the length is passed to
    ''' chooseMaxDKSKeyLen instead.
    ''' </summary>
    Protected Overrides Function makeValid(ByVal sValueEx As String) As String
        Dim sValue As String = MyBase.makeValid(sValueEx)

        If Not DKSDefinition.__isDKSLenNoLimit Then
            If (sValue.Length > DKSDefinition.TheMaxDKSKeyLen) Then
                sValue = sValue.Substring(0, DKSDefinition.TheMaxDKSKeyLen)
            End If
        Else
            DKSDefinition.chooseMaxDKSKeyLen(sValue.Length)
        End If

        Return sValue
    End Function

#End Region 'ICDKSPrefix


#Region "CDKSPrefixBase"

    Protected Overrides ReadOnly Property TheDicDescriptions() As Generic.Dictionary(Of String, String)
        Get
            Return CDKSKuerzel._dicDescriptions
        End Get
    End Property
    Protected Overrides ReadOnly Property TheDicDescriptionsLock() As Object
        Get
            Return CDKSKuerzel._dicDescriptionsLock
        End Get
    End Property
    Protected Overrides ReadOnly Property TheStoringPrefix() As String
        Get
            Return CDKSKuerzel.C_STORING_PREFIX
        End Get
    End Property
    Protected Overrides ReadOnly Property TheValueList() As Generic.List(Of CDKSPrefixBase(Of String))
        Get
            Return CDKSKuerzel._lst4Display
        End Get
    End Property
    Protected Overrides ReadOnly Property TheValueListLock() As Object
        Get
            Return CDKSKuerzel._lst4DisplayLock
        End Get
    End Property

    ''' <summary>
    ''' String keys need no conversion, so both translation directions return their input unchanged.
    ''' </summary>
    Protected Overrides Function translateI(ByVal eaValue As String) As String
        Return eaValue
    End Function
    Protected Overrides Function translateII(ByVal sValue As String) As String
        Return sValue
    End Function

#End Region 'CDKSPrefixBase(Of String)


#Region "Public Properties"

    Public Overrides ReadOnly Property TheNoneValue() As String
        Get
            Return CDKSKuerzel.C_DKS_NONE
        End Get
    End Property

#End Region 'Public Properties


#Region "Image"

    Protected Overrides ReadOnly Property TheImageCacheLock() As Object
        Get
            Return CDKSKuerzel._dicImageCacheLock
        End Get
    End Property
    Protected Overrides ReadOnly Property TheImageCache() As Collections.Generic.Dictionary(Of String, Image)
        Get
            Return CDKSKuerzel._dicImageCache
        End Get
    End Property

#End Region 'Image


#Region "Initialisation"

    ''' <summary>
    ''' The static flag stops a second run; the WithEvents assignment must precede init so the
    ''' Changed handler is attached and init4Display has a collection to read.
    ''' </summary>
    Shared Sub New()
        Static bInitialized As Boolean = False

        SyncLock _generalLock
            If bInitialized Then
                Return
            End If
            bInitialized = True

            CDKSKuerzel._dksKeyCol = DKSKeyCollection.Instance
            init()
        End SyncLock
    End Sub

    ''' <summary>
    ''' Holding _generalLock keeps an event-driven rebuild from interleaving with another; reset
    ''' runs first so cached images are disposed before the caches are replaced.
    ''' </summary>
    Private Overloads Shared Sub init()
        SyncLock CDKSKuerzel._generalLock
            reset()

            init4Display()
            initDescriptions()
            initImageCache()

            CDKSKuerzel._theWidestValueText = String.Empty
            For i As Integer = 1 To DKSDefinition.TheMaxDKSKeyLen
                CDKSKuerzel._theWidestValueText = CDKSKuerzel._theWidestValueText & "X"
            Next
        End SyncLock
    End Sub

    ''' <summary>
    ''' Locks are nested in the fixed order display list, descriptions, image cache; other code
    ''' nesting them must keep that order to avoid deadlock. Cached images are disposed and all
    ''' three fields stay Nothing until the init methods run.
    ''' </summary>
    Private Overloads Shared Sub reset()
        SyncLock _lst4DisplayLock
            SyncLock _dicDescriptionsLock
                SyncLock _dicImageCacheLock
                    If (Not _lst4Display Is Nothing) Then
                        _lst4Display.Clear()
                    End If
                    _lst4Display = Nothing
                    If (Not _dicDescriptions Is Nothing) Then
                        _dicDescriptions.Clear()
                    End If
                    _dicDescriptions = Nothing
                    If (Not _dicImageCache Is Nothing) Then
                        For Each kvp As KeyValuePair(Of String, Image) In _dicImageCache
                            kvp.Value.Dispose()
                        Next
                    End If
                    _dicImageCache = Nothing
                End SyncLock
            End SyncLock
        End SyncLock
    End Sub

    Private Shared Sub init4Display()
        SyncLock CDKSKuerzel._lst4DisplayLock
            CDKSKuerzel._lst4Display = New Generic.List(Of galvolin.bu.dms.Data.CDKSPrefixBase(Of String))

            SyncLock CDKSKuerzel._dksKeyColLock
                ' Entries are sorted by their DKSKeyItem values rather than by key, and each key
                ' passes through the constructor, so over-long keys appear truncated.
                For Each kvp As KeyValuePair(Of String, DKSKeyItem) In _
                    From item As KeyValuePair(Of String, DKSKeyItem) _
                    In CDKSKuerzel._dksKeyCol _
                    Order By item.Value

                    CDKSKuerzel._lst4Display.Add(New CDKSKuerzel(kvp.Key))
                Next
            End SyncLock
        End SyncLock
    End Sub

    Private Shared Sub initDescriptions()
        SyncLock CDKSKuerzel._dicDescriptionsLock
            ' Starts empty; the base class reaches it through TheDicDescriptions.
            CDKSKuerzel._dicDescriptions = New Generic.Dictionary(Of String, String)
        End SyncLock
    End Sub

    Private Shared Sub initImageCache()
        SyncLock CDKSKuerzel._dicImageCacheLock
            CDKSKuerzel._dicImageCache = New Generic.Dictionary(Of String, Image)
        End SyncLock
    End Sub

#End Region 'Initialisation


#Region "Eventhandling"

    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        ' Ordinary instances leave the shared state alone.
        If (Me Is _lifeCycleObj) Then
            CDKSKuerzel.reset()
        End If

        MyBase.Dispose(disposing)
    End Sub


    Private Shared Sub _dksKeyCol_Changed(ByVal sender As Object, ByVal e As System.EventArgs) Handles _dksKeyCol.Changed
        ' The static flag stops a Changed event raised during init from starting a nested rebuild.
        Static bReentrance As Boolean = False

        If Not bReentrance Then
            bReentrance = True

            init()                              're-initialisieren

            bReentrance = False
        End If
    End Sub

#End Region 'Eventhandling
End Class
End Namespace
