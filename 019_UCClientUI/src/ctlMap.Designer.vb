<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Public Class ctlMap
    Inherits System.Windows.Forms.WebBrowser

End Class
