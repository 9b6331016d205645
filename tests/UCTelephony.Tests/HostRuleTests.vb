Imports UCClient
Imports UCTelephony

''' <summary>The host's own rules: the dialable number it makes of a destination, and the driver it loads for a PbxType.</summary>
Public Class HostRuleTests

    ''' <summary>An equipment as the host sets it up from its config (a PbxType without a driver).</summary>
    Private Shared Function Host(ByVal sCountry As String, ByVal sArea As String, ByVal sInternational As String, ByVal sStd As String, ByVal sRule As String, Optional ByVal sLocalAreas As String = "") As EquipmentHost
        Dim c As New dbPacket("Equipment", "Id=E0,PbxType=Nosuch,TrunkAccess=9,LocationCountry=" & sCountry & ",Location=" & sArea)
        c.Value("LocalAreas") = sLocalAreas
        c.Value("LocationArea\Country\InternationalAccess") = sInternational
        c.Value("LocationArea\Country\StdAccess") = sStd
        c.Value("LocationArea\Area\DialingRule") = sRule
        Dim eq As New EquipmentHost
        eq.Initalize(c)
        Return eq
    End Function

    <Fact> Public Sub ExternalNumbersGetTheirAccessCodes()
        Dim eq As EquipmentHost = Host("44", "020", "00", "0", "")
        Assert.Equal("201", ExternalNo("201", eq))
        Assert.Equal("*72", ExternalNo("*72", eq))
        ' The own country's international form comes back national, then the trunk code goes in front.
        Assert.Equal("902079460000", ExternalNo("+44 20 7946 0000", eq))
        Assert.Equal("90033144556677", ExternalNo("+33144556677", eq))
        ' What follows ";" is kept as it is.
        Assert.Equal("902079460000;12", ExternalNo("02079460000;12", eq))
        ' Dialling rule L drops the own area code.
        eq.DialingRule = "L"
        Assert.Equal("97946000", ExternalNo("0207946000", eq))
    End Sub

    <Fact> Public Sub IgnorePlusKeepsThePostDialDigits()
        Dim eq As EquipmentHost = Host("44", "020", "00", "0", "")
        IgnorePlus = True
        Try
            Assert.Equal("+442079460000;12", ExternalNo("+442079460000;12", eq))
        Finally
            IgnorePlus = False
        End Try
    End Sub

    <Fact> Public Sub NorthAmericanNumbersFollowTheLocalAreas()
        Dim eq As EquipmentHost = Host("1", "212", "011", "", "7", "212, 646x")
        Assert.Equal("95550100", ExternalNo("6465550100", eq))
        Assert.Equal("913125550100", ExternalNo("3125550100", eq))
        Assert.Equal("913125550100", ExternalNo("93125550100", eq))
        ' Without local areas, the area code decides with the first letter of the dialling rule.
        eq = Host("1", "212", "011", "", "7")
        Assert.Equal("95550100", ExternalNo("2125550100", eq))
        Assert.Equal("913125550100", ExternalNo("3125550100", eq))
    End Sub

    <Fact> Public Sub PbxTypeChoosesTheDriver()
        CurrPath = AppDomain.CurrentDomain.BaseDirectory.TrimEnd(IO.Path.DirectorySeparatorChar) & IO.Path.DirectorySeparatorChar
        For Each kv In New Dictionary(Of String, String) From {
            {"Demo v2", "torviniaDemo.Equipment"}, {"CSTA2", "torvaDex.Equipment"}, {"SamsungSCME", "dorvaRoSCME.Equipment"}, {"Nosuch", ""}}
            Dim eq As New EquipmentHost
            eq.Initalize(New dbPacket("Equipment", "Id=E1,Ip=127.0.0.1:1,PbxType=" & kv.Key))
            Assert.Equal(kv.Value, If(eq.Equipment Is Nothing, "", eq.Equipment.GetType().FullName))
            If eq.Equipment IsNot Nothing Then eq.Equipment.Disconnect()
        Next
    End Sub

    <Fact> Public Sub DemoGeneratorStopsAtDisconnect()
        Dim d As Interfaces.IEquipment = CType(Activator.CreateInstanceFrom(IO.Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "torviniaDemo.dll"), "torviniaDemo.Equipment").Unwrap(), Interfaces.IEquipment)
        Dim n As Integer = 0
        AddHandler d.EquipmentEvent, Sub(p) If UCase(p.Value("Entity")) = "CONNECTION" Then Threading.Interlocked.Increment(n)
        d.Initialize(New dbPacket("Equipment", "Id=E2,PbxType=Demo,UseGenerator=1,Step=1000"))
        d.Connect()
        For Each s As String In {"201", "202", "203", "204"}
            d.Monitor(s, "DE", "")
        Next
        For i As Integer = 1 To 100
            If n > 0 Then Exit For
            Threading.Thread.Sleep(100)
        Next
        Assert.True(n > 0)
        d.Disconnect()
        Threading.Thread.Sleep(500)
        Dim iAfter As Integer = n
        ' A running generator would answer or clear the call it made within 10 s, and make others.
        Threading.Thread.Sleep(11000)
        Assert.Equal(iAfter, n)
    End Sub
End Class
