Imports System.IO
Imports System.Management
Imports System.Security.Cryptography
Imports System.Text

''' <summary>
''' Provides three helpers: a server clock read from the Date header of an HTTP response and shifted
''' by eight hours, a reversible text scrambler, and a machine code built from WMI hardware
''' properties. The scrambler XORs UTF-16 bytes with a random value and hides a six-character marker
''' recording that value in the middle of the result. With a key, it also wraps the text in Triple
''' DES first. Mima sets or clears the shared TripleDes field at the start of every call, and MMData
''' reads that field, so MMData runs only after Mima has built it from a non-empty key. GetNetDate
''' decodes its default URL and fallback date through Mima without a key.
''' </summary>
Module Prove

    'TDES加密算法
    Dim TripleDes As TripleDESCryptoServiceProvider


    '获取网络时间
    Public Function GetNetDate(Optional ByVal url As String = "") As Date
        ' Any failure, such as an unreachable host, a missing header or a parse error, jumps to
        ' the fallback date.
        On Error GoTo ErrorPos
        If url = "" Then url = Mima("TQChcKFwoWCgSKAcoByhfKF8oXyhGADQAMQA1ADIAMwAGKEooSShBKEwoXSgGKEsoRyhFKA==")
        Dim mySrvHTTP As Object
        Dim strServerDate As String
        Dim lngPos As Integer
        If My.Computer.Network.IsAvailable Then
            mySrvHTTP = CreateObject("Microsoft.XMLHTTP")
            mySrvHTTP.Open("Get", url, False, "", "") 'FALSE,同步操作, 会一直等待到数据接收完
            ' These headers ask for a fresh, uncached response, so the Date header reflects the
            ' server's current clock.
            mySrvHTTP.setRequestHeader("If-Modified-Since", "0")
            mySrvHTTP.setRequestHeader("Cache-Control", "no-cache")
            mySrvHTTP.setRequestHeader("Connection", "close")
            mySrvHTTP.Send()
            If mySrvHTTP.Readystate = 4 Then
                strServerDate = mySrvHTTP.getAllResponseHeaders()
                ' The header text is cut from the comma after the weekday up to " GMT", leaving
                ' "dd Mon yyyy hh:mm:ss". That text is parsed, and eight hours are added.
                lngPos = InStr(1, strServerDate, "date:", vbTextCompare)
                If lngPos > 0 Then
                    lngPos = InStr(lngPos, strServerDate, ",", vbTextCompare)
                    strServerDate = Trim(Mid(strServerDate, lngPos + 1))
                    lngPos = InStr(1, strServerDate, " GMT", vbTextCompare)
                    strServerDate = Left(strServerDate, lngPos - 1)
                    Return DateAdd(DateInterval.Hour, 8, Date.Parse(strServerDate))
                End If
            End If
        End If
' Also reached without error when the network is unavailable, the request is not complete, or no
' Date header exists.
ErrorPos:
        mySrvHTTP = Nothing
        Return Date.Parse(Mima("TDj0NPQ09DT0QPUYANgAyADEANAA0AAw9Dz0QPQ49DD0="))
    End Function

    '加密/解密
    Public Function Mima(ByVal strText As String, Optional ByVal key As String = "") As String
        ' With Resume Next, a failing step such as invalid Base64 is skipped rather than stopping
        ' the function.
        On Error Resume Next
        If strText = "" Then Return("")
        If Not key = "" Then
            '生成TDES加密算法实例
            TripleDes = New TripleDESCryptoServiceProvider
            ' The key is the SHA-1 of the key text, sized to the key length. The IV is always
            ' derived from an empty string, so it is the same on every call.
            TripleDes.Key = TruncateHash(key, (TripleDes.KeySize \ 8))
            TripleDes.IV = TruncateHash("", (TripleDes.BlockSize \ 8))
        Else
            TripleDes = Nothing
        End If
        Dim Bt1(), Bt2(), Bt3() As Byte
        Dim IsEd As Boolean = False
        Dim sng As Single
        Dim bt(), aa As Integer
        Dim tmpResult As String = ""
        Dim MyR As New Random
        ReDim Bt1(1)
        ' Input is treated as encoded only when it is longer than 20 characters and starts with
        ' "T".
        If Len(strText) > 20 And strText.Substring(0, 1) = "T" Then
            strText = strText.Substring(1)
            Bt1 = Convert.FromBase64String(strText)
            ' The encoded layout is the first half of the XORed bytes, then a 12-byte marker, then
            ' the rest, so the marker starts at (total - 12) / 2.
            aa = (Bt1.Length - 12) / 2
            ReDim Bt2(11)
            Array.Copy(Bt1, aa, Bt2, 0, 12)
            Dim MyStr As String = System.Text.UnicodeEncoding.Unicode.GetString(Bt2)
            sng = Val(Mid(MyStr, 2, 2)) - 1
            ' The marker is "F", then sng+1, then a digit from 0 to 7, then sng-17. For example,
            ' with sng=50 the marker is "F51433": 51-1 = 50 and 33+17 = 50, so the check passes.
            If Left(MyStr, 1) = "F" And sng = (Val(Mid(MyStr, 5, 2)) + 17) Then
                ReDim Bt3(Bt1.Length - 13)
                Array.Copy(Bt1, 0, Bt3, 0, aa)
                Array.Copy(Bt1, aa + 12, Bt3, aa, Bt1.Length - aa - 12)
                ' XOR with the same sng undoes the XOR applied while encoding.
                For aa = 0 To Bt3.Length - 1
                    Bt3(aa) = Bt3(aa) Xor sng
                Next
                If TripleDes Is Nothing Then
                    Return(System.Text.UnicodeEncoding.Unicode.GetString(Bt3))
                Else
                    ' With a key, the unscrambled text is Base64 ciphertext, so it still has to be
                    ' decrypted.
                    Return(MMData(System.Text.UnicodeEncoding.Unicode.GetString(Bt3)))
                End If
            Else
                ' If the marker does not check out, the text is taken as plain text and encoded
                ' below, with its leading "T" restored.
                strText = "T" & strText
            End If
        End If
        Randomize(Environment.TickCount)
        ' The order is encrypt first, then scramble; decoding reverses this order.
        If Not TripleDes Is Nothing Then strText = MMData(strText, True)
        If Not strText = "" Then
            ' The range 27 to 97 keeps both sng+1 (28 to 98) and sng-17 (10 to 80) at two digits.
            ' This makes the marker exactly six characters, or 12 bytes.
            sng = MyR.Next(71) + 27
            Bt1 = System.Text.UnicodeEncoding.Unicode.GetBytes(strText)
            For aa = 0 To Bt1.Length - 1
                Bt1(aa) = Bt1(aa) Xor sng
            Next
            ReDim Bt3(Bt1.Length + 11)
            aa = Bt1.Length / 2
            Bt2 = System.Text.UnicodeEncoding.Unicode.GetBytes("F" & sng + 1 & MyR.Next(8) & sng - 17)
            Array.Copy(Bt1, 0, Bt3, 0, aa)
            Array.Copy(Bt2, 0, Bt3, aa, 12)
            Array.Copy(Bt1, aa, Bt3, aa + 12, Bt1.Length - aa)
            ' Because sng and the middle digit are random, the same input gives a different
            ' encoding on each call, yet all of them decode alike.
            tmpResult = "T" & Convert.ToBase64String(Bt3)
        End If
        Return(tmpResult)
    End Function
    ''' <summary>
    ''' SHA-1 yields 20 bytes, and ReDim Preserve cuts or zero-pads them to length. For example, a
    ''' 24-byte key gets the 20 hash bytes followed by four zero bytes.
    ''' </summary>
    Private Function TruncateHash(ByVal key As String, ByVal length As Integer) As Byte()
        Dim SHA As New SHA1CryptoServiceProvider
        Dim xBuff As Byte() = System.Text.UnicodeEncoding.Unicode.GetBytes(key)
        xBuff = SHA.ComputeHash(xBuff)
        ReDim Preserve xBuff(length - 1)
        SHA = Nothing
        Return(xBuff)
    End Function

    ''' <summary>
    ''' When Ed is False, Base64 ciphertext is turned into UTF-16 text; when True, text is turned
    ''' into Base64 ciphertext. On error, the result stays empty.
    ''' </summary>
    Private Function MMData(ByVal stext As String, Optional ByVal Ed As Boolean = False) As String
        On Error GoTo ErrorPos
        Dim mstream As New MemoryStream
        Dim cstream As CryptoStream
        Dim rstr As String = ""
        If Ed = False Then
            '生成解密流
            Dim xBuff() As Byte = Convert.FromBase64String(stext)
            cstream = New CryptoStream(mstream, TripleDes.CreateDecryptor(), CryptoStreamMode.Write)
            cstream.Write(xBuff, 0, xBuff.Length)
            cstream.FlushFinalBlock()
            rstr = System.Text.UnicodeEncoding.Unicode.GetString(mstream.ToArray)
        Else
            '生成加密流
            Dim xBuff() As Byte = System.Text.UnicodeEncoding.Unicode.GetBytes(stext)
            cstream = New CryptoStream(mstream, TripleDes.CreateEncryptor(), CryptoStreamMode.Write)
            cstream.Write(xBuff, 0, xBuff.Length)
            cstream.FlushFinalBlock()
            rstr = Convert.ToBase64String(mstream.ToArray)
        End If
        ' Errors while closing the streams are ignored, so an already computed result is still
        ' returned.
        On Error Resume Next
        cstream.Close()
        cstream.Dispose()
        mstream.Close()
        mstream.Dispose()
ErrorPos:
        cstream = Nothing
        mstream = Nothing
        Return(rstr)
    End Function

    '获取机器码
    Public Function ProveCode() As String
        On Error Resume Next
        ' Each fragment starts with a label, so a missing WMI class still gives a fixed, distinct
        ' string.
        Dim Shenji As String = "Disk"
        Dim Wangka As String = "Mac"
        Dim Sheng As String = "Audio"
        Dim Xin As String = "Bios"
        Dim tmpS As String
        Dim tmpH As String
        Dim Result As String

        Dim apache As New ManagementObjectSearcher("select * from Win32_DiskDrive")
        Dim moj As ManagementObject
        Dim ikj As Integer
        ' Only the first disk is used; its size is added in whole units of 1024^3 bytes.
        For Each moj In apache.Get
            Shenji &= moj("caption").ToString
            Shenji &= moj("BytesPerSector").ToString
            Shenji &= moj("Manufacturer").ToString
            Shenji &= moj("Partitions").ToString
            Shenji &= Int(Val(moj("Size").ToString) / (1024 * 1024 * 1024))
            Shenji &= (moj("TotalCylinders").ToString)
            moj.Dispose()
            moj = Nothing
            Exit For
        Next
        apache.Dispose()
        apache = New ManagementObjectSearcher("select * from win32_networkadapterconfiguration")
        For Each moj In apache.Get
            ' The MAC address comes from the first adapter whose IP is enabled.
            If CBool(moj("ipenabled")) Then
                Wangka &= moj("macaddress")
                moj.Dispose()
                moj = Nothing
                Exit For
            End If
        Next
        apache.Dispose()
        apache = New ManagementObjectSearcher("select * from Win32_SoundDevice")
        For Each moj In apache.Get
            Sheng &= moj("Caption").ToString
            moj.Dispose()
            moj = Nothing
            Exit For
        Next
        apache.Dispose()
        apache = New ManagementObjectSearcher("SELECT  *  FROM  Win32_BaseBoard")
        For Each moj In apache.Get
            Xin &= moj("Manufacturer")
            Xin &= moj("Product")
            Xin &= moj("SerialNumber")
            moj.Dispose()
            moj = Nothing
            Exit For
        Next
        apache.Dispose()
        apache = Nothing
        ' The four absolute hash codes are joined as one long decimal digit string.
        tmpS = Math.Abs(Wangka.GetHashCode) & Math.Abs(Xin.GetHashCode) & Math.Abs(Shenji.GetHashCode) & Math.Abs(Sheng.GetHashCode)
        Result = ""
        ' ikj steps by 2 and the slice starts at 2*ikj, so two-digit pairs are taken at offsets 0,
        ' 4, 8 and so on. For example, a 40-digit string gives offsets 0 to 36, which is ten
        ' pairs.
        For ikj = 0 To tmpS.Length / 2 - 1 Step 2
            tmpH = tmpS.Substring(2 * ikj, 2)
            ' Pairs from 48 to 57 become "0" to "9", and pairs from 65 to 90 become "A" to "Z";
            ' other pairs stay as two digits. For example, "65" becomes "A" and "12" stays "12".
            If (Val(tmpH) > 47 And Val(tmpH) < 58) Or (Val(tmpH) > 64 And Val(tmpH) < 91) Then tmpH = Chr(Val(tmpH))
            Result &= tmpH
            ' Each pair adds one or two characters, so the length cannot skip both 5 and 6. A
            ' single dash is therefore added once the code reaches that length.
            If Result.Length = 5 Or Result.Length = 6 Then Result &= "-"
        Next
        Return(Result)
    End Function

End Module
