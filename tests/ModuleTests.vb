' The jobs of the modules Prove and Wordfunc, through the program's own code.
Public Class ModuleTests
    <Fact>
    Public Sub NetDateIsTheServersDatePlusEightHoursOrTheFallback()
        ' Port 0 lets the system choose a free port, which is then read back from LocalEndpoint to
        ' build the URL.
        Dim Listener As New Net.Sockets.TcpListener(Net.IPAddress.Loopback, 0)
        Listener.Start()
        Dim Url = "http://127.0.0.1:" & CType(Listener.LocalEndpoint, Net.IPEndPoint).Port & "/"
        Dim Server = Threading.Tasks.Task.Run(
            Sub()
                ' The server reads request lines up to the blank line that ends the headers, then
                ' sends a bodiless reply whose only useful header is Date.
                Using Client = Listener.AcceptTcpClient(), Stream = Client.GetStream(), Reader As New IO.StreamReader(Stream)
                    While Reader.ReadLine() <> ""
                    End While
                    Dim Reply = Text.Encoding.ASCII.GetBytes("HTTP/1.1 200 OK" & vbCrLf & "Date: Tue, 15 Dec 2026 10:20:30 GMT" & vbCrLf &
                                                             "Content-Length: 0" & vbCrLf & "Connection: close" & vbCrLf & vbCrLf)
                    Stream.Write(Reply, 0, Reply.Length)
                End Using
            End Sub)
        ' 10:20:30 GMT plus eight hours gives 18:20:30 on the same day.
        Assert.Equal(New Date(2026, 12, 15, 18, 20, 30), GetNetDate(Url))
        ' Waiting on the server task rethrows any exception it hit.
        Server.Wait()
        Listener.Stop()
        ' With the listener stopped the request fails, so GetNetDate must return its fallback
        ' date, which the test obtains by revealing the hidden string with Mima.
        Assert.Equal(Date.Parse(Mima("TDj0NPQ09DT0QPUYANgAyADEANAA0AAw9Dz0QPQ49DD0=")), GetNetDate(Url))
    End Sub

    <Fact>
    Public Sub MimaHidesAndRevealsWithAndWithoutAKey()
        Dim Hidden = Mima("plain text")
        Assert.NotEqual("plain text", Hidden)
        ' Without a key, the same call both hides and reveals, so applying Mima twice restores the
        ' text.
        Assert.Equal("plain text", Mima(Hidden))
        Hidden = Mima("plain text", "key")
        Assert.Equal("plain text", Mima(Hidden, "key"))
        ' A different key must not reveal the text.
        Assert.NotEqual("plain text", Mima(Hidden, "other key"))
        Assert.Equal("", Mima(""))
    End Sub

    <Fact>
    Public Sub IniValuesAreWrittenReadAndDeletedBySection()
        ' The last argument picks the file, as "Data" does for the form's settings, so these keys
        ' stay apart from them.
        SetIniS("Section", "Key", "value", "Tests")
        Assert.Equal("value", GetIniS("Section", "Key", "default", "Tests"))
        Assert.Equal("default", GetIniS("Section", "Missing", "default", "Tests"))
        DelIniSec("Section", "Tests")
        ' After the section is deleted, reads fall back to the default.
        Assert.Equal("default", GetIniS("Section", "Key", "default", "Tests"))
    End Sub

    <Fact>
    Public Sub EmbeddedResourceIsReadAndWrittenToAFile()
        Dim Bytes() As Byte = Nothing
        Dim File = IO.Path.GetTempFileName()
        ' Success is reported as the string "True"; the name omits the root namespace, yet the
        ' bytes must match the whole 七七浏览器.Form1.resources stream and the written file.
        Assert.Equal("True", LoadResData("Form1.resources", Bytes, File))
        Assert.Equal(GetType(七七浏览器.Form1).Assembly.GetManifestResourceStream("七七浏览器.Form1.resources").Length, Bytes.Length)
        Assert.Equal(Bytes, IO.File.ReadAllBytes(File))
        ' The file argument is optional, and a missing resource yields a failure message rather
        ' than an exception.
        Assert.StartsWith("读嵌入的资源文件失败! ", LoadResData("Missing.resources", Bytes))
    End Sub

    <Fact>
    Public Sub MachineCodeIsMadeAndStable()
        ' The code must be non-empty and identical across calls on one machine.
        Dim Code = ProveCode()
        Assert.NotEqual("", Code)
        Assert.Equal(Code, ProveCode())
    End Sub

    <Fact>
    Public Sub WordsArraysAndStructures()
        ' Words are counted from 1, and index 0 also gives the first word.
        Assert.Equal("two", Word("one two three", 2))
        Assert.Equal("one", Word("one two three", 0))
        Dim x As New Object
        Dim A() As Object = {1, x, 2, x, 3}
        ' CutArray removes every element equal to x and returns how many remain; only those
        ' leading entries are checked.
        Assert.Equal(3, CutArray(A, x))
        Assert.Equal(New Object() {1, 2, 3}, A.Take(3))
        Dim Box As New 七七浏览器.Wordfunc.rect With {.x1 = 1, .y1 = 2, .x2 = 3, .y2 = 4}
        Dim Bytes = StructureToByteArray(Box)
        Assert.Equal(Box, ByteArrayToStructure(Bytes, GetType(七七浏览器.Wordfunc.rect)))
        ' A buffer cut to eight bytes must give Nothing instead of a partly filled rect.
        Assert.Null(ByteArrayToStructure(Bytes.Take(8).ToArray(), GetType(七七浏览器.Wordfunc.rect)))
    End Sub
End Class
