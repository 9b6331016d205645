' Rebuilds the PBX settings area of the main form each time the selection in pbxType changes. It
' first hides every optional panel and restores default captions, sizes and tags. A single Select
' Case on the upper-cased selection text then shows the fields that model needs, relabels some of
' them and sets the explanation text. The same branch picks a driver tag for pbxType.Tag, a notes
' tag for lnkNotes.Tag and a comma-separated code list. After the branch, tenant and branding
' settings can hide more panels, the code list is stored in lConfig.Tag and pbxButtons is enabled.
' A runtime error in any statement is reported through DealError and that statement is skipped.
Imports UCBase
Imports UCEnvironmentBase

Partial Public Class frmMain
    Inherits Form

    ''' <summary>
    ''' Runs on every selection change, so it rebuilds the whole layout from defaults rather than
    ''' adjusting the previous one. Its inputs are pbxType.Text, gBeta, gTenantId, pbxMUX.Tag and
    ''' branding lookups. It returns nothing. Its results are panel visibility, label captions,
    ''' explanation text, some checkbox states, pbxIP text in two branches, and the Tag values on
    ''' pbxType, lnkNotes and lConfig.
    ''' </summary>
    Private Sub pbxType_SelectedIndexChanged(sender As Object, e As EventArgs) Handles pbxType.SelectedIndexChanged
        ' Check for errors
        On Error GoTo err_Error
        ' Jumps past the error trap so the trap runs only when a statement below raises an error
        ' while On Error GoTo is active.
        GoTo step_2

        ' Error Trap
err_Error:
        ' The report is the error description with the handler name appended. For example, a
        ' description "X" becomes "X  @  pbxType_SelectedIndexChanged".
        DealError(Err.Description & "  @  pbxType_SelectedIndexChanged")
        ' Resume Next continues at the statement after the one that failed. One failing assignment
        ' therefore does not abandon the rest of the layout, and every later panel, caption and
        ' tag is still applied.
        Resume Next


        ' --------------------------------------------------
        ' Reset display objects
        ' --------------------------------------------------
step_2:
        ' Defaults
        Dim _Config As String = "DE"
        ' Every optional panel is hidden first, so each Case branch only has to switch on what its
        ' model needs. Without this reset, panels shown for the previously selected model would
        ' stay visible after switching. Branches that set some of these panels to False again
        ' change nothing beyond this reset.
        pnlPbxAuto.Visible = False
        pnlPbxIp.Visible = False
        pnlPbxPassword.Visible = False
        pnlPbxPort.Visible = False
        pnlPbxTrunk.Visible = False
        pnlPbxTrunks.Visible = False
        pnlPbxUser.Visible = False
        pnlPbxTsapi.Visible = False
        pnlPbxDemo.Visible = False
        pnlPbxTrunkLength.Visible = False
        pnlPbxAsterisk.Visible = False
        pnlPbxFastDevices.Visible = False
        ' The explanation panel is the one panel that starts visible, and one branch hides it
        ' again to make room for another panel. The text is emptied so that a branch setting no
        ' text shows a blank box, not the previous model's text.
        pnlPbxExplanation.Visible = True
        pbxExplanation.Text = ""

        ' Labels default
        lblPassword.Text = QT("&Password:", True)
        ' Branches rename several of these labels, for example turning lblIP2 into a context,
        ' domain, instance or password caption. Restoring all of them here means switching back
        ' from a relabelled model shows the standard captions again.
        lblIP.Text = QT("&IP address:", True)
        lblIP2.Text = QT("I&P address:", True)
        lblTrunkLength.Text = QT("Trunk &length:", True)
        lblPbxUser.Text = QT("&Username:", True)
        LabelFirst.Text = QT("&First trunk:", True)
        LabelLast.Text = QT("&Last trunk:", True)

        ' Hide optional panels and set the picture
        pnlMUX.Visible = False
        ' The directory panel gets back its default height of 57. One branch shows it at height
        ' 30, and without this reset that shorter size would carry into later models that show the
        ' panel without setting a height.
        pnlPbxDirectory.Visible = False
        pnlPbxDirectory.Height = 57
        pnlEvlador.Visible = False
        pnlPbxIp2.Visible = False
        pnlPBXVersion.Visible = False

        ' The picture key is the selection text up to the first "-" with all spaces removed.
        ' Appending "-" before InStr means text without a dash keeps its full length. For example,
        ' "Abc Def - Xyz" finds "-" at 9, keeps "Abc Def " and becomes "AbcDef". An empty
        ' selection finds "-" at 1, giving Left(…, 0) and an empty key.
        pbxPicture.Image = GetPicture(Replace(Strings.Left(pbxType.Text, InStr(pbxType.Text & "-", "-") - 1), " ", ""))
        ' The picture panel is shown by default. Only the demonstration branch hides it.
        pnlPicture.Visible = True

        ' Show automatic
        pnlPbxAuto.Visible = True

        ' Get the type
        pbxType.Tag = Strings.Left(pbxType.Text, InStr(pbxType.Text & " ", " ") - 1)
        ' The line above sets the default driver tag to the first word of the selection text,
        ' using the same append trick with a space, so "Abc Def" gives "Abc" and "Abc" gives
        ' "Abc". The notes tag copies it. Branches may replace either tag independently, so the
        ' two can end up different.
        lnkNotes.Tag = pbxType.Tag
        ' Auto-create is re-enabled on every change. The branding check after the Select can still
        ' force it on and hide its panel.
        pbxAutoCreate.Enabled = True

        ' The notes link is visible by default. Several branches and the final branding check hide
        ' it.
        lnkNotes.Visible = True
        ' One branch widens the explanation box to its panel and anchors it right. Restoring width
        ' 272 and a top-left anchor keeps that stretched layout from leaking into other models.
        ' The next statement likewise clears password masking on pbxIP2, which one branch turns
        ' on.
        pbxExplanation.Width = 272
        pbxExplanation.Anchor = AnchorStyles.Top Or AnchorStyles.Left

        ' Apply
        pbxIP2.UseSystemPasswordChar = False

        ' Select type
        Select Case UCase(pbxType.Text)
            ' Matching is case-insensitive because the selection text is upper-cased before
            ' comparison. Every literal label below is therefore written in upper case, and labels
            ' built from QT are upper-cased too. The first matching Case wins. This entry only
            ' hides the notes link, leaving all other defaults, including the code list "DE".
            Case UCase(QT("(None)"))
                lnkNotes.Visible = False

            ' The second IP box is reused with an instance caption while the first IP panel stays
            ' hidden. The code list grows to four entries. No tag is replaced, so both tags keep
            ' the first word of the selection.
            Case "3CX"
                pnlPbxTrunk.Visible = True
                pnlPbxPassword.Visible = False
                pnlPbxUser.Visible = False
                pnlPbxIp.Visible = False
                pnlPbxIp2.Visible = True
                lblIP2.Text = QT("&Instance:", False)
                pnlPbxPort.Visible = False
                pbxExplanation.Text = QT("For version <1> and later, please enter the Instance name.", False, 14)
                lnkNotes.Visible = True
                _Config = "DE,DP,DG,DT"

            ' Only trunk and IP fields are added. Both tags and the code list keep their defaults.
            Case "3COM NBX"
                pnlPbxTrunk.Visible = True
                pnlPbxPassword.Visible = False
                pnlPbxUser.Visible = False
                pnlPbxIp.Visible = True
                pbxExplanation.Text = ""

            ' User, password, IP and trunk fields are shown. The explanation is a literal string
            ' rather than a QT result.
            Case "ALLWORX"
                pnlPbxTrunk.Visible = True
                pnlPbxUser.Visible = True
                pnlPbxPassword.Visible = True
                pnlPbxIp.Visible = True
                pbxExplanation.Text = "Enter one of the user's login details. Ideally, every user will use the same password. If not, enter each extension's password individually on the 'Edit extension' page."

            ' The same four fields as the branch above, with a three-entry code list. The tags
            ' stay at their first-word defaults.
            Case "ALTIGEN"
                pnlPbxTrunk.Visible = True
                pnlPbxUser.Visible = True
                pnlPbxPassword.Visible = True
                pnlPbxIp.Visible = True
                _Config = "DE,DG,DT"

                ' Customisation for each PBX type
                pbxExplanation.Text = "Call control is not supported. Calls are monitored only."

            ' Three selection texts share this branch. Both the port panel and the second IP box,
            ' captioned as a context, are shown. Both tags are replaced by one fixed value, so
            ' neither follows the selection text. Several later branches reuse this driver tag
            ' while setting their own notes tag.
            Case "ASTERISK", "ASTERISK (BETA)", "LCC"
                pnlPbxTrunk.Visible = True
                pnlPbxPassword.Visible = True
                pnlPbxUser.Visible = True
                pnlPbxIp.Visible = True
                pnlPbxIp2.Visible = True
                lblIP2.Text = QT("Conte&xt:", True)
                pnlPbxPort.Visible = True
                pnlPbxTrunk.Visible = True
                pbxExplanation.Text = QT("Enter a 'context' to limit the extensions (ie for multi-tenanting).") & " " & QT("Limited call control is available.") & " " & QT("Please see documentation for further details.")
                _Config = "DE,DT"

                ' Customisation for each PBX type
                pbxType.Tag = "Asterisk"
                lnkNotes.Tag = "Asterisk"

            ' Password, IP and a second box captioned as a directory server are shown, with no
            ' username panel. The driver tag matches the branch above, but the notes tag gets its
            ' own value, so the driver and the notes link differ.
            Case "4COM"
                pnlPbxPassword.Visible = True
                pnlPbxIp.Visible = True
                pnlPbxIp2.Visible = True
                lblIP2.Text = QT("&Directory server:", True)
                pnlPbxTrunk.Visible = True
                _Config = "DE,DT"

                ' Customisation for each PBX type
                pbxExplanation.Text = QT("Enter the IP address of the telephone system.") & " " & QT("Enter the IP address of the Directory Server.")
                pbxType.Tag = "Asterisk"
                lnkNotes.Tag = "4Com"

            ' The user and password captions become API key and secret. The caption reset at the
            ' top restores them on the next change.
            Case "4PSA"
                pnlPbxTrunk.Visible = True
                pnlPbxIp.Visible = True
                pnlPbxUser.Visible = True
                pnlPbxPassword.Visible = True
                lblPbxUser.Text = QT("&API key:", True)
                lblPassword.Text = QT("&Secret:", True)
                pbxExplanation.Text = QT("Enter an 'admin' level API key and secret.") & " " & QT("This will allow monitoring calls from all tenants.")
                _Config = "DE"

            ' IP, password and trunk fields with the single-code default list. Both tags keep
            ' their defaults.
            Case "AXEOS"
                pnlPbxTrunk.Visible = True
                pnlPbxIp.Visible = True
                pnlPbxPassword.Visible = True
                _Config = "DE"

            ' Only the driver tag is replaced here. lnkNotes.Tag keeps the first word copied at
            ' the top, so the notes link still follows the selection text while the driver is the
            ' shared one.
            Case "FREEPBX"
                pnlPbxUser.Visible = True
                pnlPbxPassword.Visible = True
                pnlPbxIp.Visible = True
                pnlPbxTrunk.Visible = True
                _Config = "DE,DT"

                ' Customisation for each PBX type
                pbxExplanation.Text = QT("Enter the IP address of the telephone system.")
                pbxType.Tag = "Asterisk"

            ' Laid out like the branch above, including leaving the notes tag at the first word of
            ' the selection.
            Case "IQPBX"
                pnlPbxUser.Visible = True
                pnlPbxPassword.Visible = True
                pnlPbxIp.Visible = True
                pnlPbxTrunk.Visible = True
                _Config = "DE,DT"

                ' Customisation for each PBX type
                pbxExplanation.Text = QT("Enter the IP address of the telephone system.")
                pbxType.Tag = "Asterisk"

            ' The driver tag chosen below depends on gBeta, so the same selection maps to
            ' different drivers in beta and normal modes. IIf evaluates both string constants and
            ' returns an Object, which is then stored in Tag.
            Case "MYPBX"
                pnlPbxUser.Visible = True
                pnlPbxPassword.Visible = True
                pnlPbxIp.Visible = True
                pnlPbxTrunk.Visible = True
                _Config = "DE,DT"

                ' Customisation for each PBX type
                pbxExplanation.Text = QT("Enter the IP address of the telephone system.")

                ' Use different driver
                pbxType.Tag = IIf(gBeta, "MyPBX", "Asterisk")

            ' No user or password fields. The driver tag is the shared one and the notes tag is
            ' fixed.
            Case "CLEARVOX"
                pnlPbxIp.Visible = True
                pnlPbxTrunk.Visible = True
                _Config = "DE,DT"

                ' Customisation for each PBX type
                pbxExplanation.Text = QT("Enter the IP address of the telephone system.")
                pbxType.Tag = "Asterisk"
                lnkNotes.Tag = "Clearvox"


            ' The same fields and driver tag as the two branches above, plus a fixed notes tag.
            Case "FONALITY"
                pnlPbxUser.Visible = True
                pnlPbxPassword.Visible = True
                pnlPbxIp.Visible = True
                pnlPbxTrunk.Visible = True
                _Config = "DE,DT"

                ' Customisation for each PBX type
                pbxExplanation.Text = QT("Enter the IP address of the telephone system.")
                pbxType.Tag = "Asterisk"
                lnkNotes.Tag = "Fonality"


            ' The second IP box is given a context caption but left hidden, and the port panel
            ' stays hidden. The explanation joins four QT results with spaces.
            Case "IP CORTEX"
                pnlPbxTrunk.Visible = True
                pnlPbxPassword.Visible = True
                pnlPbxUser.Visible = True
                pnlPbxIp.Visible = True
                pnlPbxIp2.Visible = False
                lblIP2.Text = QT("Conte&xt:", True)
                pnlPbxPort.Visible = False
                pnlPbxTrunk.Visible = True
                pbxExplanation.Text = QT("The username and password must be valid for both the web and AMI interfaces.") & " " & QT("Enter a 'context' to limit the extensions (ie for multi-tenanting).") & " " & QT("Limited call control is available.") & " " & QT("Please see documentation for further details.")
                _Config = "DE,DT"

                ' Customisation for each PBX type
                pbxType.Tag = "Asterisk"
                lnkNotes.Tag = "IPCortex"


            ' The username panel stays hidden, so only a password is entered. The explanation
            ' passes a user name as QT's third argument.
            Case "GIGASET T640"
                pnlPbxTrunk.Visible = True
                pnlPbxPassword.Visible = True
                pnlPbxUser.Visible = False
                pnlPbxFastDevices.Visible = False
                pnlPbxIp.Visible = True
                pnlPbxIp2.Visible = False
                pnlPbxPort.Visible = False
                pnlPbxTrunk.Visible = True
                ' pnlPbxFastDevices was already hidden by the reset. This branch leaves it hidden
                ' as well.
                pbxExplanation.Text = QT("Please enter the password for user '<1>'", , "admin")
                _Config = "DE,DT"

                ' Customisation for each PBX type
                pbxType.Tag = "Asterisk"
                lnkNotes.Tag = "GigasetT640"


            ' Two selection texts share this branch. The notes tag is the first word of the
            ' original-case selection text; for example, "Abc Def" gives InStr 4 and then "Abc".
            ' Both Case labels contain a space, so InStr is never 0 here and Left never gets a
            ' negative length.
            Case "GRANDSTREAM UCM", "SANGOMA FREEPBX"
                pnlPbxTrunk.Visible = True
                pnlPbxPassword.Visible = True
                pnlPbxUser.Visible = True
                pnlPbxIp.Visible = True
                pnlPbxIp2.Visible = False
                pnlPbxPort.Visible = False
                pnlPbxTrunk.Visible = True
                pbxExplanation.Text = QT("Please enter the <1> username and password.", , "AMI")
                _Config = "DE,DT"

                ' Customisation for each PBX type
                pbxType.Tag = "Asterisk"
                lnkNotes.Tag = Strings.Left(pbxType.Text, InStr(pbxType.Text, " ") - 1)


            ' The notes tag uses the same first-word rule as the branch above. The username panel
            ' stays hidden, and the explanation names the user whose password goes in the password
            ' box.
            Case "ZYCOO COOVOX"
                pnlPbxTrunk.Visible = True
                pnlPbxPassword.Visible = True
                pnlPbxUser.Visible = False
                pnlPbxIp.Visible = True
                pnlPbxIp2.Visible = False
                pnlPbxPort.Visible = False
                pnlPbxTrunk.Visible = True
                pbxExplanation.Text = QT("In the 'Password' box, please enter the password for the '<1>' user.", , "OPERATOR")
                _Config = "DE,DT"

                ' Customisation for each PBX type
                pbxType.Tag = "Asterisk"
                lnkNotes.Tag = Strings.Left(pbxType.Text, InStr(pbxType.Text, " ") - 1)


            ' The driver tag and the notes tag take fixed values that differ from each other.
            ' Showing the notes link again repeats the default.
            Case "AASTRA 400"
                pnlPbxTrunk.Visible = True
                pnlPbxIp.Visible = True
                pnlPbxPassword.Visible = True
                pnlPbxUser.Visible = True
                pbxExplanation.Text = QT("The username and password are the same as those that are used for programming the telephone system.")

                ' Use different driver
                pbxType.Tag = "CstaXml"
                lnkNotes.Tag = "Aastra400"
                lnkNotes.Visible = True


            ' Two selection texts share one driver tag and one notes tag.
            Case "AASTRA 800", "AASTRA OPENCOM"
                pnlPbxIp.Visible = True
                pnlPbxTrunk.Visible = True
                pnlPbxPassword.Visible = True
                pnlPbxUser.Visible = True
                pbxExplanation.Text = QT("SIP handsets have basic support (tracking calls and hangup only). Use Aastra 677x model handsets for best functionality.")

                ' Use different driver
                pbxType.Tag = "Csta2"
                lnkNotes.Tag = "AastraOpenCom"

            ' Only the trunk field is shown, and no IP, user or password. The driver tag keeps its
            ' first-word default while the notes tag is fixed.
            Case "AASTRA INTELLIGATE"
                pnlPbxIp.Visible = False
                pnlPbxPassword.Visible = False
                pnlPbxUser.Visible = False
                pnlPbxTrunk.Visible = True
                pbxExplanation.Text = QT("Please install the Aastra OIP Tapi driver for your version of OIP on the server prior to use.")

                lnkNotes.Tag = "AastraIntelligate"


            ' IP, port and trunk fields with no credentials. The driver and notes tags are both
            ' fixed.
            Case "AASTRA APPLICATION LINK"
                pnlPbxIp.Visible = True
                pnlPbxPort.Visible = True
                pnlPbxTrunk.Visible = True
                pbxExplanation.Text = ""

                ' Use different driver
                pbxType.Tag = "MXONE"
                lnkNotes.Tag = "AASTRABP"


            ' IP and trunk only. The driver tag is the one also used by other branches.
            Case "AASTRA MX"
                pnlPbxIp.Visible = True
                pnlPbxTrunk.Visible = True
                pbxExplanation.Text = ""

                ' Use different driver
                pbxType.Tag = "CstaXml"
                lnkNotes.Tag = "AASTRAMX"

            ' This branch and the next share the driver tag and explanation. They differ only in
            ' the notes tag.
            Case "ALCATEL OMNIPCX OFFICE"
                pnlPbxTrunk.Visible = True
                pnlPbxIp.Visible = True
                pbxExplanation.Text = QT("A 'CSTA' license is required on the telephone system for each monitored user.")

                ' Use different driver
                lnkNotes.Tag = "AlcatelOxo"
                pbxType.Tag = "CSTA2"


            Case "ALCATEL OMNIPCX ENTERPRISE"
                pnlPbxTrunk.Visible = True
                pnlPbxIp.Visible = True
                pbxExplanation.Text = QT("A 'CSTA' license is required on the telephone system for each monitored user.")

                ' Use different driver
                lnkNotes.Tag = "AlcatelOxe"
                pbxType.Tag = "CSTA2"

            ' Two selection texts share this branch. The extra panel pnlPbxTsapi is shown and
            ' moved to the top of its container's z-order, and the explanation panel is hidden.
            ' The IP caption is prefixed with a separate QT result. The code list has three
            ' entries.
            Case "AVAYA CM", "AVAYA DEFINITY"
                pnlPbxTsapi.Visible = True
                pnlPbxTrunk.Visible = True
                pnlPbxIp.Visible = True
                lblIP.Text = QT("PBX") & " " & QT("&IP address:", True)
                pnlPbxPassword.Visible = True
                pnlPbxUser.Visible = True
                pnlPbxExplanation.Visible = False
                pnlPbxTsapi.BringToFront()
                _Config = "DE,DA,DG"

                ' Use different driver
                lnkNotes.Tag = "AvayaCM"


            ' The second IP box becomes a password field: its caption names one password, the
            ' password caption names another, and UseSystemPasswordChar masks its input. The
            ' unmasking reset before the Select undoes this when another model is chosen.
            Case "AVAYA IP OFFICE"
                pnlPbxTrunk.Visible = True
                pnlPbxIp.Visible = True
                pnlPbxIp2.Visible = True
                lblIP2.Text = QT("'<1>' password", True, "Monitor")
                lblPassword.Text = QT("'<1>' password", True, "System")
                pbxIP2.UseSystemPasswordChar = True
                pnlPbxPassword.Visible = True
                pbxExplanation.Text = QT("The IP Office permits two modes. Leave the passwords blank for evaluation mode, or enter the passwords if you want to connect using the CTI Link Pro licence.")

                ' Use different driver
                pbxType.Tag = "IPOffice3"
                lnkNotes.Tag = "AvayaIPOffice"


            ' Two selection texts share this branch. It shows an extra panel for this model and
            ' recaptions the password field. The driver tag is replaced; the notes tag keeps its
            ' first-word default.
            Case "EVLADOR COMMANDER", "EVLADOR COMPACT"
                pnlPbxTrunk.Visible = True
                pnlPbxIp.Visible = True
                pnlEvlador.Visible = True
                lblPassword.Text = QT("TAPI &password:", True)
                pnlPbxPassword.Visible = True
                pbxExplanation.Text = QT("")

                ' Use different driver
                pbxType.Tag = "Evlador"


            ' The directory panel is shown at height 30 instead of the default 57. Both IP
            ' captions combine a literal prefix with a QT result.
            Case "BROADSOFT BROADWORKS"
                pnlPbxTrunk.Visible = True
                pnlPbxPassword.Visible = True
                pnlPbxUser.Visible = True
                pnlPbxIp.Visible = True
                pnlPbxDirectory.Visible = True
                pnlPbxDirectory.Height = 30
                pbxExplanation.Text = ""
                lblIP.Text = "&EWS " & QT("server:")
                lblIP2.Text = "&XSP " & QT("server:")

                ' Use different driver
                pbxType.Tag = "Broadsoft"
                lnkNotes.Tag = "Broadworks"

            Case "BROADSOFT M6"
                pnlPbxTrunk.Visible = True
                pnlPbxIp.Visible = True
                pbxExplanation.Text = ""

                ' Use different driver
                pbxType.Tag = "BroadsoftM6"
                lnkNotes.Tag = "M6"

                ' Customer
                pbxExplanation.Text = QT("Enter the user id and password against the individual extensions.")

            ' The IP panel is visible only when GetBrandingText("Xsi") has zero length. The
            ' explanation is first emptied and then set near the end of the branch; only the last
            ' assignment shows.
            Case "4COM HOSTED"
                pnlPbxTrunk.Visible = True
                pnlPbxPassword.Visible = True
                pnlPbxUser.Visible = True
                pnlPbxIp.Visible = Len(GetBrandingText("Xsi")) = 0
                pnlPbxDirectory.Visible = True
                pbxExplanation.Text = ""
                lblIP.Text = "&XSP " & QT("Server:")
                ' This assignment runs on every selection of this model. When GetBrandingText
                ' returns a value, it is written over anything typed into pbxIP. An empty value
                ' leaves pbxIP as it is.
                If Len(GetBrandingText("Xsi")) > 0 Then pbxIP.Text = GetBrandingText("Xsi")

                ' Use different driver
                pbxType.Tag = "Broadsoft2"
                lnkNotes.Tag = "Broadworks"

                ' Customer
                pbxExplanation.Text = QT("One of the member users is required for 'Group' or 'Enterprise' directory modes.")


            ' Like the branch above but with the trunk panel hidden and a different driver tag.
            ' Here too pbxIP is overwritten by a non-empty branding value.
            Case "HORIZON"
                pnlPbxTrunk.Visible = False
                pnlPbxPassword.Visible = True
                pnlPbxUser.Visible = True
                pnlPbxIp.Visible = Len(GetBrandingText("Xsi")) = 0
                If Len(GetBrandingText("Xsi")) > 0 Then pbxIP.Text = GetBrandingText("Xsi")
                pnlPbxDirectory.Visible = True
                pbxExplanation.Text = ""

                ' Use different driver
                pbxType.Tag = "Broadsoft3"
                lnkNotes.Tag = "Broadworks"

                ' Customer
                pbxExplanation.Text = QT("One of the member users is required for 'Group' or 'Enterprise' directory modes.")


            ' Laid out like the previous branch, but pbxIP is not written from the branding value.
            ' When that value is non-empty, the IP panel is hidden and pbxIP keeps whatever text
            ' it already had.
            Case "VODAFONE"
                pnlPbxTrunk.Visible = False
                pnlPbxPassword.Visible = True
                pnlPbxUser.Visible = True
                pnlPbxIp.Visible = Len(GetBrandingText("Xsi")) = 0
                pnlPbxDirectory.Visible = True
                pbxExplanation.Text = ""

                ' Use different driver
                pbxType.Tag = "Broadsoft3"
                lnkNotes.Tag = "Broadworks"

                ' Customer
                pbxExplanation.Text = QT("One of the member users is required for 'Group' or 'Enterprise' directory modes.")


            ' Three selection texts share this branch. The IP panel hides when branding supplies
            ' an Xsi value, and pbxIP is not written here.
            Case "BROADSOFT XSI", "BROADWORKS XSI-CTI", "BROADWORKS XSI-TLS"
                pnlPbxTrunk.Visible = True
                pnlPbxPassword.Visible = True
                pnlPbxUser.Visible = True
                pnlPbxIp.Visible = Len(GetBrandingText("Xsi")) = 0
                pnlPbxDirectory.Visible = True
                pbxExplanation.Text = ""
                lblIP.Text = "&XSP " & QT("server:")

                ' Use different driver
                pbxType.Tag = "Broadsoft2"
                lnkNotes.Tag = "Broadworks"

                ' Customer
                pbxExplanation.Text = QT("One of the member users is required for 'Group' or 'Enterprise' directory modes.")


            ' The same layout as the branch above; only the driver tag differs.
            Case "BROADWORKS XSI-HTTP"
                pnlPbxTrunk.Visible = True
                pnlPbxPassword.Visible = True
                pnlPbxUser.Visible = True
                pnlPbxIp.Visible = Len(GetBrandingText("Xsi")) = 0
                pnlPbxDirectory.Visible = True
                pbxExplanation.Text = ""
                lblIP.Text = "&XSP " & QT("server:")

                ' Use different driver
                pbxType.Tag = "Broadsoft3"
                lnkNotes.Tag = "Broadworks"

                ' Customer
                pbxExplanation.Text = QT("One of the member users is required for 'Group' or 'Enterprise' directory modes.")


            ' The second IP box gets an enterprise caption, passed to QT without a second
            ' argument. The code list is the single default code.
            Case "CENTILE ISTRA"
                pnlPbxTrunk.Visible = True
                pnlPbxIp.Visible = True
                pnlPbxIp2.Visible = True
                lblIP2.Text = QT("Enterprise:")
                pnlPbxUser.Visible = True
                pnlPbxPassword.Visible = True
                pbxExplanation.Text = ""
                _Config = "DE"


            ' pbxType.Tag is assigned twice in this branch, and only the last value remains when
            ' the branch ends. The notes tag is fixed, and no IP or credential fields are shown.
            Case "CISCO UCM"
                pnlPbxTrunk.Visible = True
                pnlPbxPassword.Visible = False
                pnlPbxUser.Visible = False
                pnlPbxIp.Visible = False
                pbxExplanation.Text = QT("Please install the Cisco Tapi driver for your version of UCM on the server prior to use.")

                ' Use different driver
                pbxType.Tag = "CiscoUCM"
                lnkNotes.Tag = "CiscoUCM"
                pbxType.Tag = "Tapi"


            ' Two selection texts share one driver tag and one notes tag, with full IP and
            ' credential fields.
            Case "CISCO CME", "CISCO UC500"
                pnlPbxTrunk.Visible = True
                pnlPbxPassword.Visible = True
                pnlPbxUser.Visible = True
                pnlPbxIp.Visible = True
                pbxExplanation.Text = QT("Only handsets that have a username AND password can be monitored.")

                ' Use different driver
                pbxType.Tag = "CiscoCME"
                lnkNotes.Tag = "CiscoCME"


            ' This matches either the upper-cased QT result or a literal label. The demo panel and
            ' the explanation panel are both brought to the front of the z-order. The picture and
            ' notes link are hidden. The code list comes from branding, with a five-entry list
            ' passed as the fallback argument.
            Case UCase(QT("Demonstration")), "DEMONSTRATION MODE"
                pnlPbxDemo.Visible = True
                pnlPbxDemo.BringToFront()
                pbxExplanation.Text = QT("In demonstration mode calls will be simulated to provide activity.") & " " & QT("Enter extensions and numbers in the box provided to generate calls automatically.")
                pnlPbxExplanation.BringToFront()
                pbxType.Tag = "Demo"
                pnlPicture.Visible = False
                lnkNotes.Visible = False
                _Config = GetBrandingText("DeviceClasses", "DE,DT,DA,DP,DG")

            ' The trunk panel is set visible twice, and the port panel stays hidden from the
            ' reset. The code list has three entries.
            Case "DIGIUM SWITCHVOX"
                pnlPbxTrunk.Visible = True
                pnlPbxPassword.Visible = True
                pnlPbxUser.Visible = True
                pnlPbxIp.Visible = True
                pnlPbxPort.Visible = False
                pnlPbxTrunk.Visible = True
                pbxExplanation.Text = ""
                _Config = "DE,DT,DG"


            ' Two selection texts share this branch. The second IP box gets a domain caption. The
            ' driver tag is replaced and the notes tag is fixed.
            Case "SNOM ONE", "VODIA"
                pnlPbxTrunk.Visible = True
                pnlPbxPassword.Visible = True
                pnlPbxUser.Visible = True
                pnlPbxIp.Visible = True
                pnlPbxIp2.Visible = True
                lblIP2.Text = QT("&Domain:", True)
                pnlPbxPort.Visible = False
                pbxType.Tag = "CSTAXML"
                lnkNotes.Tag = "Vodia"
                lnkNotes.Visible = True
                _Config = "DE,DG"


            ' Trunk, IP and port fields. The explanation is a literal string, and the driver tag
            ' is fixed.
            Case "SIP HANDSETS"
                pnlPbxTrunk.Visible = True
                pnlPbxIp.Visible = True
                pnlPbxPort.Visible = True
                pbxType.Tag = "SipHandsets"
                pbxExplanation.Text = "Enter the port to listen on."
                _Config = "DE"

            ' Two selection texts share this branch. Only the port panel is added, and the notes
            ' link is hidden. Both tags keep their defaults.
            Case "MICROSOFT LYNC", "SKYPE FOR BUSINESS"
                pnlPbxPort.Visible = True
                lnkNotes.Visible = False
                pbxExplanation.Text = QT("The Port number is the TCP port that this server will listen on.")


            ' Two selection texts share this branch. The inner test on the upper-cased text
            ' decides whether the trunk length panel appears and whether the explanation gets a
            ' fourth sentence. Both labels end with the same driver tag.
            Case "NFON", "SNOM HANDSETS"
                pnlPbxTrunk.Visible = True
                pnlPbxPassword.Visible = True
                pnlPbxIp.Visible = False
                pnlPbxPort.Visible = True
                lnkNotes.Visible = False
                If UCase(pbxType.Text) = "NFON" Then
                    pnlPbxTrunkLength.Visible = True
                    pbxExplanation.Text = QT("The 'IP address' needs to be the public IP address where this server can be reached.") & " " & QT("The Port number is the UDP port that this server will listen on.") & QT("The password is what the handsets must use to register.") & " " & QT("The trunk length is the number of digits to use for Trunk Selection.")
                Else
                    pnlPbxTrunkLength.Visible = False
                    pbxExplanation.Text = QT("The 'IP address' needs to be the public IP address where this server can be reached.") & " " & QT("The Port number is the UDP port that this server will listen on.") & QT("The password is what the handsets must use to register.")
                End If
                pbxType.Tag = "UACSTA"

            ' Password, user and IP fields. The explanation is QT applied to an empty string, and
            ' the tags keep their defaults.
            Case "NTA"
                pnlPbxPassword.Visible = True
                pnlPbxUser.Visible = True
                pnlPbxIp.Visible = True
                pbxExplanation.Text = QT("")


            ' Trunk, user and password fields with no IP, and the single-code list.
            Case "PORTAONE"
                pnlPbxTrunk.Visible = True
                pnlPbxUser.Visible = True
                pnlPbxPassword.Visible = True
                pbxExplanation.Text = QT("")
                _Config = "DE"


            ' The same fields and explanation as the second label of the branch above, but without
            ' replacing the driver tag. It therefore keeps the first word of the selection.
            Case "UACSTA HANDSETS"
                pnlPbxTrunk.Visible = True
                pnlPbxPassword.Visible = True
                pnlPbxIp.Visible = False
                pnlPbxPort.Visible = True
                lnkNotes.Visible = False
                pnlPbxTrunkLength.Visible = False
                pbxExplanation.Text = QT("The 'IP address' needs to be the public IP address where this server can be reached.") & " " & QT("The Port number is the UDP port that this server will listen on.") & QT("The password is what the handsets must use to register.")


            ' Full credential, IP and port fields, with fixed driver and notes tags.
            Case "CISCO CSTA"
                pnlPbxTrunk.Visible = True
                pnlPbxPassword.Visible = True
                pnlPbxUser.Visible = True
                pnlPbxIp.Visible = True
                pnlPbxPort.Visible = True
                pbxExplanation.Text = QT("The XML user name and password is required (not the programming one). See notes for Cisco configuration instructions.")
                pbxType.Tag = "CSTAX"
                lnkNotes.Tag = "CiscoCSTA"
                lnkNotes.Visible = True


            ' Two selection texts share this branch. The second IP box gets a domain caption, and
            ' fixed driver and notes tags are set.
            Case "AVAYA CS1000", "AVAYA CCT"
                pnlPbxTrunk.Visible = True
                pnlPbxUser.Visible = True
                pnlPbxIp.Visible = True
                lblIP2.Text = QT("&Domain:", True)
                pnlPbxPassword.Visible = True
                pnlPbxIp2.Visible = True
                pbxExplanation.Text = QT("")
                pbxType.Tag = "CS1000"
                lnkNotes.Tag = "AvayaCS"
                lnkNotes.Visible = True


            ' The IP caption becomes a server field and the second box a domain field. No tag is
            ' replaced, so both follow the first word of the selection.
            Case "GENBAND A2"
                pnlPbxIp.Visible = True
                lblIP.Text = QT("&Server:", True)
                pnlPbxIp2.Visible = True
                lblIP2.Text = QT("&Domain:", True)
                pnlPbxUser.Visible = True
                pnlPbxPassword.Visible = True
                pbxExplanation.Text = QT("The server is the web server to connect to.") & " " & QT("The Domain is used to register the devices, ie device@domain.") & " " & QT("The username and password is used to download the users from the same domain.")
                lnkNotes.Visible = True


            ' pbxType.Tag receives the same value twice. The notes tag is fixed.
            Case "GENBAND NUVIA"
                pnlPbxIp.Visible = True
                lblIP.Text = QT("&Server:", True)
                pnlPbxIp2.Visible = True
                lblIP2.Text = QT("&Domain:", True)
                pnlPbxUser.Visible = True
                pnlPbxPassword.Visible = True
                pbxType.Tag = "NUVIA"
                pbxExplanation.Text = QT("The server is the web server to connect to.") & " " & QT("The Domain is used to register the devices, ie device@domain.") & " " & QT("The username and password is used to download the users from the same domain.")
                lnkNotes.Visible = True

                ' Use different driver
                pbxType.Tag = "NUVIA"
                lnkNotes.Tag = "GenbandNuvia"


            ' Trunk, port and credential fields with a fixed driver tag and the single-code list.
            Case "HTTP HANDSETS"
                pnlPbxTrunk.Visible = True
                pnlPbxPort.Visible = True
                pnlPbxUser.Visible = True
                pnlPbxPassword.Visible = True
                pbxType.Tag = "HttpHandsets"
                pbxExplanation.Text = QT("Enter the port to listen on.")
                _Config = "DE"

            ' The second IP box gets a caption for a separate user name. The code list has two
            ' entries, and the tags keep their defaults.
            Case "INNOVAPHONE"
                pnlPbxIp.Visible = True
                pnlPbxUser.Visible = True
                pnlPbxPassword.Visible = True
                pnlPbxIp2.Visible = True
                lblIP2.Text = QT("TAPI &user:", True)
                pnlPbxTrunk.Visible = True
                _Config = "DE,DT"
                pbxExplanation.Text = QT("Enter the IP address of the telephone system.")


            ' The MUX panel is shown with a caption built by QT. The driver tag is replaced, and
            ' the code list has three entries.
            Case "INTELBRAS IMPACTA"
                pnlPbxTrunk.Visible = True
                pnlPbxUser.Visible = True
                pnlPbxPassword.Visible = True
                pnlPbxIp.Visible = True
                pnlMUX.Visible = True
                pbxType.Tag = "CSTA2"
                _Config = "DE,DT,DG"
                labelMUX.Text = QT("Connect to <1>:", False, "ICTI")
                pbxExplanation.Text = QT("")


            ' Three selection texts share one driver tag, one notes tag and a four-entry code
            ' list. The explanation text passed to QT ends with a trailing space.
            Case "INTERTEL AXXESS", "INTERTEL CS", "MITEL 5000"
                pnlPbxTrunk.Visible = True
                pnlPbxIp.Visible = True
                pnlPbxPort.Visible = True
                pnlPbxPassword.Visible = True
                pbxType.Tag = "INTERTEL"
                pbxExplanation.Text = QT("The '<1>' license is required on the telephone system. ", , "OAI")
                lnkNotes.Tag = "MitelInterTel"
                _Config = "DE,DT,DG,DA"


            ' The second IP box gets a name caption. The tags and code list keep their defaults.
            Case "IPFX"
                pnlPbxTrunk.Visible = True
                pnlPbxIp.Visible = True
                pnlPbxIp2.Visible = True
                lblIP2.Text = QT("&Name:", True)
                pbxExplanation.Text = ""


            ' Two selection texts share this branch. The trunk length panel is reused with a
            ' tenant caption. The notes tag is set to an empty string while the link stays
            ' visible.
            Case "LG IPECS CLOUD", "ELG IPECS CLOUD"
                pnlPbxIp.Visible = True
                pnlPbxIp2.Visible = True
                pnlPbxTrunkLength.Visible = True
                pnlPbxTrunk.Visible = True
                lblIP2.Text = QT("&Directory server:", True)
                lblTrunkLength.Text = QT("&Tenant:", True)
                pnlPbxUser.Visible = True
                pnlPbxPassword.Visible = True
                pbxExplanation.Text = QT("The Directory server, Username and Password are for the admin portal")
                pbxType.Tag = "CSTAXML"
                lnkNotes.Tag = ""
                lnkNotes.Visible = True


            ' Four selection texts share this branch. The notes tag is the original-case selection
            ' text with spaces removed; for example, "Ab Cd" becomes "AbCd". The driver tag keeps
            ' the first word.
            Case "LG LDK", "LG IPLDK", "ELG LDK", "ELG IPLDK"
                pnlPbxTrunk.Visible = True
                pnlPbxIp.Visible = True
                _Config = "DE"
                lnkNotes.Tag = Replace(pbxType.Text, " ", "")
                pbxExplanation.Text = QT("A '<1>' license is required on the telephone system.", , "3rd party TAPI")


            ' Two selection texts share this branch. With no tag assignment, both tags keep the
            ' first word of the selection.
            Case "LG IPECS", "ELG IPECS"
                pnlPbxTrunk.Visible = True
                pnlPbxIp.Visible = True
                _Config = "DE"
                pbxExplanation.Text = QT("A '<1>' license is required on the telephone system.", , "3rd party TAPI")


            ' Two selection texts share this branch, with one fixed notes tag and the single-code
            ' list.
            Case "LG EMG80", "ELG EMG80"
                pnlPbxTrunk.Visible = True
                pnlPbxIp.Visible = True
                _Config = "DE"
                lnkNotes.Tag = "LGMG"
                pbxExplanation.Text = QT("A '<1>' license is required on the telephone system.", , "3rd party TAPI")


            ' Like the branch above, with its own fixed notes tag.
            Case "LG UCP", "ELG UCP"
                pnlPbxTrunk.Visible = True
                pnlPbxIp.Visible = True
                _Config = "DE"
                lnkNotes.Tag = "LGUCP"
                pbxExplanation.Text = QT("A '<1>' license is required on the telephone system.", , "3rd party TAPI")


            ' Credentials and trunk with no IP field. The tags keep their defaults.
            Case "M5"
                pnlPbxIp.Visible = False
                pnlPbxPassword.Visible = True
                pnlPbxUser.Visible = True
                pnlPbxTrunk.Visible = True
                pbxExplanation.Text = QT("")


            ' The IP caption becomes a server field. The explanation stays empty from the reset.
            Case "METASWITCH"
                pnlPbxIp.Visible = True
                lblIP.Text = QT("&Server:", True)
                pnlPbxUser.Visible = True
                pnlPbxPassword.Visible = True
                lnkNotes.Visible = True

            ' IP, trunk and credentials. The driver tag is replaced and the notes tag is set to an
            ' empty string.
            Case "TIPTEL CLOUD"
                pnlPbxIp.Visible = True
                pnlPbxTrunk.Visible = True
                pnlPbxPassword.Visible = True
                pnlPbxUser.Visible = True
                pbxExplanation.Text = QT("")
                pbxType.Tag = "CSTAXML"
                lnkNotes.Tag = ""
                lnkNotes.Visible = True

            ' The second IP box gets a caption for a second address. The explanation joins three
            ' QT results with a literal list of model numbers. The driver and notes tags are
            ' fixed, and the code list has four entries.
            Case "MITEL 3300"
                ' Schemaless
                pnlPbxTrunk.Visible = True
                pnlPbxPassword.Visible = True
                pnlPbxUser.Visible = True
                pnlPbxIp.Visible = True
                pnlPbxIp2.Visible = True
                lblIP2.Text = QT("&Resilient IP:", True)
                pbxExplanation.Text = QT("The web administrator's username and password is required to download the directory.") & " " & QT("Extensions and trunks must have a Class Of Service that permits monitoring and call control.") & " " & QT("The following handsets are not supported:") & " 5001, 5005, 5201, 5207"
                pbxType.Tag = "MITEL3"
                lnkNotes.Tag = "Mitel3300"
                _Config = "DE,DT,DG,DA"


            ' IP and trunk fields, a fixed notes tag and a two-entry list. The driver tag keeps
            ' the first word.
            Case "NEC ASPIRE"
                pnlPbxTrunk.Visible = True
                pnlPbxIp.Visible = True
                pbxExplanation.Text = QT("A '<1>' license is required on the telephone system.", , "3rd party TAPI")

                ' Online help
                lnkNotes.Tag = "NECASPIRE"
                _Config = "DE,DT"


            ' Like the branch above but with credential fields and a different notes tag.
            Case "NEC SL1100"
                pnlPbxTrunk.Visible = True
                pnlPbxIp.Visible = True
                pnlPbxUser.Visible = True
                pnlPbxPassword.Visible = True
                pbxExplanation.Text = QT("A '3rd party TAPI' license is required on the telephone system.")

                ' Online help
                lnkNotes.Tag = "NECSL1100"
                _Config = "DE,DT"

            ' The same layout as the branch above, but the code list is only the single default
            ' code.
            Case "NEC SV8100"
                pnlPbxTrunk.Visible = True
                pnlPbxIp.Visible = True
                pnlPbxUser.Visible = True
                pnlPbxPassword.Visible = True
                pbxExplanation.Text = QT("A '3rd party TAPI' license is required on the telephone system.")

                ' Online help
                lnkNotes.Tag = "NECSV8100"
                _Config = "DE"


            ' The same layout as the previous two branches, with a two-entry list.
            Case "NEC SV9100"
                ' Schemaless
                pnlPbxTrunk.Visible = True
                pnlPbxIp.Visible = True
                pnlPbxUser.Visible = True
                pnlPbxPassword.Visible = True
                pbxExplanation.Text = QT("A '3rd party TAPI' license is required on the telephone system.")

                ' Online help
                lnkNotes.Tag = "NECSV9100"
                _Config = "DE,DT"


            ' Three selection texts share one driver tag and one notes tag.
            Case "NEC SV8300", "NEC SV8500", "NEC SV9500"
                pnlPbxTrunk.Visible = True
                pnlPbxIp.Visible = True
                pbxExplanation.Text = ""

                ' Schemaless
                pbxType.Tag = "NECOAI"
                lnkNotes.Tag = "NECSV8300"
                _Config = "DE,DT"


            ' IP and trunk fields, a fixed notes tag and a two-entry list.
            Case "NEC XN120"
                pnlPbxTrunk.Visible = True
                pnlPbxIp.Visible = True
                pbxExplanation.Text = QT("A '3rd party TAPI' license is required on the telephone system.")

                ' Online help
                lnkNotes.Tag = "NECXN120"
                _Config = "DE,DT"


            ' The port and a domain-captioned second box are shown. pnlPbxIp is set visible twice.
            ' The explanation joins two QT results.
            Case "NETSAPIENS"
                pnlPbxIp.Visible = True
                pnlPbxPort.Visible = True
                pnlPbxIp2.Visible = True
                lblIP2.Text = QT("&Domain:", True)
                pnlPbxTrunk.Visible = True
                pnlPbxUser.Visible = True
                pnlPbxPassword.Visible = True
                pnlPbxIp.Visible = True
                _Config = "DE"
                pbxExplanation.Text = QT("Please enter the public IP address and port number for this server to listen on.") & " " & QT("The user credentials need to be for an Office Manager user.")


            ' A replaced driver tag, a fixed notes tag and a four-entry code list.
            Case "AVAYA BCM"
                pnlPbxTrunk.Visible = True
                pnlPbxIp.Visible = True
                pbxExplanation.Text = QT("A single spare 'LAN CTE' license is required on the telephone system.")

                pbxType.Tag = "Nortel"
                lnkNotes.Tag = "AvayaBCM"
                _Config = "DE,DT,DG,DA"


            ' The fast-devices panel is shown here. The tenant check after the Select can hide it
            ' again.
            Case "PANASONIC KX TDA"
                pnlPbxTrunk.Visible = True
                pnlPbxIp.Visible = True
                pnlPbxFastDevices.Visible = True
                pbxExplanation.Text = QT("Only LAN connectivity is supported.") & " " & QT("An IP gateway card is required.") & " " & QT("Fastdial devices are extensions that can be used as temporary diverts for mobile clients.")
                lnkNotes.Tag = "PanasonicKx"
                _Config = "DE,DT,DG"


            ' Three selection texts share this branch. The MUX panel appears, with a caption set
            ' by QT without a second argument. The driver tag is replaced, and the notes tag
            ' matches the branch above.
            Case "PANASONIC NCP", "PANASONIC KX TDE", "PANASONIC KX"
                pnlMUX.Visible = True
                pnlPbxTrunk.Visible = True
                pnlPbxIp.Visible = True
                pnlPbxFastDevices.Visible = True
                pbxExplanation.Text = QT("Connection is made using the '<1>' protocol.", , "CSTA") & " " & QT("Only LAN connectivity is supported.") & " " & QT("Select the 'Connect to MUX' option when connecting through the Multiplexer.") & " " & QT("Fastdial devices are extensions that can be used as temporary diverts for mobile clients.")
                labelMUX.Text = QT("Connect to MU&X:")

                ' Use different driver
                pbxType.Tag = "Panasonic2"
                lnkNotes.Tag = "PanasonicKx"
                _Config = "DE,DT,DG"


            ' Like the branch above but with its own notes tag and a four-entry code list.
            Case "PANASONIC NS"
                pnlMUX.Visible = True
                pnlPbxTrunk.Visible = True
                pnlPbxIp.Visible = True
                pnlPbxFastDevices.Visible = True
                pbxExplanation.Text = QT("Connection is made using the '<1>' protocol.", , "CSTA") & " " & QT("Select the 'Connect to MUX' option when connecting through the Multiplexer.") & " " & QT("Fastdial devices are extensions that can be used as temporary diverts for mobile clients.")
                labelMUX.Text = QT("Connect to MU&X:", True)

                ' Use different driver
                pbxType.Tag = "Panasonic2"
                lnkNotes.Tag = "PanasonicNs"
                _Config = "DE,DP,DT,DG"


            ' A replaced driver tag, a fixed notes tag and a three-entry list.
            Case "SAMSUNG DIRECT"
                pnlPbxTrunk.Visible = True
                pnlPbxIp.Visible = True
                pbxExplanation.Text = ""

                ' Use different driver
                pbxType.Tag = "Samsung2"
                lnkNotes.Tag = "Samsung"
                _Config = "DE,DT,DG"


            ' The trunk panel is set visible twice. The tags keep their defaults.
            Case "QUANTUM"
                pnlPbxTrunk.Visible = True
                pnlPbxIp.Visible = True
                pnlPbxTrunk.Visible = True
                pbxExplanation.Text = ""
                _Config = "DE,DT,DG"


            ' A fixed notes tag while the driver tag keeps the first word. The code list has three
            ' entries.
            Case "SHORETEL"
                pnlPbxTrunk.Visible = True
                pnlPbxIp.Visible = True
                pbxExplanation.Text = ""
                lnkNotes.Tag = "ShoreTel"
                _Config = "DE,DT,DG"


            ' The layout depends on the upper-cased branding value "PartnerId". Listed values show
            ' the MUX checkbox, and credential fields appear only when gBeta is true. Any other
            ' value hides the checkbox and checks it. The lines after the inner Select apply to
            ' both paths.
            Case "SAMSUNG OFFICESERV"
                Select Case UCase(GetBrandingText("PartnerId"))
                    Case "SAMSUNG", "4COM", "BELREREN"
                        pnlMUX.Visible = True
                        ' pbxMUX.Checked is changed only while pbxMUX.Tag is empty. A non-empty
                        ' Tag leaves the checkbox as it was across selection changes.
                        If Len(pbxMUX.Tag) = 0 Then pbxMUX.Checked = False
                        pbxExplanation.Text = QT("Only extensions with names will be downloaded.") & " " & QT("Select the 'Connect to Link' option ONLY if you're connecting through an OfficeServ Link gateway.")
                        pnlPbxUser.Visible = gBeta
                        pnlPbxPassword.Visible = gBeta

                    Case Else
                        pnlMUX.Visible = False
                        If Len(pbxMUX.Tag) = 0 Then pbxMUX.Checked = True
                        pbxExplanation.Text = QT("Only extensions with names will be downloaded.") & " " & QT("Enter the IP address of the '<1>'.", , "OfficeServ Link server")
                End Select

                pnlPbxTrunk.Visible = True
                pnlPbxIp.Visible = True
                labelMUX.Text = QT("Connect to Lin&k:", True)
                lnkNotes.Tag = "SamsungOfficeServ"
                _Config = "DE,DT,DG"


            ' Two selection texts share this branch. Unlike the branch above, pbxMUX.Checked is
            ' cleared every time without checking its Tag. The explanation takes a branding value,
            ' with a fallback string, as QT's third argument.
            Case "SAMSUNG SCM EXPRESS", "SAMSUNG SCM"
                pbxMUX.Checked = False
                pbxExplanation.Text = QT("A '<1>' license is required to connect to this telephone system.", , GetBrandingText("LICENSE-PXP", "Advanced PBX"))
                pnlPbxTrunk.Visible = True
                pnlPbxIp.Visible = True
                pnlPbxPort.Visible = True
                pnlPbxFastDevices.Visible = True
                pbxType.Tag = "SamsungSCME"
                lnkNotes.Tag = "SamsungSCMExpress"
                _Config = "DE,DA,DT,DG"


            ' Full IP, port and credential fields, with a driver tag that the following branches
            ' also use.
            Case "MDS CLOUD"
                pnlPbxTrunk.Visible = True
                pnlPbxIp.Visible = True
                pnlPbxPort.Visible = True
                pnlPbxUser.Visible = True
                pnlPbxPassword.Visible = True
                pbxExplanation.Text = QT("")
                pbxType.Tag = "Siemens"
                lnkNotes.Tag = "MDS"
                _Config = "DE,DT,DG,DA"


            ' Two selection texts share this branch. The first/last trunk panel appears because,
            ' as the explanation says, trunks are entered as a range.
            Case "SIEMENS 3000", "UNIFY 3000"
                ' Schemaless
                pnlPbxTrunks.Visible = True
                pnlPbxTrunk.Visible = True
                pnlPbxIp.Visible = True
                pbxExplanation.Text = QT("Trunks cannot be automatically downloaded. Enter the first and last trunk numbers to create them and the numbers in between.")

                ' Online help
                pbxType.Tag = "Siemens"
                lnkNotes.Tag = "Siemens3000"
                _Config = "DE,DT,DG,DA"


            ' Two selection texts share this branch. It shows the trunk range panel and a second
            ' box captioned through QT's third argument.
            Case "SIEMENS OPENSCAPE BUSINESS", "UNIFY OPENSCAPE BUSINESS"
                pnlPbxTrunks.Visible = True
                pnlPbxTrunk.Visible = True
                pnlPbxIp.Visible = True
                pnlPbxIp2.Visible = True
                lblIP2.Text = QT("<1> server:", , "CSTA")
                pnlPbxUser.Visible = True
                pnlPbxPassword.Visible = True
                pbxExplanation.Text = QT("Trunks cannot be automatically downloaded. Enter the first and last trunk numbers to create them and the numbers in between.")
                ' The explanation is widened to its panel's width minus 10 and anchored right as
                ' well, so it stretches when the panel resizes. The width and anchor reset before
                ' the Select undoes this for other models.
                pbxExplanation.Width = pnlPbxExplanation.Width - 10
                pbxExplanation.Anchor = AnchorStyles.Top Or AnchorStyles.Left Or AnchorStyles.Right

                ' Online help
                pbxType.Tag = "Siemens"
                lnkNotes.Tag = "SiemensBusiness"
                _Config = "DE,DT,DG,DA"


            ' Like the branch above without the second box or the wider explanation. It has its
            ' own notes tag.
            Case "SIEMENS OPENSCAPE OFFICE", "UNIFY OPENSCAPE OFFICE"
                pnlPbxTrunks.Visible = True
                pnlPbxTrunk.Visible = True
                pnlPbxIp.Visible = True
                pbxExplanation.Text = QT("Trunks cannot be automatically downloaded. Enter the first and last trunk numbers to create them and the numbers in between.")

                ' Online help
                pbxType.Tag = "Siemens"
                lnkNotes.Tag = "SiemensHoome"
                _Config = "DE,DT,DG,DA"


            ' The trunk range panel stays hidden, and the port panel appears. The driver tag is
            ' shared with the neighbouring branches.
            Case "SIEMENS 4000", "UNIFY 4000"
                pnlPbxTrunks.Visible = False
                pnlPbxTrunk.Visible = True
                pnlPbxIp.Visible = True
                pnlPbxPort.Visible = True
                pbxExplanation.Text = QT("A CA4000 server is required to integrate to the Unify 4000. Enter the IP details for the CA4000 server above.")

                ' Online help
                pbxType.Tag = "Siemens"
                lnkNotes.Tag = "Siemens4000"
                _Config = "DE,DT,DG,DA"


            ' The same layout as the branch above with an empty explanation and its own notes tag.
            Case "SIEMENS 5000", "UNIFY 5000"
                pnlPbxTrunks.Visible = False
                pnlPbxTrunk.Visible = True
                pnlPbxIp.Visible = True
                pnlPbxPort.Visible = True
                pbxExplanation.Text = ""

                ' Online help
                pbxType.Tag = "Siemens"
                _Config = "DE,DT,DG,DA"
                lnkNotes.Tag = "Siemens5000"


            ' IP, port and trunk fields. The driver tag differs from the neighbouring branches.
            Case "SIEMENS 8000", "UNIFY 8000"
                pnlPbxTrunk.Visible = True
                pnlPbxIp.Visible = True
                pnlPbxPort.Visible = True
                pbxExplanation.Text = ""

                ' Use different driver
                pbxType.Tag = "CstaXml"
                lnkNotes.Tag = "Siemens8000"
                lnkNotes.Visible = True
                _Config = "DE,DT,DG,DA"


            ' Two selection texts share this branch, with a three-entry code list and a replaced
            ' driver tag.
            Case "SIEMENS REALITIS", "UNIFY REALITIS"
                pnlPbxTrunk.Visible = True
                pnlPbxIp.Visible = True
                pnlPbxPort.Visible = True
                pbxExplanation.Text = ""

                ' Online help
                lnkNotes.Tag = "SiemensRealitis"
                _Config = "DE,DT,DA"
                pbxType.Tag = "CSTA2"


            ' The IP box becomes a primary address field. The trunk length panel is reused for an
            ' alternate address, and the second box for a code shared by all handsets.
            Case "SPLICECOM MAXIMISER OS"
                pnlPbxTrunk.Visible = True
                pnlPbxPassword.Visible = True
                pnlPbxUser.Visible = True
                pnlPbxIp.Visible = True
                pnlPbxIp2.Visible = True
                lblIP.Text = QT("&Gatekeeper:", True)
                lblTrunkLength.Text = QT("&Alt gatekeeper:", True)
                lblIP2.Text = QT("P&artner code:", True)
                pnlPbxTrunkLength.Visible = True
                _Config = "DE,DP,DG"
                pbxExplanation.Text = QT("The telephone system must be available on the LAN or directly via VPN to work.") & " " & QT("The Partner Code needs to be the same for all monitored handsets.")


            ' Two selection texts share this branch. It hides the notes link, replaces the driver
            ' tag and sets a four-entry list.
            Case "TAPI", "TAPI (GENERIC)"
                pnlPbxTrunk.Visible = True
                pbxExplanation.Text = QT("Only use the generic TAPI connection if your telephone system is not listed and you have installed the drivers for it.")
                pbxType.Tag = "Tapi"
                lnkNotes.Visible = False
                _Config = "DE,DT,DG,DA"

            ' Two selection texts share one driver tag and the single-code list.
            Case "ELMEG HYBIRD", "GIGASET HYBIRD"
                pnlPbxTrunk.Visible = True
                pnlPbxIp.Visible = True
                pnlPbxUser.Visible = True
                pnlPbxPassword.Visible = True
                pbxExplanation.Text = ""
                lnkNotes.Visible = True
                _Config = "DE"
                pbxType.Tag = "Elmeg"

            ' Two selection texts share this branch. The tags keep their first-word defaults, and
            ' the code list has two entries.
            Case "TADIRAN AEONIX", "TADIRAN CORAL"
                pnlPbxTrunk.Visible = True
                pnlPbxIp.Visible = True
                pnlPbxUser.Visible = True
                pnlPbxPassword.Visible = True
                pbxExplanation.Text = QT("The username and password are the same as those that are used for programming the telephone system.")
                _Config = "DE,DG"

            ' The second box becomes an API token field, next to port and credentials.
            Case "TELEPO"
                pnlPbxIp.Visible = True
                pnlPbxPort.Visible = True
                pnlPbxUser.Visible = True
                pnlPbxPassword.Visible = True
                pnlPbxIp2.Visible = True
                lblIP2.Text = QT("&API token:", True)
                pbxExplanation.Text = QT("Enter the port to listen on.")
                _Config = "DE"

            ' The user panel stays hidden, and the password box takes a different value, as the
            ' explanation states. pnlPbxPassword is set visible twice.
            Case "SOLVIMEX STRATA CIX"
                pnlPbxTrunk.Visible = True
                pnlPbxPassword.Visible = True
                pnlPbxIp.Visible = True
                pnlPbxUser.Visible = False
                pnlPbxPassword.Visible = True
                pnlPbxPort.Visible = True
                pnlPbxFastDevices.Visible = True
                pbxExplanation.Text = QT("Enter the 'community name' in the password box. Turn on SNMP on the telephone system to enable directory download. Please note: there are some call scenarios that are not completely modelled. These include 'Pooled Line Keys (GCOs)'. Check the documentation for more details.") & " " & QT("Fastdial devices are extensions that can be used as temporary diverts for mobile clients.")
                _Config = "DE,DG"

            ' The same explanation and code list as the branch above, without touching the user
            ' panel.
            Case "SOLVIMEX CTX"
                pnlPbxTrunk.Visible = True
                pnlPbxPassword.Visible = True
                pnlPbxIp.Visible = True
                pnlPbxFastDevices.Visible = True
                pnlPbxPort.Visible = True
                pbxExplanation.Text = QT("Enter the 'community name' in the password box. Turn on SNMP on the telephone system to enable directory download. Please note: there are some call scenarios that are not completely modelled. These include 'Pooled Line Keys (GCOs)'. Check the documentation for more details.") & " " & QT("Fastdial devices are extensions that can be used as temporary diverts for mobile clients.")
                _Config = "DE,DG"

            ' Identical in layout to the branch above.
            Case "SOLVIMEX IPEDGE"
                pnlPbxTrunk.Visible = True
                pnlPbxPassword.Visible = True
                pnlPbxIp.Visible = True
                pnlPbxFastDevices.Visible = True
                pnlPbxPort.Visible = True
                pbxExplanation.Text = QT("Enter the 'community name' in the password box. Turn on SNMP on the telephone system to enable directory download. Please note: there are some call scenarios that are not completely modelled. These include 'Pooled Line Keys (GCOs)'. Check the documentation for more details.") & " " & QT("Fastdial devices are extensions that can be used as temporary diverts for mobile clients.")
                _Config = "DE,DG"

            ' Two selection texts share a replaced driver tag and a fixed notes tag.
            Case "MITEL 3000", "VERSATILITY"
                pnlPbxTrunk.Visible = True
                pnlPbxIp.Visible = True
                pbxExplanation.Text = QT("Only digital and IP handsets are supported.")

                ' Use different driver
                pbxType.Tag = "Versatility"
                lnkNotes.Tag = "Mitel3000"

            ' This entry hides the notes link and shows a literal explanation, leaving every other
            ' default in place.
            Case "--BETA--"
                lnkNotes.Visible = False
                pbxExplanation.Text = "These integration to these PBXs are not of 'release' standard. Please use with caution."

            ' IP and credential fields only. The tags keep their defaults.
            Case "UNIVERSE"
                pnlPbxIp.Visible = True
                pnlPbxUser.Visible = True
                pnlPbxPassword.Visible = True

            ' The IP box gets a domain caption and the second box an address caption, and the
            ' password caption becomes a token. The explanation is first emptied and then set to a
            ' literal string.
            Case "VOICENET"
                lblIP.Text = QT("&Domain:", False)
                lblIP2.Text = QT("&IP Address:", False)
                pnlPbxTrunk.Visible = True
                pnlPbxIp.Visible = True
                pnlPbxIp2.Visible = True
                pnlPbxPassword.Visible = True
                lblPassword.Text = QT("&Token:", True)
                pnlPbxPort.Visible = True
                pbxExplanation.Text = ""
                pbxType.Tag = "Voicenet"
                lnkNotes.Tag = "Voicenet"
                pbxExplanation.Text = "Enter the API domain to connect to. Enter the public IP address and port number that THIS server can be reached on."

            ' Fields and code list for one model, with a replaced driver tag.
            Case "ZULTYS MX"
                pnlPbxTrunk.Visible = True
                pnlPbxPassword.Visible = True
                pnlPbxUser.Visible = True
                pnlPbxIp.Visible = True
                pnlPbxPort.Visible = False
                pbxExplanation.Text = QT("A CSTA username and password is required.") & " " & QT("The username and password are case sensitive.")
                pbxType.Tag = "CSTAXML"
                lnkNotes.Visible = True
                _Config = "DE"


            ' This matches either a literal or an upper-cased QT result. The trunk range panel is
            ' reused for an extension range with literal captions, which the caption reset at the
            ' top restores. Setting pnlPbxAuto visible repeats the default.
            Case "RELAY CONNECTION", UCase(QT("Relay Connection"))
                pnlPbxTrunks.Visible = True
                LabelFirst.Text = "&First extension:"
                LabelLast.Text = "&Last extension:"
                pnlPbxAuto.Visible = True
                pnlPbxTrunk.Visible = False
                pnlPbxIp.Visible = True
                pnlPbxPort.Visible = True
                pbxExplanation.Text = QT("Enter the IP address of the master server.") & " " & QT("Enter the first and last extensions to download a range of devices.")
                _Config = "DE,DG,DA"

                ' Online help
                pbxType.Tag = "UCTAPI"
                lnkNotes.Visible = False


            ' Any unlisted selection keeps every default set before the Select: first-word tags,
            ' code list "DE", an empty explanation and the picture. The notes link is hidden.
            Case Else
                lnkNotes.Visible = False

        End Select

        ' Hide the fast devices if multi-tenanting
        If Len(gTenantId) > 1 Then
            ' The condition needs a tenant ID of at least two characters, so an empty or
            ' one-character ID leaves the panel as the branch set it. Running after the Select
            ' lets this override every branch that showed the panel.
            pnlPbxFastDevices.Visible = False
        End If

        ' This branding check runs after every branch, so a "TAPI" value hides the notes link
        ' whichever model was selected.
        If GetBrandingText("ConfigSections") = "TAPI" Then
            lnkNotes.Visible = False
        End If
        ' This is written once, after all branching, so it always holds the list for the current
        ' selection. For example, a branch setting "DE,DT,DG" leaves exactly that string, and any
        ' branch that sets no list leaves "DE".
        lConfig.Tag = _Config

        ' Must delete this if hiding trunks
        If IsTrue(GetBrandingInteger("HideTrunkAccess", 0)) Then
            ' Both branding checks run after the Select, so they override every branch. When the
            ' trunk panel is hidden, its text is also emptied so no stale value remains in the
            ' hidden box. GetBrandingInteger is given 0 as its fallback, and the result goes
            ' through IsTrue.
            pbxTrunk.Text = ""
            pnlPbxTrunk.Visible = False
        End If
        If IsTrue(GetBrandingInteger("HidePbxAuto", 0)) Then
            ' This forces auto-create on and hides its panel, overriding the visible default set
            ' before the Select. The statement after these checks enables pbxButtons at the end of
            ' every run that gets that far.
            pbxAutoCreate.Checked = True
            pnlPbxAuto.Visible = False
        End If

        ' Back on
        pbxButtons.Enabled = True

    End Sub

End Class
