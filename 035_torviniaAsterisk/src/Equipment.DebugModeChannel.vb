' Exposes the equipment's debug level through the IEquipment interface and defines the record kept
' for each call channel. Setting the level also fixes the log folder beside the application and
' creates it if it is missing.
Imports UCClient.modLanguage
Partial Public Class Equipment
    Implements UCClient.Interfaces.IEquipment

    Public Property DebugMode() As Integer Implements UCClient.Interfaces.IEquipment.DebugMode
        Get
            Return m_Debug
        End Get
        Set(ByVal value As Integer)
            m_Debug = value
            m_DebugDir = My.Application.Info.DirectoryPath & "\Log\"
            ' Errors from creating the folder are ignored, so the setter still completes when the
            ' folder cannot be made.
            On Error Resume Next
            If Not My.Computer.FileSystem.DirectoryExists(m_DebugDir) Then MkDir(m_DebugDir)
        End Set
    End Property

    Friend Class Channel
        ''' <summary>
        ''' Each Channel gets its own Id and Start time when it is constructed.
        ''' </summary>
        Friend Id As String = Common.GetGuid(False)
        Friend Device As String
        Friend ChannelId As String
        Friend State As String
        Friend Start As Date = Now
        Friend Outbound As Boolean
        Friend CallerTel As String
        Friend UniqueId As String
        Friend OtherUniqueId As String
        Friend OtherId As String
        Friend OtherTel As String
        Friend OppositeHeld As String
    End Class
End Class
