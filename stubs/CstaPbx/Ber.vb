' Stand-in PBX (stubs/CstaPbx): a CSTA switch on 127.0.0.1 for the CSTA drivers (009, 018, 024, 040),
' which can't reach a real PBX here. This file: the BER pieces it needs. Strings carry one byte per
' character, as the drivers' own Csta modules do.

''' <summary>One BER element: its tag and its content, whose children Parse reads on demand.</summary>
Public Class Element
    Public Tag As Integer
    Public Value As String

    Public ReadOnly Property Children As List(Of Element)
        Get
            Return Ber.Parse(Value)
        End Get
    End Property

    ''' <summary>The first element below this one, at any depth, with the tag, or Nothing.</summary>
    Public Function Find(ByVal iTag As Integer) As Element
        If Tag And &H20 Then
            For Each e As Element In Children
                If e.Tag = iTag Then Return e
                Dim f As Element = e.Find(iTag)
                If f IsNot Nothing Then Return f
            Next
        End If
        Return Nothing
    End Function

    ''' <summary>The primitive elements below this one, depth first.</summary>
    Public Function Leaves() As List(Of Element)
        Dim l As New List(Of Element)
        For Each e As Element In Children
            If e.Tag And &H20 Then l.AddRange(e.Leaves()) Else l.Add(e)
        Next
        Return l
    End Function
End Class

Public Module Ber

    ''' <summary>Tag, length (short form, or &amp;H81/&amp;H82 long form), value.</summary>
    Public Function Tlv(ByVal iTag As Integer, ByVal sValue As String) As String
        Dim n As Integer = Len(sValue)
        If n < 128 Then Return ChrW(iTag) & ChrW(n) & sValue
        If n < 256 Then Return ChrW(iTag) & ChrW(&H81) & ChrW(n) & sValue
        Return ChrW(iTag) & ChrW(&H82) & ChrW(n \ 256) & ChrW(n Mod 256) & sValue
    End Function

    ''' <summary>An integer, big-endian in the fewest bytes (at least iSize).</summary>
    Public Function Num(ByVal iTag As Integer, ByVal lValue As Long, Optional ByVal iSize As Integer = 1) As String
        Dim s As String = ""
        Do
            s = ChrW(CInt(lValue And 255)) & s
            lValue >>= 8
        Loop While lValue > 0 Or Len(s) < iSize
        Return Tlv(iTag, s)
    End Function

    Public Function ToLong(ByVal s As String) As Long
        Dim l As Long = 0
        For Each c As Char In s
            l = l * 256 + AscW(c)
        Next
        Return l
    End Function

    ''' <summary>Splits s into its elements; a cut-off element ends the list.</summary>
    Public Function Parse(ByVal s As String) As List(Of Element)
        Dim l As New List(Of Element), p As Integer = 0, n As Integer
        Do While p + 2 <= Len(s)
            Dim e As New Element With {.Tag = AscW(s(p))}
            n = AscW(s(p + 1))
            p += 2
            If n = &H81 Or n = &H82 Then
                Dim k As Integer = n - &H80
                If p + k > Len(s) Then Exit Do
                n = CInt(ToLong(s.Substring(p, k)))
                p += k
            End If
            If p + n > Len(s) Then Exit Do
            e.Value = s.Substring(p, n)
            p += n
            l.Add(e)
        Loop
        Return l
    End Function

    ''' <summary>The length of the first whole element in s, header included, or 0 while it is incomplete.</summary>
    Public Function FrameLength(ByVal s As String) As Integer
        If Len(s) < 2 Then Return 0
        Dim n As Integer = AscW(s(1)), h As Integer = 2
        If n = &H81 Or n = &H82 Then
            h += n - &H80
            If Len(s) < h Then Return 0
            n = CInt(ToLong(s.Substring(2, h - 2)))
        End If
        Return If(Len(s) >= h + n, h + n, 0)
    End Function
End Module
