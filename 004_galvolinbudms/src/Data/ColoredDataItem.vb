' Base for an item made of a key, a text and a color, read from and written back to a
' tab-separated line. Either Initialize overload fills the fields; GetTextLine writes key, text
' and a nine-digit color string in blue-green-red order, and the string overload parses that same
' format, converting the key through the subclass's ConvertString. White is stored as Color.Empty
' with no color string in both directions.
Imports System.Drawing
Imports galvolin.common.ramain


Namespace Data
Public MustInherit Class ColoredDataItem(Of TKey)

#Region "Private variables"

    Private _ID As TKey
    Private _Text As String = String.Empty
    Private _Color As Color
    Private _Index As Integer
    ''' <summary>
    ''' Nine digits, three each for blue, green and red, or empty when no color is set; kept exactly
    ''' as parsed so it round-trips unchanged.
    ''' </summary>
    Protected _sColorString As String = String.Empty
    Private _Parent As IDataChanged
    Private _Tag As Object

#End Region 'Private variables


#Region "Abstract members"

    Friend MustOverride ReadOnly Property KeyDefaultValue() As TKey

    Protected MustOverride Function ConvertString(ByVal value As String) As TKey

#End Region 'Abstract members


#Region "Initialisation"

    Friend Overridable Sub Initialize(ByVal keyId As TKey, ByVal sText As String, ByVal cr As Color)
        _ID = keyId
        _Text = sText
        _Color = cr

        ' Red 255, green 128, blue 0 gives "000128255"; empty or white colors, alpha ignored,
        ' store no color string.
        If (_Color.IsEmpty Or isWhite(_Color)) Then
            _sColorString = String.Empty
            _Color = System.Drawing.Color.Empty
        Else
            _sColorString = String.Format("{0:000}{1:000}{2:000}", _Color.B, _Color.G, _Color.R)
        End If
    End Sub

    Friend Sub Initialize(ByVal maskentext As String)
        Dim parts() As String = maskentext.Split(MainConstants.vbTab)

        _ID = ConvertString(parts(0))

        ' Text is read only when a second field exists; otherwise it keeps its previous value.
        If (parts.GetUpperBound(0) > 0) Then
            _Text = parts(1)
        End If

        ' A color is parsed only from a third field of exactly nine characters; if conversion
        ' throws, only the color string is cleared and _Color keeps its earlier value.
        If (parts.GetUpperBound(0) > 1 AndAlso parts(2).Length = 9) Then
            Try
                _Color = System.Drawing.Color.FromArgb(StringExtensions.RAToInteger(parts(2).Substring(6, 3), 0), _
                                                       StringExtensions.RAToInteger(parts(2).Substring(3, 3), 0), _
                                                       StringExtensions.RAToInteger(parts(2).Substring(0, 3), 0))
                If isWhite(_Color) Then
                    _Color = System.Drawing.Color.Empty
                    _sColorString = String.Empty
                Else
                    _sColorString = parts(2)
                End If
            Catch ex As Exception
                _sColorString = String.Empty
            End Try
        Else
            _sColorString = String.Empty
        End If
    End Sub

#End Region 'Initialisation


#Region "Public Properties"

    Public ReadOnly Property ID() As TKey
        Get
            Return _ID
        End Get
    End Property

    Public Property Text() As String
        Get
            Return _Text
        End Get
        Set(ByVal value As String)
            _Text = value
            ' Editing the text flags the parent as changed; the color cannot change after
            ' initialization.
            If (Parent IsNot Nothing) Then
                Parent.DataChanged = True
            End If
        End Set
    End Property

    Public ReadOnly Property Color() As Color
        Get
            Return _Color
        End Get
    End Property

    Public Property Index() As Integer
        Get
            Return _Index
        End Get
        Friend Set(ByVal value As Integer)
            _Index = value
        End Set
    End Property

    Public Property Parent() As IDataChanged
        Get
            Return _Parent
        End Get
        Set(ByVal value As IDataChanged)
            _Parent = value
        End Set
    End Property

    Public Property Tag() As Object
        Get
            Return _Tag
        End Get
        Set(ByVal value As Object)
            _Tag = value
        End Set
    End Property

#End Region 'Public Properties


#Region "Methods"

    Public Overrides Function ToString() As String
        Return StringExtensions.RANoNothing(Text)
    End Function

    Friend Function GetTextLine() As String
        Dim sLine As String

        ' An item whose key equals the type's default produces an empty line instead of a record.
        If ID.Equals(CType(Nothing, TKey)) Then
            sLine = ""
        Else
            sLine = String.Join(CStr(MainConstants.vbTab), New String() {ID.ToString(), Text, _sColorString})
        End If

        Return sLine
    End Function

    ''' <summary>
    ''' Color.Equals also compares named status, so a named color against an equal ARGB value counts
    ''' as changed, as does passing White after it was stored as Empty.
    ''' </summary>
    Public Overridable Function hasChanged(ByVal sText As String, ByVal cr As Color) As Boolean
        Dim bChanged As Boolean = (sText <> Text)

        If Not bChanged Then
            bChanged = Not cr.Equals(Color)
        End If

        Return bChanged
    End Function

    Protected Overridable Function isWhite(ByVal cr As Color) As Boolean
        Return (cr.R = 255 AndAlso cr.G = 255 AndAlso cr.B = 255)
    End Function

#End Region 'Methods

End Class
End Namespace
