' Turns a native status code into a readable message of the form "severity [facility]: error
' text". Subclasses supply the three formatters, and the nested PDFError forwards them to the
' native library's error-formatting exports. ErrorMessage calls each formatter twice: first to
' learn the needed length, then with a buffer of that size to fill it. IS_DS_SUCCESSFUL and
' IS_DS_FAILED classify codes by the sign bit alone, so any negative Integer counts as a failure.
Imports galvolin.common.asfilters
Imports galvolin.common.contracts
Imports galvolin.common.tracing

''' <summary>
''' Implementations must follow the convention ErrorMessage relies on. Called with maxlen 0, a
''' formatter returns the buffer length it needs. Called with a buffer and that length, it fills the
''' buffer and returns a positive value on success.
''' </summary>
Friend MustInherit Class PDFErrorBase

    Public MustOverride Function FormatSeverity(ByVal errorcode As Integer, _
                                                ByVal buf As Byte(), _
                                                ByVal maxlen As Integer _
                                                ) As Integer

    Public MustOverride Function FormatFacility(ByVal errorcode As Integer, _
                                                ByVal buf As Byte(), _
                                                ByVal maxlen As Integer _
                                                ) As Integer
    Public MustOverride Function FormatErrorCode(ByVal errorcode As Integer, _
                                                 ByVal buf As Byte(), _
                                                 ByVal maxlen As Integer _
                                                 ) As Integer

    ''' <summary>
    ''' Only bit 31 is tested. For example, &amp;H820F27AD has it set and counts as failed, while 0
    ''' and every non-negative code count as successful.
    ''' </summary>
    Public Function IS_DS_SUCCESSFUL(ByVal X As Integer) As Boolean
        Return ((X And &H80000000) = 0)
    End Function
    Public Function IS_DS_FAILED(ByVal X As Integer) As Boolean
        Return ((X And &H80000000) <> 0)
    End Function


    Public Function ErrorMessage(ByVal X As Integer, ByVal bReport As Boolean) As String
        Dim res As Integer
        Dim SeverityLen As Integer
        Dim FacilityLen As Integer
        Dim ErrorLen As Integer
        Dim ret_string As String = ""

        Try
            Dim Severity As Byte() = Nothing
            Dim Facility As Byte() = Nothing
            Dim Error_code As Byte() = Nothing

            ' This first pass passes a Nothing buffer and maxlen 0, only to obtain the three
            ' required lengths.
            SeverityLen = Me.FormatSeverity(X, Severity, 0)
            FacilityLen = Me.FormatFacility(X, Facility, 0)
            ErrorLen = Me.FormatErrorCode(X, Error_code, 0)

            ' ReDim with upper bound N allocates N+1 bytes, so a reported length of 12 gives a
            ' 13-byte buffer. The second pass still passes 12 as maxlen.
            ReDim Severity(SeverityLen)
            ReDim Facility(FacilityLen)
            ReDim Error_code(ErrorLen)

            ' Each part is appended only when its formatter returns a positive count. The brackets
            ' and colon are always added, so the result is " []: " when all three formatters fail.
            res = Me.FormatSeverity(X, Severity, SeverityLen)
            If (res > 0) Then
                ret_string = Helper.BytesToString(Severity)
            End If

            ret_string = ret_string & " ["
            res = Me.FormatFacility(X, Facility, FacilityLen)
            If (res > 0) Then
                ret_string = ret_string & Helper.BytesToString(Facility)
            End If
            ret_string = ret_string & "]: "

            res = Me.FormatErrorCode(X, Error_code, ErrorLen)
            If (res > 0) Then
                ret_string = ret_string & Helper.BytesToString(Error_code)
            End If
            ' With bReport set, the current managed stack trace is appended in parentheses and the
            ' whole text is sent to the debug trace under DS_ERROR.
            If bReport Then
                ret_string = ret_string + String.Format("({0})", Environment.StackTrace)
                Trace.clsDebug.Trace(XPtraceSysDebug.DS_ERROR, "ErrorMessage", ret_string)
            End If

        Catch ex As Exception
            ' Exceptions are traced and swallowed, and the text built so far is still returned, so
            ' callers never get an exception from here.
            Trace.ErrorMessage(ex, True)
        End Try
        Return ret_string
    End Function

End Class

Partial Class PXCVLib

    ''' <summary>
    ''' Binds the three formatters to the native library's error-formatting exports. PXCVLib exposes
    ''' one shared instance of this class through PXError.
    ''' </summary>
    Public Class PDFError
        Inherits PDFErrorBase


        Public Overrides Function FormatErrorCode(ByVal errorcode As Integer, ByVal buf() As Byte, ByVal maxlen As Integer) As Integer
            Return PXCV_Err_FormatErrorCode(errorcode, buf, maxlen)
        End Function

        Public Overrides Function FormatFacility(ByVal errorcode As Integer, ByVal buf() As Byte, ByVal maxlen As Integer) As Integer
            Return PXCV_Err_FormatFacility(errorcode, buf, maxlen)
        End Function

        Public Overrides Function FormatSeverity(ByVal errorcode As Integer, ByVal buf() As Byte, ByVal maxlen As Integer) As Integer
            Return PXCV_Err_FormatSeverity(errorcode, buf, maxlen)
        End Function
    End Class

End Class
