''' <summary>
''' Numeric section codes (255, 36) and chapter codes (1, 2), kept together in one enumeration.
''' </summary>
Public Enum OfficeServPages
    SECTION_LOGIN = &HFF
    SECTION_PORT_CONFIG = &H24

    CHAPTER_PORT_INFORMATION = &H1
    CHAPTER_PORT_COMMON_DATA = &H2
End Enum
