' The images, icons and texts of the DMS's resources (My.Resources.X and My.Resources.Resources.X).
' The original resource file is not part of the sources; the images are drawn plainly (a frame in the
' colour their name gives, at the size their name gives), the texts are the plain working values.
Namespace My.Resources

    <Global.Microsoft.VisualBasic.HideModuleNameAttribute()>
    Friend Module Resources

        ''' <summary>
        ''' Holds every drawn Bitmap and created Icon under its resource name, so each resource is
        ''' built once per process and every later access returns the same object. Picture and
        ''' AppIcon share this one dictionary, so no name may be used for both kinds, or the
        ''' DirectCast on the cached object throws InvalidCastException.
        ''' </summary>
        Private ReadOnly _cache As New Dictionary(Of String, Object)

        ''' <summary>
        ''' Returns the cached picture for name, or draws it first: width and height give the bitmap
        ''' size, and color gives the fill inside a one-pixel DimGray frame. Because the instance is
        ''' shared, a caller that disposes the returned Bitmap or draws on it changes it for every
        ''' other user of that property.
        ''' </summary>
        Private Function Picture(name As String, width As Integer, height As Integer, color As Color) As Bitmap
            ' The lock spans lookup, drawing and storing, so two threads asking for the same name
            ' at once get one and the same bitmap, and the Dictionary is never written
            ' concurrently.
            SyncLock _cache
                Dim o As Object = Nothing
                ' Drawing happens only on a miss; on a hit, TryGetValue has already put the cached
                ' object into o.
                If Not _cache.TryGetValue(name, o) Then
                    Dim bmp As New Bitmap(width, height)
                    Using g = Graphics.FromImage(bmp)
                        ' Only the named Color.Transparent skips all drawing and leaves the new
                        ' bitmap as constructed. Color equality also compares the known-colour
                        ' identity, so an ARGB value with alpha zero does not count as Transparent
                        ' and still gets a frame.
                        If color <> Color.Transparent Then
                            Using b As New SolidBrush(color)
                                ' The fill starts one pixel in and is two pixels narrower and
                                ' shorter. For 16x16 it covers pixels 1 to 14 in both directions
                                ' and leaves the outer ring for the frame.
                                g.FillRectangle(b, 1, 1, width - 2, height - 2)
                            End Using
                            ' DrawRectangle covers width+1 by height+1 pixels, hence width-1 and
                            ' height-1. For 16x16 the frame lines lie on pixels 0 and 15, the
                            ' bitmap's own edges.
                            g.DrawRectangle(Pens.DimGray, 0, 0, width - 1, height - 1)
                        End If
                    End Using
                    o = bmp
                    ' The bitmap is stored after the Using has disposed the Graphics, so the
                    ' cached bitmap is no longer bound to a drawing surface.
                    _cache(name) = o
                End If
                Return DirectCast(o, Bitmap)
            End SyncLock
        End Function

        ''' <summary>
        ''' Returns the cached icon for name, or makes it first from the system's application icon
        ''' at size by size pixels. Like Picture, it hands the same Icon to every caller.
        ''' </summary>
        Private Function AppIcon(name As String, size As Integer) As Icon
            SyncLock _cache
                Dim o As Object = Nothing
                If Not _cache.TryGetValue(name, o) Then
                    ' The Icon(Icon, Integer, Integer) constructor picks the image of the source
                    ' icon whose size comes closest to the requested one.
                    o = New Icon(SystemIcons.Application, size, size)
                    _cache(name) = o
                End If
                Return DirectCast(o, Icon)
            End SyncLock
        End Function

        ''' <summary>
        ''' The 16x16 colour squares differ only in their fill colour, and each is a separate cache
        ''' entry under its own name.
        ''' </summary>
        Friend ReadOnly Property Blue2_16x16x256() As Bitmap
            Get
                Return Picture("Blue2_16x16x256", 16, 16, Color.Blue)
            End Get
        End Property

        ''' <summary>
        ''' This property and DictaNet_Sclip_32x32_on form an on/off pair of equal size, so swapping
        ''' one image for the other keeps a control's layout. The off image is filled Silver and the
        ''' on image SteelBlue.
        ''' </summary>
        Friend ReadOnly Property DictaNet_Sclip_32x32() As Bitmap
            Get
                Return Picture("DictaNet_Sclip_32x32", 32, 32, Color.Silver)
            End Get
        End Property

        Friend ReadOnly Property DictaNet_Sclip_32x32_on() As Bitmap
            Get
                Return Picture("DictaNet_Sclip_32x32_on", 32, 32, Color.SteelBlue)
            End Get
        End Property

        Friend ReadOnly Property DunkelOrange16x16x256() As Bitmap
            Get
                Return Picture("DunkelOrange16x16x256", 16, 16, Color.DarkOrange)
            End Get
        End Property

        ''' <summary>
        ''' The 64x32 check box pictures follow the same scheme: a Silver fill for off and SteelBlue
        ''' for on, drawn like the smaller images.
        ''' </summary>
        Friend ReadOnly Property E_Versand_beA_CheckBox_off() As Bitmap
            Get
                Return Picture("E_Versand_beA_CheckBox_off", 64, 32, Color.Silver)
            End Get
        End Property

        Friend ReadOnly Property E_Versand_beA_CheckBox_on() As Bitmap
            Get
                Return Picture("E_Versand_beA_CheckBox_on", 64, 32, Color.SteelBlue)
            End Get
        End Property

        Friend ReadOnly Property Grau16x16x256() As Bitmap
            Get
                Return Picture("Grau16x16x256", 16, 16, Color.Gray)
            End Get
        End Property

        Friend ReadOnly Property Grün16x16x256() As Bitmap
            Get
                Return Picture("Grün16x16x256", 16, 16, Color.Green)
            End Get
        End Property

        Friend ReadOnly Property Kostenblatt_CheckBox_Off_64x32_8Bit() As Bitmap
            Get
                Return Picture("Kostenblatt_CheckBox_Off_64x32_8Bit", 64, 32, Color.Silver)
            End Get
        End Property

        Friend ReadOnly Property Kostenblatt_CheckBox_On_64x32_8Bit() As Bitmap
            Get
                Return Picture("Kostenblatt_CheckBox_On_64x32_8Bit", 64, 32, Color.SteelBlue)
            End Get
        End Property

        Friend ReadOnly Property Lila16x16x256____Kopie() As Bitmap
            Get
                Return Picture("Lila16x16x256____Kopie", 16, 16, Color.Purple)
            End Get
        End Property

        Friend ReadOnly Property Minus_24x24() As Bitmap
            Get
                Return Picture("Minus_24x24", 24, 24, Color.Silver)
            End Get
        End Property

        Friend ReadOnly Property NurTextKostenblatt_CheckBox_On_64x32_8Bit() As Bitmap
            Get
                Return Picture("NurTextKostenblatt_CheckBox_On_64x32_8Bit", 64, 32, Color.SteelBlue)
            End Get
        End Property

        Friend ReadOnly Property NurText_E_Versand_CheckBox_off() As Bitmap
            Get
                Return Picture("NurText_E_Versand_CheckBox_off", 64, 32, Color.Silver)
            End Get
        End Property

        Friend ReadOnly Property NurText_E_Versand_CheckBox_on() As Bitmap
            Get
                Return Picture("NurText_E_Versand_CheckBox_on", 64, 32, Color.SteelBlue)
            End Get
        End Property

        Friend ReadOnly Property NurText_Kostenblatt_CheckBox_Off_64x32_8Bit() As Bitmap
            Get
                Return Picture("NurText_Kostenblatt_CheckBox_Off_64x32_8Bit", 64, 32, Color.Silver)
            End Get
        End Property

        Friend ReadOnly Property NurText_Rotzettel_CheckBox_off() As Bitmap
            Get
                Return Picture("NurText_Rotzettel_CheckBox_off", 64, 32, Color.Red)
            End Get
        End Property

        Friend ReadOnly Property NurText_Rotzettel_CheckBox_on() As Bitmap
            Get
                Return Picture("NurText_Rotzettel_CheckBox_on", 64, 32, Color.Red)
            End Get
        End Property

        Friend ReadOnly Property Orange16x16x256() As Bitmap
            Get
                Return Picture("Orange16x16x256", 16, 16, Color.Orange)
            End Get
        End Property

        Friend ReadOnly Property Plus_24x24() As Bitmap
            Get
                Return Picture("Plus_24x24", 24, 24, Color.Silver)
            End Get
        End Property

        ''' <summary>
        ''' Width 16 and height 161 are passed as written, giving a tall, narrow bitmap with a
        ''' Silver fill.
        ''' </summary>
        Friend ReadOnly Property Notiz_16x161() As Bitmap
            Get
                Return Picture("Notiz_16x161", 16, 161, Color.Silver)
            End Get
        End Property

        Friend ReadOnly Property Seite_Erste1() As Bitmap
            Get
                Return Picture("Seite_Erste1", 16, 16, Color.Silver)
            End Get
        End Property

        Friend ReadOnly Property Seite_Letzte() As Bitmap
            Get
                Return Picture("Seite_Letzte", 16, 16, Color.Silver)
            End Get
        End Property

        Friend ReadOnly Property Seite_Naechste() As Bitmap
            Get
                Return Picture("Seite_Naechste", 16, 16, Color.Silver)
            End Get
        End Property

        Friend ReadOnly Property Seite_Vor() As Bitmap
            Get
                Return Picture("Seite_Vor", 16, 16, Color.Silver)
            End Get
        End Property

        Friend ReadOnly Property Verfuegung_16x161() As Bitmap
            Get
                Return Picture("Verfuegung_16x161", 16, 161, Color.Silver)
            End Get
        End Property

        Friend ReadOnly Property Wiedervorlage_16x161() As Bitmap
            Get
                Return Picture("Wiedervorlage_16x161", 16, 161, Color.Silver)
            End Get
        End Property

        Friend ReadOnly Property Rot16x16x256() As Bitmap
            Get
                Return Picture("Rot16x16x256", 16, 16, Color.Red)
            End Get
        End Property

        Friend ReadOnly Property Rotzettel_CheckBox_2_off() As Bitmap
            Get
                Return Picture("Rotzettel_CheckBox_2_off", 64, 32, Color.Red)
            End Get
        End Property

        Friend ReadOnly Property Rotzettel_CheckBox_2_on() As Bitmap
            Get
                Return Picture("Rotzettel_CheckBox_2_on", 64, 32, Color.Red)
            End Get
        End Property

        Friend ReadOnly Property Schwarz16x16x256() As Bitmap
            Get
                Return Picture("Schwarz16x16x256", 16, 16, Color.Black)
            End Get
        End Property

        Friend ReadOnly Property Slider() As Bitmap
            Get
                Return Picture("Slider", 16, 16, Color.Silver)
            End Get
        End Property

        Friend ReadOnly Property Stempel_16x16() As Bitmap
            Get
                Return Picture("Stempel_16x16", 16, 16, Color.Silver)
            End Get
        End Property

        Friend ReadOnly Property Stempel_grau_16x16() As Bitmap
            Get
                Return Picture("Stempel_grau_16x16", 16, 16, Color.Gray)
            End Get
        End Property

        ''' <summary>
        ''' Color.Transparent makes Picture skip drawing, so this 32x16 bitmap stays as constructed,
        ''' with neither fill nor frame.
        ''' </summary>
        Friend ReadOnly Property empty_32x16_256_Farben() As Bitmap
            Get
                Return Picture("empty_32x16_256_Farben", 32, 16, Color.Transparent)
            End Get
        End Property

        ''' <summary>
        ''' The hut images come in four square sizes (16, 20, 24, 32) with the same Silver fill, one
        ''' cache entry for each size.
        ''' </summary>
        Friend ReadOnly Property hut_16_img() As Bitmap
            Get
                Return Picture("hut_16_img", 16, 16, Color.Silver)
            End Get
        End Property

        Friend ReadOnly Property hut_20_img() As Bitmap
            Get
                Return Picture("hut_20_img", 20, 20, Color.Silver)
            End Get
        End Property

        Friend ReadOnly Property hut_24_img() As Bitmap
            Get
                Return Picture("hut_24_img", 24, 24, Color.Silver)
            End Get
        End Property

        Friend ReadOnly Property hut_32_img() As Bitmap
            Get
                Return Picture("hut_32_img", 32, 32, Color.Silver)
            End Get
        End Property

        ''' <summary>
        ''' Icons come from AppIcon and are cached in the same dictionary as the bitmaps, under
        ''' names that no Picture call uses.
        ''' </summary>
        Friend ReadOnly Property Question() As Icon
            Get
                Return AppIcon("Question", 16)
            End Get
        End Property

        Friend ReadOnly Property Volltextsuche_E_Akte_3216() As Icon
            Get
                Return AppIcon("Volltextsuche_E_Akte_3216", 32)
            End Get
        End Property

        ''' <summary>The log4net configuration the loggers of the DMS copy their appender from (RollingLogAppender, SimpleFileAppender for CFileLogger).</summary>
        Friend ReadOnly Property Log4NetDebug() As String
            Get
                ' The string is built anew on each access and not cached. Both appenders name the
                ' relative file dms.log. The rolling one starts a new file at 10MB and keeps at
                ' most five older ones, and staticLogFileName keeps the active file under that
                ' name. The root logger at level ALL feeds every event to both appenders.
                Return "<log4net>" &
                       "<appender name=""RollingLogAppender"" type=""log4net.Appender.RollingFileAppender"">" &
                       "<file value=""dms.log"" /><appendToFile value=""true"" /><rollingStyle value=""Size"" />" &
                       "<maxSizeRollBackups value=""5"" /><maximumFileSize value=""10MB"" /><staticLogFileName value=""true"" />" &
                       "<layout type=""log4net.Layout.PatternLayout""><conversionPattern value=""%date [%thread] %-5level %property{WindowsUser} - %message%newline"" /></layout>" &
                       "</appender>" &
                       "<appender name=""SimpleFileAppender"" type=""log4net.Appender.FileAppender"">" &
                       "<file value=""dms.log"" /><appendToFile value=""true"" />" &
                       "<layout type=""log4net.Layout.PatternLayout""><conversionPattern value=""%date %-5level - %message%newline"" /></layout>" &
                       "</appender>" &
                       "<root><level value=""ALL"" /><appender-ref ref=""RollingLogAppender"" /><appender-ref ref=""SimpleFileAppender"" /></root>" &
                       "</log4net>"
            End Get
        End Property

        ''' <summary>The notice shown where the WebAkte is offered but not active.</summary>
        Friend ReadOnly Property WebAkteWerbespot() As String
            Get
                ' A fixed German text without placeholders, so callers show it unchanged.
                Return "Mit der WebAkte stellen Sie Ihren Mandanten Dokumente der E-Akte online zur Verfügung."
            End Get
        End Property

    End Module

End Namespace
