Imports System.Security.Cryptography
Imports System.Text

''' <summary>
''' Cifratura Rijndael (AES) della key di registrazione e dell'elenco versioni.
''' Chiave e IV sono ricavati dalla stringa chiave; Nothing o vuota usa la chiave predefinita.
''' Il testo e' UTF-8, cosi' il separatore "§" resta intatto.
''' </summary>
Public Class RF_Crypt

    Private Const chiave_predefinita As String = "RF\rf_checker"

    ''' <summary>
    ''' The key is the 32-byte SHA-256 hash of the UTF-8 key string and the IV is its 16-byte MD5
    ''' hash, so the same string always gives the same key and IV. Nothing or an empty string
    ''' switches to chiave_predefinita.
    ''' </summary>
    Private Function CreaRijndael(ByVal chiave As String) As RijndaelManaged
        If String.IsNullOrEmpty(chiave) Then chiave = chiave_predefinita
        Dim byte_chiave() As Byte = Encoding.UTF8.GetBytes(chiave)
        Dim rj As New RijndaelManaged
        Using sha As SHA256 = SHA256.Create(), md5 As MD5 = MD5.Create()
            rj.Key = sha.ComputeHash(byte_chiave)
            rj.IV = md5.ComputeHash(byte_chiave)
        End Using
        Return rj
    End Function

    Public Function RijndaelEncrypt(ByVal chiave As String, ByVal testo As String) As Byte()
        ' Uses RijndaelManaged's default CBC mode and PKCS7 padding, so the output is the next
        ' multiple of 16 above the text length: 5 UTF-8 bytes give 16 bytes, and 16 give 32.
        Using rj As RijndaelManaged = CreaRijndael(chiave), enc As ICryptoTransform = rj.CreateEncryptor()
            Dim dati() As Byte = Encoding.UTF8.GetBytes(testo)
            Return enc.TransformFinalBlock(dati, 0, dati.Length)
        End Using
    End Function

    Public Function RijndaelDecrypt(ByVal chiave As String, ByVal dati() As Byte) As String
        ' The data length must be a multiple of 16, or TransformFinalBlock throws.
        Using rj As RijndaelManaged = CreaRijndael(chiave), dec As ICryptoTransform = rj.CreateDecryptor()
            Return Encoding.UTF8.GetString(dec.TransformFinalBlock(dati, 0, dati.Length))
        End Using
    End Function

    ''' <summary>
    ''' Two uppercase digits per byte: {10, 255} gives "0AFF".
    ''' </summary>
    Public Function ToHex2(ByVal dati() As Byte) As String
        Dim sb As New StringBuilder(dati.Length * 2)
        For Each b As Byte In dati
            sb.Append(b.ToString("X2"))
        Next
        Return sb.ToString
    End Function

    ''' <summary>
    ''' Trimming drops surrounding whitespace, such as a newline read from a file. An odd final
    ''' digit is ignored by the integer division ("0AF" gives one byte, 0x0A), and an empty string
    ''' gives an empty array.
    ''' </summary>
    Public Function ToByte2(ByVal hex As String) As Byte()
        hex = hex.Trim
        Dim dati(hex.Length \ 2 - 1) As Byte
        For i As Integer = 0 To dati.Length - 1
            dati(i) = Convert.ToByte(hex.Substring(i * 2, 2), 16)
        Next
        Return dati
    End Function

End Class
