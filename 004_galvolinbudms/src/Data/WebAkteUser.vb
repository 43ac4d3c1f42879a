' Holds the data of one user attached to a WebAkte: login, address number, type, flags and two
' mail notification settings, with defaults for a Mandant user. Pool is initialised from
' Main.Settings.sWebPool when an instance is created.
Imports galvolin.bu.dms.Data.DataSources
Imports galvolin.common.ramain

Namespace Data

    Class WebAkteUser

        Public Enum WebAkteUserType As Integer

            Mandant = 0
            Gegner = 1
            Sonstiger = 2
            Anwalt = 3
            Admin = 4

        End Enum

        Public Enum WebAkteUserFlags As Integer

            Empty = 0

            AdministrativeRechte = 100

        End Enum

        ''' <summary>
        ''' Empty (-1) means no setting and is kept distinct from Always (0). MailOptionFoko starts
        ''' at Empty, while MailOptionText starts at Always.
        ''' </summary>
        Public Enum WebAkteUserMailOptions As Integer

            Empty = -1

            Always = 0
            Dayly = 1
            Never = 2

        End Enum

        Friend Property UserID As Integer = 0
        Friend Property Adresse As Integer = 0
        Friend Property Login As String = String.Empty
        Friend Property Pool As String = Main.Settings.sWebPool
        Friend Property Name As String = String.Empty
        Friend Property EMail As String = String.Empty
        Friend Property Type As WebAkteUserType = WebAkteUserType.Mandant
        Friend Property Flags As WebAkteUserFlags = WebAkteUserFlags.Empty
        Friend Property MailOptionText As WebAkteUserMailOptions = WebAkteUserMailOptions.Always
        Friend Property MailOptionFoko As WebAkteUserMailOptions = WebAkteUserMailOptions.Empty


        Private Function AddUserAddressToDB(ByVal lAdressNr As Integer, ByVal lUserID As Integer) As Boolean


            Return False

        End Function

    End Class

End Namespace
