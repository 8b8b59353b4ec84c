' Hosts a WebBrowser control that fills the form's client area and remembers the form's position
' and size between runs. Load creates the browser, keeps its window handle in WebHwnd, starts
' navigation and restores the stored bounds. SizeChanged and Shown then resize the browser through
' that handle and save the bounds. Title changes from the browser are held in the shared Title
' field until Timer2 moves them into the caption.
Imports System
Imports System.Media
Imports System.Drawing.Drawing2D
Public Class Form1
    Private Loaded As Boolean
    Private Sub Form1_FormClosing(ByVal sender As System.Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
    End Sub
    Private Sub Form1_SizeChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.SizeChanged, Me.Shown
        ' The handle is read again on each event, so MainHwnd always matches the current window.
        MainHwnd = Me.Handle.ToInt32()
        Dim rt As rect
        GetClientRect(MainHwnd, rt)
        ' GetClientRect measures from 0,0, so x2 and y2 equal the client width and height.
        SetWindowPos(WebHwnd, 0, 0, 0, rt.x2, rt.y2, 22)
        ' Only normal-state bounds are saved, so a minimized or maximized size never replaces the
        ' stored restore bounds; and only once Form1_Load has read the stored ones.
        If Me.WindowState = FormWindowState.Normal And Loaded Then
            SetIniS("Main", "Left", Me.Left, "Data")
            SetIniS("Main", "Top", Me.Top, "Data")
            SetIniS("Main", "Width", Me.Width, "Data")
            SetIniS("Main", "Height", Me.Height, "Data")
        End If
    End Sub

    Private Sub Form1_Load(sender As System.Object, e As System.EventArgs) Handles MyBase.Load
        Dim Web As New WebBrowser
        Controls.Add(Web)
        WebHwnd = Web.Handle.ToInt32()
        ' The title is only stored here; Timer2 applies it to the caption and then clears it.
        AddHandler Web.DocumentTitleChanged, Sub() Title = Web.DocumentTitle
        If MyWebUrl <> "" Then Web.Navigate(MyWebUrl)
        ' When nothing is stored yet, the defaults centre the form on the screen.
        Left = GetIniS("Main", "Left", CStr((My.Computer.Screen.Bounds.Width - Me.Width) / 2), "Data")
        Top = GetIniS("Main", "Top", CStr((My.Computer.Screen.Bounds.Height - Me.Height) / 2), "Data")
        Width = GetIniS("Main", "Width", Me.Width, "Data")
        Height = GetIniS("Main", "Height", Me.Height, "Data")
        Loaded = True
    End Sub

    Private Sub Timer2_Tick(sender As System.Object, e As System.EventArgs) Handles Timer2.Tick
        ' An empty Title means there has been no new title since the last tick.
        If Title <> "" Then
            Text = Mima("TKWQpZGVH4qNGADQAMwAxADIANQBCfAoqByoKKg==", "") & Title
            Title = ""
        End If
    End Sub
End Class
