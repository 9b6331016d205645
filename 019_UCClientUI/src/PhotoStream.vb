' Exposes a System.Drawing image to COM as a read-only IStream. The image is encoded to a byte
' array on the first Read. Each later Read hands out the next chunk of that array until it runs
' out.
Imports System.Runtime.InteropServices.ComTypes
Class PhotoStream
    Implements IStream
    ''' <summary>
    ''' Held from construction. Because encoding waits for the first Read, changes made to the image
    ''' before then are included in the bytes.
    ''' </summary>
    Private m_Image As Image
    ''' <summary>
    ''' Offset of the next byte to hand out. It only grows, by each Read's copied count, and never
    ''' exceeds m_Bytes.Length.
    ''' </summary>
    Private m_Position As Integer
    Private m_Bytes() As Byte

    Sub New(ByVal _Image As Image)
        m_Image = _Image
    End Sub

    Public Sub Clone(ByRef ppstm As System.Runtime.InteropServices.ComTypes.IStream) Implements System.Runtime.InteropServices.ComTypes.IStream.Clone
    End Sub

    Public Sub Commit(ByVal grfCommitFlags As Integer) Implements System.Runtime.InteropServices.ComTypes.IStream.Commit
    End Sub

    Public Sub CopyTo(ByVal pstm As System.Runtime.InteropServices.ComTypes.IStream, ByVal cb As Long, ByVal pcbRead As System.IntPtr, ByVal pcbWritten As System.IntPtr) Implements System.Runtime.InteropServices.ComTypes.IStream.CopyTo
    End Sub

    Public Sub LockRegion(ByVal libOffset As Long, ByVal cb As Long, ByVal dwLockType As Integer) Implements System.Runtime.InteropServices.ComTypes.IStream.LockRegion
    End Sub

    ''' <summary>
    ''' The first call encodes the image once; each call copies up to cb bytes, from the current
    ''' position, into pv starting at index 0. The position then advances by the number of bytes copied.
    ''' </summary>
    Public Sub Read(ByVal pv() As Byte, ByVal cb As Integer, ByVal pcbRead As System.IntPtr) Implements System.Runtime.InteropServices.ComTypes.IStream.Read
        If m_Bytes Is Nothing Then m_Bytes = CType(New ImageConverter().ConvertTo(m_Image, GetType(Byte())), Byte())
        ' Clamps to what is left: with 1000 encoded bytes and a cb of 4096, the first Read copies
        ' 1000 and a later Read copies 0, which reports the end of the data.
        Dim count As Integer = Math.Min(cb, m_Bytes.Length - m_Position)
        ' pv must hold at least count bytes from index 0; otherwise Array.Copy throws and the
        ' position stays unchanged.
        Array.Copy(m_Bytes, m_Position, pv, 0, count)
        m_Position += count
        ' Reports the number of bytes copied as the count read.
        If pcbRead <> System.IntPtr.Zero Then Runtime.InteropServices.Marshal.WriteInt32(pcbRead, count)
    End Sub

    Public Sub Revert() Implements System.Runtime.InteropServices.ComTypes.IStream.Revert
    End Sub

    Public Sub Seek(ByVal dlibMove As Long, ByVal dwOrigin As Integer, ByVal plibNewPosition As System.IntPtr) Implements System.Runtime.InteropServices.ComTypes.IStream.Seek
    End Sub

    Public Sub SetSize(ByVal libNewSize As Long) Implements System.Runtime.InteropServices.ComTypes.IStream.SetSize
    End Sub

    Public Sub Stat(ByRef pstatstg As System.Runtime.InteropServices.ComTypes.STATSTG, ByVal grfStatFlag As Integer) Implements System.Runtime.InteropServices.ComTypes.IStream.Stat
    End Sub

    Public Sub UnlockRegion(ByVal libOffset As Long, ByVal cb As Long, ByVal dwLockType As Integer) Implements System.Runtime.InteropServices.ComTypes.IStream.UnlockRegion
    End Sub

    Public Sub Write(ByVal pv() As Byte, ByVal cb As Integer, ByVal pcbWritten As System.IntPtr) Implements System.Runtime.InteropServices.ComTypes.IStream.Write
    End Sub

End Class
