' The settings loader that 019's Initialize calls by the settings file's name (branding SettingsName).
Partial Public Module Common
  Public Sub LoadSettingsFile(sName As String)
    LoadSettings(sName)
  End Sub
End Module
