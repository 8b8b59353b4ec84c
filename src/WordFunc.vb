Imports System.Runtime.InteropServices
Imports System.Windows.Forms
Imports Microsoft
Imports System.Reflection
Imports System.IO

''' <summary>
''' Gathers shared helpers. LoadResData copies an embedded resource into a byte array and, if asked,
''' into a file; play sounds such a resource and relies on LoadResData returning "True". Word picks
''' the nth space-separated word, and CutArray compacts an array in place. INI values are read and
''' written through the Win32 profile API, always at the application folder plus the given name plus
''' ".ini". Two marshalling helpers copy a structure to or from a byte array through temporary
''' unmanaged memory.
''' </summary>
Module Wordfunc
    Public WebHwnd, MainHwnd As Integer
    Public PlaySound As Boolean = True

    ''' <summary>
    ''' Fields follow the Win32 RECT order of left, top, right, bottom, so GetClientRect can fill it
    ''' ByRef.
    ''' </summary>
    Public Structure rect
        Dim x1 As Integer
        Dim y1 As Integer
        Dim x2 As Integer
        Dim y2 As Integer
    End Structure
    Public Declare Function FlashWindow Lib "user32" Alias "FlashWindow" (ByVal hwnd As Integer, ByVal bInvert As Integer) As Integer
    Public Declare Function SetWindowPos Lib "user32" Alias "SetWindowPos" (ByVal hwnd As Integer, ByVal hWndInsertAfter As Integer, ByVal x As Integer, ByVal y As Integer, ByVal cx As Integer, ByVal cy As Integer, ByVal wFlags As Integer) As Integer
    Public Declare Function GetClientRect Lib "user32" Alias "GetClientRect" (ByVal hwnd As Integer, ByRef lpRect As rect) As Integer


    Public Title As String = ""
    Public MyWebUrl As String = ""
    ''' <summary>
    ''' Returns "True" on success or an error message otherwise; the resource bytes come back
    ''' through nByte.
    ''' </summary>
    Public Function LoadResData(ByVal ResFile As String, Optional ByRef nByte() As Byte = Nothing, Optional ByVal FileName As String = "") As String
        Try
            Dim asse As Assembly = Assembly.GetExecutingAssembly() 'exe文件所在的程序集
            Dim ResName As String = asse.GetManifestResourceNames()(0) '资源名
            ' InStr is 1-based, so the prefix keeps the first dot. For example,
            ' "App.Resources.resources" with "ding.wav" gives "App.ding.wav".
            ResName = ResName.Substring(0, InStr(ResName, ".")) + ResFile '补全资源路径
            Dim sr As Stream = asse.GetManifestResourceStream(ResName) '得到资源的流
            ReDim nByte(sr.Length - 1)
            sr.Read(nByte, 0, nByte.Length)
            sr.Close()
            ' A passed file name is overwritten, because append is False.
            If FileName <> "" Then My.Computer.FileSystem.WriteAllBytes(FileName, nByte, False)
            Return "True"
        Catch ex As Exception
            Return "读嵌入的资源文件失败! " & ex.Message
        End Try
    End Function

    Public Sub play(ByVal file As String)
        Dim SoundData() As Byte = Nothing
        ' A missing resource is ignored without any message.
        If LoadResData(file, SoundData) <> "True" Then Exit Sub
        My.Computer.Audio.Stop()
        ' WaitToComplete blocks the caller until the sound has finished.
        My.Computer.Audio.Play(SoundData, AudioPlayMode.WaitToComplete)
    End Sub

    ''' <summary>
    ''' n is 1-based; values below 1 are set to 1, and because n is ByRef the caller's variable
    ''' changes too. Consecutive spaces produce empty words, and an n past the last word throws.
    ''' </summary>
    Public Function Word(ByVal sSource As String, ByRef n As Integer) As String '返回字符串的第几个词
        If n < 1 Then n = 1
        Dim wordArr() As String
        wordArr = Split(sSource, " ")
        Return wordArr(n - 1)
    End Function

    ''' <summary>
    ''' Finds the first element identical by reference to x, then moves each later element that is
    ''' not x down over it. Returns the new logical length, and the array is not resized. For
    ''' example, [a,x,b,x,c] becomes [a,b,c,x,c] and returns 3; if x is absent, the full length is
    ''' returned.
    ''' </summary>
    Public Function CutArray(ByRef A() As Object, ByVal x As Object) As Integer
        Dim I, P, N As Integer
        For I = 0 To A.Length - 1
            If A(I) Is x Then
                For P = I + 1 To A.Length - 1
                    If A(P) IsNot x Then
                        A(I + N) = A(P)
                        N += 1
                    End If
                Next
                Return I + N
            End If
        Next
        Return A.Length
    End Function

    Private Declare Function GetPrivateProfileString Lib "kernel32" Alias "GetPrivateProfileStringA" (ByVal lpApplicationName As String, ByVal lpKeyName As String, ByVal lpDefault As String, ByVal lpReturnedString As String, ByVal nSize As Integer, ByVal lpFileName As String) As Integer
    Private Declare Function WritePrivateProfileString Lib "kernel32" Alias "WritePrivateProfileStringA" (ByVal lpApplicationName As String, <MarshalAs(UnmanagedType.LPStr)> ByVal lpKeyName As String, ByVal lpString As String, ByVal lpFileName As String) As Integer

    Public Function GetIniS(ByVal SectionName As String, ByVal KeyWord As String, ByVal DefString As String, ByVal file As String) As String
        'KeyWord变量为占位符，所以ByVal传递
        'file变量可不需用ByVal，ByRef传递亦可
        Dim strIni As String, lngRes As Integer
        strIni = Space(256)
        lngRes = GetPrivateProfileString(SectionName, KeyWord, "", strIni, 256, My.Application.Info.DirectoryPath & "\" & file & ".ini")
        ' lngRes counts the characters copied, so a key that exists with an empty value also
        ' returns DefString. The buffer holds up to 255 characters plus a terminator.
        If lngRes > 0 Then
            strIni = strIni.Replace(Chr(0), "")
            Return Trim(strIni)
        Else
            Return (DefString)
        End If
    End Function
    '写Ini文件,

    Public Sub SetIniS(ByVal SectionName As String, ByVal KeyWord As String, ByVal ValStr As String, ByVal file As String)
        WritePrivateProfileString(SectionName, KeyWord, ValStr, My.Application.Info.DirectoryPath & "\" & file & ".ini")
    End Sub
    '删除Ini文件，删除节点,

    Public Sub DelIniSec(ByVal SectionName As String, ByVal file As String)
        ' Passing Nothing as the key name removes the whole section.
        WritePrivateProfileString(SectionName, Nothing, "", My.Application.Info.DirectoryPath & "\" & file & ".ini")
    End Sub

    ''' <summary>
    ''' The unmanaged buffer is freshly allocated, so StructureToPtr has no old content to release,
    ''' and the buffer is freed right after the copy.
    ''' </summary>
    Public Function StructureToByteArray(ByVal oStructure As Object) As Byte()
        Dim nSize As Integer = Marshal.SizeOf(oStructure)
        Dim Result(nSize - 1) As Byte
        Dim hGlobal As IntPtr = Marshal.AllocHGlobal(nSize)
        Marshal.StructureToPtr(oStructure, hGlobal, False)
        Marshal.Copy(hGlobal, Result, 0, nSize)
        Marshal.FreeHGlobal(hGlobal)
        Return Result
    End Function
    Public Function ByteArrayToStructure(ByVal arrByte() As Byte, ByVal oType As Type) As Object
        Dim nSize As Integer = Marshal.SizeOf(oType)
        ' Too few bytes gives Nothing; any bytes beyond the structure size are ignored.
        If nSize > arrByte.Length Then
            Return Nothing
        End If
        Dim hGlobal As IntPtr = Marshal.AllocHGlobal(nSize)
        Marshal.Copy(arrByte, 0, hGlobal, nSize)
        ByteArrayToStructure = Marshal.PtrToStructure(hGlobal, oType)
        Marshal.FreeHGlobal(hGlobal)
    End Function

End Module
