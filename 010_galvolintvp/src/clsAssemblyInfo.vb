Imports System.Reflection


Public Class clsAssemblyInfo
    Private myType As Type

    Public Sub New(ByVal Assembly As System.Reflection.Assembly)

        myType = Assembly.GetType()

    End Sub

    Public ReadOnly Property Name() As String
        Get
            Return myType.Assembly.GetName().Name.ToString()

        End Get
    End Property

    Public ReadOnly Property FullName() As String
        Get
            Return myType.Assembly.GetName.FullName.ToString
        End Get
    End Property

    Public ReadOnly Property CodeBase() As String
        Get
            Return myType.Assembly.CodeBase()
        End Get
    End Property

    Public ReadOnly Property Copyright() As String
        Get
            Dim copyrightAttribute As System.Type = GetType(System.Reflection.AssemblyCopyrightAttribute)
            Return CType(myType.Assembly.GetCustomAttributes(copyrightAttribute, _
                                     False)(0), _
                           AssemblyCopyrightAttribute).Copyright
        End Get
    End Property


    Public ReadOnly Property Company() As String
        Get
            Dim companyAttribute As System.Type = GetType(System.Reflection.AssemblyCompanyAttribute)
            Return CType(myType.Assembly.GetCustomAttributes(companyAttribute, _
                                     False)(0), _
                           AssemblyCompanyAttribute).Company
        End Get
    End Property

    Public ReadOnly Property Description() As String
        Get
            Dim desciptionAttribute As System.Type = GetType(System.Reflection.AssemblyDescriptionAttribute)
            Return CType(myType.Assembly.GetCustomAttributes(desciptionAttribute, _
                                     False)(0), _
                           AssemblyDescriptionAttribute).Description
        End Get
    End Property


    Public ReadOnly Property Product() As String
        Get
            Dim productAttribute As System.Type = GetType(System.Reflection.AssemblyProductAttribute)
            Return CType(myType.Assembly.GetCustomAttributes(productAttribute, _
                                     False)(0), _
                           AssemblyProductAttribute).Product
        End Get
    End Property


    Public ReadOnly Property Title() As String
        Get
            Dim titleAttribute As System.Type = GetType(System.Reflection.AssemblyTitleAttribute)
            Return CType(myType.Assembly.GetCustomAttributes(titleAttribute, _
                                     False)(0), _
                           AssemblyTitleAttribute).Title
        End Get
    End Property


    Public ReadOnly Property Version() As String
        Get
            Return myType.Assembly.GetName.Version.ToString()
        End Get
    End Property

End Class
