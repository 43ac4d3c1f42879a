' Carries the settings for TIFF output and a reflection wrapper base class. TiffDocumentProperties
' stores a compression choice and a resolution. Every constructor funnels into the two-argument
' one, filling in LZW 32bpp and 200 for whatever is omitted. The shared helper turns the
' compression choice into the GDI+ encoder value and pixel format needed for saving.
' MyReflectionBase keeps an object and its runtime type, invokes methods and reads or writes
' public fields by name, and layers Boolean and Integer accessors over a PropertyValue that
' subclasses must supply; disposing it disposes the wrapped object when that object is disposable.
Imports galvolin.common.ramain

Public Class TiffDocumentProperties

    Private m_CompressionType As TiffCompressionType
    Private m_Resolution As Single


#Region "Constructors"

    Public Sub New()
        Me.New(TiffCompressionType.CompressionLZW_32bpp, 200.0F)
    End Sub

    ''' <summary>
    ''' All other constructors delegate here. The resolution is stored as given with no range check,
    ''' so zero or negative values pass through.
    ''' </summary>
    Public Sub New(ByVal CompressionType As TiffCompressionType, ByVal Resolution As Single)
        m_CompressionType = CompressionType
        m_Resolution = Resolution
    End Sub

    Public Sub New(ByVal CompressionType As TiffCompressionType)
        Me.New(CompressionType, 200.0F)
    End Sub

    Public Sub New(ByVal Resolution As Single)
        Me.New(TiffCompressionType.CompressionLZW_32bpp, Resolution)
    End Sub

#End Region


#Region "Properties"
    Public Property Resolution() As Single
        Get
            Return m_Resolution
        End Get
        Set(ByVal Value As Single)
            m_Resolution = Value
        End Set
    End Property
    Public Property CompressionType() As TiffCompressionType
        Get
            Return m_CompressionType
        End Get
        Set(ByVal Value As TiffCompressionType)
            m_CompressionType = Value
        End Set
    End Property
#End Region

    ''' <summary>
    ''' The Type of Tiff Compression to apply to the Document
    ''' </summary>
    Public Enum TiffCompressionType
        CompressionCCITT3 = 0
        CompressionCCITT4 = 1
        ''' <summary>
        ''' Lempel Ziv Welch 32bit per pixel compression - suitable for image files and for text-documents with stamps
        ''' </summary>
        CompressionLZW_32bpp = 2
    End Enum


#Region "PRIVAT:"
    ''' <summary>
    ''' Only ct differs between cases, and all three cases set pf to Format32bppArgb. A value
    ''' outside the enum matches no case and leaves both ByRef arguments as the caller passed them,
    ''' so callers should initialise them first.
    ''' </summary>
    Friend Shared Sub getPixelFormatAndEncoderValues(ByVal CompressionType As TiffCompressionType, ByRef pf As System.Drawing.Imaging.PixelFormat, ByRef ct As System.Drawing.Imaging.EncoderValue)
        Select Case CompressionType
            Case TiffCompressionType.CompressionCCITT3
                ct = Drawing.Imaging.EncoderValue.CompressionCCITT3
                pf = Drawing.Imaging.PixelFormat.Format32bppArgb
            Case TiffCompressionType.CompressionCCITT4
                ct = Drawing.Imaging.EncoderValue.CompressionCCITT4
                pf = Drawing.Imaging.PixelFormat.Format32bppArgb
            Case TiffCompressionType.CompressionLZW_32bpp
                ct = Drawing.Imaging.EncoderValue.CompressionLZW
                pf = Drawing.Imaging.PixelFormat.Format32bppArgb
        End Select
    End Sub

#End Region
End Class

Public MustInherit Class MyReflectionBase
    Implements IDisposable

    ''' <summary>
    ''' Both stay Nothing after the parameterless constructor until a subclass sets them through
    ''' ClassType and BaseInstance; until then ExecuteMethod returns Nothing.
    ''' </summary>
    Private _Class As Object = Nothing
    Private _Classtype As Type = Nothing

    Public Sub New()

    End Sub
    ''' <summary>
    ''' A Nothing argument makes GetType throw NullReferenceException, which is traced under the
    ''' Reflection flag and rethrown, so the constructor does not complete.
    ''' </summary>
    Public Sub New(ByVal ObjectInstance As Object)
        Try
            _Classtype = ObjectInstance.GetType
            _Class = ObjectInstance
        Catch ex As Exception
            If Help.clsDebug.RADebugFlag(contracts.XPtraceSysDebug.Reflection) Then
                Help.clsDebug.Monitor("CReflection", "New", ex.Message)
            End If
            Throw
        End Try
    End Sub

    Protected Property ClassType() As Type
        Get
            Return _Classtype
        End Get
        Set(ByVal Value As Type)
            _Classtype = Value
        End Set
    End Property
    Public Property BaseInstance() As Object
        Get
            Return _Class
        End Get
        Protected Friend Set(ByVal Value As Object)
            _Class = Value
        End Set
    End Property

    ''' <summary>
    ''' Looks the member up on the stored runtime type with IgnoreCase, so "save" finds Save, and
    ''' with both Instance and Static, so shared methods resolve too. Failures are traced and
    ''' rethrown; an exception raised inside the target method arrives wrapped in
    ''' TargetInvocationException, as with any reflection invoke.
    ''' </summary>
    Public Function ExecuteMethod(ByVal methodName As String, ByVal ParamArray args() As Object) As Object
        If _Class IsNot Nothing Then
            Try
                Return _Classtype.InvokeMember(methodName, System.Reflection.BindingFlags.Public Or System.Reflection.BindingFlags.Static _
                                        Or System.Reflection.BindingFlags.Instance Or System.Reflection.BindingFlags.IgnoreCase _
                                        Or System.Reflection.BindingFlags.InvokeMethod, Nothing, _Class, args)
            Catch ex As Exception
                If Help.clsDebug.RADebugFlag(contracts.XPtraceSysDebug.Reflection) Then
                    Help.clsDebug.Monitor("ExecuteMethod", "MyReflectionBase", methodName.RANoNothing, ex.Message)
                End If
                Throw
            End Try
        End If
        Return Nothing
    End Function

    Protected Property FieldValue(ByVal FieldName As String) As Object
        Get
            ' Needs a public instance field of that name, because GetField returns Nothing for any
            ' other name and calling GetValue on that throws NullReferenceException.
            Return ClassType.GetField(FieldName, System.Reflection.BindingFlags.Instance Or System.Reflection.BindingFlags.Public).GetValue(BaseInstance)
        End Get
        Set(ByVal Value As Object)
            Dim fld As System.Reflection.FieldInfo = Nothing
            Try
                ' Unlike the getter, a missing instance or a missing field is ignored silently;
                ' only errors from SetValue, such as a value of the wrong type, reach the catch.
                If BaseInstance IsNot Nothing Then
                    fld = ClassType.GetField(FieldName, Reflection.BindingFlags.Instance Or Reflection.BindingFlags.Public)
                    If fld IsNot Nothing Then
                        fld.SetValue(BaseInstance, Value)
                    End If
                End If
            Catch ex As Exception
                If Help.clsDebug.RADebugFlag(contracts.XPtraceSysDebug.Reflection) Then
                    Help.clsDebug.Monitor("FieldValue", "MyReflectionBase", FieldName.RANoNothing, ex.Message)
                End If
                Throw
            End Try
        End Set
    End Property

    Protected Property PropertyValueBoolean(ByVal PropertyName As String) As Boolean
        Get
            Dim objret As Object = Me.PropertyValue(PropertyName)
            ' An absent value reads as False. Anything else goes through CBool, so a non-zero
            ' number or the string "True" gives True, and a value that cannot be converted throws
            ' InvalidCastException.
            If objret Is Nothing Then
                Return False
            End If
            Return CBool(objret)
        End Get
        Set(ByVal Value As Boolean)
            Me.PropertyValue(PropertyName) = Value
        End Set
    End Property
    Protected Property PropertyValueInteger(ByVal PropertyName As String) As Integer
        Get
            Dim objret As Object = Me.PropertyValue(PropertyName)
            ' Nothing becomes 0. CInt rounds halves to even, so 2.5 reads as 2 and 3.5 as 4.
            If objret Is Nothing Then
                Return 0
            End If
            Return CInt(objret)
        End Get
        Set(ByVal Value As Integer)
            Me.PropertyValue(PropertyName) = Value
        End Set
    End Property
    ''' <summary>
    ''' Subclasses decide how a property name maps to a value; the Boolean and Integer accessors
    ''' above read and write only through this member.
    ''' </summary>
    Protected MustOverride Property PropertyValue(ByVal propertyName As String) As Object

    ' IDisposable
    Private disposedValue As Boolean = False        ' To detect redundant calls

    ' This code added by Visual Basic to correctly implement the disposable pattern.
    Protected Overridable Sub Dispose(ByVal disposing As Boolean)
        ' The flag turns repeat calls into no-ops. It is set even when disposing is False, and in
        ' that case the wrapped object is left alone.
        If Not Me.disposedValue Then
            If disposing Then
                Dim disp As IDisposable = Nothing
                Try
                    ' The wrapper owns the wrapped object: if that object implements IDisposable
                    ' it is disposed here, so callers must not keep using it after disposing the
                    ' wrapper.
                    disp = TryCast(_Class, IDisposable)
                Catch
                End Try
                If disp IsNot Nothing Then
                    disp.Dispose()
                    disp = Nothing
                End If
                _Class = Nothing
                _Classtype = Nothing
            End If
        End If
        Me.disposedValue = True
    End Sub

    Protected Overrides Sub Finalize()
        ' Do not change this code.  Put cleanup code in Dispose(ByVal disposing As Boolean) above.
        Dispose(True)
        MyBase.Finalize()
    End Sub

#Region " IDisposable Support "
    ' This code added by Visual Basic to correctly implement the disposable pattern.
    Public Sub Dispose() Implements IDisposable.Dispose
        Dispose(True)
        ' Stops the finalizer from running Dispose again after explicit disposal.
        GC.SuppressFinalize(Me)
    End Sub
#End Region

End Class
