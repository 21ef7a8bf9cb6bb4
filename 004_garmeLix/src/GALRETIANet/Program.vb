' Starts the desktop application: it reads a saved DPI mode number, maps it to a Windows DPI
' awareness context, and sets the DevExpress editor scaling to match. It can also force DirectX
' painting, then runs Form1 and calls TidyUP. The settings are applied before Application.Run so
' the main form is created with them. Any exception in this sequence is shown in a message box
' with " in Main" appended.
Namespace GALRETIANet
Public Module Program

    ''' <summary>
    ''' Maps the stored integer 0 to 3 onto the first four contexts in order. Any other value, such
    ''' as 7 or -1, falls to per-monitor v2. For example, a setting of 2 gives per-monitor.
    ''' </summary>
    Private Function TranslateDPISetting(ByVal v As Integer) As DPI_AWARENESS_CONTEXT
        Select Case v
            Case 0
                Return DPI_AWARENESS_CONTEXT.DPI_AWARENESS_CONTEXT_UNAWARE
            Case 1
                Return DPI_AWARENESS_CONTEXT.DPI_AWARENESS_CONTEXT_SYSTEM_AWARE
            Case 2
                Return DPI_AWARENESS_CONTEXT.DPI_AWARENESS_CONTEXT_PER_MONITOR_AWARE
            Case 3
                Return DPI_AWARENESS_CONTEXT.DPI_AWARENESS_CONTEXT_PER_MONITOR_AWARE_V2
            Case Else
                Return DPI_AWARENESS_CONTEXT.DPI_AWARENESS_CONTEXT_PER_MONITOR_AWARE_V2
        End Select
    End Function
    ''' <summary>
    ''' The values match the Windows DPI_AWARENESS_CONTEXT pseudo-handles -1 to -5, so they can be
    ''' compared with or passed as those constants.
    ''' </summary>
    Friend Enum DPI_AWARENESS_CONTEXT As Integer
        DPI_AWARENESS_CONTEXT_UNAWARE = -1
        DPI_AWARENESS_CONTEXT_SYSTEM_AWARE = -2
        DPI_AWARENESS_CONTEXT_PER_MONITOR_AWARE = -3
        DPI_AWARENESS_CONTEXT_PER_MONITOR_AWARE_V2 = -4
        DPI_AWARENESS_CONTEXT_UNAWARE_GDISCALED = -5
    End Enum

    <STAThread()>
    Public Sub Main()

        Try
            Dim dpiModeSetting = TranslateDPISetting(My.Settings.DPIModeSetting)
            Select Case dpiModeSetting
                Case DPI_AWARENESS_CONTEXT.DPI_AWARENESS_CONTEXT_UNAWARE
                    ' Unaware mode turns DevExpress scaling off, so controls are drawn at their
                    ' design size.
                    DevExpress.XtraEditors.WindowsFormsSettings.AllowDpiScale = False
                    Exit Select
                Case DPI_AWARENESS_CONTEXT.DPI_AWARENESS_CONTEXT_SYSTEM_AWARE
                    DevExpress.XtraEditors.WindowsFormsSettings.SetDPIAware()
                    DevExpress.XtraEditors.WindowsFormsSettings.AllowDpiScale = True
                    Exit Select
                Case DPI_AWARENESS_CONTEXT.DPI_AWARENESS_CONTEXT_PER_MONITOR_AWARE
                    DevExpress.XtraEditors.WindowsFormsSettings.SetPerMonitorDpiAware()
                    DevExpress.XtraEditors.WindowsFormsSettings.AllowDpiScale = True
                    Exit Select
                ' Per-monitor v2 uses the same DevExpress call as plain per-monitor, so the two
                ' settings behave the same here.
                Case DPI_AWARENESS_CONTEXT.DPI_AWARENESS_CONTEXT_PER_MONITOR_AWARE_V2
                    DevExpress.XtraEditors.WindowsFormsSettings.SetPerMonitorDpiAware()
                    DevExpress.XtraEditors.WindowsFormsSettings.AllowDpiScale = True
                    Exit Select
                Case DPI_AWARENESS_CONTEXT.DPI_AWARENESS_CONTEXT_UNAWARE_GDISCALED
                    Exit Select
            End Select

            ' Must run before Form1 is created so the form paints through DirectX from the start.
            If My.Settings.UseDX Then
                DevExpress.XtraEditors.WindowsFormsSettings.ForceDirectXPaint()
            End If

            Application.Run(New Form1)
            ' Runs only after the main form closes and Application.Run returns; an exception
            ' earlier skips it.
            TidyUP()
        Catch ex As Exception
            MsgBox(ex.Message & " in Main")
        End Try

    End Sub

End Module

End Namespace
