''' <summary>
''' The configuration dialog that Configure opens on ConfigTemp. No job reaches it (the host never
''' calls Configure), so it is the plain form.
''' </summary>
Public Class frmConfig
    Inherits System.Windows.Forms.Form
End Class
