Imports System.Runtime.InteropServices
Imports UCClient

''' <summary>
''' Лайстинг на объекта за доставяне звука на повикване
''' </summary>
Public Class ctlCallPlayer
    '''<summary>
    '''Работа с мрежови ресурси
    '''</summary>
    <StructLayout(LayoutKind.Sequential)> Public Class NetResource
        Public Scope As Integer
        Public ResourceType As Integer
        Public DisplayType As Integer
        Public Usage As Integer
        Public LocalName As String
        Public RemoteName As String
        Public Comment As String
        Public Provider As String
    End Class

    '''<summary>
    '''Връзка с външен ресурс
    '''</summary>
    <DllImport("mpr.dll", EntryPoint:="WNetAddConnection2")> _
    Private Shared Function WNetAddConnection2(ByVal netResource As NetResource, _
            ByVal password As String, ByVal username As String, ByVal flags As Integer) As Integer
    End Function

    Private sLastFile As String
    '''<summary>
    '''Обект за доставяне на звука
    '''</summary>
    Public Function Play(ByVal dbpConnection As dbPacket) As dbResult
        ' Stops and clears the player first so that a failed lookup below leaves nothing playing.
        ' The file is found from the packet's Path and Filename; when it is not directly there, it
        ' is looked for according to FilenameFormat. A .vaw result is decrypted to a local .wav
        ' before it is handed to the player.
        Dim sPath As String
        Dim sFile As String
        Dim nResult As Integer
        Dim oNetUseConnection As Object
        Dim oResult As Object

        ' Any runtime error in this method, including exceptions raised inside vawDecrypt, jumps
        ' to ErrHandler and is returned as an UNDERLYING failure.
        On Error GoTo ErrHandler
        If wmp.playState > 1 Then wmp.Ctlcontrols.stop()
        wmp.close()
        wmp.URL = ""
        sPath = CStr(dbpConnection.Value("Path", "\\127.0.0.1\Recordings"))
        sFile = CStr(dbpConnection.Value("Filename"))
        ' The comparison ignores case, so "#demo#" also selects Demo.wav from the application
        ' folder.
        If UCase(sFile) = "#DEMO#" Then
            sPath = My.Application.Info.DirectoryPath
            sFile = "Demo.wav"
        End If
        If IO.File.Exists(IO.Path.Combine(sPath, sFile)) = False Then
            Select Case UCase(dbpConnection.Value("FilenameFormat"))
                Case "CLEARVOX"
                    sFile = Common.FileEnd(sFile)
                    ' A name such as "a-b-c.mp3" gives the parts a, b and c, and the part at index
                    ' 1 or 2 is then tried as a subfolder name. Fewer than three parts is reported
                    ' as NOTAVAILABLE.
                    Dim Parts As String() = sFile.Replace(".mp3", "").Split("-"c)
                    ' Takes the server name from a UNC path: "\\srv\rec" becomes "srv\rec", then
                    ' everything before the first backslash, "srv".
                    Dim ShareName As Object = Mid(sPath, 3)
                    ShareName = Strings.Left(ShareName, InStr(ShareName & "\", "\") - 1)
                    If Parts.Length < 3 Then Return New dbResult("FAILURE", "NOTAVAILABLE", "File '" & sFile & "' cannot be found in '" & sPath & "'")
                    oNetUseConnection = New NetResource
                    oNetUseConnection.Scope = 2
                    oNetUseConnection.ResourceType = 1
                    oNetUseConnection.DisplayType = 3
                    oNetUseConnection.RemoteName = "\\" & ShareName
                    oResult = WNetAddConnection2(oNetUseConnection, "<password>", "<username>", 0)

                    ' sPath is concatenated without a separator, so it must end in a backslash for
                    ' Parts(1) and Parts(2) to act as subfolders. Index 1 is tried before index 2.
                    If Common.Exist(sPath & Parts(1) & "\" & sFile) Then
                        sPath = sPath & Parts(1) & "\" & sFile
                    ElseIf Common.Exist(sPath & Parts(2) & "\" & sFile) Then
                        sPath = sPath & Parts(2) & "\" & sFile
                    End If
                Case Else
                    ' Both the format and the file name are split on "- ". The file piece at the
                    ' same position as the "%1T %2T " format piece, up to its first space, names
                    ' the folder: "123 456 " gives "D123".
                    Dim Parts As String() = dbpConnection.Value("FilenameFormat").ToString().Split(New String() {"- "}, System.StringSplitOptions.None)
                    Dim FileParts As String() = sFile.Split(New String() {"- "}, System.StringSplitOptions.None)
                    ' When the format has no "%1T %2T " piece, IndexOf returns -1, the index
                    ' raises an exception, and control goes to ErrHandler.
                    Dim CallDate As Object = FileParts(System.Array.IndexOf(Parts, "%1T %2T "))
                    sPath = IO.Path.Combine(sPath, "D" + CallDate.Remove(CallDate.IndexOf(" ")))
                    If IO.File.Exists(IO.Path.Combine(sPath, sFile)) = False Then Return New dbResult("FAILURE", "NOTAVAILABLE", "File '" & sFile & "' cannot be found in '" & sPath & "'")
                    sPath = IO.Path.Combine(sPath, sFile)
            End Select
        Else
            sPath = IO.Path.Combine(sPath, sFile)
        End If
        If sPath.EndsWith(".vaw", StringComparison.CurrentCultureIgnoreCase) Then
            ' Only one decrypted temp file is kept. The previous one is removed unless it is the
            ' file about to be played.
            If sLastFile <> "" AndAlso sLastFile <> sPath AndAlso IO.File.Exists(sLastFile) Then IO.File.Delete(sLastFile)

            Dim TempFolder As Object = IO.Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.LocalApplicationData), "Recordings")
            Dim TempName As String = IO.Path.GetFileName(sFile)
            If IO.File.Exists(IO.Path.Combine(TempFolder, TempName)) = False Then
                ' The decrypted copy is written as TempName with ".wav" appended, using the
                ' packet's Password value when one is present. Any nonzero code from vawDecrypt is
                ' returned as a failure.
                nResult = vawDecrypt(sPath, IO.Path.Combine(TempFolder, TempName) & ".wav", CStr(dbpConnection.Value("Password", "passwordpasswordpasswordpassword")))
                If nResult <> 0 Then Return New dbResult("FAILURE", "UNDERLYING", "Decryption error: " & nResult)
            End If
            sPath = IO.Path.Combine(TempFolder, TempName & ".wav")
            ' Remembered so that the next call playing a different .vaw can delete this copy.
            sLastFile = sPath
        End If

        wmp.URL = sPath
        wmp.Ctlcontrols.play()

        Return New dbResult("SUCCESS")

ErrHandler:
        ' DealError receives the error text tagged with the method name.
        DealError(Err.Description & " @ ctlCallPlayer.Play")
        Return New dbResult("FAILURE", "UNDERLYING", Err.Description)
    End Function

    ''' <summary>
    ''' Функция за декриптиране на vaw файлове
    ''' </summary>
    ''' <param name="sVaw">Път до криптирания vaw файл</param>
    ''' <param name="sWav">Път до резултатния wav файл</param>
    ''' <param name="sPwd">Парола</param>
    ''' <returns>0 при успех, отрицателен код при грешка</returns>
    Private Function vawDecrypt(ByVal sVaw As String, ByVal sWav As String, ByVal sPwd As String) As Integer
        ' Copies a RIFF WAVE file, decrypting only the payload of "data" chunks. Each 4096-byte
        ' block of that payload gets a fresh cipher keyed by its block number. Returns 0 on
        ' success; -100 for an empty password, -99 for a short header, -97 when the file is not
        ' RIFF, -96 when it is not WAVE, -98 when the file or folder is missing.
        Dim pwd() As Byte
        Dim buff(4095) As Byte
        Dim cur_chunk As String
        Dim chunk_len As Integer
        Dim data_pos As Long
        Dim bytes_read As Integer
        Dim cipher As Rc4
        Dim doDecrypt As Boolean
        Dim binReader As IO.BinaryReader
        Dim binWriter As IO.BinaryWriter
        Dim i As Integer
        cur_chunk = ""
        chunk_len = 0
        data_pos = 0

        ReDim pwd(0 To sPwd.Length - 1)
        If (sPwd.Length < 1) Then
            Return -100
        End If
        For i = 0 To sPwd.Length - 1
            ' Each character becomes one byte, so a password character above 255 raises an
            ' overflow exception that leaves this function.
            pwd(i) = Convert.ToByte(sPwd(i))
        Next i

        Try
            binReader = New IO.BinaryReader(IO.File.OpenRead(sVaw))
            binWriter = Nothing
            cipher = New Rc4

            ' The 12-byte RIFF header must be "RIFF", a length field, then "WAVE". Early returns
            ' still pass through Finally, which closes the streams.
            bytes_read = binReader.Read(buff, 0, 12)
            If (bytes_read <> 12) Then
                Return -99
            End If
            If System.Text.Encoding.UTF8.GetString(buff, 0, 4) <> "RIFF" Then
                Return -97
            End If
            If System.Text.Encoding.UTF8.GetString(buff, 8, 4) <> "WAVE" Then
                Return -96
            End If
            Console.WriteLine("File format check OK, file is a RIFF WAVE")

            IO.Directory.CreateDirectory(IO.Path.GetDirectoryName(sWav))
            ' File.OpenWrite does not truncate, so an older and longer file would otherwise keep
            ' stale trailing bytes.
            If IO.File.Exists(sWav) Then IO.File.Delete(sWav)
            binWriter = New IO.BinaryWriter(IO.File.OpenWrite(sWav))
            If Not binWriter Is Nothing Then binWriter.Write(buff, 0, 12)

            While binReader.BaseStream.Position < binReader.BaseStream.Length
                bytes_read = binReader.Read(buff, 0, 8)
                If (bytes_read <> 8) Then
                    Console.WriteLine("Incomplete chunk header")
                    Return -99
                End If

                cur_chunk = System.Text.Encoding.UTF8.GetString(buff, 0, 4)
                ' Little-endian length: bytes 10 01 00 00 give 16 + 256 = 272. A top byte of 128
                ' or more overflows Integer and raises an exception that leaves this function.
                chunk_len = buff(4) + (buff(5) * 256) + (buff(6) * 65536) + (buff(7) * 16777216)
                Console.WriteLine("'" & cur_chunk & "' chunk, " & chunk_len & " bytes")

                If (cur_chunk = "data") Then
                    doDecrypt = True
                    ' Marks where the data payload starts, just after its 8-byte header. Block
                    ' numbers below are counted from here.
                    data_pos = binReader.BaseStream.Position
                Else
                    doDecrypt = False
                End If
                ' Chunk headers are always copied unencrypted.
                binWriter.Write(buff, 0, 8)
                While chunk_len > 0
                    bytes_read = binReader.Read(buff, 0, IIf((chunk_len > 4096), 4096, chunk_len))
                    ' A zero-byte read means the chunk is truncated. The rest of it is abandoned,
                    ' and the outer loop stops once the end of the stream is reached.
                    If bytes_read = 0 Then
                        Console.WriteLine("Warning: Failed to read '" + cur_chunk + "' chunk. Processing will continue, but file may be corrupt")
                        Exit While
                    End If
                    chunk_len -= bytes_read
                    If doDecrypt Then
                        Console.WriteLine("Decrypting block " & Convert.ToInt32(((binReader.BaseStream.Position - data_pos) / 4096)))
                        ' The block number is the offset before this read divided by 4096. The
                        ' third full read starts at offset 8192, so 8192 / 4096 gives block 2, and
                        ' a short final read still gets its own block's key.
                        cipher.Rc4InitKey(pwd, Convert.ToInt32(((binReader.BaseStream.Position - data_pos - bytes_read) / 4096)))
                        For i = 0 To bytes_read - 1
                            buff(i) = cipher.Rc4Crypt(buff(i))
                        Next i
                    End If
                    binWriter.Write(buff, 0, bytes_read)
                End While
            End While
        Catch fnfe As IO.FileNotFoundException
            Return -98
        Catch dnfe As IO.DirectoryNotFoundException
            Return -98
        Finally
            If Not binWriter Is Nothing Then binWriter.Close()
            If Not binReader Is Nothing Then binReader.Close()
        End Try
        Return 0
    End Function

    ''' <summary>
    ''' Deletes leftover decrypted .wav files from earlier runs. A file that cannot be deleted, for
    ''' example one still in use, is silently skipped.
    ''' </summary>
    Public Sub New()
        ' This call is required by the designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        Dim TempFolder As String = IO.Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.LocalApplicationData), "Recordings")
        If IO.Directory.Exists(TempFolder) Then
            For Each t In IO.Directory.GetFiles(TempFolder, "*.wav") : Try : IO.File.Delete(t) : Catch : End Try : Next
        End If
    End Sub

End Class

''' <summary>
''' Rc4 класа е модифициран вариант на Rc4 алгоритъма
''' Използва се единствен като част от декриптиращия алгоритъм
''' </summary>
Public Class Rc4
    ''' <summary>
    ''' i and j are the keystream indices, k is the key repeated to 256 bytes, and s is the
    ''' permutation. All of them are rebuilt by Rc4Init.
    ''' </summary>
    Public Const BOX_LENGTH As Integer = 256
    Private i As Integer
    Private j As Integer
    Private k(0 To BOX_LENGTH - 1) As Byte
    Private s(0 To BOX_LENGTH - 1) As Byte

    ''' <summary>
    ''' Връща байт ключ от total ключа, ползва се за криптиране/декриптиране
    ''' </summary>
    ''' <returns>Връщан байт ключ</returns>
    ''' <remarks>Интерно се ползва от функцията Rc4Crypt</remarks>
    Private Function get_next_k() As Byte
        ' One RC4 keystream step: advance i, add s(i) to j, swap s(i) with s(j), and return s at
        ' (s(i) + s(j)) mod 256.
        Me.i = (Me.i + 1) Mod BOX_LENGTH
        Me.j = (Me.j + Me.s(i)) Mod BOX_LENGTH
        get_next_k = Me.s(i)
        Me.s(i) = Me.s(j)
        Me.s(j) = get_next_k
        ' Converting to Integer keeps the sum of two bytes, up to 510, from overflowing Byte
        ' arithmetic.
        get_next_k = Me.s((Convert.ToInt32(Me.s(i)) + Me.s(j)) Mod BOX_LENGTH)
    End Function

    ''' <summary>
    ''' Криптиране/декриптиране на байт
    ''' </summary>
    ''' <param name="x">Байта за криптиране</param>
    ''' <returns>Криптирания байт</returns>
    Public Function Rc4Crypt(ByVal x As Byte) As Byte
        ' XOR with the keystream, so the same call both encrypts and decrypts when the state
        ' starts out the same.
        Rc4Crypt = Convert.ToByte(x Xor Me.get_next_k)
    End Function

    ''' <summary>
    ''' Инициализиране на ключ за криптиране/декриптиране
    ''' </summary>
    ''' <param name="key">Ключ с променлива дължина </param>
    Public Sub Rc4Init(ByVal key As Byte())
        ' The key is repeated to fill 256 bytes. An empty key would divide by zero here, which
        ' vawDecrypt prevents by returning -100.
        For Me.i = 0 To BOX_LENGTH - 1
            Me.k(Me.i) = key(Me.i Mod key.Length)
        Next
        For Me.i = 0 To BOX_LENGTH - 1
            Me.s(Me.i) = Convert.ToByte(Me.i)
        Next
        Me.j = 0
        For Me.i = 0 To BOX_LENGTH - 1
            Me.j = (Me.j + Me.s(Me.i) + Me.k(Me.i)) Mod BOX_LENGTH
            Dim swap As Byte = Me.s(Me.i)
            Me.s(Me.i) = Me.s(Me.j)
            Me.s(Me.j) = swap
        Next
        ' Indices restart at zero so that keystream generation begins from a fresh state after
        ' scheduling.
        Me.i = 0
        Me.j = 0
    End Sub

    ''' <summary>
    ''' Инициализиране на ключ за криптиране/декриптиране
    ''' </summary>
    ''' <param name="key">Ключ с променлива дължина </param>
    ''' <param name="blknum">Номер на блока, кодиран от ключа. Използва се като генератор на ключ</param>
    Public Sub Rc4InitKey(ByVal key As Byte(), ByVal blknum As Integer)
        Dim key2(0 To key.Length - 1) As Byte
        Dim tempstr As String
        ' The block number plus an offset, as lowercase hex, is mixed into the key. Every block
        ' therefore produces a different RC4 state from the same password.
        tempstr = (blknum + 1113765).ToString("x")
        For n As Integer = 0 To key.Length - 1
            ' Each key byte is XORed with a hex character, cycling over the first six characters
            ' of that string.
            key2(n) = CByte(key(n) Xor Convert.ToByte(tempstr.Chars(n Mod 6)))
        Next
        Me.Rc4Init(key2)
    End Sub
End Class
