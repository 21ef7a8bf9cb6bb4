Imports ctxCore.Models
Imports nordaTec

''' <summary>
''' The start path's own logic that runs without a window, against the SQL Server stand-in
''' (VALROLIA_TEST_SQL): the single profile taken without the picker, the database service made
''' from it, the system version check making the workspace's objects, then the settings, codes and
''' companies read through them.
''' </summary>
Public Class StartPathTests

    Private Shared ReadOnly Sql As String = Environment.GetEnvironmentVariable("VALROLIA_TEST_SQL")
    Private Shared ReadOnly Module1 As Type = GetType(AppCentral).Assembly.GetType("garmeLix.Module1")

    Private Shared Function Profile(connection As String) As ProjectUser
        Return New ProjectUser With {.ProjectId = "950897ba-ea7a-487a-87ff-769d0ed52552", .ProjectName = "Demo Transport",
            .UserName = "Demo User", .UserRef = "a6b23851-57a6-4da8-ae3c-7e01a19f3a58", .ProjectConnectionString = connection,
            .AppProfile = New UserAppProfile With {.valroLia = 2}}
    End Function

    Private Shared Function NewCentral() As AppCentral
        Module1.GetField("AuthManager").SetValue(Nothing, New ctxAuthManager(Nothing, Path.GetTempPath(), "starttest"))
        Return New AppCentral With {.AppKey = "YOUR-APP-KEY"}
    End Function

    <Fact>
    Public Sub OneProfile_ConfiguresTheDatabase_AndTheVersionCheckMakesTheWorkspace()
        Dim profiles As New List(Of ProjectUser) From {Profile(Sql)}
        Dim picked = CType(Module1.GetMethod("GetSelectedProfile", BindingFlags.NonPublic Or BindingFlags.Static).Invoke(Nothing, {profiles}), ProjectUser)
        Assert.Same(profiles(0), picked)

        Dim central = NewCentral()
        Assert.True(central.ConfigureDatabaseService(picked))
        Assert.Equal("Demo Transport", central.ProjectName)
        Assert.Equal("valroLia", central.Manager.CurrentAppName)

        Assert.True(central.PerformSystemVersionCheck().Result, String.Join("; ", If(central.ErrorList, New List(Of String))))
        Dim info = central.Manager.LoadctxSystemInfo(New telriNex.Models.AppSystemInfo With {.AppName = "valroLia"}).Result
        Assert.Equal(central.SystemViewVersion, info.ViewVer)
        ' A second check finds the views current and changes nothing.
        Assert.True(central.PerformSystemVersionCheck().Result)

        Assert.True(central.LoadAllStandardSystemStuff())
        Dim companies = central.LoadCompanies().Result
        Assert.Contains(companies, Function(c) c.CompanyName = "Valley Community Transport")
    End Sub

    <Fact>
    Public Sub UnreachableDatabase_IsReported()
        Dim central = NewCentral()
        Assert.False(central.ConfigureDatabaseService(Profile("Server=127.0.0.1,1;Database=ctxDemo;User Id=ctxapp;Password=ctxapp;Encrypt=False;Connect Timeout=3")))
        Assert.Equal("Demo Transport", central.ProjectName)
    End Sub

End Class
