' Extends the inherited user profile with status colours, workspace colours and a default font
' size. RebuildColors converts the colour-name strings inherited from the base class into Color
' values, using a fixed fallback whenever a name is blank. It must be called after those names are
' loaded or changed, or the Color properties will not match them.
Imports ctxCore
Imports ctxCore.Models

Public Class LocalGeneralProfile
    Inherits UserGeneralProfile
    Public Property WarningColor As Color = Color.Red
    Public Property InfoColor As Color = Color.SkyBlue
    Public Property GoodColor As Color = Color.Green
    Public Property SpecialColor As Color = Color.DarkOrchid

    ''' <summary>
    ''' These have no initializer, so the four workspace colours stay Color.Empty until
    ''' RebuildColors runs.
    ''' </summary>
    Public Property CarWorkspaceColor As Color
    Public Property VehWorkspaceColor As Color
    Public Property SchedWorkspaceColor As Color
    Public Property DiaryWorkspaceColor As Color
    Public Property DefFontSize As Integer = 12


    Public Sub RebuildColors()


        If String.IsNullOrWhiteSpace(Me.WarningColorName) Then
            Me.WarningColor = Color.Red
        Else
            ' Color.FromName does not throw on an unknown name. It returns a colour with all
            ' components zero, so a misspelt name gives that colour rather than the fallback.
            Me.WarningColor = Color.FromName(Me.WarningColorName)
        End If

        If String.IsNullOrWhiteSpace(Me.InfoColorName) Then
            Me.InfoColor = Color.SkyBlue
        Else
            Me.InfoColor = Color.FromName(Me.InfoColorName)
        End If

        If String.IsNullOrWhiteSpace(Me.GoodColorName) Then
            Me.GoodColor = Color.Green
        Else
            Me.GoodColor = Color.FromName(Me.GoodColorName)
        End If

        If String.IsNullOrWhiteSpace(Me.SpecialColorName) Then
            Me.SpecialColor = Color.DarkOrchid
        Else
            Me.SpecialColor = Color.FromName(Me.SpecialColorName)
        End If

        If String.IsNullOrWhiteSpace(Me.CarWorkspaceColorName) Then
            Me.CarWorkspaceColor = Color.DarkSeaGreen
        Else
            Me.CarWorkspaceColor = Color.FromName(Me.CarWorkspaceColorName)
        End If

        If String.IsNullOrWhiteSpace(Me.SchedWorkspaceColorName) Then
            Me.SchedWorkspaceColor = Color.Thistle
        Else
            Me.SchedWorkspaceColor = Color.FromName(Me.SchedWorkspaceColorName)
        End If

        If String.IsNullOrWhiteSpace(Me.DiaryWorkspaceColorName) Then
            Me.DiaryWorkspaceColor = Color.Azure
        Else
            Me.DiaryWorkspaceColor = Color.FromName(Me.DiaryWorkspaceColorName)
        End If
        If String.IsNullOrWhiteSpace(Me.VehWorkspaceColorName) Then
            ' The vehicle and diary workspaces share Azure as their fallback.
            Me.VehWorkspaceColor = Color.Azure
        Else
            Me.VehWorkspaceColor = Color.FromName(Me.VehWorkspaceColorName)
        End If


    End Sub


End Class
