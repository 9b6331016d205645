Imports System.Collections.Concurrent
Imports Xunit

''' <summary>
''' Drives a PBX driver through IEquipment as the telephony host does, against the stand-in PBX of
''' stubs/PbxApi, and keeps the events the driver raises.
''' </summary>
Public Class EquipmentProbe
    Public ReadOnly Equipment As Interfaces.IEquipment
    Private ReadOnly Events As New BlockingCollection(Of dbPacket)
    Private ReadOnly Seen As New List(Of dbPacket)

    Public Sub New(oEquipment As Interfaces.IEquipment, ParamArray aConfig() As String)
        Environment.SetEnvironmentVariable("PBX_STANDIN_CONF", IO.Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "..", "stubs", "PbxApi", "pbx-standin.conf"))
        Equipment = oEquipment
        AddHandler Equipment.EquipmentEvent, Sub(p) Events.Add(p)
        Dim Config As New dbPacket("Config")
        For Each s As String In aConfig
            Config.Value(Left(s, InStr(s, "=") - 1)) = Mid(s, InStr(s, "=") + 1)
        Next
        Equipment.Initialize(Config)
    End Sub

    ''' <summary>
    ''' Waits up to 5 s for an event of the entity and event name whose values hold each "key=value";
    ''' earlier events that do not fit are kept for later waits.
    ''' </summary>
    Public Function WaitFor(sEntity As String, sEvent As String, ParamArray aValues() As String) As dbPacket
        Dim Until As Date = Now.AddSeconds(5)
        Do
            For Each p As dbPacket In Seen
                If Fits(p, sEntity, sEvent, aValues) Then Seen.Remove(p) : Return p
            Next
            Dim e As dbPacket = Nothing
            If Not Events.TryTake(e, 100) Then
                If Now > Until Then Exit Do
                Continue Do
            End If
            Seen.Add(e)
        Loop
        Assert.Fail("No " & sEntity & " " & sEvent & " " & String.Join(",", aValues) & " among: " & String.Join(vbLf, Seen.Select(Function(p) p.OuterXml)))
        Return Nothing
    End Function

    Private Shared Function Fits(p As dbPacket, sEntity As String, sEvent As String, aValues() As String) As Boolean
        If p.Value("Entity") <> sEntity OrElse p.Value("Event") <> sEvent Then Return False
        For Each s As String In aValues
            If p.Value(Left(s, InStr(s, "=") - 1)) <> Mid(s, InStr(s, "=") + 1) Then Return False
        Next
        Return True
    End Function

    ''' <summary>
    ''' A connection command as the host sends it: "Command=Answer", "Connection=202-1", ...
    ''' </summary>
    Public Function Command(ParamArray aValues() As String) As dbResult
        Dim p As New dbPacket("Packet")
        For Each s As String In aValues
            p.Value(Left(s, InStr(s, "=") - 1)) = Mid(s, InStr(s, "=") + 1)
        Next
        Return Equipment.ConnectionCommand(p)
    End Function
End Class
