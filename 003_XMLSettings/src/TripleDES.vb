Imports System.Security.Cryptography
Imports System.Text
Imports System.Management
Imports System.IO
Imports System.IO.File
Imports XMLSettings.Helper

Public Class TripleDES

    Private iCode As String
    Private VerCode As Boolean

    ' encryption key -> Please change
    Dim key() As Byte = {1, 2, 3, 4, 5, 6, 7, 8, 9, 10, 11, 12, 13, 14, 15, _
    16, 17, 18, 19, 20, 21, 22, 23, 24}

    ' initialization vector -> Please change
    Dim iv() As Byte = {1, 2, 3, 4, 5, 6, 7, 8}

    Public Sub CreateLic(ByVal Filename As String, ByVal text As String)
        Try
            Dim sw As StreamWriter = Nothing
            File.Delete(Filename)
            sw = New StreamWriter(Filename, True)
            sw.Write(text)
            sw.Close()
        Catch ex As Exception
            ErrLog(ex.StackTrace)
        End Try
    End Sub

    Public Function ReadLic(ByVal Filename As String) As String
        Try
            Dim res As String = Nothing
            Dim sr As StreamReader = Nothing
            sr = New StreamReader(Filename, True)
            res = sr.ReadToEnd().Trim
            sr.Close()
            ReadLic = res
        Catch ex As Exception
            ReadLic = Nothing
        End Try
    End Function

    Public Sub New(ByVal Initialisierungscode As String)
        ' Ini Code = Tauri
        iCode = Initialisierungscode
        If iCode = "Tauri" Then VerCode = True
    End Sub

    Public Function GetMacAdress(ByVal Encrypted As Boolean) As String
        If Not VerCode Then
            Return Nothing
        End If
        Dim mac As String = Nothing
        Try
            Dim mc As ManagementClass = Nothing
            Dim moc As ManagementObject = Nothing
            mc = New ManagementClass("Win32_NetworkAdapterConfiguration")
            Dim r As ManagementObjectCollection = mc.GetInstances()
            For Each moc In r
                If (CBool(moc("IPEnabled"))) Then
                    mac = moc("MacAddress").ToString
                End If
            Next
            If (Encrypted) Then
                Return Encrypt(mac)
            Else
                Return mac
            End If
        Catch ex As Exception
        End Try
        Return Nothing
    End Function

    Public Function Encrypt(ByVal plainText As String) As String
        If Not VerCode Then
            Return Nothing
        End If
        ' Check arguments. 
        If plainText Is Nothing OrElse plainText.Length = 0 Then
            Return ""
        End If

        ' Declare the streams, used for encryption. 
        Dim cs As CryptoStream
        Dim ms As IO.MemoryStream

        ' Declare the TripleDES and Crypto Stream 
        ' classes, used for encryption. 
        Dim des As TripleDESCryptoServiceProvider
        Dim sdesEncrypt As ICryptoTransform
        Dim utfD1 As UTF8Encoding

        ' Declare buffer variables.
        Dim bytPlainText() As Byte
        Dim bytCypherText() As Byte

        ' Convert the plain string to a byte array.  
        utfD1 = New UTF8Encoding
        bytPlainText = utfD1.GetBytes(plainText)

        ' Create a new TripleDES service provider. 
        des = New TripleDESCryptoServiceProvider

        ' Create the encoder to write to the stream. 
        sdesEncrypt = des.CreateEncryptor(key, iv)

        ' Create the stream. 
        ms = New IO.MemoryStream

        cs = New CryptoStream(ms, _
              sdesEncrypt, CryptoStreamMode.Write)

        ' Use the crypto stream to write the byte array to the stream.
        cs.Write(bytPlainText, 0, bytPlainText.Length)

        cs.FlushFinalBlock()

        ' Get an array of bytes from the  
        ' MemoryStream that holds the  
        ' encrypted data. 
        ms.Position = 0
        ReDim bytCypherText(0 To CInt(ms.Length - 1))

        ms.Read(bytCypherText, 0, CInt(ms.Length))

        ' Close the streams. 
        cs.Close()

        ' Return the encrypted data as a string. 
        Return Convert.ToBase64String(bytCypherText)

    End Function

    Public Function Decrypt(ByVal input As String) As String
        If Not VerCode Then
            Return Nothing
        End If
        ' Check arguments. 
        If input Is Nothing OrElse input.Length = 0 Then
            Return ""
        End If

        Dim ms As IO.MemoryStream
        Dim cs As CryptoStream

        ' Convert the encrypted string to a byte array. 
        Dim bytCypherText() As Byte = Convert.FromBase64String(input)

        Dim bytPlainText() As Byte
        Dim sdesDecrypt As ICryptoTransform
        Dim utfD2 As UTF8Encoding = New UTF8Encoding
        Dim des As TripleDESCryptoServiceProvider

        ' Create a new des service provider. 
        des = New TripleDESCryptoServiceProvider

        ' Create the decoder to write to the stream. 
        sdesDecrypt = des.CreateDecryptor(key, iv)

        ' Create the stream. 
        ms = New IO.MemoryStream

        cs = New CryptoStream(ms, _
            sdesDecrypt, CryptoStreamMode.Write)

        ' Use the crypto stream to write the byte array to the stream.
        cs.Write(bytCypherText, 0, _
             bytCypherText.Length)

        Try
            cs.FlushFinalBlock()

        Catch ex As Exception

        End Try

        ' Get the array of bytes from the  
        ' MemoryStream that holds the  
        ' decrypted data. 
        ms.Position = 0
        ReDim bytPlainText(0 To CInt(ms.Length - 1))

        ms.Read(bytPlainText, 0, CInt(ms.Length))

        ' Close the streams. 
        cs.Close()

        ' Convert the array of bytes to a  
        ' Unicode string.
        utfD2 = New UTF8Encoding

        ' Return the array of bytes
        ' as a string.  
        Decrypt = utfD2.GetString(bytPlainText)
    End Function

End Class
