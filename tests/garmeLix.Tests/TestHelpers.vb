Imports System.Net.Http
Imports System.Text.RegularExpressions

''' <summary>
''' What the tests share: a window made without its constructor (which starts the sign-in or
''' shows it), its own members reached by name, and the demo user's access token.
''' </summary>
Friend Module TestHelpers

    Private Const BF As BindingFlags = BindingFlags.Instance Or BindingFlags.NonPublic Or BindingFlags.Public

    Function NewForm(Of T)() As T
        Dim f = CType(FormatterServices.GetUninitializedObject(GetType(T)), T)
        GC.SuppressFinalize(f)
        Return f
    End Function

    ''' <summary>Sets a field, or a WithEvents field through its property.</summary>
    Sub SetF(obj As Object, name As String, value As Object)
        Dim p = obj.GetType().GetProperty(name, BF)
        If p IsNot Nothing Then p.SetValue(obj, value) Else obj.GetType().GetField(name, BF).SetValue(obj, value)
    End Sub

    Function GetF(obj As Object, name As String) As Object
        Dim p = obj.GetType().GetProperty(name, BF)
        Return If(p IsNot Nothing, p.GetValue(obj), obj.GetType().GetField(name, BF).GetValue(obj))
    End Function

    Function Run(obj As Object, name As String, ParamArray args As Object()) As Object
        Return obj.GetType().GetMethod(name, BF).Invoke(obj, args)
    End Function

    ''' <summary>An access token of the demo user from the web stand-in's sign-in (VALROLIA_TEST_WEB), posted as a browser would.</summary>
    Function DemoToken() As String
        Const client = "7d2f9c4e-5a1b-4c3d-9e8f-0a1b2c3d4e5f"
        Dim auth = Environment.GetEnvironmentVariable("VALROLIA_TEST_WEB") & "demotransport.example/oauth2/v2.0/"
        Using http As New HttpClient(New HttpClientHandler With {.AllowAutoRedirect = False})
            Dim back = http.PostAsync(auth & "authorize", New FormUrlEncodedContent(New Dictionary(Of String, String) From {
                {"client_id", client}, {"redirect_uri", "http://localhost"}, {"scope", "Mail.Send"}, {"username", "demo"}, {"password", "demo"}})).Result.Headers.Location
            Dim code = Regex.Match(back.Query, "code=([^&]+)").Groups(1).Value
            Dim json = http.PostAsync(auth & "token", New FormUrlEncodedContent(New Dictionary(Of String, String) From {
                {"grant_type", "authorization_code"}, {"code", code}, {"client_id", client}, {"redirect_uri", "http://localhost"}})).Result.Content.ReadAsStringAsync().Result
            Return Regex.Match(json, """access_token"":""([^""]+)""").Groups(1).Value
        End Using
    End Function

End Module
