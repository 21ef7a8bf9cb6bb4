''' <summary>
''' A modal dialog that shows one invoice's lines in a grid and lets the user stamp a chosen
''' customer's account reference and name, or a chosen company, onto the selected lines.
''' ShowInvoices must be called first: it fills the company list, labels each line with its company
''' name, keeps the invoice and customer list, binds the grid and then blocks in ShowDialog. The two
''' assign handlers map selected grid rows back to CurrentInv.Lines and change those line objects in
''' place, so the caller sees the edits after the dialog closes. Errors are shown in a message box
''' rather than raised.
''' </summary>
Public Class frmAccRefFix
    Private Customers As List(Of Customer)

    ''' <summary>
    ''' Set only by ShowInvoices; the assign handlers index into its Lines, so they depend on the
    ''' grid being bound to this same list.
    ''' </summary>
    Dim CurrentInv As Invoice = Nothing
    Public Sub ShowInvoices(ByRef inv As Invoice, ByRef Custs As List(Of Customer), ByVal companies As ComponentModel.BindingList(Of ctxCompany))
        Try
            'get companies
            Dim c As ctxCompany = New ctxCompany
            c.CompanyName = "No Company"
            c.CompanyId = 0
            cboCompanies.Items.Add(c)
            Dim i As Integer = 0
            If companies IsNot Nothing Then
                For Each comp As ctxCompany In companies
                    cboCompanies.Items.Add(comp)
                    i += 1
                Next
            End If
            becboCompany.EditValue = cboCompanies.Items.Item(0)
            'assign companies to lines

            For Each line As InvoiceLine In inv.Lines
                ' Lines with an id of 0 or less are shown as "No Company". If no company has a
                ' matching id, or companies is Nothing, the line keeps whatever CompanyName it
                ' already had.
                If line.CompanyId > 0 Then
                    Dim match As ctxCompany = Nothing
                    If companies IsNot Nothing Then match = (From comp As ctxCompany In companies Where comp.CompanyId = line.CompanyId).FirstOrDefault
                    If match IsNot Nothing Then line.CompanyName = match.CompanyName
                Else
                    line.CompanyName = "No Company"
                End If
            Next

            Customers = Custs
            CurrentInv = inv 'this stores the invoice object in case we need it later

            Grid.DataSource = inv.Lines
            GridView3.BestFitColumns()
            Grid.RefreshDataSource()

            custSrch.DataSource = Customers
            ' Blocks until the user closes the form, so the caller only continues once every edit
            ' has been made.
            ShowDialog()
        Catch ex As Exception
            ctErrorBox(ex.Message & " in ShowInvoicesNoAcc", MsgBoxStyle.ApplicationModal, "valroLia Error")
        End Try
    End Sub

    Private Sub btnAddCustomer_ItemClick_1(sender As Object, e As DevExpress.XtraBars.ItemClickEventArgs) Handles btnAddCustomer.ItemClick
        Try
            If GridView3.SelectedRowsCount < 1 Then
                ctMsgBox("You must select one or more invoices to add a customer", MsgBoxStyle.ApplicationModal, "valroLia")
                Exit Sub
            End If
            If beCustSrch.EditValue Is Nothing Then
                ctMsgBox("You must select a customer to assign", MsgBoxStyle.ApplicationModal, "valroLia")
                Exit Sub
            End If
            Dim Cust As Customer = beCustSrch.EditValue
            ' Batches the edits so the grid redraws once, at EndDataUpdate, rather than once per
            ' changed line.
            GridView3.BeginDataUpdate()
            For Each index_ As Integer In GridView3.GetSelectedRows
                ' GetSelectedRows returns view row handles. Converting each handle to a data
                ' source index means the right invoice line is edited even after the user has
                ' sorted or filtered the grid.
                Dim Line As InvoiceLine = CurrentInv.Lines.Item(GridView3.GetDataSourceRowIndex(index_))
                Line.AccRef = Cust.AccRef
                Line.CustName = Cust.AccName
            Next
            GridView3.EndDataUpdate()
        Catch ex As Exception
            ctErrorBox(ex.Message & "in AddCustClick", MsgBoxStyle.ApplicationModal, "valroLia Error")
        End Try
    End Sub

    Private Sub btnDone_Click(sender As Object, e As EventArgs) Handles btnDone.Click
        Try
            Close()
        Catch ex As Exception
            ctErrorBox(ex.Message & "in CloseClick", MsgBoxStyle.ApplicationModal, "valroLia Error")
        End Try
    End Sub



    Private Sub btnAddCompany_ItemClick(sender As Object, e As DevExpress.XtraBars.ItemClickEventArgs) Handles btnAddCompany.ItemClick
        Try
            'make sure at least one line is selected
            If GridView3.SelectedRowsCount < 1 Then
                ctMsgBox("You must select one or more invoices to assign a company", MsgBoxStyle.ApplicationModal, "valroLia")
                Exit Sub
            End If
            'make sure a company is selected
            If becboCompany.EditValue Is Nothing Then
                ctMsgBox("You must select a company to assign", MsgBoxStyle.ApplicationModal, "valroLia")
                Exit Sub
            End If
            Dim Comp As ctxCompany = becboCompany.EditValue
            ' Blocks assigning the placeholder, which would otherwise set CompanyId to 0 on the
            ' selected lines.
            If Comp.CompanyId = 0 Then
                ctMsgBox("You cannot assing No Company", MsgBoxStyle.ApplicationModal, "valroLia")
                Exit Sub
            End If
            GridView3.BeginDataUpdate()

            For Each index_ As Integer In GridView3.GetSelectedRows
                Dim Line As InvoiceLine = CurrentInv.Lines.Item(GridView3.GetDataSourceRowIndex(index_))
                Line.CompanyName = Comp.CompanyName
                Line.CompanyId = Comp.CompanyId
            Next
            GridView3.EndDataUpdate()

        Catch ex As Exception
            ctErrorBox(ex.Message & " in AssignCompany", MsgBoxStyle.ApplicationModal, "valroLia Error")
        End Try

    End Sub
End Class
