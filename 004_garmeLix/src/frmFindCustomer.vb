''' <summary>
''' Picks the customer for a new invoice or credit note. Typing filters the list on account
''' reference, name or postcode; OK (or a double click) sets SelectedCustomer.
''' </summary>
Public Class frmFindCustomer
    Inherits Form

    Private ReadOnly AllCustomers As List(Of Customer)
    ''' <summary>
    ''' Shown holds the filtered customers in the same order as the list rows, so a selected row
    ''' index is also an index into Shown; OnFormClosing depends on this.
    ''' </summary>
    Private ReadOnly Shown As New List(Of Customer)
    Private ReadOnly txtFind As New TextBox With {.Dock = DockStyle.Top}
    Private ReadOnly lvCustomers As New ListView With {.Dock = DockStyle.Fill, .View = View.Details, .FullRowSelect = True, .MultiSelect = False, .HideSelection = False}
    Private ReadOnly btnOK As New Button With {.Text = "Select", .DialogResult = DialogResult.OK, .Width = 90}

    Public Property SelectedCustomer As Customer = Nothing

    Public Sub New(customers As List(Of Customer))
        ' A missing customer list becomes an empty one, so FillList runs unchanged and the dialog
        ' just shows no rows.
        AllCustomers = If(customers, New List(Of Customer))
        Dim btnCancel As New Button With {.Text = "Cancel", .DialogResult = DialogResult.Cancel, .Width = 90}
        Dim pnl As New FlowLayoutPanel With {.Dock = DockStyle.Bottom, .FlowDirection = FlowDirection.RightToLeft, .Height = 40}
        pnl.Controls.Add(btnCancel)
        pnl.Controls.Add(btnOK)
        lvCustomers.Columns.Add("Account", 100)
        lvCustomers.Columns.Add("Name", 260)
        lvCustomers.Columns.Add("Postcode", 90)
        Controls.Add(lvCustomers)
        Controls.Add(txtFind)
        Controls.Add(pnl)
        Text = "Find Customer"
        StartPosition = FormStartPosition.CenterParent
        ClientSize = New Size(480, 400)
        AcceptButton = btnOK
        CancelButton = btnCancel
        ' Every keystroke rebuilds both Shown and the rows from the full list.
        AddHandler txtFind.TextChanged, Sub() FillList()
        AddHandler lvCustomers.DoubleClick, Sub() If lvCustomers.SelectedIndices.Count > 0 Then btnOK.PerformClick()
        FillList()
    End Sub

    Private Sub FillList()
        ' The filter and each field are upper-cased, so matching ignores case, and an empty filter
        ' keeps every customer; for example "ab1" matches account "XAB12".
        Dim f As String = txtFind.Text.Trim().ToUpperInvariant()
        Shown.Clear()
        Shown.AddRange(AllCustomers.Where(Function(c) f = "" OrElse
                                              c.AccRef.ToUpperInvariant().Contains(f) OrElse
                                              c.AccName.ToUpperInvariant().Contains(f) OrElse
                                              c.PostCode.ToUpperInvariant().Contains(f)))
        lvCustomers.BeginUpdate()
        lvCustomers.Items.Clear()
        For Each c As Customer In Shown
            lvCustomers.Items.Add(New ListViewItem(New String() {c.AccRef, c.AccName, c.PostCode}))
        Next
        ' Selecting the first row lets Enter or OK pick the top match without a click.
        If lvCustomers.Items.Count > 0 Then lvCustomers.Items(0).Selected = True
        lvCustomers.EndUpdate()
    End Sub

    Protected Overrides Sub OnFormClosing(e As FormClosingEventArgs)
        If DialogResult = DialogResult.OK Then
            ' SelectedCustomer is set only on an OK close, from the selected row's entry in Shown;
            ' with no rows it stays Nothing.
            SelectedCustomer = If(lvCustomers.SelectedIndices.Count > 0, Shown(lvCustomers.SelectedIndices(0)), Nothing)
        End If
        MyBase.OnFormClosing(e)
    End Sub

End Class
