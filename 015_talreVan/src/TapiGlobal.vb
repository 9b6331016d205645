' Declares one public byte buffer that code anywhere in the project can reach.
Imports System.Threading.Thread
Imports torviniaLibrary
Imports System.Drawing.Color
Imports UCClient

Module TapiGlobal
    ''' <summary>
    ''' The VB upper bound of 1024 allocates 1025 bytes, indices 0 through 1024.
    ''' </summary>
    Public m_ShoretelData() As Byte = New Byte(1024) {}
End Module
