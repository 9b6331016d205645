Imports CstaPbx.Ber

''' <summary>The drivers' own BER readers (an element longer than 127 bytes has a long-form length) and writers.</summary>
Public Class CstaParseTests
    Private Shared ReadOnly LongName As New String("x"c, 200)

    <Fact> Public Sub SiemensAndSolvimexReadLongLengths()
        ' A Delivered event report for monitor 7 whose calling device is 200 characters long (&H81 &HC8).
        Dim s9 As String = Tlv(&HA1, Num(2, 1) & Num(2, 21) & Tlv(&H30, Num(&H55, 7, 2) & Tlv(&HA0, Tlv(&HA4, Tlv(&H63, Tlv(&H80, "202")) & Tlv(&H61, Tlv(&H80, LongName))))))
        Dim p As dbPacket = torviniaSiemens.Csta.ParseCsta(&HA1, s9)
        Assert.Equal("RINGING", p.Value("Event"))
        Assert.Equal("7", p.Value("Monitor"))
        Assert.Equal(LongName, p.Value("CallerTel"))
        Assert.Equal("202", p.Value("SubjectTel"))

        Dim s18 As String = Tlv(&HA1, Num(2, 1) & Num(2, 21) & Tlv(&H30, Num(&H55, 7, 2) & Tlv(&HA0, Tlv(&HA3, Tlv(&H63, Tlv(&H80, "202")) & Tlv(&H61, Tlv(&H80, LongName))))))
        p = torviniaSolvimex.Csta.ParseCsta(s18)
        Assert.Equal("RINGING", p.Value("Event"))
        Assert.Equal("7", p.Value("Monitor"))
        Assert.Equal(LongName, p.Value("CallerTel"))
        Assert.Equal("202", p.Value("SubjectDevice"))
    End Sub

    <Fact> Public Sub TorvaDexNamesAnUnlistedLeafAfterANamedOneUnderItsStemOnce()
        ' A snapshot response whose calling device holds its number, then its name as an IA5 string.
        Dim s24 As String = Tlv(&HA2, Num(2, 1) & Tlv(&H30, Num(2, &H4A) & Tlv(&H61, Tlv(&H80, "202") & Tlv(&H16, "Anna"))))
        Dim p As dbPacket = torvaDex.Csta.ParseCsta(&HA2, s24)
        Assert.Equal("202", p.Value("CallerTel"))
        Assert.Equal("Anna", p.Value("CallerTel2"))
    End Sub

    <Fact> Public Sub SiemensAndTorvaDexPackAnIntegerAbove127WithALeadingZero()
        ' Invoke id 200: C8 alone would read as -56 at the switch.
        Assert.Equal(ChrW(2) & ChrW(2) & ChrW(0) & ChrW(200), torviniaSiemens.Csta.csPack(2, 200, 0))
        Assert.Equal(ChrW(2) & ChrW(2) & ChrW(0) & ChrW(200), torvaDex.Csta.csPack(2, 200))
    End Sub

    <Fact> Public Sub SolvimexReadsTheTimeAsDayMonthYearOnAMonthFirstMachine()
        Dim xCulture As Globalization.CultureInfo = Threading.Thread.CurrentThread.CurrentCulture
        Threading.Thread.CurrentThread.CurrentCulture = New Globalization.CultureInfo("en-US")
        Try
            ' A Delivered event report sent on 17 January 2025 at 10:30 (YYMMDDhhmmss).
            Dim s18 As String = Tlv(&HA1, Num(2, 1) & Num(2, 21) & Tlv(&H30, Num(&H55, 7, 2) & Tlv(&HA0, Tlv(&HA3, Tlv(&H63, Tlv(&H80, "202")) & Tlv(&H17, "250117103000")))))
            Dim p As dbPacket = torviniaSolvimex.Csta.ParseCsta(s18)
            Assert.Equal(New Date(2025, 1, 17, 10, 30, 0), CDate(p.Value("Time")))
        Finally
            Threading.Thread.CurrentThread.CurrentCulture = xCulture
        End Try
    End Sub
End Class
