''' <summary>
''' Builds the byte packets sent to the PBX; the module holds only a short name constant. Every
''' packet method starts from the header method's 18-byte header. Login alone adds a body: two fixed
''' bytes, the password encrypted by Encrypt, and a 16-byte user name, both read through xConfig.
''' Each method reports errors to DealError tagged with its own name, then resumes after the failing
''' statement.
''' </summary>
Public Module Samsung

    Public Const TapiShortName As String = "sa"

End Module

Public Class pgmPackets

    'Encryption key must be of length 16 for 128 bit AES Encryption.
    Const hashKey = "REPLACE_WITH_KEY"

    ''' <summary>
    ''' Layout: bytes 0-1 fixed, 2-3 command, 4 chapter, 5 page, 6-7 field length and 10-11 data
    ''' length (high byte first, so 0 to 65535), 8-9 zero, 12-17 all 255.
    ''' </summary>
    Public Function SamsungHeader(ByVal Cmd() As Byte, ByVal Chapter As Byte, ByVal Page As Byte, ByVal FieldLength As Integer, ByVal dataLength As Integer) As Byte()

        On Error GoTo ErrHandler

        Dim Result As New List(Of Byte)
        Result.Add(&H72)
        Result.Add(&H70)
        Result.Add(Cmd(0))
        ' A one-byte command gets 0 as its second byte, so {&HD0} becomes D0 00.
        Result.Add(If(Cmd.Length <= 1, 0, Cmd(1)))

        Result.Add(Chapter)
        Result.Add(Page)

        Result.Add(FieldLength >> 8)
        Result.Add(FieldLength Mod 256)

        Result.Add(0)
        Result.Add(0)

        Result.Add(dataLength >> 8)
        Result.Add(dataLength Mod 256)

        Result.AddRange(New Byte() {255, 255, 255, 255, 255, 255})

        Return Result.ToArray

        Exit Function
ErrHandler:
        DealError(Err.Description & " @ pgmPackets.SamsungHeader")
        Resume Next

    End Function

    Public Function Login() As Byte()

        On Error GoTo ErrHandler

        Dim result As New List(Of Byte)
        Dim PW As String = xConfig.Value("Password", "samsung")

        ' pgmConnection.ProcessReceive answers a reply with chapter and page 255 by requesting
        ' extension numbers. Data length 34 is 2 fixed bytes, one 16-byte encrypted block and the
        ' 16-byte name, which matches when the password is under 16 UTF-8 bytes.
        result.AddRange(SamsungHeader({1}, 255, 255, 34, 34))
        result.AddRange(New Byte() {0, 1})

        result.AddRange(Encrypt(PW))

        ' Left also cuts longer names down to 16 characters.
        result.AddRange(System.Text.Encoding.UTF8.GetBytes(Left(xConfig.Value("User", "admin") & New String(Chr(0), 16), 16))) 'Needs to be 16 characters - the username needs to be padded with NULL's.

        Return result.ToArray

        Exit Function
ErrHandler:
        DealError(Err.Description & " @ pgmPackets.Login")
        Resume Next

    End Function

    Public Function LoadExtensionNumbers() As Byte()

        On Error GoTo ErrHandler

        Dim result As New List(Of Byte)

        ' Chapter 36 is &H24; a reply with that chapter and page 1 goes to
        ' pgmSamsung.ProcessExtID.
        result.AddRange(SamsungHeader({&HD0}, 36, 1, 10, 0))

        Return result.ToArray

        Exit Function
ErrHandler:
        DealError(Err.Description & " @ pgmPackets.LoadExtensionNumbers")
        Resume Next

    End Function

    Public Function LoadExtensionNames() As Byte()

        On Error GoTo ErrHandler

        Dim result As New List(Of Byte)

        result.AddRange(SamsungHeader({&HD0}, 36, 2, 10, 0))

        Return result.ToArray

        Exit Function
ErrHandler:
        DealError(Err.Description & " @ pgmPackets.LoadExtensionNames")
        Resume Next

    End Function

    Public Function LogOut() As Byte()

        On Error GoTo ErrHandler

        Dim result As New List(Of Byte)

        result.AddRange(SamsungHeader({&H2}, 255, 255, 0, 0))

        Return result.ToArray

        Exit Function
ErrHandler:
        DealError(Err.Description & " @ pgmPackets.LogOut")
        Resume Next

    End Function

    Function Encrypt(ByVal text As String) As Byte()

        On Error GoTo ErrHandler

        Dim AES As New System.Security.Cryptography.AesCryptoServiceProvider
        AES.BlockSize = 128
        AES.KeySize = 128
        ' ECB mode uses no IV, so the same password always encrypts to the same bytes.
        AES.Key = System.Text.Encoding.UTF8.GetBytes(hashKey)
        AES.Mode = System.Security.Cryptography.CipherMode.ECB
        AES.Padding = System.Security.Cryptography.PaddingMode.PKCS7

        Dim Buffer As Byte() = System.Text.Encoding.UTF8.GetBytes(text)

        Using DESEncrypter As System.Security.Cryptography.ICryptoTransform = AES.CreateEncryptor

            ' PKCS7 pads up to the next multiple of 16 and adds a whole block to aligned input: 5
            ' bytes give 16, and 16 bytes give 32.
            Return DESEncrypter.TransformFinalBlock(Buffer, 0, Buffer.Length)

        End Using

        Exit Function
ErrHandler:
        DealError(Err.Description & " @ pgmPackets.Encrypt")
        Resume Next

    End Function

End Class
