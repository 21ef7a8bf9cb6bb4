' Holds the application-wide state for a desktop program and the startup path that signs a user
' in, picks a project profile and points the program at that project's database. MainStartUp
' drives it: it creates CentralApp, calls DoAzureStart to build AuthManager and sign in silently
' or interactively, fetches the user's profiles, lets the user choose one through
' GetSelectedProfile, then configures the database service and a report template folder.
' LoadAllCusts, GetQBConfig and the QuickBooksConfig readers and writer all reach their data
' through CentralApp, so they depend on MainStartUp having set it up first. Customer rows from one
' joined query become Customer objects through BuildCustomerFromDataRow and are kept in the shared
' Customers list. Most methods catch every exception, report it through ctMsgBox or ctErrorBox
' (wrappers around a custom message form) and return Nothing or False instead of throwing.
#Region " Imports "

Imports System.IO
Imports nordaTec
Imports nordaTec.ctxAuthManager
Imports ctxCore.Models

Imports System.Runtime.CompilerServices.RuntimeHelpers

#End Region

Module Module1
#Region " Variables "

    '** Local App Specific Data
    Public CentralApp As AppCentral
    Public InvSettings As InvoiceSettings

    Public ctxLicenceExpired As Boolean = True

    '** CTX Library for Authentication
    Public AuthManager As ctxAuthManager = Nothing
    ''' <summary>
    ''' Set by the silent or interactive sign-in in DoAzureStart; Nothing means no user is signed
    ''' in.
    ''' </summary>
    Public AppUser As ctxCore.Models.ctxAppUser = Nothing

    Public ReadOnly AppClientId As String = "YOUR-APP-CLIENT-ID"
    Private ixrolorLocal As Boolean = False
    ''' <summary>
    ''' Filled by LoadAllCusts; a query that returns no rows leaves whatever list (or Nothing) was
    ''' here before.
    ''' </summary>
    Public Customers As List(Of Customer) = Nothing
    ''' <summary>
    ''' Set to True after any LoadAllCusts run that did not throw, including one that found no
    ''' customers.
    ''' </summary>
    Public IsAllCustomers As Boolean = False

    ''' <summary>
    ''' Copied into both CentralApp.AppKey and AuthManager.AppKey during startup.
    ''' </summary>
    Public ReadOnly AppKey As String = "YOUR-APP-KEY"

    ''' <summary>
    ''' Cleared at the start of every GetQBConfig call, so a failed load leaves Nothing here rather
    ''' than the previous config.
    ''' </summary>
    Public qboConfig As QBOConfig = Nothing

#End Region

#Region "Public Functions"

    ''' <summary>
    ''' Maps one row of the LoadAllCusts query to a Customer. Every column named below must exist in
    ''' the row, otherwise .Item throws, an error box is shown and Nothing is returned. Null text
    ''' columns mostly become "", null numeric columns become 0.
    ''' </summary>
    Private Function BuildCustomerFromDataRow(rw As DataRow) As Customer
        Try

            Dim cust As Customer = New Customer

            With rw
                If Not IsDBNull(.Item("AccRef")) Then
                    cust.AccRef = CType(.Item("AccRef"), String)
                Else
                    cust.AccRef = ""
                End If

                If cust.AccRef = "MERT1185" Then
                    Beep()
                End If

                ' A null or empty AccRef ends the mapping here, before any other column is read,
                ' and the caller drops the row.
                If String.IsNullOrEmpty(cust.AccRef) Then Return Nothing
                If Not IsDBNull(.Item("AccName")) Then
                    cust.AccName = CType(.Item("AccName"), String)
                Else
                    cust.AccName = ""
                End If
                If Not IsDBNull(.Item("CompanyId")) Then
                    cust.CompanyId = CType(.Item("CompanyId"), Integer)
                Else
                    cust.CompanyId = 0
                End If
                If Not IsDBNull(.Item("ContactName")) Then
                    cust.ContactName = CType(.Item("ContactName"), String)
                Else
                    cust.ContactName = ""
                End If
                ' Title, Forename and Surname are only assigned when not null; unlike most fields
                ' they are not reset to "" and keep the Customer's default value.
                If Not IsDBNull(.Item("Title")) Then
                    cust.Title = CType(.Item("Title"), String)
                End If
                If Not IsDBNull(.Item("Forename")) Then
                    cust.Forename = CType(.Item("Forename"), String)
                End If
                If Not IsDBNull(.Item("Surname")) Then
                    cust.Surname = CType(.Item("Surname"), String)
                End If
                If Not IsDBNull(.Item("Telephone")) Then
                    cust.Telephone = CType(.Item("Telephone"), String)
                Else
                    cust.Telephone = ""
                End If
                If Not IsDBNull(.Item("Mobile")) Then
                    cust.Mobile = CType(.Item("Mobile"), String)
                Else
                    cust.Mobile = ""
                End If
                If Not IsDBNull(.Item("Email")) Then
                    cust.Email = CType(.Item("Email"), String)
                Else
                    cust.Email = ""
                End If
                'Address 
                If Not IsDBNull(.Item("sName")) Then
                    cust.Address1 = CType(.Item("sName"), String)
                End If
                ' Address1 joins sName, pName and Street with single spaces and skips null parts;
                ' for example sName "Unit 4", pName null and Street "High St" give "Unit 4 High
                ' St". Street must also be non-empty to be added, and Address2 is never set here.
                If Not IsDBNull(.Item("pName")) Then
                    If cust.Address1.Length > 0 Then
                        cust.Address1 = cust.Address1 & " " & .Item("pName")
                    Else
                        cust.Address1 = CType(.Item("pName"), String)
                    End If
                End If
                If Not IsDBNull(.Item("Street")) Then
                    If Len(.Item("Street")) > 0 Then
                        If cust.Address1.Length > 0 Then
                            cust.Address1 = cust.Address1 & " " & .Item("Street")
                        Else
                            cust.Address1 = CType(.Item("Street"), String)
                        End If
                    End If
                End If
                ' Town goes to Address3 and County to Address4.
                If Not IsDBNull(.Item("Town")) Then
                    cust.Address3 = CType(.Item("Town"), String)
                Else
                    cust.Address3 = ""
                End If
                If Not IsDBNull(.Item("County")) Then
                    cust.Address4 = CType(.Item("County"), String)
                Else
                    cust.Address4 = ""
                End If
                ' A present postcode fills both PostCode and Address5; a null one sets PostCode to
                ' "" but leaves Address5 untouched.
                If Not IsDBNull(.Item("Postcode")) Then
                    cust.PostCode = CType(.Item("Postcode"), String)
                    cust.Address5 = cust.PostCode
                Else
                    cust.PostCode = ""
                End If
                If Not IsDBNull(.Item("PostalAddress")) Then
                    cust.PostAddress = CType(.Item("PostalAddress"), String)
                Else
                    cust.PostAddress = ""
                End If
                If Not IsDBNull(.Item("Fax")) Then
                    cust.Fax = CType(.Item("Fax"), String)
                Else
                    cust.Fax = ""
                End If
                ' DefNominal and DefDept arrive as aliases of the Objective and Subjective columns
                ' in the LoadAllCusts query.
                If Not IsDBNull(.Item("DefNominal")) Then
                    cust.DefNominal = CType(.Item("DefNominal"), String)
                Else
                    cust.DefNominal = ""
                End If
                If Not IsDBNull(.Item("DefDept")) Then
                    cust.DefDept = CType(.Item("DefDept"), String)
                Else
                    cust.DefDept = ""
                End If
                If Not IsDBNull(.Item("ctStatus")) Then
                    cust.ctStatus = CType(.Item("ctStatus"), Integer)
                Else
                    cust.ctStatus = 0
                End If
                If Not IsDBNull(.Item("LinkedRef")) Then
                    cust.LinkedRef = CType(.Item("LinkedRef"), String)
                Else
                    cust.LinkedRef = ""
                End If

                ' SyncStatus derives from LinkedRef alone: LinkedRef "" gives 0, any non-empty
                ' value such as "X1" gives 1.
                If String.IsNullOrEmpty(cust.LinkedRef) Then
                    cust.SyncStatus = 0
                Else
                    cust.SyncStatus = 1
                End If
            End With
            Return cust

        Catch ex As Exception
            ctErrorBox(ex.Message & " in BuildCustomerFromDataRow")
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' A single profile is returned without asking. Otherwise the profiles are shown in a
    ''' frmQuickList dialog, and the chosen one is returned, or Nothing when the user cancels or
    ''' selects nothing.
    ''' </summary>
    Private Function GetSelectedProfile(ByRef profiles As List(Of ProjectUser)) As ProjectUser
        Try
            If profiles.Count = 1 Then
                Return profiles(0)
            End If
            Dim PickCons As New frmQuickList
            Dim pProps As New List(Of SimpleParam)
            ' Describes one column for the dialog, the ProjectName property typed as String,
            ' passed alongside the list.
            Dim pProp As New SimpleParam
            pProp.ParamName = "ProjectName"
            pProp.ParamType = "String"
            pProps.Add(pProp)

            PickCons.ShowAsDialog(profiles, "", "Select Project", "Cancel", "Select Project", pProps)


            If PickCons.okClicked Then
                ' OK can be clicked with no row chosen, which the dialog reports as index -1.
                If PickCons.IndexSelected <> -1 Then
                    Return profiles(PickCons.IndexSelected)
                Else
                    Return Nothing
                End If
            Else
                Return Nothing
            End If
        Catch ex As Exception
            MsgBox(ex.Message & " in GeSelectedCon")
            Return Nothing
        End Try
    End Function


    ''' <summary>
    ''' Shows the message with the name of the method that threw, taken from TargetSite; if
    ''' TargetSite is Nothing, reading its Name throws and the Catch shows that second exception's
    ''' message instead.
    ''' </summary>
    Public Sub ShowError(xption As Exception)
        Try
            ctMsgBox(xption.Message & " in " & xption.TargetSite.Name)
        Catch ex2 As Exception
            ctErrorBox(ex2.Message & " in Showerror")
        End Try
    End Sub

    ''' <summary>
    ''' A Nothing or empty list shows no box; otherwise a single critical box lists a header
    ''' followed by one entry per line.
    ''' </summary>
    Public Sub ShowDBErrors(ByRef lst As List(Of String))
        Try
            If lst Is Nothing Then Exit Sub
            If lst.Count < 1 Then Exit Sub
            Dim msg As String = "The following errors occured" & vbCrLf
            For Each itm As String In lst
                msg &= itm & vbCrLf
            Next
            ctMsgBox(msg, MsgBoxStyle.Critical, "CTX Errors")
        Catch ex As Exception
            ctErrorBox(ex.Message & " in ModMain ShowErrors")
        End Try
    End Sub

    ''' <summary>
    ''' Shows frmMsgBox and turns its DialogResult into a MsgBoxResult. The default ApplicationModal
    ''' style yields Ok whatever was clicked; YesNo maps OK to Yes and anything else to No; every
    ''' other style maps OK to Ok and anything else to Cancel. Select compares the whole value, so a
    ''' combined style such as YesNo Or Question, or Critical as used by ShowDBErrors, lands in Case
    ''' Else. Any exception yields Cancel.
    ''' </summary>
    Public Function ctMsgBox(ByVal msgText As String,
                         Optional ByVal tp As MsgBoxStyle = MsgBoxStyle.ApplicationModal,
                         Optional ByVal title As String = "valroLia") As MsgBoxResult
        Try
            Dim returnValue As DialogResult = DialogResult.OK
            Using messageBox As New frmMsgBox()
                messageBox.ShowMessageBox(msgText, tp, title)
                returnValue = messageBox.DialogResult
            End Using

            ' Determine and return the appropriate result based on MsgBox style and user response
            Select tp
                Case MsgBoxStyle.ApplicationModal
                    Return MsgBoxResult.Ok
                Case MsgBoxStyle.YesNo
                    Return If(returnValue = DialogResult.OK, MsgBoxResult.Yes, MsgBoxResult.No)
                Case Else
                    Return If(returnValue = DialogResult.OK, MsgBoxResult.Ok, MsgBoxResult.Cancel)
            End Select
        Catch ex As Exception
            Return MsgBoxResult.Cancel
        End Try
    End Function

    ''' <summary>
    ''' Same mapping as ctMsgBox; only the default title differs.
    ''' </summary>
    Public Function ctErrorBox(ByVal msgText As String,
                      Optional ByVal tp As MsgBoxStyle = MsgBoxStyle.ApplicationModal,
                      Optional ByVal title As String = "valroLia Error") As MsgBoxResult
        Try
            Dim returnValue As DialogResult = DialogResult.OK
            Using messageBox As New frmMsgBox()
                messageBox.ShowMessageBox(msgText, tp, title)
                returnValue = messageBox.DialogResult
            End Using

            ' Determine and return the appropriate result based on MsgBox style and user response
            Select tp
                Case MsgBoxStyle.ApplicationModal
                    Return MsgBoxResult.Ok
                Case MsgBoxStyle.YesNo
                    Return If(returnValue = DialogResult.OK, MsgBoxResult.Yes, MsgBoxResult.No)
                Case Else
                    Return If(returnValue = DialogResult.OK, MsgBoxResult.Ok, MsgBoxResult.Cancel)
            End Select
        Catch ex As Exception
            Return MsgBoxResult.Cancel
        End Try
    End Function

    ''' <summary>
    ''' Async Sub, so callers cannot await it and a sign-out may still be running when they move on.
    ''' With CentralApp set, only AllowSilentLogIn 2 signs the user out, values 0, 1 and others keep
    ''' the session, and CentralApp is cleared in every case; with CentralApp already Nothing, a
    ''' sign-out is always attempted.
    ''' </summary>
    Public Async Sub TidyUP()
        Try
            If CentralApp IsNot Nothing Then
                Select Case My.Settings.AllowSilentLogIn
                    Case 0, 1

                    Case 2
                        Await SignUserOut()
                    Case Else

                End Select
                CentralApp = Nothing
            Else
                Await SignUserOut()

            End If

        Catch ex As Exception
            ShowError(ex)
        End Try
    End Sub

#End Region

#Region "Main Startup Routine "

#Region "Configurations"

    ''' <summary>
    ''' Picks one of two config ids depending on demo and asks CentralApp.AppServices for that
    ''' config; the result is True only when a non-Nothing config came back. Needs CentralApp to
    ''' exist, otherwise the exception is caught and False returned.
    ''' </summary>
    Public Async Function GetQBConfig(Optional demo As Boolean = False) As Task(Of Boolean)
        Try
            qboConfig = Nothing
            Dim cId As String = "YOUR-QBO-CONFIG-ID"

            If demo Then
                cId = "YOUR-QBO-DEMO-CONFIG-ID"
            End If

            qboConfig = Await CentralApp.AppServices.GetQuickBooksConfig(cId)
            If qboConfig Is Nothing Then
                Return False
            End If

            Return True
        Catch ex As Exception
            ctErrorBox(ex.Message & "in GetQBConfig")
            Return False
        End Try

    End Function

    ''' <summary>
    ''' Turns Nothing into "" and doubles each apostrophe for use inside a single-quoted SQL
    ''' literal, so O'Brien becomes O''Brien.
    ''' </summary>
    Private Function SqlQuote(s As String) As String
        Return If(s, "").Replace("'", "''")
    End Function

    ''' <summary>
    ''' Writes the access token, base URL, refresh token and the current user's name into the
    ''' QuickBooksConfig row whose ProjectRealm matches by LIKE, and stamps LastEdit and LastRefresh
    ''' with the server clock. Each value goes through SqlQuote first because the text is built by
    ''' String.Format.
    ''' </summary>
    Public Async Function SaveQBSettings(q As QuickBooksSettings) As Task(Of Boolean)
        Try

            Dim cmdText As String = String.Format("UPDATE  QuickBooksConfig SET  ProjectToken = '{0}', ProjectBaseURL = '{1}', ProjectRefreshToken = '{2}', LastEdit = GETDATE(), ctStaff = '{3}', LastRefresh = GETDATE()  WHERE  (ProjectRealm LIKE '{4}')",
                        SqlQuote(q.ProjectToken), SqlQuote(q.ProjectBaseUrl), SqlQuote(q.ProjectRefreshToken), SqlQuote(CentralApp.Manager.AppUser.UserName), SqlQuote(q.ProjectRealm))
            ' The affected-row count is not checked, so a realm that matches no row still returns
            ' True with nothing written.
            Dim n As Integer = Await CentralApp.MyDataFactory.ExecuteCommandSQLAsync(cmdText)
            Return True
        Catch ex As Exception
            ctErrorBox(ex.Message & "in SaveQBSettings")
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Looks up QuickBooksConfig by a LIKE match of prj against ProjectToken, with Nothing treated
    ''' as "". Only the first returned row is read, and Nothing is returned when no row matches or
    ''' an error occurs.
    ''' </summary>
    Public Async Function GetNewQBSettingsFromDB(prj As String) As Task(Of QuickBooksSettings)
        Dim cSettngs As QuickBooksSettings
        Try



            Dim cmdText As String = ""
            cSettngs = Nothing
            cmdText = "SELECT * FROM QuickBooksConfig WHERE ProjectToken Like @prj"

            Dim cmd As New Microsoft.Data.SqlClient.SqlCommand
            cmd.CommandType = CommandType.Text
            cmd.CommandText = cmdText
            cmd.Parameters.AddWithValue("@prj", If(prj, ""))

            Dim dTbl As DataTable = Await CentralApp.MyDataFactory.DoParamSearchAsync("sets", cmd)

            ' Using disposes the table afterwards; in VB, a Nothing table is skipped rather than
            ' disposed, so the empty check inside still works.
            Using dTbl
                If dTbl IsNot Nothing AndAlso dTbl.Rows.Count > 0 Then
                    cSettngs = New QuickBooksSettings
                    With dTbl.Rows(0)
                        ' Each column is copied only when not null, so null columns leave the
                        ' settings object's defaults in place.
                        If Not (IsDBNull(.Item("ctStaff"))) Then
                            cSettngs.ctStaff = .Item("ctStaff")
                        End If
                        If Not (IsDBNull(.Item("DateCreated"))) Then
                            cSettngs.DateCreated = .Item("DateCreated")
                        End If
                        If Not (IsDBNull(.Item("LastEdit"))) Then
                            cSettngs.LastEdit = .Item("LastEdit")
                        End If
                        If Not (IsDBNull(.Item("LastRefresh"))) Then
                            cSettngs.LastRefresh = .Item("LastRefresh")
                        End If


                        If Not (IsDBNull(.Item("ProjectRealm"))) Then
                            cSettngs.ProjectRealm = .Item("ProjectRealm")
                        End If
                        If Not (IsDBNull(.Item("ProjectBaseURL"))) Then
                            cSettngs.ProjectBaseUrl = .Item("ProjectBaseURL")
                        End If
                        If Not (IsDBNull(.Item("ProjectToken"))) Then
                            cSettngs.ProjectToken = .Item("ProjectToken")
                        End If

                        If Not (IsDBNull(.Item("ProjectRefreshToken"))) Then
                            cSettngs.ProjectRefreshToken = .Item("ProjectRefreshToken")
                        End If

                        If Not (IsDBNull(.Item("LastCode"))) Then
                            cSettngs.LastCode = .Item("LastCode")
                        End If

                    End With
                End If
            End Using

            Return cSettngs

        Catch ex As Exception
            ctErrorBox(ex.Message & " in GetQBSettings")
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' An empty or Nothing realm returns the row with the latest LastRefresh; any other realm must
    ''' match ProjectRealm exactly. For example Relm "" runs the TOP 1 query, while Relm "123"
    ''' filters to rows with ProjectRealm "123". Only the first row is used.
    ''' </summary>
    Public Async Function GetQBSettingsFromDB(Relm As String) As Task(Of QuickBooksSettings)
        Dim cSettngs As QuickBooksSettings
        Try

            Dim cmdText As String = ""
            cSettngs = Nothing
            Dim cmd As New Microsoft.Data.SqlClient.SqlCommand
            If String.IsNullOrEmpty(Relm) Then
                cmdText = "SELECT TOP 1 * FROM QuickBooksConfig ORDER BY LastRefresh DESC"
            Else
                cmdText = "SELECT * FROM QuickBooksConfig WHERE ProjectRealm = @relm"
                cmd.Parameters.AddWithValue("@relm", Relm)
            End If

            ' Set after the branch so both query forms share the same command setup.
            cmd.CommandType = CommandType.Text
            cmd.CommandText = cmdText

            Dim dTbl As DataTable = Await CentralApp.MyDataFactory.DoParamSearchAsync("qsets", cmd)
            Using dTbl
                If dTbl IsNot Nothing AndAlso dTbl.Rows.Count > 0 Then
                    cSettngs = New QuickBooksSettings
                    With dTbl.Rows(0)
                        If Not (IsDBNull(.Item("ctStaff"))) Then
                            cSettngs.ctStaff = .Item("ctStaff")
                        End If
                        If Not (IsDBNull(.Item("DateCreated"))) Then
                            cSettngs.DateCreated = .Item("DateCreated")
                        End If
                        If Not (IsDBNull(.Item("LastEdit"))) Then
                            cSettngs.LastEdit = .Item("LastEdit")
                        End If
                        If Not (IsDBNull(.Item("LastRefresh"))) Then
                            cSettngs.LastRefresh = .Item("LastRefresh")
                        End If


                        If Not (IsDBNull(.Item("ProjectRealm"))) Then
                            cSettngs.ProjectRealm = .Item("ProjectRealm")
                        End If
                        If Not (IsDBNull(.Item("ProjectBaseURL"))) Then
                            cSettngs.ProjectBaseUrl = .Item("ProjectBaseURL")
                        End If
                        If Not (IsDBNull(.Item("ProjectToken"))) Then
                            cSettngs.ProjectToken = .Item("ProjectToken")
                        End If

                        If Not (IsDBNull(.Item("ProjectRefreshToken"))) Then
                            cSettngs.ProjectRefreshToken = .Item("ProjectRefreshToken")
                        End If

                        If Not (IsDBNull(.Item("LastCode"))) Then
                            cSettngs.LastCode = .Item("LastCode")
                        End If

                    End With
                End If
            End Using

            Return cSettngs

        Catch ex As Exception
            ctErrorBox(ex.Message & " in GetQBSettings")
            Return Nothing
        End Try
    End Function

#End Region

    ''' <summary>
    ''' Loads every customer with ctStatus below 50, ordered by AccRef. The left outer joins keep
    ''' customers with no place or person, whose place and person columns then come back null and
    ''' are mapped to defaults. Under SQL Server's default null concatenation, ContactName is null
    ''' when either Forename or Surname is null, and it then becomes "".
    ''' </summary>
    Public Async Function LoadAllCusts() As Task
        Try
            Dim cmdText As String = ""
            cmdText = "SELECT    ctxCustomers.AccRef, ctxCustomers.AccName, ctxCustomers.CompanyId, ctxPeople.Forename + ' ' + ctxPeople.Surname AS ContactName, ctxPeople.Telephone, ctxPeople.Mobile, ctxPeople.Email, ctxPeople.Title, ctxPeople.Forename, ctxPeople.Surname, ctxPlaces.pName, "
            cmdText &= "   ctxPlaces.sName, ctxPlaces.Street, ctxPlaces.Town, ctxPlaces.County, ctxPlaces.Postcode, ctxPlaces.PostalAddress, ctxPeople.Fax, ctxCustomers.Objective AS DefNominal, ctxCustomers.Subjective AS DefDept, ctxCustomers.ctStatus, ctxCustomers.LinkedRef"
            cmdText &= " FROM    ctxCustomers LEFT OUTER JOIN"
            cmdText &= "   ctxPlaces ON ctxCustomers.PlaceId = ctxPlaces.PlaceId LEFT OUTER JOIN"
            cmdText &= "   ctxPeople ON ctxCustomers.PersonId = ctxPeople.PersonId"
            cmdText &= "  WHERE (ctxCustomers.ctStatus < 50)"
            cmdText &= "  ORDER BY AccRef"

            Dim cmd As New Microsoft.Data.SqlClient.SqlCommand
            cmd.CommandType = CommandType.Text
            cmd.CommandText = cmdText
            Dim dTbl As DataTable = Await CentralApp.MyDataFactory.DoParamSearchAsync("Custs", cmd)

            If dTbl Is Nothing OrElse dTbl.Rows.Count = 0 Then

            Else
                ' A fresh list replaces the earlier one only when rows came back.
                Customers = New List(Of Customer)

                For Each rw As DataRow In dTbl.Rows
                    ' Null AccRef rows are skipped before mapping; rows with an empty AccRef are
                    ' dropped because the mapper returns Nothing.
                    If Not IsDBNull(rw.Item("AccRef")) Then
                        Dim cust As Customer = BuildCustomerFromDataRow(rw)
                        If cust IsNot Nothing Then Customers.Add(cust)
                    End If
                Next
            End If
            IsAllCustomers = True
        Catch ex As Exception
            ctErrorBox(ex.Message & " in LoadAllCusts")
        End Try
    End Function

    ''' <summary>
    ''' Passes True to SignInSignOut, the same argument MainStartUp uses after finding no profiles.
    ''' Returns True unless the call throws.
    ''' </summary>
    Public Async Function SignUserOut() As Task(Of Boolean)
        Try
            Await AuthManager.SignInSignOut(True)

            Return True
        Catch ex As Exception
            MsgBox(ex.Message & " in EditUsersProfile")
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Returns True only when a profile was chosen and its database service was configured. lStep
    ''' records progress for the error text: an exception inside GetUsersProfiles reports Step 2,
    ''' and one after profiles were checked reports Step 3, or Step 1 if the licence check failed.
    ''' </summary>
    Public Async Function MainStartUp() As Task(Of Boolean)
        Dim lStep As Integer = 0
        Try
            Dim bOK As Boolean = False
            Dim profiles As List(Of ProjectUser) = Nothing

            If CentralApp Is Nothing Then
                CentralApp = New AppCentral()
            End If
            ' The key and proxy are set before DoAzureStart because it hands CentralApp.AppProxy
            ' to the new ctxAuthManager.
            CentralApp.AppKey = AppKey
            CentralApp.PrepProxy()
            Dim bLicOK As Boolean = Await DoAzureStart()
            lStep = 1
            If bLicOK Then
                lStep = 2
                profiles = Await AuthManager.GetUsersProfiles()

                lStep = 3
                ' A Nothing profile list signs out and then falls through to the "couldn't load"
                ' message below. An empty list also signs out, but because it is not Nothing it
                ' still reaches GetSelectedProfile.
                If profiles Is Nothing Then

                    Await AuthManager.SignInSignOut(True)

                ElseIf profiles.Count < 1 Then
                    Await AuthManager.SignInSignOut(True)
                End If

            End If
            If profiles IsNot Nothing Then
                Dim ap As ProjectUser = GetSelectedProfile(profiles)
                If ap IsNot Nothing Then
                    ' bOK comes only from ConfigureDatabaseService; choosing the templates path
                    ' below never changes the result.
                    bOK = CentralApp.ConfigureDatabaseService(ap)

                    ' Uses the configured templates folder when it exists, otherwise
                    ' Documents\CTX\ReportTemplates, or the user's application data folder when
                    ' Documents is not available. The fallback folder is not created here.
                    If Directory.Exists(My.Settings.TemplatesPath) Then
                        CentralApp.TemplatesPath = My.Settings.TemplatesPath
                    Else
                        If My.Computer.FileSystem.SpecialDirectories.MyDocuments IsNot Nothing Then
                            CentralApp.TemplatesPath = My.Computer.FileSystem.SpecialDirectories.MyDocuments & "\CTX\ReportTemplates"
                        Else
                            CentralApp.TemplatesPath = My.Computer.FileSystem.SpecialDirectories.CurrentUserApplicationData & "\CTX\ReportTemplates"

                        End If

                    End If
                Else
                    ctMsgBox("Couldn't load an projects your account is associated with")
                End If
            Else
                ctMsgBox("Couldn't load an projects your account is associated with")
            End If

            ' Any failure from the steps above ends with a connection message, titled with the
            ' project name when CentralApp exists.
            If Not bOK Then
                If CentralApp Is Nothing Then
                    ctMsgBox("Couldn't connect to your project")
                Else
                    ctMsgBox("Couldn't connect to your project database", MsgBoxStyle.ApplicationModal, CentralApp.ProjectName)
                End If

            End If
            Return bOK

        Catch ex As Exception
            ctErrorBox(ex.Message & " ApplicationStart Step " & lStep)
            Return False
        End Try

    End Function


    ''' <summary>
    ''' Builds AuthManager with the proxy, the user's application data folder (with a trailing
    ''' backslash) and "CTX", then prepares authentication. Silent sign-in is tried first when
    ''' allowed, and otherwise, or when it yields no user, an interactive sign-in follows. A user
    ''' who cancels gets False with no message; any other failure shows the manager's ErrorString.
    ''' </summary>
    Public Async Function DoAzureStart() As Task(Of Boolean)
        Try
            Dim pth As String = My.Computer.FileSystem.SpecialDirectories.CurrentUserApplicationData & "\"
            AuthManager = New ctxAuthManager(CentralApp.AppProxy, pth, "CTX")
            AuthManager.AppKey = AppKey
            AuthManager.DoProcessLog = False
            Dim bOK As Boolean = Await AuthManager.PrepareAuth()
            If bOK Then


                If My.Settings.AllowSilentLogIn = 0 Then
                    My.Settings.AllowSilentLogIn = 0
                    My.Settings.Save()
                End If

                ' For example, a setting of 0 or 1 tries silent sign-in first, while 2 goes
                ' straight to the interactive prompt.
                If My.Settings.AllowSilentLogIn < 2 Then
                    AppUser = Await AuthManager.TrySilentSignIn()
                End If

                If AppUser Is Nothing Then
                    AppUser = Await AuthManager.SignInSignOut(False)
                    If AppUser IsNot Nothing Then
                        Return True
                    Else
                        ' Cancelling is treated as a deliberate choice, so no error message is
                        ' shown.
                        If AuthManager.UserCancelled Then
                            Return False
                        End If
                        ctMsgBox("Something went Wrong with your signing in, please try again in a few minutes" & vbCrLf & AuthManager.ErrorString, MsgBoxStyle.ApplicationModal, "CTX Sign In")
                        Return False
                    End If
                Else
                    If AppUser IsNot Nothing Then
                        Return True
                    Else
                        Return False
                    End If
                End If

            End If
            ' Reached only when PrepareAuth returned False, because every path inside the If
            ' returns.
            MsgBox("Something went Wrong with your signing in, typically this is because there is no internet connection available" & vbCrLf & AuthManager.ErrorString, MsgBoxStyle.ApplicationModal, "CTX Sign In")
            Return False
        Catch ex As Exception
            ctErrorBox(ex.Message & " in DoAzureStart")
            Return False
        End Try
    End Function

#End Region

End Module
