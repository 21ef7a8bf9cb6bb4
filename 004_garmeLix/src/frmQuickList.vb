Imports ctxCore.Models

''' <summary>
''' Lets the user pick one item of a list. Each SimpleParam names a property of the items
''' (ParamName) that is shown as a column. After ShowAsDialog, okClicked tells whether the OK
''' button was used and IndexSelected gives the picked item's index, or -1.
''' </summary>
Public Class frmQuickList
    Inherits Form

    Private ReadOnly lvItems As New ListView With {.Dock = DockStyle.Fill, .View = View.Details, .FullRowSelect = True, .MultiSelect = False, .HideSelection = False}
    Private ReadOnly lbPrompt As New Label With {.Dock = DockStyle.Top, .Height = 24}
    ''' <summary>
    ''' The button texts are left empty here because ShowAsDialog sets them on each call.
    ''' </summary>
    Private ReadOnly btnOK As New Button With {.DialogResult = DialogResult.OK, .Width = 110}
    Private ReadOnly btnCancel As New Button With {.DialogResult = DialogResult.Cancel, .Width = 110}

    Public Property okClicked As Boolean = False
    Public Property IndexSelected As Integer = -1

    Public Sub New()
        Dim pnl As New FlowLayoutPanel With {.Dock = DockStyle.Bottom, .FlowDirection = FlowDirection.RightToLeft, .Height = 40}
        pnl.Controls.Add(btnCancel)
        pnl.Controls.Add(btnOK)
        Controls.Add(lvItems)
        Controls.Add(lbPrompt)
        Controls.Add(pnl)
        StartPosition = FormStartPosition.CenterScreen
        ClientSize = New Size(420, 320)
        AcceptButton = btnOK
        CancelButton = btnCancel
        ' A double click on a row acts like the OK button.
        AddHandler lvItems.DoubleClick, Sub() If lvItems.SelectedIndices.Count > 0 Then btnOK.PerformClick()
    End Sub

    Public Sub ShowAsDialog(items As IList, prompt As String, title As String, cancelText As String, okText As String, columns As List(Of SimpleParam))
        Text = title
        lbPrompt.Text = prompt
        ' An empty prompt hides the label, so the list takes its space.
        lbPrompt.Visible = Not String.IsNullOrEmpty(prompt)
        btnCancel.Text = cancelText
        btnOK.Text = okText
        lvItems.Columns.Clear()
        lvItems.Items.Clear()
        For Each col As SimpleParam In columns
            ' The columns share 380 pixels evenly, so four columns are 95 pixels wide each.
            lvItems.Columns.Add(col.ParamName, 380 \ Math.Max(columns.Count, 1))
        Next
        If items IsNot Nothing Then
            For Each itm As Object In items
                Dim cells As New List(Of String)
                For Each col As SimpleParam In columns
                    ' Each cell is read by reflection from the item's runtime type, so items of
                    ' different types can share the list; a missing property or a null value gives
                    ' an empty cell.
                    Dim prop = itm.GetType().GetProperty(col.ParamName)
                    Dim v As Object = If(prop Is Nothing, Nothing, prop.GetValue(itm, Nothing))
                    cells.Add(If(v Is Nothing, "", v.ToString()))
                Next
                lvItems.Items.Add(New ListViewItem(cells.ToArray()))
            Next
        End If
        ' Preselecting the first row means Enter or OK returns index 0 unless the user picks
        ' another.
        If lvItems.Items.Count > 0 Then lvItems.Items(0).Selected = True

        ' IndexSelected is read after the dialog closes and can be 0 or more even on Cancel, so
        ' callers must check okClicked before using it.
        okClicked = (ShowDialog() = DialogResult.OK)
        IndexSelected = If(lvItems.SelectedIndices.Count > 0, lvItems.SelectedIndices(0), -1)
    End Sub

End Class
