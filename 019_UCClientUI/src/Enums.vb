' Two enums whose members number implicitly from zero, so SkillGroup equals 4.
#Region "Custom Enums"

Enum Alignments
    LeftAligned
    RightAligned
End Enum

Enum PresenceStyles
    SingleLine
    Status
    ContactName
    Department
    SkillGroup
End Enum

#End Region
