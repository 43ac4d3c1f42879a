Imports galvolin.common.contracts

Public Class RAclsConversion
    ''' <summary>
    ''' Call the convert methode of the implementing class. 
    ''' </summary>
    ''' <param name="sKlassname">The IConvert implementing class name (in CLSID RA.CLS1 notation).</param>
    ''' <param name="iKonvertierungsstandSoll">The target level, see constants RACKONV_BLATT1 ....</param>
    ''' <param name="iKonvertierungsstandIst">The source level, see constants RACKONV_BLATT1 ....</param>
    ''' <returns>0 for successful conversion, 1 for an error during conversion or -1 for an unspecified error. </returns>
    ''' <remarks>Does no longer raise an exception an the coller. </remarks>
    Public Function Convert(ByVal sKlassname As String, ByVal iKonvertierungsstandSoll As Integer, ByVal iKonvertierungsstandIst As Integer) As Integer
        Try
            ' Late-bound COM creation by ProgID. Any failure, including an unknown ProgID,
            ' returns -1, the same as an object that does not implement IConvert, so callers
            ' cannot tell these cases apart.
            Dim oO = CreateObject(sKlassname)
            If TypeOf oO Is IConvert Then
                Return DirectCast(oO, IConvert).Convert(iKonvertierungsstandSoll, iKonvertierungsstandIst)
            Else
                Return -1
            End If
        Catch ex As Exception
            Return -1
        End Try
    End Function

    ''' <summary>
    ''' Call the convert methode of the implementing class. 
    ''' </summary>
    ''' <param name="sIConvertImplementingClassName">The IConvert implementing class name (in CLSID RA.CLS1 notation).</param>
    ''' <param name="iKonvertierungsstandSoll">The target level, see constants RACKONV_BLATT1 ....</param>
    ''' <param name="iKonvertierungsstandIst">The source level, see constants RACKONV_BLATT1 ....</param>
    ''' <returns>0 for successful conversion, 1 for an error during conversion or -1 for an unspecified error. </returns>
    ''' <remarks>Does no longer raise an exception an the coller. </remarks>
    Public Function ConvertEx(ByVal pathOfImplementingApp As String, ByVal sIConvertImplementingClassName As String, ByVal iKonvertierungsstandSoll As Integer, ByVal iKonvertierungsstandIst As Integer) As Integer
        Try
            Dim c As Type = Type.GetTypeFromProgID(sIConvertImplementingClassName)
            ' Loads the assembly from the given path into the current domain and creates the
            ' object by type name. The class name must therefore be the full type name inside
            ' that assembly.
            Dim asm = AppDomain.CurrentDomain.CreateInstanceAndUnwrap(System.Reflection.Assembly.LoadFrom(pathOfImplementingApp).FullName, sIConvertImplementingClassName)
            ' All other return values come from the IConvert implementation itself.
            If TypeOf asm Is IConvert Then
                Return DirectCast(asm, IConvert).Convert(iKonvertierungsstandSoll, iKonvertierungsstandIst)
            Else
                Return -1
            End If
        Catch ex As Exception
            Return -1
        End Try
    End Function
End Class
