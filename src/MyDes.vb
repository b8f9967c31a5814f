Imports System.IO
Imports System.Text
Imports System.Security.Cryptography


Public Class MyDes
    ''' <summary>
    ''' Shared key text: encrypt and the instance decrypt take the DES key from its first 8
    ''' characters and the IV from its last 8, and Encryptor gets an 8-character middle slice. Encr
    ''' and Decr overwrite it, so later calls on this instance use the new key.
    ''' </summary>
    Dim Skey As String = ""
    Dim InPutS As String = ""
    Dim OutS As String = ""
    Dim Fname As String = ""

    Public Event ReturnStr(ByVal str As String)
    Public Event ReCh(ByVal Zi As Hanzi)
    Public Event ReSt(ByVal St As Spage)

    Public Sub New()
        Skey = GetDefaultKey()

    End Sub
    ''' <summary>
    ''' Keeps the plaintext for the parameterless encrypt and the path used by every read and write,
    ''' then builds a Text over the path and calls CreatFile before anything is saved.
    ''' </summary>
    Public Sub New(ByVal str As String, ByVal f As String)
        Skey = GetDefaultKey()
        InPutS = str
        Fname = f
        Dim Ttxt As New Text(f)
        Ttxt.CreatFile()
    End Sub

    Public Property TheKay() As String
        Get
            Return Skey
        End Get
        Set(ByVal value As String)
            Skey = value
        End Set
    End Property

    Public Sub WriteStr()
        ' The start (Len - 8) / 2 centres an 8-character slice: the default 32-character key gives
        ' start 12, characters 12 to 19; a 16-character key gives start 4.
        Dim myEnc As New Encryptor(Mid(Skey, (Len(Skey) - 8) / 2, 8))
        ' Encrypts the constructor's plaintext to hex and passes it to EncSaveFile with the path.
        myEnc.EncSaveFile(encrypt, Fname)
        RaiseEvent ReturnStr("SaveOk")
    End Sub
    Public Sub ReadStr()
        Try

            Dim myEnc As New Encryptor(Mid(Skey, (Len(Skey) - 8) / 2, 8))
            RaiseEvent ReturnStr(decrypt(myEnc.EncGetFile(Fname)))
        Catch ex As Exception
            MsgBox(ex.ToString)
        End Try

    End Sub

    Public Sub ReadCh()
        Try
            Dim myEnc As New Encryptor(Mid(Skey, (Len(Skey) - 8) / 2, 8))

            Dim Zi As New Hanzi


            ' Takes the single character after the last backslash, e.g. "C:\d\X.dat" gives "X";
            ' with no backslash InStrRev returns 0 and the first character is used.
            Zi.Han = Mid(Fname, InStrRev(Fname, "\") + 1, 1)
            Zi.Path = decrypt(myEnc.EncGetFile(Fname))
            RaiseEvent ReCh(Zi)
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try

    End Sub


    Public Sub ReadSty()
        Try

            Dim myEnc As New Encryptor(Mid(Skey, (Len(Skey) - 8) / 2, 8))

            Dim SpStr As String

            SpStr = decrypt(myEnc.EncGetFile(Fname))
            Diagnostics.Trace.WriteLine("SpStr=====================" & SpStr)
            RaiseEvent ReturnStr(SpStr)
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try
    End Sub

    ''' <summary>
    ''' Unlike the Read subs, raises no event and catches nothing, so file or decryption errors
    ''' reach the caller.
    ''' </summary>
    Public Function ReadStrFn()


        Dim myEnc As New Encryptor(Mid(Skey, (Len(Skey) - 8) / 2, 8))

        Return decrypt(myEnc.EncGetFile(Fname))


    End Function

    ''' <summary>
    ''' DES in the provider's default CBC mode with PKCS7 padding; each cipher byte becomes two
    ''' lowercase hex digits, so a 5-byte input pads to one 8-byte block and yields 16 characters.
    ''' </summary>
    Public Function encrypt() As String
        Dim des As New DESCryptoServiceProvider
        Dim inputByteArray As Byte()
        '把字符串放入byte数组
        inputByteArray = Encoding.Default.GetBytes(InPutS)
        '建立加密对象的密钥和偏移量，用于ivt加密     
        des.Key = ASCIIEncoding.ASCII.GetBytes(Left(Skey, 8))
        des.IV = ASCIIEncoding.ASCII.GetBytes((Right(Skey, 8)))
        Dim ms As New System.IO.MemoryStream()
        '实例化加密流（暂未进行加密）
        Dim cs As New CryptoStream(ms, des.CreateEncryptor, CryptoStreamMode.Write)
        '将byte数组中的内容写入加密流 
        '如果已经写入完毕 执行FlushFinalBlock方法 将缓冲区中的数据写入内存流，并清除缓冲区
        cs.Write(inputByteArray, 0, inputByteArray.Length)
        cs.FlushFinalBlock()
        Dim i As Byte
        Dim sb As New StringBuilder
        '遍历内存流byte数组 并转换成字符串
        For Each i In ms.ToArray
            '将获取到的字符串格式化成 X2 的格式 主要目的是确保字符串长度
            sb.AppendFormat("{0:x2}", i)
        Next
        '输出加密后的字符串

        Return sb.ToString()
    End Function
    Public Function encrypt(ByVal s As String) As String
        Dim des As New DESCryptoServiceProvider
        Dim inputByteArray As Byte()
        '把字符串放入byte数组
        inputByteArray = Encoding.Default.GetBytes(s)
        '建立加密对象的密钥和偏移量，用于ivt加密     
        des.Key = ASCIIEncoding.ASCII.GetBytes(Left(Skey, 8))
        des.IV = ASCIIEncoding.ASCII.GetBytes((Right(Skey, 8)))
        Dim ms As New System.IO.MemoryStream()
        '实例化加密流（暂未进行加密）
        Dim cs As New CryptoStream(ms, des.CreateEncryptor, CryptoStreamMode.Write)
        '将byte数组中的内容写入加密流 
        '如果已经写入完毕 执行FlushFinalBlock方法 将缓冲区中的数据写入内存流，并清除缓冲区
        cs.Write(inputByteArray, 0, inputByteArray.Length)
        cs.FlushFinalBlock()
        Dim i As Byte
        Dim sb As New StringBuilder
        '遍历内存流byte数组 并转换成字符串
        For Each i In ms.ToArray
            '将获取到的字符串格式化成 X2 的格式 主要目的是确保字符串长度
            sb.AppendFormat("{0:x2}", i)
        Next
        '输出加密后的字符串
        Return sb.ToString()
    End Function

    ''' <summary>
    ''' Seconds from the epoch, taken in local time, to the parsed time t; the Double result is
    ''' converted to Integer on return.
    ''' </summary>
    Private Function Unix(ByVal t As String) As Integer
        Dim StartTime As DateTime = TimeZone.CurrentTimeZone.ToLocalTime(New DateTime(1970, 1, 1))
        Return (CDate(t) - StartTime).TotalSeconds
    End Function

    Public Function Encr(ByVal s) As String

        ' The new key is the 16-digit MD5 form of the current second count and replaces Skey for
        ' this instance.
        Skey = MD5Y(Unix(Now.ToString()), 16)
        Dim str As String = encrypt(s)
        ' The code of the first hex digit picks the insertion point: '0'–'9' give 48–57 and
        ' 'a'–'f' give 97–102, so a ciphertext starting with 'a' gets the key after its first 97
        ' characters; the ciphertext must be at least that long.
        Dim first As Integer = Asc(Left(str, 1))
        Return Left(str, first) & Skey & Right(str, Len(str) - first)

    End Function

    Public Function Decr(ByVal s) As String
        Try

            ' Strings of 8 characters or fewer come back unchanged, as does the input when any
            ' step throws.
            If Len(s) <= 8 Then Return s

            Dim first As Integer = Asc(Left(s, 1))
            ' Undoes Encr: the 16 characters after position first are the key, and removing them
            ' restores the hex ciphertext.
            Skey = Mid(s, first + 1, 16)
            Dim str As String = Left(s, first) & Right(s, Len(s) - first - 16)
            Return decrypt(str)
        Catch ex As Exception
            Return s
        End Try

    End Function

    Public Function decrypt(ByVal s As String) As String
        Dim i As Integer
        ' With On Error Resume Next a failing statement is skipped and execution continues with
        ' the next one.
        On Error Resume Next
        '待解密的字符串转成byte()
        Dim pToDecrypt As String = ""

        '取得所有字符中的空格之前的字符串
        For i = 1 To s.Length
            ' Only the text before the first NUL character is decoded.
            If Asc(Mid(s, i, 1)) = 0 Then Exit For
            pToDecrypt = pToDecrypt & Mid(s, i, 1)
        Next i


        Dim des As New DESCryptoServiceProvider
        Dim inputByteArray(pToDecrypt.Length / 2 - 1) As Byte
        Dim x As Integer
        Dim ii As Integer
        '用循环将每2个合成1个，比如 3a,变成，并赋给InputByteArray(x)
        For x = 0 To pToDecrypt.Length / 2 - 1
            ' Each pair of hex digits becomes one byte, reversing encrypt's formatting: "3a" gives
            ' 58.
            ii = Convert.ToInt32(pToDecrypt.Substring(x * 2, 2), 16)
            inputByteArray(x) = CType(ii, Byte)
        Next


        '将密匙和偏移量转成byte型
        des.Key = ASCIIEncoding.ASCII.GetBytes(Left(Skey, 8))
        des.IV = ASCIIEncoding.ASCII.GetBytes(Right(Skey, 8))
        Dim ms As New System.IO.MemoryStream()
        '建立解密对象
        Dim cs As New CryptoStream(ms, des.CreateDecryptor, CryptoStreamMode.Write)
        '开始解密
        cs.Write(inputByteArray, 0, inputByteArray.Length)
        cs.FlushFinalBlock()
        '返回解密后的String
        Return Encoding.Default.GetString(ms.ToArray)
End Function

    ''' <summary>
    ''' sKey supplies both key and IV, so it must be exactly 8 ASCII characters for DES; the input
    ''' is not cut at NUL.
    ''' </summary>
    Public Shared Function decrypt(ByVal pToDecrypt As String, ByVal sKey As String) As String

        Dim des As New DESCryptoServiceProvider

        'Put the byte array into a byte array  
        Dim inputByteArray(pToDecrypt.Length / 2 - 1) As Byte

        'Get byte array
        For x As Integer = 0 To pToDecrypt.Length / 2 - 1
            Dim i As Integer = Convert.ToInt32(pToDecrypt.Substring(x * 2, 2), 16)
            inputByteArray(x) = CType(i, Byte)
        Next

        des.Key = ASCIIEncoding.ASCII.GetBytes(sKey)
        des.IV = ASCIIEncoding.ASCII.GetBytes(sKey)

        Dim ms As New System.IO.MemoryStream
        Dim cs As New CryptoStream(ms, des.CreateDecryptor, CryptoStreamMode.Write)
        cs.Write(inputByteArray, 0, inputByteArray.Length)
        cs.FlushFinalBlock()

        Return Encoding.Default.GetString(ms.ToArray)

    End Function

    ''' <summary>
    ''' Hashes the ASCII bytes of strSource with MD5; Code 16 keeps hash bytes 4 to 11 (16 hex
    ''' digits), any other value all 16 bytes (32 digits).
    ''' </summary>
    Function MD5Y(ByVal strSource As String, ByVal Code As Int16) As String
        Dim i As Integer
        Dim BeforeHash() As Byte = New System.Text.ASCIIEncoding().GetBytes(strSource)
        ' Hash运算 
        Dim AfterHash() As Byte = System.Security.Cryptography.CryptoConfig.CreateFromName("MD5").ComputeHash(BeforeHash)
        ' 转换为16进制 
        Dim strReturn As String = ""
        Select Case Code
            Case 16 ' 16位 
                For i = 4 To 11
                    ' Hex$ drops leading zeros, so PadLeft restores two digits: byte 10 gives "A",
                    ' then "0a".
                    strReturn += Microsoft.VisualBasic.Hex$(AfterHash(i)).PadLeft(2, "0"c).ToLower()
                Next
            Case 32 ' 32位 
                For i = 0 To 15
                    strReturn += Microsoft.VisualBasic.Hex$(AfterHash(i)).PadLeft(2, "0"c).ToLower()
                Next
            Case Else ' 32位 
                For i = 0 To 15
                    strReturn += Microsoft.VisualBasic.Hex$(AfterHash(i)).PadLeft(2, "0"c).ToLower()
                Next
        End Select
        Return strReturn
    End Function

    Private Function GetDefaultKey()
        ' Every instance not given another key through TheKay shares this 32-digit hash.
        Return MD5Y("KEY_SEED_PLACEHOLDER", 32)
    End Function


End Class
