''' <summary>
''' The CSTA operation codes that the driver puts in the function field of an invoke, with the
''' values its sibling drivers use as literals (024, 040).
''' </summary>
Public Enum CstaRequest
    AnswerCallCmd = 2
    ClearCallCmd = 5
    CompleteConferenceCmd = 6
    ConsultationCallCmd = 7
    DeflectCallCmd = 8
    HoldCallCmd = 9
    MakeCallCmd = 10
    DeviceAppearanceKeyReq = 12
    RetrieveCallCmd = 14
    DeviceAppearanceKeyCmd = 15
    CompleteTransferCmd = 16
    SendDtmfToneCmd = 19
    MonitorStartCmd = 71
    MonitorStopCmd = 73
    SnapshotDeviceReq = 74
End Enum

''' <summary>
''' The CSTA device features that QueryDevice asks for and SetFeature sets.
''' </summary>
Public Enum CstaFeature
    None = 0
    DoNotDisturb = 1
    Forwarding = 2
End Enum
