' Holds the application's shared session state and the setup and maintenance routines built on it.
' ConfigureDatabaseService must run first: it creates the data factory, settings manager, user
' profile and API service that nearly every other member reads, and it copies AppKey, so AppKey
' must be set beforehand. Later calls load settings, run the version check, load and save
' companies, fill the vehicle list and connect the Office manager. Most failures are not thrown to
' the caller; they are appended as text to ErrorList, and errors gathered by the settings manager
' are moved into the same list after each step.
Imports System.Data.Common
Imports nordaTec
Imports ctxCore
Imports ctxCore.CtxModels
Imports ctxCore.Models
Imports ctxDBS
Imports ctxReportingCore
Imports telriNex
Imports Intuit.Ipp.OAuth2PlatformClient
Imports Microsoft.Data.SqlClient


Public Class AppCentral

    Public Property MyDataFactory As DataFactory
    Public Property Manager As telriNex.ViewModels.ctxSettingsManager
    Public Property AppServices As ctxApplicationApiService = Nothing
    Public Property OfficeMan As OfficeManager = Nothing
    Public Property ProjectId As String = ""
    Public Property ProjectName As String = ""
    ''' <summary>
    ''' Target view version that PerformSystemVersionCheck compares against the stored system info
    ''' and writes back after a workspace refresh.
    ''' </summary>
    Public Property SystemViewVersion As Integer = 102
    ''' <summary>
    ''' Written to the stored system info together with SystemViewVersion when the workspace is
    ''' refreshed.
    ''' </summary>
    Public Property DbVersion As Integer = 1992
    Public Property TemplatesPath As String = ""
    Public Property MapPath As String = ""
    Public Property UsesGo As Boolean = False

    Public Property AppProxy As ctxProxy = Nothing
    ''' <summary>
    ''' Stays Nothing until the first AddError, so readers should use ErrorCount rather than
    ''' touching the list directly.
    ''' </summary>
    Public Property ErrorList As List(Of String) = Nothing
    Public Property CentralReports As ctxReportMenus = Nothing
    ''' <summary>
    ''' Vehicle choices built once by RefeshVehicles; the first entry is always the "Unallocated"
    ''' item with value 0.
    ''' </summary>
    Public Property VehCF As List(Of cboValuItem)
    Public Property GenProfile As LocalGeneralProfile = Nothing
    Public Property UserProfile As ProjectUser = Nothing
    Public Property AppKey As String = ""


    ''' <summary>
    ''' Returns Nothing until ConfigureDatabaseService has created AppServices, or when the service
    ''' throws; in that second case the message is also added to ErrorList.
    ''' </summary>
    Public Function GetAppHttpClient() As System.Net.Http.HttpClient
        Try
            If AppServices Is Nothing Then Return Nothing
            Return AppServices.GetAppClient()
        Catch ex As Exception
            AddError(ex.Message & " GetAppHttpClient")
        End Try
        Return Nothing
    End Function

    ''' <summary>
    ''' ByRef matters for inserts: a new GUID is written into the caller's CtId, so the object in
    ''' the list carries the identifier that was saved. A CompanyId above zero selects an UPDATE
    ''' keyed on that id; zero or less selects an INSERT.
    ''' </summary>
    Private Function BuildCompanySaveSQL(ByRef c As ctxCompany) As String

        Try
            Dim sSQL As String
            With c
                If .CompanyId > 0 Then
                    sSQL = "UPDATE Companies SET "
                    ' Text values are quoted with embedded single quotes doubled, e.g. a name
                    ' O'Neil becomes 'O''Neil' in the statement.
                    sSQL &= " CompanyName = '" & Replace(.CompanyName, "'", "''") & "',"
                    sSQL &= " CompanyPath = '" & Replace(.CompanyPath, "'", "''") & "',"
                    sSQL &= " InvCounter = " & .InvCounter & ","
                    sSQL &= " CredCounter = " & .CredCounter & ","
                    sSQL &= " BatchCounter = " & .BatchCounter & ","
                    sSQL &= " ctRules = '" & Replace(.ctRules, "'", "''") & "',"
                    ' ctIcon is always written as 0 in both branches, whatever the object holds.
                    sSQL &= " ctIcon = 0,"
                    sSQL &= " DescMode = " & .DescMode & ","
                    sSQL &= " CtId = '" & Replace(.CtId, "'", "''") & "',"
                    ' LastEdit is always stamped with the current time, while DateCreated keeps
                    ' the object's value; style 102 tells SQL Server how to read the date text.
                    sSQL &= " LastEdit = CONVERT(DATETIME,'" & Format(Now, "yyyy-MM-dd HH:mm:ss") & "', 102),"
                    sSQL &= " DateCreated = CONVERT(DATETIME,'" & Format(.DateCreated, "yyyy-MM-dd HH:mm:ss") & "', 102),"
                    sSQL &= " ctStatus = " & .ctStatus & ","
                    ' The staff column comes from the signed-in user on Manager, not from the
                    ' company object, so Manager.AppUser must be set.
                    sSQL &= " ctStaff = '" & Replace(Manager.AppUser.UserName, "'", "''") & "',"
                    sSQL &= " ctReason = '" & Replace(.ctReason, "'", "''") & "',"
                    sSQL &= " Score = " & .Score & ""
                    sSQL &= "   WHERE(CompanyId =" & .CompanyId & ")"

                Else
                    .CtId = Guid.NewGuid.ToString
                    sSQL = "INSERT INTO Companies("
                    sSQL &= "CompanyName, CompanyPath, InvCounter, CredCounter, BatchCounter, ctRules, ctIcon, DescMode, CtId, LastEdit, DateCreated, ctStatus, ctStaff, ctReason, Score)"
                    sSQL &= " VALUES("
                    sSQL &= "'" & Replace(.CompanyName, "'", "''") & "', "
                    sSQL &= "'" & Replace(.CompanyPath, "'", "''") & "', "
                    sSQL &= "" & .InvCounter & ", "
                    sSQL &= "" & .CredCounter & ", "
                    sSQL &= "" & .BatchCounter & ", "
                    sSQL &= "'" & Replace(.ctRules, "'", "''") & "', "
                    sSQL &= " 0, "
                    sSQL &= "" & .DescMode & ", "
                    sSQL &= "'" & Replace(.CtId, "'", "''") & "', "
                    ' On insert, LastEdit and DateCreated both receive the current time, ignoring
                    ' any DateCreated already on the object.
                    sSQL &= "CONVERT(DATETIME, '" & Format(Now, "yyyy-MM-dd HH:mm:ss") & "', 102),"
                    sSQL &= "CONVERT(DATETIME, '" & Format(Now, "yyyy-MM-dd HH:mm:ss") & "', 102),"

                    sSQL &= "" & .ctStatus & ", "
                    sSQL &= "'" & Replace(Manager.AppUser.UserName, "'", "''") & "', "
                    sSQL &= "'" & Replace(.ctReason, "'", "''") & "', "
                    sSQL &= "" & .Score & " "
                    sSQL &= ")"
                End If

            End With
            Return sSQL
        Catch ex As Exception
            AddError($"{ex.Message} in BuildCompanySQL")
            ' An empty string tells SaveCompanies to skip this record while keeping the rest of
            ' the batch.
            Return ""
        End Try
    End Function


    ''' <summary>
    ''' Only the text "yes" in any letter case gives True; "YES" is True, while "true", "1" or a
    ''' missing setting are False.
    ''' </summary>
    Public Function GetSettingAsBoolean(tp As ctxCore.CtxModels.ctxConstants.ctxUserSettingTypes) As Boolean
        Try
            If Manager Is Nothing Then Return False
            Dim tStr As String
            tStr = Manager.GetUserSettingValue(tp)
            If String.IsNullOrWhiteSpace(tStr) Then Return False
            If tStr.ToLower <> "yes" Then Return False
            Return True
        Catch ex As Exception
            AddError(ex.Message & " in GetSettingAsBoolean")
            Return False
        End Try
    End Function


    Public ReadOnly Property EmailEnabled As Boolean
        Get
            ' True when the stored email address setting is longer than 3 characters; a
            ' 3-character value such as "a@b" counts as disabled.
            Return Manager.GetUserSettingValue(CtxModels.ctxConstants.ctxUserSettingTypes.ctEmailAddress).Length > 3
        End Get
    End Property


    ''' <summary>
    ''' Always replaces GenProfile with a new object. With no stored profile, it uses the Light
    ''' theme and takes the user reference from AppUser when one exists, otherwise an empty
    ''' reference.
    ''' </summary>
    Private Sub ApplyUsersProfile(gp As UserGeneralProfile)

        GenProfile = New LocalGeneralProfile
        If gp Is Nothing Then
            GenProfile.DefTheme = "Light"

            If AppUser Is Nothing Then
                GenProfile.UserRef = ""
            Else
                GenProfile.UserRef = AppUser.UserRef
            End If


            ' Colours are rebuilt on both paths so GenProfile holds consistent colour values after
            ' the copy or the defaults.
            GenProfile.RebuildColors()
            Exit Sub
        End If
        With GenProfile
            .UserRef = gp.UserRef
            .CarWorkspaceColorName = gp.CarWorkspaceColorName
            .DefTheme = gp.DefTheme
            .DiaryWorkspaceColorName = gp.DiaryWorkspaceColorName
            .GoodColorName = gp.GoodColorName
            .InfoColorName = gp.InfoColorName
            .SchedWorkspaceColorName = gp.SchedWorkspaceColorName
            .SpecialColorName = gp.SpecialColorName
            .VehWorkspaceColorName = gp.VehWorkspaceColorName
            .WarningColorName = gp.WarningColorName
            .DefaultCTXDashboard = gp.DefaultCTXDashboard
            .AssortedOptions = gp.AssortedOptions
            .QuickMenuOptions = gp.QuickMenuOptions
            .RebuildColors()
        End With

    End Sub
    Public ReadOnly Property IsDarkMode As Boolean
        Get
            If GenProfile Is Nothing Then Return False
            ' The theme name is compared case-insensitively, so "Dark" and "DARK" both give True.
            If GenProfile.DefTheme.ToLower = "dark" Then Return True
            Return False
        End Get
    End Property


    ''' <summary>
    ''' The connection test result is returned, but the manager, profile and API service are still
    ''' set up when the test fails, so callers should check the return value before using the
    ''' database.
    ''' </summary>
    Public Function ConfigureDatabaseService(profile As ctxCore.Models.ProjectUser) As Boolean
        Try
            UserProfile = profile
            MyDataFactory = New DataFactory(UserProfile.ProjectConnectionString, False)
            Dim sucF1 As Boolean = MyDataFactory.TestConnection
            ProjectName = UserProfile.ProjectName
            ProjectId = UserProfile.ProjectId
            Manager = New telriNex.ViewModels.ctxSettingsManager(MyDataFactory)

            ' Manager is created new on every call, so settings loaded earlier must be loaded
            ' again through LoadAllStandardSystemStuff.
            Manager.CurrentAppName = "valroLia"
            Manager.CurrentAppKey = AppKey
            Manager.AppUser = profile
            ApplyUsersProfile(profile.GeneralProfile)
            AppServices = New ctxApplicationApiService(profile.ProjectId, AuthManager.AppToken, AuthManager.AppProxy)
            AppServices.AppKey = AppKey
            Return sucF1
        Catch ex As Exception
            AddError($"{ex.Message} in ConfigureDatabaseService")
            Return False
        End Try
    End Function

    Public Function LoadAllStandardSystemStuff() As Boolean
        Try
            Dim resp As Boolean = Manager.LoadStandardSettingsAndCodes(True)

            Return resp
        Catch ex As Exception
            AddError($"{ex.Message} in LoadAllStandardSystemStuff")
            Return False
        End Try

    End Function
    Public Sub PrepProxy()
        Try
            Dim lStore As New dalneRio.ProjectLocalStorage
            Dim tStr As String = ""

            If String.IsNullOrWhiteSpace(tStr) Then Exit Sub

            Dim MyProxy As ctxProxy = Nothing
            If Not String.IsNullOrEmpty(tStr) Then
                Dim Carr() As String = Split(tStr, "|")


                If Carr.Length > 0 Then
                    MyProxy = New ctxProxy
                    Dim pURL As String = Carr(0)
                    Dim uN As String = Carr(1)
                    Dim uNm As String = ""
                    Dim pWrd As String = ""
                    Dim ens As New dalneRio.galretiaEncrypt
                    If Carr.Length > 2 Then
                        uNm = ens.DecryptString(Carr(2))
                    End If
                    If Carr.Length > 3 Then
                        pWrd = ens.DecryptString(Carr(3))
                    End If
                    MyProxy.SetProxSettings(uNm, pURL, pWrd, uN)

                    AppProxy = MyProxy
                End If
            End If

        Catch ex As Exception
            AddError($"{ex.Message} in PrepProxy")
        End Try

    End Sub

    ''' <summary>
    ''' Errors are cleared on the manager after being copied, so repeated calls do not add the same
    ''' messages twice.
    ''' </summary>
    Public Sub AddManagerErrors()
        Try
            If Manager Is Nothing Then Exit Sub
            If Manager.SystemErrorCount > 0 Then
                AddLotsOfErrors(Manager.SystemErrors.MyErrors)
                Manager.SystemErrors.ClearErrors()
            End If
        Catch ex As Exception
            AddError(ex.Message & " in AddManagerErrors")
        End Try
    End Sub
    ''' <summary>
    ''' Blank entries are dropped by AddError, so ErrorList may end up shorter than the list passed
    ''' in.
    ''' </summary>
    Public Sub AddLotsOfErrors(errs As List(Of String))
        Try
            If errs Is Nothing Then Exit Sub
            If errs.Count < 1 Then Exit Sub
            For Each s As String In errs
                AddError(s)
            Next
        Catch ex As Exception

        End Try

    End Sub

    Public ReadOnly Property ErrorCount()
        Get
            If ErrorList Is Nothing Then Return 0
            Return ErrorList.Count
        End Get
    End Property

    ''' <summary>
    ''' Creates the list on first use; blank or whitespace messages are ignored.
    ''' </summary>
    Public Sub AddError(errStr As String)
        Try
            If String.IsNullOrWhiteSpace(errStr) Then Exit Sub
            If ErrorList Is Nothing Then ErrorList = New List(Of String)
            ErrorList.Add(errStr)
        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Setting the list to Nothing rather than emptying it makes ErrorCount return 0, and the next
    ''' AddError creates a new list.
    ''' </summary>
    Public Sub ClearErrorList()
        ErrorList = Nothing
    End Sub

    ''' <summary>
    ''' The connected OfficeMan is cached: later calls return True without reconnecting. A failed
    ''' connection or an exception clears it so the next call retries. Exceptions here are shown in
    ''' a message box instead of being added to ErrorList.
    ''' </summary>
    Public Async Function ConfigOfficeMan() As Task(Of Boolean)
        Try
            If OfficeMan Is Nothing Then
                Dim tenantId = Manager.GetUserSettingValue(ctxCore.CtxModels.ctxConstants.ctxUserSettingTypes.ctOfficeTenant)
                Dim tStr = Manager.GetUserSettingValue(ctxCore.CtxModels.ctxConstants.ctxUserSettingTypes.ctOfficeClId)
                Dim cEcn As New ctxEncryptor
                ' The client id setting is stored encrypted and is decrypted with ctxEncryptor
                ' before use; the tenant setting is used as read.
                Dim ClientCode = cEcn.DecryptString(tStr)
                OfficeMan = New OfficeManager(AppProxy)
                OfficeMan.OfficeClientId = ClientCode
                OfficeMan.OfficeTennant = tenantId
                OfficeMan.OfficeScopes = {"user.read", "offline_access", "Mail.ReadWrite", "Mail.Send", "profile", "Files.ReadWrite", "Sites.Read.All"}
                OfficeMan.CachePath = My.Computer.FileSystem.SpecialDirectories.CurrentUserApplicationData
                Dim resp = Await OfficeMan.ConnectToGraph
                If resp = True Then
                Else
                    OfficeMan = Nothing
                End If
                Return resp

            Else
                Return True
            End If
        Catch ex As Exception
            MsgBox(ex.Message & " in ConfigOfficeMan")
            OfficeMan = Nothing
        End Try

        Return False

    End Function


#Region "Company Changes"

    ''' <summary>
    ''' Returns Nothing, not an empty list, when the procedure gives no table or no rows, and also
    ''' on error, so callers must check for Nothing.
    ''' </summary>
    Public Async Function LoadCompanies() As Task(Of List(Of ctxCompany))
        Try
            Dim Comps As List(Of ctxCompany) = Nothing
            Dim comp As ctxCompany = Nothing
            Dim dt As DataTable = Nothing
            dt = Await MyDataFactory.GetDataTableFromProcAsync("galretiaSys_Accounts.ActiveCompanies", "Companies", Nothing)
            If dt Is Nothing Then Return Nothing
            If dt.Rows.Count < 1 Then Return Nothing
            Comps = New List(Of ctxCompany)
            For Each row As DataRow In dt.Rows
                comp = New ctxCompany
                With row
                    ' CompanyId is read without a DBNull check, unlike the other columns.
                    comp.CompanyId = .Item("CompanyId")
                    If Not IsDBNull(.Item("CompanyName")) Then
                        comp.CompanyName = .Item("CompanyName")
                    End If
                    If Not IsDBNull(.Item("CompanyPath")) Then
                        comp.CompanyPath = .Item("CompanyPath")
                    End If
                    If Not IsDBNull(.Item("InvCounter")) Then
                        comp.InvCounter = .Item("InvCounter")
                    End If
                    If Not IsDBNull(.Item("CredCounter")) Then
                        comp.CredCounter = .Item("CredCounter")
                    End If
                    If Not IsDBNull(.Item("BatchCounter")) Then
                        comp.BatchCounter = .Item("BatchCounter")
                    End If
                    If Not IsDBNull(.Item("ctRules")) Then
                        comp.ctRules = .Item("ctRules")
                    End If


                    If Not IsDBNull(.Item("CtId")) Then
                        comp.CtId = .Item("CtId")
                    End If
                    If Not IsDBNull(.Item("LastEdit")) Then
                        ' A missing LastEdit or DateCreated is filled with the current time, so a
                        ' later save writes a real date instead of a null.
                        comp.LastEdit = CDate(.Item("LastEdit"))
                    Else
                        comp.LastEdit = Now
                    End If
                    If Not IsDBNull(.Item("DateCreated")) Then
                        comp.DateCreated = CDate(.Item("DateCreated"))
                    Else
                        comp.DateCreated = Now
                    End If

                    If Not IsDBNull(.Item("ctStatus")) Then
                        comp.ctStatus = CInt(.Item("ctStatus"))
                    Else
                        comp.ctStatus = 0
                    End If
                    If Not IsDBNull(.Item("ctReason")) Then
                        comp.ctReason = CStr(.Item("ctReason"))
                    End If
                    If Not IsDBNull(.Item("Score")) Then
                        comp.Score = CInt(.Item("Score"))
                    End If
                    ' DescMode is read only when the result set contains that column; otherwise
                    ' the object keeps its default.
                    If row.Table.Columns.Contains("DescMode") Then
                        If Not IsDBNull(.Item("DescMode")) Then
                            comp.DescMode = .Item("DescMode")
                        Else
                            comp.DescMode = 0
                        End If
                    End If
                End With
                Comps.Add(comp)
            Next
            Return Comps
        Catch ex As Exception
            AddError($"{ex.Message} in LoadCompanies")
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' All statements are queued and run together by ExecuteBatchAsOneAsync. A record whose SQL
    ''' could not be built is skipped without stopping the others. False when the batch fails.
    ''' </summary>
    Public Async Function SaveCompanies(Comps As List(Of ctxCompany)) As Task(Of Boolean)
        Try
            Dim sqlResp As Integer
            Dim sSQL As String
            ' A Nothing list raises here; the exception is added to ErrorList and the function
            ' returns False.
            For Each rcd As ctxCompany In Comps
                sSQL = BuildCompanySaveSQL(rcd)
                If Not String.IsNullOrWhiteSpace(sSQL) Then
                    MyDataFactory.AddToBatch(sSQL)
                End If

            Next
            sqlResp = Await MyDataFactory.ExecuteBatchAsOneAsync
            ' A batch result of zero or more counts as success, so a batch that changed no rows
            ' still returns True.
            Return sqlResp >= 0
        Catch ex As Exception
            AddError($"{ex.Message} in SaveCompanies")
            Return False
        End Try
    End Function
#End Region


    ''' <summary>
    ''' Does its work only while VehCF is Nothing; once the list exists, later calls return without
    ''' querying again, even if the earlier query returned nothing and left only the "Unallocated"
    ''' item.
    ''' </summary>
    Public Async Function RefeshVehicles() As Task

        Try
            Dim sSQL As String = ""
            If VehCF Is Nothing Then
                VehCF = New List(Of cboValuItem)
                Dim citm = New cboValuItem
                citm.Text = "Unallocated"
                citm.IntValue = 0
                citm.Tag = 0
                VehCF.Add(citm)


                sSQL = "SELECT  VehNo, DiaryDescription "
                sSQL &= " FROM     ctxVehicles"
                ' Only vehicles shown in the diary, with status below 50 and OpId 0, are offered,
                ' sorted by diary category and then description.
                sSQL &= " WHERE (ShowInDiary = 1) AND (ctStatus < 50) AND (OpId = 0) ORDER BY DiaryCategory, DiaryDescription"
                Dim mySQLC As New SqlCommand
                mySQLC.CommandType = CommandType.Text
                mySQLC.CommandText = sSQL

                Dim Vehs = Await MyDataFactory.DoParamSearchAsync("Vehs", mySQLC)
                If Vehs Is Nothing Then Exit Function

                If Vehs.Rows.Count > 0 Then
                    For Each row As DataRow In Vehs.Rows
                        ' A row is added only when both the vehicle number and the description are
                        ' present; the rest are skipped silently.
                        If Not IsDBNull(row.Item("VehNo")) Then
                            If Not IsDBNull(row.Item("DiaryDescription")) Then
                                citm = New cboValuItem
                                citm.Text = row.Item("DiaryDescription")
                                citm.IntValue = row.Item("VehNo")
                                VehCF.Add(citm)
                            End If
                        End If

                    Next
                End If
            End If
        Catch ex As Exception
            ' Errors here go to an error box rather than ErrorList.
            ctErrorBox(ex.Message & "In  RefeshVehicles", MsgBoxStyle.ApplicationModal, "valroLia Error")
        End Try
        Return
    End Function

    ''' <summary>
    ''' Steps run in order: check whether the database needs updating, apply the update and then
    ''' store the new system version, then compare the stored view version with SystemViewVersion.
    ''' Any step returning False stops the steps after it, and that False is returned.
    ''' </summary>
    Public Async Function PerformSystemVersionCheck() As Task(Of Boolean)
        Try
            Dim systemResp As Boolean


            systemResp = Await Manager.DatabaseUpdateRequired()
            ' Called after each manager step so its errors end up in ErrorList before the next
            ' step can add more.
            AddManagerErrors()


            If systemResp Then
                systemResp = Await Manager.UpdateAndCheckSystem()
                AddManagerErrors()
                If systemResp Then
                    systemResp = Await Manager.SetSystemVersion
                End If
            Else
                ' No update needed counts as success, so the view version check still runs.
                systemResp = True
            End If
            If systemResp Then
                Dim sysInfo = New telriNex.Models.AppSystemInfo
                sysInfo.AppName = Manager.CurrentAppName
                sysInfo = Await Manager.LoadctxSystemInfo(sysInfo)
                ' For example, a stored ViewVer of 101 is below 102, so the workspace is rebuilt
                ' and then 102 and 1992 are saved; a stored ViewVer of 102 skips the rebuild.
                If sysInfo.ViewVer < SystemViewVersion Then

                    Dim wspc As New telriNex.ViewModels.galretiaAccountSQLWorkspace
                    systemResp = Await Manager.RefreshWorkspace(wspc)
                    If systemResp Then
                        sysInfo.ViewVer = SystemViewVersion
                        sysInfo.DbVer = DbVersion
                        ' GeneralOptions is cleared whenever the system info is rewritten after a
                        ' refresh.
                        sysInfo.GeneralOptions = ""
                        systemResp = Await Manager.UpdateSystemInfo(sysInfo)
                    End If
                End If
            End If
            AddManagerErrors()
            Return systemResp
        Catch ex As Exception
            AddError($"{ex.Message} in ConfigureDatabaseService")
            Return False
        End Try
    End Function

End Class
