Imports System.Collections.Concurrent
Imports Xunit

''' <summary>
''' A TAPI driver loaded as the telephony service loads it (torvinia&lt;PbxType&gt;.dll beside the
''' program, class torvinia&lt;PbxType&gt;.Equipment), over the stand-in TAPI of stubs/Tapi with the
''' lines given; it keeps the packets the driver raises. One stand-in switch per process.
''' </summary>
Public Class TapiProbe
    Public ReadOnly Equipment As Interfaces.IEquipment
    Private ReadOnly Events As New BlockingCollection(Of dbPacket)
    Private ReadOnly Seen As New List(Of dbPacket)

    Public Sub New(sPbxType As String, sLines As String, ParamArray aConfig() As String)
        Environment.SetEnvironmentVariable("TAPI_STANDIN_LINES", sLines)
        Equipment = CreateNetObjectFrom("torvinia" & sPbxType & ".dll", "torvinia" & sPbxType & ".Equipment")
        AddHandler Equipment.EquipmentEvent, Sub(p) Events.Add(p)
        Equipment.Initialize(Values("Config", aConfig))
    End Sub

    Public Shared Function Values(sName As String, aValues() As String) As dbPacket
        Dim p As New dbPacket(sName)
        For Each s As String In aValues
            p.Value(Left(s, InStr(s, "=") - 1)) = Mid(s, InStr(s, "=") + 1)
        Next
        Return p
    End Function

    ''' <summary>
    ''' Waits up to 15 s for a packet of the entity and event whose values hold each "key=value";
    ''' the packets that do not fit stay for later waits.
    ''' </summary>
    Public Function WaitFor(sEntity As String, sEvent As String, ParamArray aValues() As String) As dbPacket
        Dim Until As Date = Now.AddSeconds(15)
        Do
            For Each p As dbPacket In Seen
                If p.Value("Entity") = sEntity AndAlso p.Value("Event") = sEvent AndAlso
                    aValues.All(Function(s) p.Value(Left(s, InStr(s, "=") - 1)) = Mid(s, InStr(s, "=") + 1)) Then
                    Seen.Remove(p)
                    Return p
                End If
            Next
            Dim e As dbPacket = Nothing
            If Events.TryTake(e, 100) Then Seen.Add(e) Else If Now > Until Then Exit Do
        Loop
        Assert.Fail("No " & sEntity & " " & sEvent & " " & String.Join(",", aValues) & " among: " & String.Join(vbLf, Seen.Select(Function(p) p.OuterXml)))
        Return Nothing
    End Function

    ''' <summary>A connection command as the host passes it on: "Command=Answer", "Connection=...".</summary>
    Public Function Command(ParamArray aValues() As String) As dbResult
        Return Equipment.ConnectionCommand(Values("Packet", aValues))
    End Function

    Public Function Feature(ParamArray aValues() As String) As dbResult
        Return Equipment.FeatureCommand(Values("Packet", aValues))
    End Function
End Class
