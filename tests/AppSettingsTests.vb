' The settings, the scratch database and the service's data are shared, so the tests run one at a time.
<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' The program's settings in an application domain of its own, whose config file has UserName and
''' DBConnection empty and no Password: Mono reads a domain's config file once, so a change needs a
''' new domain.
''' </summary>
Public Class WithoutSettings
    Inherits MarshalByRefObject

    Public Shared Function Start() As WithoutSettings
        Dim file As String = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "without-settings.config")
        Dim config As New Xml.XmlDocument()
        config.Load(AppDomain.CurrentDomain.SetupInformation.ConfigurationFile)
        config.SelectSingleNode("//add[@key='UserName']/@value").Value = ""
        Dim password As Xml.XmlNode = config.SelectSingleNode("//add[@key='Password']")
        password.ParentNode.RemoveChild(password)
        config.SelectSingleNode("//add[@key='DBConnection']/@value").Value = ""
        config.Save(file)
        Dim setup As New AppDomainSetup() With {.ApplicationBase = AppDomain.CurrentDomain.BaseDirectory, .ConfigurationFile = file}
        Dim domain As AppDomain = AppDomain.CreateDomain("without settings", Nothing, setup)
        Return domain.CreateInstanceAndUnwrap(GetType(WithoutSettings).Assembly.FullName, GetType(WithoutSettings).FullName)
    End Function

    ''' <summary>What the settings property of that name gives, or the type and message of what it throws.</summary>
    Public Function Read(ByVal key As String) As String
        Return Outcome(Function() GetType(AppSettings).GetProperty(key).GetValue(Nothing))
    End Function

    Public Function NewForm() As String
        Return Outcome(Function() New BillingParticular())
    End Function

    Private Shared Function Outcome(ByVal job As Func(Of Object)) As String
        Try
            Return job().ToString()
        Catch ex As Exception
            If TypeOf ex Is Reflection.TargetInvocationException Then ex = ex.InnerException
            Return ex.GetType().FullName & ": " & ex.Message
        End Try
    End Function
End Class

Public Class AppSettingsTests

    <Fact>
    Public Sub EachKeyIsReadFromTheConfig()
        Assert.Equal("clinic1", AppSettings.UserName)
        Assert.Equal("clinic1-pass", AppSettings.Password)
        Assert.Equal("Provider=Microsoft.Jet.OLEDB.4.0;Data Source=clinic.db", AppSettings.DBConnection)
    End Sub

    <Fact>
    Public Sub AMissingOrEmptyKeyThrowsNamingItAndTheFormIsNotMade()
        Dim other As WithoutSettings = WithoutSettings.Start()
        For Each key As String In {"UserName", "Password", "DBConnection"}
            Dim outcome As String = other.Read(key)
            Assert.StartsWith("Draviria.Exceptions.AppSettingsValueNotFoundException: ", outcome)
            Assert.Contains(key, outcome)
        Next
        Dim form As String = other.NewForm()
        Assert.StartsWith("Draviria.Exceptions.AppSettingsValueNotFoundException: ", form)
        Assert.Contains("DBConnection", form)
    End Sub

End Class
