MustInherit Public Class dbBase
  Inherits dbPacket


#Region "New functions"
  Public Sub New(sType As String)
    MyBase.New(sType)   ' Create the base packet (in its own Class file)  
  End Sub
#End Region

#Region "Properties within both dbUser and dbEntities"

  ' normally we are saving a Set full of changes, but not reading one.
  Protected m_Set As Boolean = True   ' used during setting any items of data.


#End Region

#Region "Public Functions"

#Region "ToString"
  Public Overrides Function ToString() As String
    On Error GoTo PROC_ERR
    Dim RetVal As String

    ' Only when m_Set is True does ToString give the packet's OuterXml. When m_Set is False it
    ' returns an empty string.
    If m_Set Then
      RetVal = OuterXml
    Else
      RetVal = ""
    End If

    Return RetVal
PROC_ERR:
    DealError(Err.Description & "  @  dbBase.ToString")
    Resume Next
  End Function
#End Region

#End Region
End Class
