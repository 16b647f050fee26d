Imports System
Imports System.IO
Imports System.Text
Imports System.Security.Cryptography
Imports System.Net.Mail
Imports System.Runtime.InteropServices
Imports System.Security


<ClassInterface(ClassInterfaceType.AutoDual)>
Public Class clsCriptografia

    Private DES As New TripleDESCryptoServiceProvider
    Private MD5 As New MD5CryptoServiceProvider

    Public Function Encrypt(ByVal sText As String, ByVal sPassword As String) As String

        'Esta função encripta o texto SEM destroy os acentos
        '---------------------------------------------------

        '****************************************************************************'
        '* Description: This function returns an ASC encription version of the text *'
        '*              The encripted text text can be only read with the password  *'
        '*                                                                          *'
        '* Return Type: Encrypted text string                                       *'
        '* Arguments: sTring variable with text for encript                         *'
        '*            String variable with Password                                 *'
        '* Example: sEncrypted = Criptografia.Encrypt("asd","123")                  *'
        '****************************************************************************'

        Dim lLen1 As Long  'Receberá o tamanho do Texto para encriptação
        Dim lTot As Integer
        Dim lPas As Long
        Dim lFor As Long
        Dim cSen As Long
        Dim lPos As Long
        Dim lChr As Long

        If Trim(sText) = "" Then Return "" 'Verifica se o texto contém algum caracter para fazer a encriptação.

        Encrypt = ""
        lLen1 = Len(sPassword)

        For lFor = 1 To lLen1
            lTot = lTot + Asc(Mid(sPassword, lFor, 1))
        Next lFor

        lLen1 = Len(sText)

        For lFor = 1 To lLen1

            lChr = Asc(Mid(sText, lFor, 1))
            lPos = lChr - lTot
            lPas = Int(Math.Cos(lFor + lTot) + Math.Tan(lFor)) Mod (lTot + 88 + Int(Math.Log(lFor)))
            cSen = lPos + lPas

            Do While cSen > 255 : cSen = cSen - 255 : Loop
            Do While cSen < 1 : cSen = 255 + cSen : Loop
            Encrypt = Encrypt & Chr(cSen)

        Next lFor

    End Function

    Public Function Decrypt(ByVal sText As String, ByVal sPassword As String) As String

        'Esta função desencripta o texto SEM destroy os acentos
        '---------------------------------------------------

        '****************************************************************************'
        '* Description: This function decrypt the text encrypted with the Encrypt   *'
        '*              function                                                    *'
        '* Return Type: Decrypted Text string                                       *'
        '* Arguments: String variable with text for decrypt                         *'
        '*            String variable with Password                                 *'
        '* Example: sDencrypted = Criptografia.Decrypt("5gHD*&$6","123")            *'
        '****************************************************************************'

        Dim lLen1 As Long   'Recebe o tamanho da senha e depois do texto
        Dim lTot As Integer 'Soma o valor de todos os caracteres da senha
        Dim lPas As Long
        Dim lFor As Long
        Dim cSen As Long
        Dim lPos As Long
        Dim lChr As Long

        If Trim(sText) = "" Then Return "" 'Verifica se o conteudo do campo texto esta vazio

        Decrypt = ""
        lLen1 = Len(sPassword)

        'Soma o valor de todos os caracteres da senha
        For lFor = 1 To lLen1
            lTot = lTot + Asc(Mid(sPassword, lFor, 1))
        Next lFor

        lLen1 = Len(sText) 'Recebe o tamanho do conteudo do campo de texto

        For lFor = 1 To lLen1

            lChr = Asc(Mid(sText, lFor, 1))
            lPos = lChr + lTot
            lPas = Int(Math.Cos(lFor + lTot) + Math.Tan(lFor)) Mod (lTot + 88 + Int(Math.Log(lFor)))
            cSen = lPos - lPas

            Do While cSen > 255 : cSen = cSen - 255 : Loop
            Do While cSen < 1 : cSen = 255 + cSen : Loop
            Decrypt = Decrypt & Chr(cSen)

        Next lFor

    End Function

    Public Function EncryptECB(ByVal stringToEncrypt As String, ByVal key As String) As String

        'Encriptar o texto
        '-----------------
        '*****************************************************
        '*  Description : This function encrypt a text with  *'
        '*                the Triple DES algorithm           *'
        '* Datatype: String                                  *'
        '* Arguments: Text with data for encrypting          *'
        '*            Key for encript                        *'
        '*****************************************************

        Dim stringEncrypt As String = ""

        ' Encode test_string into an array of bytes.
        DES.Key = MD5Hash(key)
        DES.Mode = CipherMode.ECB
        Dim txt_bytes() As Byte = System.Text.Encoding.UTF8.GetBytes(stringToEncrypt)

        ' Encrypt test_string.
        stringEncrypt = Convert.ToBase64String(DES.CreateEncryptor().TransformFinalBlock(txt_bytes, 0, txt_bytes.Length))

        'Return texto encriptado
        Return stringEncrypt
    End Function

    Public Function DecryptECB(ByVal stringToDecrypt As String, ByVal key As String) As String

        'Desincriptar o texto
        '-----------------
        '*****************************************************
        '*  Description : This function decrypt a text with  *'
        '*                the Triple DES algorithm           *'
        '* Datatype: String                                  *'
        '* Arguments: Text with data for decrypting          *'
        '*            Key for encript                        *'
        '*****************************************************

        Dim stringDecrypt As String = ""

        DES.Key = MD5Hash(key)
        DES.Mode = CipherMode.ECB
        Dim txt_bytes() As Byte = Convert.FromBase64String(stringToDecrypt)

        ' Decrypt test_string.
        stringDecrypt = System.Text.Encoding.UTF8.GetString(DES.CreateDecryptor().TransformFinalBlock(txt_bytes, 0, txt_bytes.Length))

        'Retorna o texto desincriptado
        Return stringDecrypt
    End Function

    Public Function EncryptAes(inText As String, Optional Key As String = "") As String
        Try
            inText = inText.Trim

            If Trim(Key) = "" Then 'Alterada para sempre usar a key inserida 22/12/2021
                Key = "SUA_CHAVE_AQUI"
            End If

            Dim clearBytes As Byte()

            clearBytes = System.Text.Encoding.Unicode.GetBytes(inText)

            Using encryptor As Aes = Aes.Create()

                Dim pdb As New Rfc2898DeriveBytes(Key, New Byte() {&H0, &H0, &H0, &H0, &H0, &H0,
                     &H0, &H0, &H0, &H0, &H0,
                     &H0, &H0})
                encryptor.Key = pdb.GetBytes(32)
                encryptor.IV = pdb.GetBytes(16)

                Using ms As New MemoryStream()

                    Using cs As New CryptoStream(ms, encryptor.CreateEncryptor(), CryptoStreamMode.Write)
                        cs.Write(clearBytes, 0, clearBytes.Length)
                        cs.Close()
                    End Using

                    inText = Convert.ToBase64String(ms.ToArray())

                End Using

            End Using
        Catch ex As Exception

        End Try

        Return inText
    End Function

    Public Function DecryptAes(cryptTxt As String, Optional Key As String = "") As String
        Try
            cryptTxt = cryptTxt.Trim.Replace(" ", "+")

            If Trim(Key) = "" Then 'Alterada para sempre usar a key inserida 22/12/2021
                Key = "SUA_CHAVE_AQUI"
            End If

            Dim cipherBytes As Byte()

            cipherBytes = Convert.FromBase64String(cryptTxt)

            Using encryptor As Aes = Aes.Create()
                Dim pdb As New Rfc2898DeriveBytes(Key, New Byte() {&H0, &H0, &H0, &H0, &H0, &H0,
                     &H0, &H0, &H0, &H0, &H0,
                     &H0, &H0})
                encryptor.Key = pdb.GetBytes(32)
                encryptor.IV = pdb.GetBytes(16)

                Using ms As New MemoryStream()

                    Using cs As New CryptoStream(ms, encryptor.CreateDecryptor(), CryptoStreamMode.Write)
                        cs.Write(cipherBytes, 0, cipherBytes.Length)
                        cs.Close()
                    End Using

                    cryptTxt = Encoding.Unicode.GetString(ms.ToArray())

                End Using

            End Using
        Catch ex As Exception
            Return ""
        End Try

        Return cryptTxt
    End Function

    Private Function MD5Hash(ByVal value As String) As Byte()
        Return MD5.ComputeHash(System.Text.Encoding.ASCII.GetBytes(value))
    End Function

    Public Function HashMD5(strtoHash As String) As String
        Dim ObjCript As New MD5CryptoServiceProvider
        Dim objBytes() As Byte = System.Text.Encoding.Default.GetBytes(strtoHash)

        Dim HashedBytes As Byte() = ObjCript.ComputeHash(objBytes)

        Dim retorno As String = String.Empty
        For x As Integer = 0 To HashedBytes.Length - 1
            retorno &= HashedBytes(x).ToString("x2")
        Next
        Return retorno
    End Function

    Public Function GenerateSHA256String(inputString) As String
        Dim sha256 As SHA256 = SHA256Managed.Create()

        Dim bytes() As Byte = System.Text.Encoding.UTF8.GetBytes(inputString)

        Dim hash() As Byte = sha256.ComputeHash(bytes)

        Dim stringBuilder As New StringBuilder()

        For i = 0 To hash.Length - 1
            stringBuilder.Append(hash(i).ToString("X2"))
        Next

        Return stringBuilder.ToString()

    End Function

    Public Function GenerateSHA512String(inputString) As String
        Dim sha512 As SHA512 = SHA512Managed.Create()

        Dim bytes() As Byte = System.Text.Encoding.UTF8.GetBytes(inputString)

        Dim hash() As Byte = sha512.ComputeHash(bytes)

        Dim stringBuilder As New StringBuilder()

        For i = 0 To hash.Length - 1
            stringBuilder.Append(hash(i).ToString("X2"))
        Next

        Return stringBuilder.ToString()

    End Function

    Public Function GeneratePassword(Tamanho As Integer, Optional OnlyNumbers As Boolean = False)
        Dim chars, result As String
        chars = "" : result = ""

        If OnlyNumbers = True Then
            chars = "0123456789"
        Else
            chars = "abcdefghijklmnopqrstuvwxyzABCDEFGHIJKLMNOPQRSTUVWXYZ0123456789"
        End If

        Using rng As New RNGCryptoServiceProvider()
            Dim buffer(3) As Byte
            result = New String(Enumerable.Repeat(chars, Tamanho).Select(Function(s)
                                                                              rng.GetBytes(buffer)
                                                                              Return s(CInt(BitConverter.ToUInt32(buffer, 0) Mod CUInt(s.Length)))
                                                                          End Function).ToArray())
        End Using
        Return result
    End Function

End Class
