' Saves newly generated invoices, fills two option combo boxes from a choice of code lists, and
' rebuilds the list of recent invoice batches. SaveGeneratedInvoices runs its steps as a strict
' chain: it numbers each company's invoices, saves them, updates company counters and runs the v3
' success procedure. Each step must return True before the next one runs. After that, new invoices
' are either added to batches or the batch list is reloaded and an existing batch is selected.
' LoadReportCodesV3 turns a parameter name into a list of items for cboOpt1 or cboOpt2.
' LoadLast12Batches refills the shared LastBatches list that the batch combo relies on.
Imports nordaTec
Imports System.ServiceModel.Description
Imports System.Xml.Serialization
Imports System.Data.SqlClient
Imports ctxCore.CtxModels.ctxConstants
Imports DevExpress.XtraEditors
Imports ctxReportingCore
Imports System.Security.Cryptography
Imports System.Threading.Tasks
Imports DevExpress.XtraReports.UI
Imports DevExpress.XtraRichEdit
Imports System.IO.Compression


Partial Public Class Form1
    Inherits DevExpress.XtraBars.Ribbon.RibbonForm

#Region "Generating"

    Private Async Function SaveGeneratedInvoices() As Task(Of Boolean)
        Try
            ' Every company in InvSettings gets SetInvBatchAndNo before any invoice is saved, so
            ' all numbering is in place before the save step starts.
            For Each co In InvSettings.Companies
                SetInvBatchAndNo(co)
            Next
            ' If any step in this nested chain returns False, control reaches the end of the
            ' function and the default False is returned. For example, counters are not updated
            ' when the save fails, and the success procedure does not run when the counter update
            ' fails.
            If Await ActuallySaveGennedInvoices() Then
                If Await UpdateCompanyCounters() Then
                    If Await RunV3Success() Then
                        ' A value of -1 means the invoices go into new batches. Any other value is
                        ' the number of an existing batch, which is reselected in the combo and
                        ' loaded by simulating a click on btnLoadBatch.
                        If PostToExistingBatch = -1 Then
                            AddGennedToBatches()
                            Await PrepBatches()
                        Else
                            LastBatches = Nothing
                            Await PrepBatches()
                            If Me.cboBatches.Items.Count > 0 Then
                                ' The loop does not stop at the first match, so each item whose
                                ' Batch equals PostToExistingBatch triggers its own load.
                                For Each bit As cboBatchItem In cboBatches.Items
                                    If bit.Batch = PostToExistingBatch Then
                                        becboBatches.EditValue = bit
                                        btnLoadBatch.PerformClick()
                                    End If
                                Next
                            End If
                        End If
                        ' True is returned only when all four stages succeed.
                        Return True
                    End If
                End If
            End If
        Catch ex As Exception
            ' An exception at any stage is shown and reported as False. Stages that already
            ' finished are not undone.
            ctErrorBox(ex.Message & " in SaveGeneratedInvoices", , "valroLia Error")
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Needs a non-empty SuccessProcName. If the name is Nothing, reading Length throws, and the
    ''' Catch turns that into False.
    ''' </summary>
    Private Async Function RunV3Success() As Task(Of Boolean)
        Try
            If CurrentDefv3.SuccessProcName.Length > 0 Then
                Dim repo As New ctxReporting(CentralApp.MyDataFactory.ConStr)
                Dim ok = Await repo.RunCtxSuccessProc(CurrentDefv3, v3SuccessParams)
                ' Errors collected by the repository take priority: only the first one is shown,
                ' and the v3 success state is left as it was.
                If repo.ctErrorCount > 0 Then
                    ctMsgBox(repo.MyErrors(0), , "valroLia")
                    Return False
                End If
                ' A False result with no recorded errors still only shows a message, and the
                ' function goes on to clear the state and return True.
                If Not ok Then
                    ctMsgBox("Your confirmation failed for some reason - contact ixrolor for advice", , "valroLia")
                End If
                ' Clearing the flag and the parameters marks the success procedure as done, so it
                ' is not run again with the same parameters.
                v3NeedToRunSuccess = False
                V3SuccessParams = Nothing
                Return True
            Else
                ctMsgBox("The BuildInvoice definition doesn't have a success method- contact ixrolor for advice", , "valroLia")
                Return False
            End If

        Catch ex As Exception
            ctErrorBox(ex.Message & " in  RunV3Success", , "valroLia Error")
            Return False
        End Try
    End Function

#End Region

    ''' <summary>
    ''' An OptNr of 0 fills cboOpt1, and any other value fills cboOpt2. Items are appended without
    ''' clearing, and the combo's first item becomes the EditValue. An empty list makes Items(0)
    ''' throw, which returns False. A ParamName not listed here also returns False and leaves both
    ''' combos unchanged.
    ''' </summary>
    Private Async Function LoadReportCodesV3(pm As ctxCore.Models.ctxParam, OptNr As Integer) As Task(Of Boolean)
        Dim ok As Boolean = False
        Try
            Dim ac As telriNex.Models.AppCode
            Dim codes As List(Of telriNex.Models.AppCode)
            Select Case pm.ParamName
                Case "CN", "CD"
                    ' pm.CodeType is cast to ctxCodeTypes to choose which code list the manager
                    ' returns.
                    codes = CentralApp.Manager.GetCodeList(CType(pm.CodeType, ctxCodeTypes))
                    If codes IsNot Nothing Then
                        If OptNr = 0 Then
                            cboOpt1.Items.AddRange(codes.ToArray())
                            becboOpt1.EditValue = cboOpt1.Items(0)
                        Else
                            cboOpt2.Items.AddRange(codes.ToArray())
                            becboOpt2.EditValue = cboOpt2.Items(0)
                        End If
                        ok = True
                    End If
                Case "SV", "SN"
                    If CentralApp.Manager.AppServices IsNot Nothing Then
                        codes = New List(Of telriNex.Models.AppCode)
                        For Each si As telriNex.Models.ServiceItem In CentralApp.Manager.AppServices
                            ac = New telriNex.Models.AppCode
                            ' Service text is shown and the ServiceId, as a string, is kept as the
                            ' value.
                            ac.ctCode = si.ctService
                            ac.Value = CStr(si.ServiceId)
                            codes.Add(ac)
                        Next
                        If OptNr = 0 Then
                            cboOpt1.Items.AddRange(codes.ToArray())
                            becboOpt1.EditValue = cboOpt1.Items(0)
                        Else
                            cboOpt2.Items.AddRange(codes.ToArray())
                            becboOpt2.EditValue = cboOpt2.Items(0)
                        End If
                        ok = True
                    End If
                Case "ZN"
                    If CentralApp.Manager.AppZones IsNot Nothing Then
                        codes = New List(Of telriNex.Models.AppCode)
                        ' A zone name serves as both the shown text and the value.
                        For Each zone As String In CentralApp.Manager.AppZones
                            ac = New telriNex.Models.AppCode
                            ac.ctCode = zone
                            ac.Value = zone
                            codes.Add(ac)
                        Next
                        If OptNr = 0 Then
                            cboOpt1.Items.AddRange(codes.ToArray())
                            becboOpt1.EditValue = cboOpt1.Items(0)
                        Else
                            cboOpt2.Items.AddRange(codes.ToArray())
                            becboOpt2.EditValue = cboOpt2.Items(0)
                        End If
                        ok = True
                    End If
                Case "VE", "VR", "VN"
                    ' Vehicles are refreshed first, so VehCF reflects the current data before it
                    ' is copied.
                    Await CentralApp.RefeshVehicles()
                    If CentralApp.VehCF IsNot Nothing Then
                        codes = New List(Of telriNex.Models.AppCode)
                        For Each vi As cboValuItem In CentralApp.VehCF
                            ac = New telriNex.Models.AppCode
                            ac.ctCode = vi.Text
                            ac.Value = vi.Value
                            codes.Add(ac)
                        Next
                        If OptNr = 0 Then
                            cboOpt1.Items.AddRange(codes.ToArray())
                            becboOpt1.EditValue = cboOpt1.Items(0)
                        Else
                            cboOpt2.Items.AddRange(codes.ToArray())
                            becboOpt2.EditValue = cboOpt2.Items(0)
                        End If
                        ok = True
                    End If
                Case "CO"
                    If cboCompanies.Properties.Items IsNot Nothing Then
                        If OptNr = 0 Then
                            ' Company items are copied as they are, without being converted to
                            ' AppCode.
                            cboOpt1.Items.AddRange(cboCompanies.Properties.Items)
                            becboOpt1.EditValue = cboOpt1.Items(0)
                        Else
                            cboOpt2.Items.AddRange(cboCompanies.Properties.Items)
                            becboOpt2.EditValue = cboOpt2.Items(0)
                        End If
                        ok = True
                    End If
            End Select
            Return ok
        Catch ex As Exception
            ctErrorBox(ex.Message & " in LoadReportCodesV3", , "valroLia Error")
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Returns the number of batches added to LastBatches, or 0 when no rows come back or an error
    ''' occurs.
    ''' </summary>
    Private Async Function LoadLast12Batches() As Task(Of Integer)
        Dim i As Integer = 0
        Try
            ' LastBatches is replaced before the query runs. After a failure it stays empty, or
            ' holds only the rows read before the error.
            LastBatches = New List(Of cboBatchItem)
            Dim dt As DataTable = Await CentralApp.MyDataFactory.GetDataTableFromProcAsync("galretiaSys_Accounts.Last12Batches", "batches", Nothing)
            If dt IsNot Nothing AndAlso dt.Rows.Count > 0 Then
                Dim bi As cboBatchItem
                For i = 0 To dt.Rows.Count - 1
                    Dim dr As DataRow = dt.Rows(i)
                    ' Rows with a null CompanyId are skipped entirely. Null Batch and Nr values
                    ' become 0.
                    If Not IsDBNull(dr("CompanyId")) Then
                        bi = New cboBatchItem
                        bi.CompanyId = CInt(dr("CompanyId"))
                        If Not IsDBNull(dr("Batch")) Then
                            bi.Batch = CInt(dr("Batch"))
                        Else
                            bi.Batch = 0
                        End If
                        If Not IsDBNull(dr("Nr")) Then
                            bi.Counter = CInt(dr("Nr"))
                        Else
                            bi.Counter = 0
                        End If
                        If Not IsDBNull(dr("BatchDate")) Then
                            bi.DateCreated = CDate(dr("BatchDate"))
                        Else
                            ' A missing BatchDate falls back to the current time, so the row can
                            ' still be listed.
                            bi.DateCreated = Now
                        End If
                        ' For example, Batch 57 with Nr 12 shows as "Batch 57 - " followed by the
                        ' dd/MM/yyyy date and "12 Invoices".
                        bi.Text = "Batch " & CStr(bi.Batch) & " - " & bi.DateCreated.ToString("dd/MM/yyyy") & " " & CStr(bi.Counter) & " Invoices"
                        LastBatches.Add(bi)
                    End If
                    dr = Nothing
                Next
                ' After the loop, i holds the row count, so it is reset to the number of items
                ' actually added. For example, 12 rows with 2 null CompanyId values return 10.
                i = LastBatches.Count
            End If
            Return i
        Catch ex As Exception
            ctErrorBox(ex.Message & " in LoadLast12Batches", , "valroLia Error")
            Return 0
        End Try
    End Function

End Class
