' Loads up to two branding libraries from the application folder into shared module fields, then
' answers image, integer, color and text lookups from them. LoadBranding must run first; until
' then both fields are Nothing and each lookup falls back to its default or the built-in
' resources. For integers, colors and texts, Branding is asked before Branding2, so Branding2 gets
' the last word. For images, Branding2 is asked first and the first non-Nothing result is used.
' Errors go to Common.DealError and execution resumes at the next statement.
Option Strict Off
Option Explicit On

Module libBranding
    Public Branding2 As UCClient.Interfaces.IBranding = Nothing
    Public Branding As UCClient.Interfaces.IBranding = Nothing
    Public BrandingLoaded As Boolean = False
    Public Sub LoadBranding()

        On Error GoTo dErr

        ' The "-nobranding" switch is matched case-insensitively anywhere in the command line.
        ' When it is present neither library loads, but BrandingLoaded is still set to True.
        If InStr(Command(), "-nobranding", CompareMethod.Text) = 0 Then

            Dim sPath As String = My.Application.Info.DirectoryPath & "\Resource.lib"

            If Common.Exist(sPath) Then
                Branding = Common.CreateNetObjectFrom(sPath, "BrandingLib.Branding")
            Else
                ' Dir returns only the first file name that matches, so with several Branding*.dll
                ' files just one is used. It returns a bare name, which is why the folder is
                ' prepended again below.
                sPath = Dir(My.Application.Info.DirectoryPath & "\Branding*.dll")
                If Len(sPath) > 0 Then
                    Branding = Common.CreateNetObjectFrom(My.Application.Info.DirectoryPath & "\" & sPath, "BrandingLib.Branding")
                End If
            End If

            sPath = My.Application.Info.DirectoryPath & "\Resource2.lib"

            If Common.Exist(sPath) Then
                Branding2 = Common.CreateNetObjectFrom(sPath, "BrandingLib.Branding")
            Else
                sPath = My.Application.Info.DirectoryPath & "\Resource2.dll"
                If Common.Exist(sPath) Then
                    Branding2 = Common.CreateNetObjectFrom(sPath, "BrandingLib.Branding")
                End If
            End If
        End If

        ' This is reached even after a load error, because Resume Next continues past the failing
        ' statement.
        BrandingLoaded = True

        Exit Sub
dErr:
        Call Common.DealError(Err.Description & "  @  libBranding.LoadBranding")
        Resume Next
    End Sub
    Public Function GetBrandingImage(sName As String) As Image

        On Error GoTo dErr

        Dim o As Object = Nothing

        If Len(sName) = 0 Then
            ' An empty name returns the blank image without consulting either library.
            Return My.Resources.Blank1
        End If

        If Branding2 IsNot Nothing Then
            o = Branding2.GetImage(sName, Nothing)
        End If

        If o IsNot Nothing Then
            Return CType(o, Bitmap)
        End If

        If Branding IsNot Nothing Then
            o = Branding.GetImage(sName, Nothing)
        End If
        If o IsNot Nothing Then
            Return CType(o, Bitmap)
        End If

        ' Spaces are stripped before the built-in lookup, so "Save As" looks up "SaveAs". If no
        ' resource matches, the result is Nothing.
        o = My.Resources.ResourceManager.GetObject(Replace(sName, " ", ""))

        Return CType(o, Bitmap)

        Exit Function
dErr:
        Call Common.DealError(Err.Description & "  @  libBranding.GetBrandingImage")
        Resume Next
    End Function


    Public Function GetBrandingInteger(sName As String, iDefault As Integer) As Integer

        On Error GoTo dErr

        If Branding IsNot Nothing Then
            ' Each library is handed the running value as its default. With iDefault 5, the call
            ' returns 5 unless a library supplies something else, and Branding2's answer is
            ' applied last.
            iDefault = Branding.GetInteger(sName, iDefault)
        End If

        If Branding2 IsNot Nothing Then
            iDefault = Branding2.GetInteger(sName, iDefault)
        End If

        Return iDefault
        Exit Function
dErr:
        Call Common.DealError(Err.Description & "  @  libBranding.GetBrandingInteger")
        Resume Next
    End Function
    Public Function GetBrandingColor(sName As String, cDefault As Drawing.Color) As Drawing.Color

        On Error GoTo dErr

        If Branding IsNot Nothing Then
            ' The same chaining as for integers applies here, so Branding2's color is applied
            ' after Branding's.
            cDefault = Branding.GetColor(sName, cDefault)
        End If

        If Branding2 IsNot Nothing Then
            cDefault = Branding2.GetColor(sName, cDefault)
        End If

        Return cDefault

        Exit Function
dErr:
        Call Common.DealError(Err.Description & "  @  libBranding.GetBrandingColor")
        Resume Next
    End Function

    Public Function GetBrandingText(sName As String, sDefault As String) As String

        On Error GoTo dErr

        If Branding IsNot Nothing Then
            ' The same chaining applies to texts: Branding2 receives Branding's result as its
            ' default.
            sDefault = Branding.GetText(sName, sDefault)
        End If
        If Branding2 IsNot Nothing Then
            sDefault = Branding2.GetText(sName, sDefault)
        End If

        Return sDefault
        Exit Function
dErr:
        Call Common.DealError(Err.Description & "  @  libBranding.GetBrandingText")
        Resume Next
    End Function

End Module
