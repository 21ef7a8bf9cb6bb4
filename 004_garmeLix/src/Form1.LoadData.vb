' Fills report parameters from the form's date editors, option combos and settings, runs the
' current report definition, and turns the returned rows into invoices with customers attached. It
' also saves each line of the working invoice through stored procedures. LoadTheData needs
' CurrentDefv3 set. It writes values into v3Params in place, passes that same list to the report
' runner, and stores the rows in v3TempData before the invoice builders, LoadCustomers and
' AddCustomerToInvoices run, in that order. SaveInvoiceLines picks insert or update for each line
' by its LineId and writes new identities back onto the lines.
Imports DevExpress.XtraEditors.Repository
Imports garmeLix.Models
Imports DevExpress.XtraEditors
Imports DevExpress.Utils
Imports ctxCore

Partial Public Class Form1
    Inherits DevExpress.XtraBars.Ribbon.RibbonForm

    ''' <summary>
    ''' Errors are shown in a message box and not rethrown, so an awaiting caller always sees the
    ''' task complete normally.
    ''' </summary>
    Private Async Function LoadTheData() As Task
        Try
            ' Reset first so that an early exit, an empty result or an exception leaves the count
            ' at zero.
            LoadedLineCount = 0
            If CurrentDefv3 Is Nothing Then
                ctMsgBox("You must load a valid definition to load the CTX Records", MsgBoxStyle.ApplicationModal + MsgBoxStyle.OkOnly, "valroLia")
                ' Exit Try jumps past End Try, so no parameter is touched and no report runs.
                Exit Try
            End If
            ' Cleared on every run so it is set again only when this run returns rows and the
            ' definition names a success procedure.
            v3SuccessParams = Nothing

            ' Each parameter's value is overwritten according to its two-letter code. Codes not
            ' named below keep whatever value they already had.
            For Each aParam As ctxCore.Models.ctxParam In v3Params
                Select Case aParam.ParamName
                    Case "SD", "DS"
                        ' .Date drops the time of day, so a start value of 14:30 on a given day is
                        ' sent as midnight of that day.
                        aParam.ParamValue = bedtpSD.EditValue.Date
                    Case "FD", "DF"
                        aParam.ParamValue = bedtpFD.EditValue.Date
                    Case "DT"
                        Dim tDt As DateTime
                        ' DT keeps the full date and time. The Tag of dtpSD decides the source:
                        ' when it equals "DT" the start editor is read, otherwise the finish
                        ' editor.
                        If dtpSD.Tag = aParam.ParamName Then
                            tDt = bedtpSD.EditValue
                        Else
                            tDt = bedtpFD.EditValue
                        End If
                        aParam.ParamValue = tDt
                    Case "CN", "CD", "SV", "SN", "ZN", "VE", "VR", "VN", "CO" 'combo box option 1
                        Dim myOption1 As cboValuItem
                        ' The Tag on becboOpt1 says which parameter code that combo supplies. Any
                        ' other code in this group is read from the second combo.
                        If becboOpt1.Tag = aParam.ParamName Then
                            myOption1 = AsValuItem(becboOpt1.EditValue)
                            ' CN always takes the item's ctIndex and skips the type switch below.
                            ' Company items never set ctIndex, so CN from a company combo gets
                            ' ctIndex's default value.
                            If aParam.ParamName = "CN" Then
                                aParam.ParamValue = myOption1.ctIndex
                                Continue For
                            End If
                        Else
                            myOption1 = AsValuItem(becboOpt2.EditValue)
                            If aParam.ParamName = "CN" Then
                                aParam.ParamValue = myOption1.ctIndex
                                Continue For
                            End If
                        End If
                        ' The remaining combo codes are chosen by SQL type: bigint takes the
                        ' numeric IntValue and varchar(50) takes the Text. Any other type leaves
                        ' the value unchanged.
                        Select Case aParam.ParamType
                            Case "bigint"
                                aParam.ParamValue = myOption1.IntValue
                            Case "varchar(50)"
                                aParam.ParamValue = myOption1.Text
                        End Select
                    ' PP, ID and ?UD are matched but given no value here.
                    Case "PP"
                    Case "SE"
                        ' SE reads a stored setting keyed by the parameter's CodeType rather than
                        ' by any control.
                        aParam.ParamValue = GetSettingValV3(aParam.CodeType)
                    Case "ID"
                    Case "?UD"
                End Select

            Next

            ' The runner uses the central data factory's connection string, so the report reads
            ' the same database that SaveInvoiceLines writes.
            Dim reeeport As New ctxReportingCore.ctxReporting(CentralApp.MyDataFactory.ConStr)
            v3TempData = Await reeeport.RunCtxReport(CurrentDefv3, v3Params)
            ' Only the first error is shown, and execution carries on. Whatever rows came back are
            ' still used below.
            If reeeport.ctErrorCount > 0 Then ctMsgBox(reeeport.MyErrors(0), MsgBoxStyle.ApplicationModal + MsgBoxStyle.OkOnly, "valroLia")

            ' A Nothing or empty result skips every step below, so no invoices are built and no
            ' customers are loaded.
            If v3TempData IsNot Nothing AndAlso v3TempData.Rows.Count > 0 Then
                LoadedLineCount = v3TempData.Rows.Count
                ' The parameters are kept only when the definition names a success procedure.
                ' Otherwise v3SuccessParams stays Nothing from the reset above.
                If CurrentDefv3.SuccessProcName.Length > 0 Then
                    v3SuccessParams = v3Params
                End If

                ' InvSettings.CombineLines picks the builder. Both are passed Nothing.
                If InvSettings.CombineLines Then
                    BuildTheInvoicesCombined(Nothing)
                Else
                    BuildTheInvoices(Nothing)
                End If

                ' Customers are loaded after the invoices exist and before they are matched,
                ' because AddCustomerToInvoices works on the built invoices.
                Await LoadCustomers()

                ' A positive return enables the fix button. A zero return leaves the button's
                ' state as it was; it is not disabled here.
                If AddCustomerToInvoices() > 0 Then
                    btnFixMissingAccountRefs.Enabled = True
                End If
            End If
        Catch ex As Exception
            ' The method name is added to the message so the source of the failure shows in the
            ' box.
            Module1.ctErrorBox($"{ex.Message} in LoadTheData", MsgBoxStyle.ApplicationModal + MsgBoxStyle.OkOnly, "valroLia Error")
        End Try
    End Function


    ''' <summary>
    ''' The option combos hold codes (AppCode) or companies; the parameters read them as a
    ''' cboValuItem: the code or company name as Text, its value or company id as IntValue.
    ''' </summary>
    Private Shared Function AsValuItem(item As Object) As cboValuItem
        ' An AppCode's IntValue comes from Val, which parses the leading number in the text. For
        ' example, "12abc" gives 12 and "abc" gives 0, and CInt then rounds any fraction.
        If TypeOf item Is telriNex.Models.AppCode Then
            Dim ac As telriNex.Models.AppCode = item
            Return New cboValuItem With {.Text = ac.ctCode, .Value = ac.Value, .IntValue = CInt(Val(ac.Value)), .ctIndex = ac.ctIndex}
        ElseIf TypeOf item Is ctxCompany Then
            Dim co As ctxCompany = item
            ' Company items fill Text, Value and IntValue from the company. ctIndex is left unset.
            Return New cboValuItem With {.Text = co.CompanyName, .Value = CStr(co.CompanyId), .IntValue = co.CompanyId}
        End If
        ' Any other item, such as a cboValuItem already in the combo, is returned as it is through
        ' implicit conversion.
        Return item
    End Function

    ''' <summary>
    ''' Makes one stored-procedure call per line of WorkingInvoice and returns the number of lines
    ''' processed. Lines are counted even when the database reported errors for them.
    ''' </summary>
    Private Async Function SaveInvoiceLines() As Task(Of Integer)
        ' Only a starting value; the procedure is chosen again for every line below.
        Dim Sproc As String = "galretiaSys_Accounts.InsertNewInvoiceLines"
        Dim cnt As Integer
        Try
            Dim WorkingLineId As Integer = 0
            For Each Iline As InvoiceLine In WorkingInvoice.Lines
                Dim ParamList As New List(Of ctxCore.Models.SimpleParam)
                ' A positive LineId marks a line already in the database. It goes to the update
                ' procedure with @pLineId as the first parameter, and both procedures then receive
                ' the same list that follows.
                If Iline.LineId > 0 Then
                    Sproc = "galretiaSys_Accounts.UpdateExistingInvoiceLines"
                    Dim aParam As New ctxCore.Models.SimpleParam
                    aParam.ParamName = "@pLineId"
                    aParam.ParamType = "bigint"
                    aParam.ParamValue = Iline.LineId
                    ParamList.Add(aParam)
                Else
                    Sproc = "galretiaSys_Accounts.InsertNewInvoiceLines"
                End If
                ' Each name and SQL type must match the stored procedure's declaration. Renaming
                ' or retyping one here without changing the procedure will make the call fail.
                Dim newParam As ctxCore.Models.SimpleParam
                newParam = New ctxCore.Models.SimpleParam
                newParam.ParamName = "@pInvoiceKey"
                newParam.ParamType = "bigint"
                newParam.ParamValue = Iline.InvoiceKey
                ParamList.Add(newParam)
                newParam = New ctxCore.Models.SimpleParam
                newParam.ParamName = "@pLineType"
                newParam.ParamType = "int"
                newParam.ParamValue = Iline.LineType
                ParamList.Add(newParam)
                newParam = New ctxCore.Models.SimpleParam
                newParam.ParamName = "@pDetails"
                newParam.ParamType = "varchar(50)"
                newParam.ParamValue = Iline.Details
                ParamList.Add(newParam)
                newParam = New ctxCore.Models.SimpleParam
                newParam.ParamName = "@pAccRef"
                newParam.ParamType = "varchar(50)"
                newParam.ParamValue = Iline.AccRef
                ParamList.Add(newParam)
                newParam = New ctxCore.Models.SimpleParam
                newParam.ParamName = "@pInvoiceNumber"
                newParam.ParamType = "bigint"
                newParam.ParamValue = Iline.InvoiceNumber
                ParamList.Add(newParam)
                newParam = New ctxCore.Models.SimpleParam
                newParam.ParamName = "@pNet"
                newParam.ParamType = "money"
                newParam.ParamValue = Iline.Net
                ParamList.Add(newParam)
                newParam = New ctxCore.Models.SimpleParam
                newParam.ParamName = "@pVAT"
                newParam.ParamType = "money"
                newParam.ParamValue = Iline.VAT
                ParamList.Add(newParam)
                newParam = New ctxCore.Models.SimpleParam
                newParam.ParamName = "@pGross"
                newParam.ParamType = "money"
                newParam.ParamValue = Iline.Gross
                ParamList.Add(newParam)
                newParam = New ctxCore.Models.SimpleParam
                newParam.ParamName = "@pQuantity"
                newParam.ParamType = "money"
                newParam.ParamValue = Iline.Quantity
                ParamList.Add(newParam)
                newParam = New ctxCore.Models.SimpleParam
                newParam.ParamName = "@pNominal"
                newParam.ParamType = "varchar(50)"
                newParam.ParamValue = Iline.Nominal
                ParamList.Add(newParam)
                newParam = New ctxCore.Models.SimpleParam
                newParam.ParamName = "@pDepartment"
                newParam.ParamType = "varchar(50)"
                newParam.ParamValue = Iline.Department
                ParamList.Add(newParam)
                newParam = New ctxCore.Models.SimpleParam
                newParam.ParamName = "@pObjective"
                newParam.ParamType = "varchar(50)"
                newParam.ParamValue = Iline.Objective
                ParamList.Add(newParam)
                newParam = New ctxCore.Models.SimpleParam
                newParam.ParamName = "@pSubjective"
                newParam.ParamType = "varchar(50)"
                newParam.ParamValue = Iline.Subjective
                ParamList.Add(newParam)
                newParam = New ctxCore.Models.SimpleParam
                newParam.ParamName = "@pVATRate"
                newParam.ParamType = "Double"
                newParam.ParamValue = Iline.VATRate
                ParamList.Add(newParam)
                newParam = New ctxCore.Models.SimpleParam
                newParam.ParamName = "@pVATDesc"
                newParam.ParamType = "varchar(50)"
                newParam.ParamValue = Iline.VATDesc
                ParamList.Add(newParam)
                newParam = New ctxCore.Models.SimpleParam
                newParam.ParamName = "@pExternalLink1"
                newParam.ParamType = "bigint"
                newParam.ParamValue = Iline.ExternalLink1
                ParamList.Add(newParam)
                newParam = New ctxCore.Models.SimpleParam
                newParam.ParamName = "@pExternalLink2"
                newParam.ParamType = "bigint"
                newParam.ParamValue = Iline.ExternalLink2
                ParamList.Add(newParam)
                newParam = New ctxCore.Models.SimpleParam
                newParam.ParamName = "@pExternalLink3"
                newParam.ParamType = "bigint"
                newParam.ParamValue = Iline.ExternalLink3
                ParamList.Add(newParam)
                newParam = New ctxCore.Models.SimpleParam
                newParam.ParamName = "@pRef"
                newParam.ParamType = "varchar(50)"
                newParam.ParamValue = Iline.Ref
                ParamList.Add(newParam)
                newParam = New ctxCore.Models.SimpleParam
                newParam.ParamName = "@pCompanyId"
                newParam.ParamType = "bigint"
                newParam.ParamValue = Iline.CompanyId
                ParamList.Add(newParam)
                newParam = New ctxCore.Models.SimpleParam
                newParam.ParamName = "@pctRules"
                newParam.ParamType = "varchar(50)"
                newParam.ParamValue = Iline.ctRules
                ParamList.Add(newParam)
                newParam = New ctxCore.Models.SimpleParam
                newParam.ParamName = "@pctIcon"
                newParam.ParamType = "int"
                newParam.ParamValue = Iline.ctIcon
                ParamList.Add(newParam)
                newParam = New ctxCore.Models.SimpleParam
                newParam.ParamName = "@pCtId"
                newParam.ParamType = "varchar(50)"
                newParam.ParamValue = Iline.CtId
                ParamList.Add(newParam)
                newParam = New ctxCore.Models.SimpleParam
                newParam.ParamName = "@pLastEdit"
                newParam.ParamType = "DateTime"
                newParam.ParamValue = Iline.LastEdit
                ParamList.Add(newParam)
                newParam = New ctxCore.Models.SimpleParam
                newParam.ParamName = "@pDateCreated"
                newParam.ParamType = "DateTime"
                newParam.ParamValue = Iline.DateCreated
                ParamList.Add(newParam)
                newParam = New ctxCore.Models.SimpleParam
                newParam.ParamName = "@pctStatus"
                newParam.ParamType = "tinyint"
                newParam.ParamValue = Iline.ctStatus
                ParamList.Add(newParam)
                newParam = New ctxCore.Models.SimpleParam
                newParam.ParamName = "@pctStaff"
                newParam.ParamType = "varchar(50)"
                newParam.ParamValue = Iline.ctStaff
                ParamList.Add(newParam)
                newParam = New ctxCore.Models.SimpleParam
                newParam.ParamName = "@pctReason"
                newParam.ParamType = "varchar(50)"
                newParam.ParamValue = Iline.ctReason
                ParamList.Add(newParam)
                newParam = New ctxCore.Models.SimpleParam
                newParam.ParamName = "@pctCustOrderNum"
                newParam.ParamType = "varchar(150)"
                ' The two order numbers come from the invoice header, not the line, so every line
                ' carries the same values.
                newParam.ParamValue = WorkingInvoice.CustomerOrderNumber
                ParamList.Add(newParam)
                newParam = New ctxCore.Models.SimpleParam
                newParam.ParamName = "@pctOrderNumber"
                newParam.ParamType = "varchar(150)"
                newParam.ParamValue = WorkingInvoice.OrderNumber
                ParamList.Add(newParam)
                newParam = New ctxCore.Models.SimpleParam
                newParam.ParamName = "@pScore"
                newParam.ParamType = "int"
                newParam.ParamValue = Iline.Score
                ParamList.Add(newParam)
                newParam = New ctxCore.Models.SimpleParam
                newParam.ParamName = "@pLineIndex"
                newParam.ParamType = "bigint"
                newParam.ParamValue = Iline.LineIndex
                ParamList.Add(newParam)
                newParam = New ctxCore.Models.SimpleParam
                newParam.ParamName = "@pLineDate"
                newParam.ParamType = "DateTime"
                newParam.ParamValue = Iline.LineDate
                ParamList.Add(newParam)
                newParam = New ctxCore.Models.SimpleParam
                newParam.ParamName = "@pctLineType"
                newParam.ParamType = "varchar(50)"
                newParam.ParamValue = Iline.ctLineType
                ParamList.Add(newParam)
                ' The call returns the identity produced by the procedure as a Long.
                Dim aResult As Long = Await CentralApp.MyDataFactory.RunStoredProcWithIdentityResult(Sproc, ParamList)

                ' CInt throws OverflowException for identities above 2,147,483,647. The Catch
                ' below then returns 0 for the whole save.
                WorkingLineId = CInt(aResult)
                ' Database errors are shown and then cleared, so they are not shown again for the
                ' next line. The loop continues to the next line regardless.
                If CentralApp.MyDataFactory.ErrorCount() > 0 Then
                    ShowDBErrors(CentralApp.MyDataFactory.MyErrors)
                    CentralApp.MyDataFactory.ClearErrors()
                End If
                ' Only new lines take the returned identity, so saving the same line again goes
                ' down the update path. Existing lines keep their LineId whatever the call
                ' returns.
                If Iline.LineId < 1 Then Iline.LineId = WorkingLineId
                cnt = cnt + 1
            Next
            Return cnt
        Catch ex As Exception
            ctErrorBox(ex.Message & " in SaveInvoiceLines", MsgBoxStyle.ApplicationModal, "valroLia Error")
            ' Returns 0 even when earlier lines in the loop were already written and given ids.
            Return 0
        End Try

    End Function


End Class
