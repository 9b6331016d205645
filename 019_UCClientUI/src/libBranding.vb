' Loads up to two branding objects from files beside the executable and answers image, integer,
' colour and text lookups from them, with fallbacks. LoadBranding fills the shared Branding and
' Branding2 fields, and the Get functions read them, treating Nothing as absent. Lookups made
' before loading therefore return defaults or built-in resources. Branding2 is consulted so that
' it takes precedence. Errors go to DealError, and execution resumes at the next statement.
Option Strict Off
Option Explicit On

Imports UCClient.Interfaces
Public Module libBranding
	Public Branding2 As IBranding = Nothing
	Public Branding As IBranding = Nothing
	''' <summary>
	''' Set True at the end even when "-nobranding" skipped loading or a load failed, so it only
	''' marks that loading ran.
	''' </summary>
	Public BrandingLoaded As Boolean = False
	Public Sub LoadBranding()
		Dim ResourcePath As String
        On Error GoTo ErrorHandler

        'Load resources
        If InStr(Command(), "-nobranding", CompareMethod.Text) = 0 Then
            ResourcePath = My.Application.Info.DirectoryPath & "\Resource.lib"
            If Exist(ResourcePath) Then
                Branding = CType(CreateNetObjectFrom(ResourcePath, "BrandingLib.Branding"), IBranding)
            Else
                ' Dir$ returns only the first matching file name without its folder, so the full
                ' path is rebuilt below; an empty result means no match.
                ResourcePath = Dir$(My.Application.Info.DirectoryPath & "\Branding*.dll")
                If Len(ResourcePath) > 0 Then
                    Branding = CType(CreateNetObjectFrom(My.Application.Info.DirectoryPath & "\" & ResourcePath, "BrandingLib.Branding"), IBranding)
                End If
            End If

            ResourcePath = My.Application.Info.DirectoryPath & "\Resource2.lib"
            If Exist(ResourcePath) Then
                Branding2 = CType(CreateNetObjectFrom(ResourcePath, "BrandingLib.Branding"), IBranding)
            Else
                ResourcePath = My.Application.Info.DirectoryPath & "\Resource2.dll"
                If Exist(ResourcePath) Then
                    Branding2 = CType(CreateNetObjectFrom(ResourcePath, "BrandingLib.Branding"), IBranding)
                End If
            End If

        End If

        BrandingLoaded = True
        Exit Sub

ErrorHandler:
        DealError(Err.Description & "  @  libBranding.LoadBranding")
        ' Resume Next continues after the failing statement, so a failed primary load still lets
        ' the secondary load be tried.
        Resume Next
	End Sub

	Public Function GetBrandingImage(ByVal sName As String) As System.Drawing.Image
		Dim Obj As Object
        On Error GoTo ErrorHandler
        Obj = Nothing

        If Len(sName) = 0 Then
            Return My.Resources.Blank1
        End If

        ' Order is Branding2, then Branding, then embedded resources with spaces stripped, e.g.
        ' "Log In" looks up "LogIn".
        If Not (Branding2 Is Nothing) Then
            Obj = Branding2.GetImage(sName, Nothing)
        End If

        If Not Obj Is Nothing Then
            Return CType(Obj, Bitmap)
        End If

        If Not (Branding Is Nothing) Then
            Obj = Branding.GetImage(sName, Nothing)
        End If

        If Not Obj Is Nothing Then
            Return CType(Obj, Bitmap)
        End If

        Obj = My.Resources.ResourceManager.GetObject(Replace(sName, " ", ""))

        Return CType(Obj, Bitmap)

ErrorHandler:
        DealError(Err.Description & "  @  libBranding.GetBrandingImage")
        Resume Next
	End Function

	Public Function GetBrandingInteger(ByVal sName As String, Optional ByVal iDefault As Integer = 0) As Integer
        On Error GoTo ErrorHandler
        If Not (Branding Is Nothing) Then
            ' Each source gets the previous result as its default, so a value from Branding2
            ' overrides Branding, and the caller's default survives only if neither changes it.
            iDefault = Branding.GetInteger(sName, iDefault)
        End If

        If Not (Branding2 Is Nothing) Then
            iDefault = Branding2.GetInteger(sName, iDefault)
        End If

        Return iDefault

ErrorHandler:
        DealError(Err.Description & "  @  libBranding.GetBrandingInteger")
        Resume Next
	End Function

	Public Function GetBrandingColor(ByVal sName As String, ByVal cDefault As System.Drawing.Color) As System.Drawing.Color
        On Error GoTo ErrorHandler
        If Not (Branding Is Nothing) Then
            ' Same chaining as the integer lookup, with Branding2 asked last.
            cDefault = Branding.GetColor(sName, cDefault)
        End If

        If Not (Branding2 Is Nothing) Then
            cDefault = Branding2.GetColor(sName, cDefault)
        End If

        Return cDefault

ErrorHandler:
        DealError(Err.Description & "  @  libBranding.GetBrandingColor")
        Resume Next
	End Function

	Public Function GetBrandingText(ByVal sName As String, Optional ByVal sDefault As String = "") As String
        On Error GoTo ErrorHandler
        If Not (Branding Is Nothing) Then
            ' Same chaining again; an omitted default starts the chain with an empty string.
            sDefault = Branding.GetText(sName, sDefault)
        End If

        If Not (Branding2 Is Nothing) Then
            sDefault = Branding2.GetText(sName, sDefault)
        End If

        Return sDefault

ErrorHandler:
        DealError(Err.Description & "  @  libBranding.GetBrandingText")
        Resume Next
	End Function
End Module
