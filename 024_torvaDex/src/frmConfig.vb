''' <summary>
''' The dialog that Configure shows. Nothing in the suite calls Configure (the settings are edited
''' in 041_UCConfig), so this is only the plain form that Configure needs to build.
''' </summary>
Friend Class frmConfig
    Inherits System.Windows.Forms.Form
End Class
