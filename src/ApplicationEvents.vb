Namespace My
    Partial Friend Class MyApplication
        Private Sub MyApplication_Startup(sender As Object, e As ApplicationServices.StartupEventArgs) Handles Me.Startup
            ' Only the first command-line argument is used; with no arguments MyWebUrl keeps its
            ' current value.
            If e.CommandLine.Count > 0 Then MyWebUrl = e.CommandLine(0)
        End Sub
    End Class
End Namespace
