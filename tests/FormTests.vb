' Form1 as the program starts it, under Xvfb. One collection: the forms share the module's state and Data.ini.
<Collection("Form1")>
Public Class FormTests
    ' Opens the main form as My.Application does: OnCreateMainForm, then Show.
    Private Class StartedApplication
        Inherits 七七浏览器.My.MyApplication
        Public Function ShowMainForm() As Form
            OnCreateMainForm()
            MainForm.Show()
            Return MainForm
        End Function
    End Class

    <Fact>
    Public Sub MainFormStartsWithItsCaption()
        Using Main As Form = New StartedApplication().ShowMainForm()
            Assert.IsType(Of 七七浏览器.Form1)(Main)
            Assert.Equal("七七浏览器", Main.Text)
            Assert.NotEqual(IntPtr.Zero, Main.Handle)
        End Using
    End Sub
End Class
