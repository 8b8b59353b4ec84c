' Form1 as the program starts it, under Xvfb. One collection: the forms share the module's state and Data.ini.
<Collection("Form1")>
Public Class FormTests
    ' Opens the main form as My.Application does: OnCreateMainForm, then Show.
    Private Class StartedApplication
        Inherits 七七浏览器.My.MyApplication
        ''' <summary>
        ''' Show must follow OnCreateMainForm, because MainForm holds no form until that call
        ''' assigns it.
        ''' </summary>
        Public Function ShowMainForm() As Form
            OnCreateMainForm()
            MainForm.Show()
            Return MainForm
        End Function
    End Class

    ''' <summary>
    ''' GetClientRect returns zero on failure, which the assert rejects; a client rectangle always
    ''' starts at 0,0, so x2 and y2 are its width and height.
    ''' </summary>
    Private Shared Function ClientSize(ByVal hwnd As Integer) As Drawing.Size
        Dim rt As 七七浏览器.Wordfunc.rect
        Assert.NotEqual(0, GetClientRect(hwnd, rt))
        Return New Drawing.Size(rt.x2, rt.y2)
    End Function

    Private Shared Function ShowForm1() As 七七浏览器.Form1
        Dim Main As New 七七浏览器.Form1
        Main.Show()
        ' DoEvents handles the messages queued by Show, so the form's handlers have run before the
        ' test inspects the form.
        Application.DoEvents()
        Return Main
    End Function

    <Fact>
    Public Sub MainFormStartsWithItsCaption()
        Using Main As Form = New StartedApplication().ShowMainForm()
            Assert.IsType(Of 七七浏览器.Form1)(Main)
            Assert.Equal("七七浏览器", Main.Text)
            Assert.NotEqual(IntPtr.Zero, Main.Handle)
        End Using
    End Sub

    <Fact>
    Public Sub WebViewFillsTheClientAreaAndFollowsResizes()
        Using Main = ShowForm1()
            Dim Web As WebBrowser = Main.Controls.OfType(Of WebBrowser)().Single()
            ' The module-level WebHwnd must hold the handle of the form's only WebBrowser; Single
            ' fails if there is none or more than one.
            Assert.Equal(Web.Handle.ToInt32(), WebHwnd)
            Assert.Equal(ClientSize(Main.Handle.ToInt32()), ClientSize(WebHwnd))
            ' Shrinking the form by 100 pixels checks that the browser follows every resize, not
            ' only the size it had at load.
            Main.Width -= 100
            Assert.Equal(ClientSize(Main.Handle.ToInt32()), ClientSize(WebHwnd))
        End Using
    End Sub

    <Fact>
    Public Sub TimerShowsANewTitleInTheCaptionOnce()
        Using Main = ShowForm1()
            ' Title is module state that the form's timer is expected to take up and clear.
            Title = "Page title"
            Dim Until = Now.AddSeconds(5)
            ' Polls every 50 ms for up to 5 seconds, pumping messages so the timer can fire.
            While Title <> "" And Now < Until
                Application.DoEvents()
                Threading.Thread.Sleep(50)
            End While
            ' An empty Title shows the timer consumed it, so the caption is set once rather than
            ' on every tick.
            Assert.Equal("", Title)
            Assert.EndsWith("Page title", Main.Text)
            ' Ending with the title but not equalling it means the form puts text before the
            ' title.
            Assert.NotEqual("Page title", Main.Text)
        End Using
    End Sub

    <Fact>
    Public Sub BoundsAreRestoredOrCentredAndSavedAfterLoading()
        ' With no Main section in Data.ini, the form must fall back to centring, e.g. a 1024-wide
        ' screen and an 800-wide form give Left (1024 - 800) / 2 = 112.
        DelIniSec("Main", "Data")
        Using Main = ShowForm1()
            Assert.Equal(CInt((Screen.PrimaryScreen.Bounds.Width - Main.Width) / 2), Main.Left)
            Assert.Equal(CInt((Screen.PrimaryScreen.Bounds.Height - Main.Height) / 2), Main.Top)
        End Using
        ' Saved values must be applied exactly as stored, overriding the centring.
        SetIniS("Main", "Left", "30", "Data")
        SetIniS("Main", "Top", "40", "Data")
        SetIniS("Main", "Width", "500", "Data")
        SetIniS("Main", "Height", "400", "Data")
        Using Main = ShowForm1()
            Assert.Equal(New Drawing.Rectangle(30, 40, 500, 400), Main.Bounds)
            Main.Width = 600
            ' Resizing a loaded form writes the new width back to Data.ini at once, stored as
            ' text.
            Assert.Equal("600", GetIniS("Main", "Width", "", "Data"))
        End Using
    End Sub
End Class
