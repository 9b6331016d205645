''' <summary>
''' Translates English user-interface text into a chosen language by looking each phrase up in an
''' OLE DB dictionary file named after that language, and applies the text and right-to-left layout
''' across whole Windows Forms trees. Initialize must run first: it picks the language (falling back
''' to the Windows user language, then ENGLISHUS), opens the dictionary, may open a translator
''' window, and caches the unit letters for abbreviated durations. Translate strips decorations such
''' as a trailing colon, number, ellipsis, parentheses and an accelerator ampersand, rewrites plural
''' and brace markers, passes the core to TranslateWord, then reattaches the pieces.
''' TranslateComponent and TranslateControl walk forms, tool strips and controls, keeping the
''' current name in m_dbgContext so dictionary-building mode can record where each phrase was seen.
''' FormatNice, TranslateDuration and TranslateDateTime turn raw values into readable text, and
''' GetData and SetData read and write one dictionary row.
''' </summary>
Public Class Translation
    ''' <summary>
    ''' Two-letter code for the chosen language from GetLanguageCode; a language name that
    ''' GetLanguageCode does not list, such as TEST, leaves it Nothing after Initialize.
    ''' </summary>
    Public LanguageCode As String = ""
    Private m_Application As String
    ''' <summary>
    ''' Upper-cased language name; it is also the dictionary file name without its .dct extension,
    ''' and the key that selects TEST mode and the CJK accelerator rule in Translate.
    ''' </summary>
    Private m_Language As String
    ''' <summary>
    ''' Dictionary connection queried by TranslateWord, GetData and SetData. It is Nothing when no
    ''' dictionary file exists, which makes TranslateWord return text unchanged and the public
    ''' TranslateComponent do nothing; for TEST it may hold an unopened connection so that form
    ''' walks still run.
    ''' </summary>
    Private m_Conn As OleDb.OleDbConnection

    ''' <summary>
    ''' Translator window; when present, DebugOutput hands it every phrase TranslateWord looks up.
    ''' </summary>
    Private m_dbgForm As frmTranslation = Nothing
    ''' <summary>
    ''' Name of the form or control being translated, written into the Usage column while building a
    ''' dictionary.
    ''' </summary>
    Private m_dbgContext As String = ""
    ''' <summary>
    ''' Dictionary-building mode: phrases missing from Words are inserted with an empty translation,
    ''' and found phrases collect usage contexts.
    ''' </summary>
    Private m_dbgCreate As Boolean = False

    ''' <summary>
    ''' Three letters that abbreviated TranslateDuration uses by position as the hour, minute and
    ''' second suffixes; Initialize replaces them with the dictionary's translation of "hms".
    ''' </summary>
    Private m_HMS As String = "hms"

    Private m_RightToLeft As Boolean = False

    ''' <summary>
    ''' Windows API call returning the current user's language identifier, decoded by
    ''' GetDefaultLanguage.
    ''' </summary>
    Public Declare Function GetUserDefaultLangID Lib "kernel32" () As Integer

    ''' <summary>
    ''' Leaves the object without a language or dictionary; until Initialize runs, m_Conn is
    ''' Nothing, so TranslateWord returns every phrase as given.
    ''' </summary>
    Public Sub New()
        ' Do nothing.
    End Sub

    Public Sub New(ByVal sApplication As String, ByVal sLanguage As String)
        Initialize(sApplication, sLanguage)
    End Sub

    ''' <summary>
    ''' Picks the language, locates and opens its dictionary, and sets up debugging before caching
    ''' m_HMS; the lookup of "hms" comes last because it needs the connection opened just before it.
    ''' It can be called again on an existing instance, but here the translator window and building
    ''' mode are only ever switched on, never off.
    ''' </summary>
    Public Sub Initialize(ByVal sApplication As String, ByVal sLanguage As String)
        ' Errors are reported through DealError and execution resumes at the next statement, so a
        ' failure such as an unreadable dictionary file does not stop the remaining setup.
        On Error GoTo PROC_ERR

        Dim sSource As String = "."
        ' The dictionary folder defaults to the application's own folder.
        sSource = My.Application.Info.DirectoryPath

        m_Application = sApplication
        m_Language = UCase$(sLanguage)

        ' An empty name asks Windows for the user's language through GetDefaultLanguage.
        If Len(m_Language) = 0 Or m_Language = "" Then
            m_Language = GetDefaultLanguage()
        End If

        ' Second fallback, for when GetDefaultLanguage came back empty after an error it resumed
        ' past.
        If Len(m_Language) = 0 Then
            m_Language = "ENGLISHUS"
        End If
        LanguageCode = GetLanguageCode(m_Language)

        ' Right-to-left layout applies only to ARABIC and HEBREW; it drives the RightToLeft
        ' property and the mirroring in the form walk.
        m_RightToLeft = UCase(m_Language) = "ARABIC" Or UCase(m_Language) = "HEBREW"

        ' The -devicesource switch, matched case-insensitively anywhere on the command line,
        ' points at a fixed development folder.
        If InStr(Command(), "-devicesource", CompareMethod.Text) > 0 Then
            sSource = "c:\source\suite.25\Language\"
        End If
        ' The folder chosen so far is passed to GetSetting together with the
        ' Machine\Language\Directory key, and its result becomes the folder.
        sSource = GetSetting("Machine\Language\Directory", sSource)

        ' Building mode comes from the Machine\Language\Create setting or the -CreateDictionary
        ' switch.
        If IsTrue(GetSetting("Machine\Language\Create", "0")) Or InStr(Command(), "-CreateDictionary", CompareMethod.Text) > 0 Then
            m_dbgCreate = True
        End If

        ' The translator window opens for the debug setting, the TEST language, building mode or
        ' the -Translator switch; it is given this instance so it can call back into it.
        If IsTrue(GetSetting("Machine\Language\Debug", "0")) Or sLanguage = "TEST" Or m_dbgCreate Or InStr(Command(), "-Translator", CompareMethod.Text) > 0 Then
            m_dbgForm = New frmTranslation
            m_dbgForm.lblApplication.Text = m_Application
            m_dbgForm.lblLanguage.Text = m_Language
            m_dbgForm.oTranslation = Me
            m_dbgForm.Show()
        End If

        ' The "x" prefix lets Right work on an empty folder string; a missing trailing backslash
        ' is added, so "C:\App" becomes "C:\App\".
        If Right("x" & sSource, 1) <> "\" Then sSource &= "\"
        ' The dictionary is the file <folder><LANGUAGE>.dct, for example DEUTSCH.dct when the
        ' language is DEUTSCH.
        If Exist(sSource & m_Language & ".dct") Then
            m_Conn = New OleDb.OleDbConnection()
            'need to use correct provider depending on process bitness
            If System.Environment.Is64BitProcess Then
                ' Jet 4.0 has no 64-bit version, so 64-bit processes must use the ACE provider.
                m_Conn.ConnectionString = "Provider=Microsoft.Ace.OLEDB.12.0;Data source=" & sSource & m_Language & ".dct"
            Else
                m_Conn.ConnectionString = "Provider=Microsoft.Jet.OLEDB.4.0;Data source=" & sSource & m_Language & ".dct"
            End If
            m_Conn.Open()
        Else
            ' With no file, TEST still works because TranslateWord produces its text without any
            ' query.
            If sLanguage = "TEST" Then
                ' Mono implements no OleDb: there the connection can't be made, and a half-made one ends the program when it is collected
                If Type.GetType("Mono.Runtime") Is Nothing Then m_Conn = New OleDb.OleDbConnection()
            Else
                ' Any other language without a file runs untranslated.
                m_Conn = Nothing
            End If
        End If

        ' If "hms" has no entry, TranslateWord returns it unchanged and the English letters stay.
        m_HMS = Translate("hms")

PROC_EXIT:
        Exit Sub
PROC_ERR:
        DealError(Err.Description & "  @  Translation.Init")
        Resume Next
    End Sub

    ''' <summary>
    ''' Maps an upper-cased language name to the code stored in LanguageCode; a name not listed
    ''' falls through Case Else with no Return, so the function yields Nothing.
    ''' </summary>
    Public Function GetLanguageCode(ByVal sLanguage As String) As String
        On Error GoTo PROC_ERR
        Select Case UCase$(sLanguage)
            Case "ARABIC" : Return "ar"
            Case "BRASILEIRO" : Return "br"
            Case "BULGARIAN" : Return "bg"
            Case "CHINESES" : Return "zs"
            Case "CHINESET" : Return "zt"
            Case "CROATIAN" : Return "hr"
            Case "CESKY" : Return "cz"
            Case "DANSK" : Return "da"
            Case "NEDERLANDS" : Return "nl"
            Case "ENGLISHUK" : Return "uk"
            Case "ENGLISHUS" : Return "us"
            Case "SUOMI" : Return "fi"
            Case "FRANCAIS" : Return "fr"
            Case "DEUTSCH" : Return "de"
            Case "GREEK" : Return "el"
            Case "HEBREW" : Return "he"
            Case "MAGYAR" : Return "hu"
            Case "ICELANDIC" : Return "is"
            Case "ITALIANO" : Return "it"
            Case "JAPANESE" : Return "ja"
            Case "KOREAN" : Return "ko"
            Case "LITHUANIAN" : Return "lt"
            Case "NORSK" : Return "no"
            Case "POLSKI" : Return "pl"
            Case "PORTUGUES" : Return "pt"
            Case "ROMANA" : Return "ro"
            Case "RUSSIAN" : Return "ru"
            Case "SERBIAN" : Return "sr"
            Case "ESPANOL" : Return "es"
            Case "SVENSK" : Return "sv"
            Case "TURKISH" : Return "tr"
            Case "CYMRAEG" : Return "cy"
            Case Else
        End Select

PROC_EXIT:
        Exit Function
PROC_ERR:
        DealError(Err.Description & "  @  Translation.GetLanguageCode")
        Resume Next
    End Function

    ''' <summary>
    ''' True only when a dictionary connection exists and is open; the unopened TEST connection and
    ''' a missing file both give False.
    ''' </summary>
    Public ReadOnly Property Ready() As Boolean
        Get
            If m_Conn Is Nothing Then Return False
            Return m_Conn.State = ConnectionState.Open
        End Get
    End Property

    ''' <summary>
    ''' Maps the Boolean flag onto the Windows Forms enumeration used by the form walk; IIf returns
    ''' Object, which is converted here to the enumeration.
    ''' </summary>
    Public ReadOnly Property RightToLeft() As System.Windows.Forms.RightToLeft
        Get
            Return IIf(m_RightToLeft, System.Windows.Forms.RightToLeft.Yes, System.Windows.Forms.RightToLeft.No)
        End Get
    End Property

    ''' <summary>
    ''' Overload with no accelerator handling and empty parameters.
    ''' </summary>
    Public Function Translate(ByVal sText As String) As String
        On Error GoTo PROC_ERR
        Return Translate(sText, False, "")
PROC_EXIT:
        Exit Function
PROC_ERR:
        DealError(Err.Description & "  @  Translation.Translate")
        Resume Next
    End Function

    ''' <summary>
    ''' Overload with empty parameters.
    ''' </summary>
    Public Function Translate(ByVal sText As String, ByVal bAccelerator As Boolean) As String
        On Error GoTo PROC_ERR
        Return Translate(sText, bAccelerator, "")
PROC_EXIT:
        Exit Function
PROC_ERR:
        DealError(Err.Description & "  @  Translation.Translate")
        Resume Next
    End Function

    ''' <summary>
    ''' Strips decorations from sText, rewrites plural and brace markers, looks the core up through
    ''' TranslateWord, substitutes sP1 and sP2 and reattaches everything. For "Save As...:" the
    ''' colon and then the ellipsis are removed, leaving suffix "...:" and core "Save As"; the
    ''' core's translation is returned with "...:" appended.
    ''' </summary>
    Public Function Translate(ByVal sText As String, ByVal bAccelerator As Boolean, ByVal sP1 As String, Optional ByVal sP2 As String = "") As String
        ' The function name itself holds the working string below, so after an error the code
        ' resumes and the function returns whatever text it holds by then.
        On Error GoTo PROC_ERR

        Dim lPos As Int32
        Dim lCount As Int32
        Dim sSearchFor As String
        Dim sWithWords As String
        Dim sSuffix As String
        Dim sPrefix As String
        Dim sPostfix As String
        Dim sAccelerator As String

        ' Empty input returns empty text without a lookup.
        If Len(sText) = 0 Then
            Return ""
        End If

        sSuffix = ""
        sAccelerator = ""
        sPrefix = ""
        sPostfix = ""

        'If trim string is empty Then Return
        '   just the original
        '   (This you do get a lot of)
        If Len(Trim$(sText)) = 0 Then
            Return sText
        End If

        'Now put the text into a working string
        '   so that we can play with it
        'Any changes to this string
        Translate = sText

        'Determine suffix -- do this because it may be part of the "..."
        '   "+..." case which would screw us up further down
        'there is a suffix if the last character is a :
        '   ALSO: any 2 character suffix is assumed to be a
        '   number (so far)
        If Right$("x" & Translate, 1) = ":" Then
            'Get rid of :, save it off
            Translate = Left$(Translate, Len(Translate) - 1)
            sSuffix = ":"
        End If

        'There is a number suffix if the last two characters
        '   are numeric
        If Val(Right$(Translate, 2)) > 2 Then
            If Len(Translate) > 3 Then
                'just take the last two
                sSuffix = Right$(Translate, 2) & sSuffix
                Translate = Left$(Translate, Len(Translate) - 2)
            End If
        End If

        'Check for the "..." part
        If Right$("xxx" & Translate, 3) = "..." Then
            'Clip off, save it off
            Translate = Left$(Translate, Len(Translate) - 3)
            ' The "..." is placed before any colon or number saved above, so both are restored.
            sSuffix = "..." & sSuffix
        End If

        'See if there are parenthesis around the word
        If Left$(Translate & "x", 1) = "(" And Right$("x" & Translate, 1) = ")" Then
            'Clip off, save it off
            Translate = Mid$(Translate, 2, Len(Translate) - 2)
            ' "(None)" becomes the core "None" with "(" and ")" saved, so the bare word is looked
            ' up; the "x" padding stops an empty string from matching.
            sPrefix = "("
            sPostfix = ")"
        End If

        'Check for the "&" part
        If InStr(Translate, "&") > 0 And bAccelerator Then
            'It's there, note it and clip it off
            sAccelerator = UCase$(Mid$(Translate & " ", InStr(Translate, "&") + 1, 1))
            ' The accelerator is the first character after the first "&", upper-cased: "&File"
            ' gives "F" and the core "File". When "&" is followed by a space or ends the text, the
            ' padding space makes sAccelerator a space and the ampersand stays; otherwise every
            ' "&" is removed.
            If sAccelerator = " " Then
                'Probably a spacle "& c..." like "At &Band"
                sAccelerator = ""
            Else
                'remove "&"
                Translate = Replace(Translate, "&", "")
            End If
        End If

        'Handle Plural Substitutions <1 number, handle single and plural
        For lCount = 1 To 2
            ' Plural markers take the form "<1 word>" or "<2 word>", tied to sP1 and sP2; only the
            ' first marker of each number is rewritten.
            lPos = InStr(Translate, "<" & lCount & " ")
            If lPos > 0 Then
                'Get this item
                sSearchFor = Mid$(Translate, lPos)

                 'get rid of code following lCount> code
                sSearchFor = Left$(sSearchFor, InStr(sSearchFor, ">"))

                    'Clip off <1 >
                sWithWords = Trim$(Mid$(sSearchFor, 3, Len(sSearchFor) - 3))

                ' A parameter equal to 1 keeps the word singular; any other value, including empty
                ' text that Val reads as 0, applies English plural endings. For "<1 hour>" with
                ' sP1 "3", "hour" becomes " hours", the marker becomes "<1> hours", and after
                ' lookup and substitution the result is "3 hours".
                If Val(IIf(lCount = 1, sP1, sP2)) = 1 Then
                    sWithWords = " " & sWithWords
                Else
                    ' Single-character words get no ending and no leading space, so "<1 h>" with 3
                    ' becomes "<1>h" and finally "3h", while with 1 it becomes "1 h".
                    If Len(sWithWords) > 1 Then
                        If UCase$(Right$("xx" & sWithWords, 2)) = "CH" Then
                            sWithWords = " " & sWithWords & "es"

                            'ands with the letter a or letter e need "s" appended to end
                        ElseIf UCase$(Right$("xx" & sWithWords, 2)) = "AY" Or UCase$(Right$("xx" & sWithWords, 2)) = "EY" Then
                            sWithWords = " " & sWithWords & "s"

                        ElseIf UCase$(Right$("xx" & sWithWords, 1)) = "Y" Then
                            ' "city" becomes "cities", whereas "day" and "key" take the "s" branch
                            ' above and "match" the "es" branch.
                            sWithWords = " " & Left$(sWithWords, Len(sWithWords) - 1) & "ies"
                        Else
                            sWithWords = " " & sWithWords & "s"
                        End If
                    End If
                End If

                 'Hook in the stuff
                Translate = Left$(Translate, lPos - 1) & "<" & lCount & ">" & sWithWords & Mid$(Translate, lPos + Len(sSearchFor))
            End If
        Next lCount 'Plural Substitutions

        'Handle param substitution with words in { }
        If InStr(Translate, "{") > 0 Then
            ' Text in braces is cut out and replaced by "<1>", and the enclosed words become sP1,
            ' overriding the caller's value: "Hello {Bob} there" becomes "Hello <1> there" with
            ' sP1 "Bob". Only the first brace pair is handled, and a missing "}" takes the rest of
            ' the text.
            sP1 = Mid$(Translate, InStr(Translate, "{") + 1)
            Translate = Left$(Translate, InStr(Translate, "{") - 1) & "<1>" & Mid$(sP1, InStr(sP1 & "}", "}") + 1)

            sP1 = Left$(sP1, InStr(sP1 & "}", "}") - 1)
            ' When the braces were the whole phrase, the enclosed words are returned directly,
            ' with no lookup and no decorations restored.
            If Translate = "<1>" Then Return sP1
        End If

        ' The lookup happens while "<1>" and "<2>" are still in the text, so dictionary entries
        ' carry the markers and a translation may place the parameters in any order.
        Translate = TranslateWord(Translate)

        'Handle the non-plural substitutions
        Translate = Replace(Translate, "<1>", sP1)
        Translate = Replace(Translate, "<2>", sP2)

        'Figure out if we need to add a & plus where?

        If Len(sAccelerator) > 0 Then

            'never add & in chinese radical
            ' was originally only chinese, added J&K for consistency
            lPos = InStr(1, Translate, sAccelerator, vbTextCompare)
            ' The ampersand goes before the first case-insensitive match of the accelerator letter
            ' in the translated text; if "&File" translates to "Fichier", the result is
            ' "&Fichier".
            If lPos > 0 Then
                'This accelerator is already there from the translated string

                Translate = Left$(Translate, lPos - 1) & "&" & Mid$(Translate, lPos)
            Else
                'Not there - space over if possible
                Select Case m_Language
                    ' For these languages a letter absent from the translation gets no ampersand
                    ' at all; other languages get one at the front, so "&File" translated as
                    ' "Datei" becomes "&Datei".
                    Case "CHINESES", "CHINESET", "JAPANESE", "KOREAN"
                    'do nothing
                    Case Else
                        Translate = "&" & Translate 'no space, just stack it
                End Select
            End If
        End If

        'Re-assemble
        Translate = sPrefix & Translate & sPostfix & sSuffix

PROC_EXIT:
        Exit Function
PROC_ERR:
        DealError(Err.Description & " @ Translation.Translate")
        Resume Next
    End Function

    ''' <summary>
    ''' Returns the dictionary translation of one phrase, or the phrase itself. A row with a text
    ''' translation returns it; a row whose Translation is null counts as found and returns the
    ''' English; no row leaves sValue Nothing, which in building mode inserts the phrase. An empty
    ''' translation also falls back to the English at the end.
    ''' </summary>
    Private Function TranslateWord(ByVal sText As String)
        On Error GoTo PROC_ERR

        Dim sValue As String

        ' TEST needs no dictionary (under Mono, where OleDb is not implemented, its unopened connection cannot be made)
        If m_Conn Is Nothing AndAlso m_Language <> "TEST" Then
            If Left$(sText, 9) = "Location:" Then
                sText = Mid$(sText, 10)
            End If
            Return sText
        End If

        If m_Language = "TEST" Then
            ' TEST mode mirrors the trimmed text and marks it with "#", then restores the reversed
            ' markers: "<1> hours" becomes "sruoh <1>#", so untranslated strings stand out on
            ' screen.
            sValue = Reverse(sText) & "#"
            sValue = Replace(sValue, ">1<", "<1>")
            sValue = Replace(sValue, ">2<", "<2>")
        Else
            ' OLE DB binds parameters by position rather than name, so each command here adds its
            ' parameters in the order the placeholders appear.
            Dim cmd As New OleDb.OleDbCommand("select [Translation] from [Words] where [English] = @English", m_Conn)
            cmd.Parameters.AddWithValue("@English", sText)
            Dim result As Object = cmd.ExecuteScalar()
            cmd.Dispose()
            sValue = Nothing
            If TypeOf result Is String Then
                sValue = CStr(result)
            ElseIf TypeOf result Is DBNull Then
                sValue = sText
            End If
        End If
        If sValue Is Nothing Then
            If m_dbgCreate Then
                Dim sUsage As String = m_dbgContext & IIf(Len(m_dbgContext) > 0, ", ", "")
                ' A new row gets an empty Translation and a Usage of the current context followed
                ' by ", ", or empty Usage when there is no context.
                Dim cmd As New OleDb.OleDbCommand("insert into [Words] ([Translation], [English], [Usage]) values ('', @English, @Usage);", m_Conn)
                cmd.Parameters.AddWithValue("@English", sText)
                cmd.Parameters.AddWithValue("@Usage", sUsage)
                cmd.ExecuteNonQuery()
                cmd.Dispose()
            End If
            ' A phrase missing from the dictionary loses a leading "Location:" just as when there
            ' is no dictionary.
            If Left$(sText, 9) = "Location:" Then
                sText = Mid$(sText, 10)
            End If
        Else
            ' With building mode and a known context, the context is added to the row's Usage
            ' list.
            If m_dbgCreate And (Len(m_dbgContext) > 0) Then
                ' read current usage phrase
                Dim cmd As New OleDb.OleDbCommand("select [Usage] from [Words] where [English] = @English", m_Conn)
                cmd.Parameters.AddWithValue("@English", sText)
                ' Appending "" turns a null Usage into empty text.
                Dim sUsage As String = cmd.ExecuteScalar() & ""
                cmd.Dispose()

                ' Append the new context, only if unique
                If InStr(sUsage, m_dbgContext & ",", CompareMethod.Text) = 0 And sUsage <> "..." Then
                    sUsage = sUsage & m_dbgContext & ", "
                    ' A list longer than 150 characters is replaced by "...", which then stops
                    ' further additions.
                    If Len(sUsage) > 150 Then sUsage = "..."
                    cmd = New OleDb.OleDbCommand("update [Words] set [Usage]=@Usage where [English] = @English", m_Conn)
                    cmd.Parameters.AddWithValue("@Usage", sUsage)
                    cmd.Parameters.AddWithValue("@English", sText)
                    cmd.ExecuteNonQuery()
                    cmd.Dispose()
                End If
            End If
        End If

        ' The translator window receives sValue even when it is Nothing, before the English
        ' fallback below.
        DebugOutput(m_dbgContext, sText, sValue)

        'Return translated string
        If Len(sValue) > 0 Then Return sValue

        'If not in language, just return the original (English)
        Return sText

PROC_EXIT:
        Exit Function
PROC_ERR:
        DealError(Err.Description & "  @  Translation.TranslateWord")
        Resume Next
    End Function

    ''' <summary>
    ''' Turns a raw value into display text by a format name matched case-insensitively. Words are
    ''' wrapped in {{ }} and the final Replace removes those markers; an unknown format name passes
    ''' the value through with only that removal.
    ''' </summary>
    Public Function FormatNice(ByVal oValue As Object, ByVal sFormat As String) As String
        Dim lDuration As Integer
        Dim sNice As String

        On Error GoTo PROC_ERR

        Select Case UCase$(sFormat)
            Case "PROPER"
                oValue = Proper(oValue & "", False)

            Case "DOW"
                ' Values 1 to 7 map Sunday to Saturday; anything else makes Choose return Nothing.
                oValue = Choose(Val(oValue), "{{Sunday}}", "{{Monday}}", "{{Tuesday}}", "{{Wednesday}}", "{{Thursday}}", "{{Friday}}", "{{Saturday}}")

            Case "TIME"
                If Left$(oValue, 1) = "#" Then
                    oValue = Mid$(oValue, 2)
                End If
                ' The time is read from fixed positions of text shaped like "yyyy-mm-dd hh:mm:ss":
                ' characters 12–13 are hours, 15–16 minutes and 18–19 seconds, after any leading
                ' "#" is dropped.
                oValue = TimeSerial(Val(Mid$(oValue, 12, 2)), Val(Mid$(oValue, 15, 2)), Val(Mid$(oValue, 18, 2)))

            Case "DATE"
                If Len(oValue) = 0 Then Return ""
                If Left$(oValue, 1) = "#" Then
                    oValue = Mid$(oValue, 2)
                End If
                ' A value that is not already a Date is parsed from its first ten characters as
                ' "yyyy-mm-dd".
                If VarType(oValue) <> VariantType.Date Then
                    oValue = DateSerial(Val(Mid$(oValue, 1, 4)), Val(Mid$(oValue, 6, 2)), Val(Mid$(oValue, 9, 2)))
                End If
                ' Today and yesterday get their own words, two to seven days back gets the weekday
                ' name, and anything else gets day number, abbreviated month and year, such as day
                ' 5 of March giving "5 Mar " followed by the year.
                If oValue.Date = Date.Today Then
                    oValue = "{{Today}}"
                ElseIf oValue.Date = (DateAdd(DateInterval.Day, -1, Date.Today)) Then
                    oValue = "{{Yesterday}}"
                ElseIf oValue.Date >= (DateAdd(DateInterval.Day, -7, Date.Today)) And oValue.Date <= (DateAdd(DateInterval.Day, -2, Date.Today)) Then
                    oValue = Choose(Weekday(oValue, FirstDayOfWeek.Sunday), "{{Sunday}}", "{{Monday}}", "{{Tuesday}}", "{{Wednesday}}", "{{Thursday}}", "{{Friday}}", "{{Saturday}}")
                Else
                    oValue = DateAndTime.Day(oValue) & " {{" & Choose(Month(oValue), "Jan", "Feb", "Mar", "Apr", "May", "Jun", "Jul", "Aug", "Sep", "Oct", "Nov", "Dec") & "}} " & Year(oValue)
                End If
            Case "DATE2"
                If Len(oValue) = 0 Then Return ""
                If Left$(oValue, 1) = "#" Then
                    oValue = Mid$(oValue, 2)
                End If
                ' Unlike DATE, the value is always parsed from text and always shown in the
                ' day-month-year form.
                oValue = DateSerial(Val(Mid$(oValue, 1, 4)), Val(Mid$(oValue, 6, 2)), Val(Mid$(oValue, 9, 2)))
                oValue = DateAndTime.Day(oValue) & " {{" & Choose(Month(oValue), "Jan", "Feb", "Mar", "Apr", "May", "Jun", "Jul", "Aug", "Sep", "Oct", "Nov", "Dec") & "}} " & Year(oValue)

            Case "DIRECTION"
                Select Case UCase$(oValue)
                    Case "I" : oValue = "{{In}}"
                    Case "O" : oValue = "{{Out}}"
                    Case "N" : oValue = "{{Internal}}"
                    Case Else
                End Select

            Case "NONE"
                If Len(oValue) = 0 Then oValue = "({{None}})"

            Case "UNKNOWN"
                If Len(oValue) = 0 Then oValue = "({{Unknown}})"

            Case "HOUR"
                ' The hour range is built from the value as given, so "9" becomes "9:00-9:59".
                oValue = Val(oValue) & ":00-" & oValue & ":59"

            Case "DURATION"
                ' Seconds are split into hours, minutes and seconds through the plural markers:
                ' 3725 gives "1 hour, 2 mins, 5 secs". Each test is strict, so exactly 3600 gives
                ' "60 mins" and exactly 60 gives "60 secs"; zero or non-numeric input gives "0
                ' secs".
                lDuration = Val(oValue & "")
                sNice = ""

                If lDuration > 3600 Then
                    sNice = Translate("<1 hour>", False, Int(lDuration / 3600)) & ", "
                    lDuration = lDuration Mod 3600
                End If
                If lDuration > 60 Then
                    sNice = sNice & Translate("<1 min>", False, Int(lDuration / 60)) & ", "
                    lDuration = lDuration Mod 60
                End If
                If lDuration > 0 Or Len(sNice) = 0 Then
                    sNice = sNice & Translate("<1 sec>", False, lDuration & "") & ", "
                End If
                If Len(sNice) > 0 Then
                    ' Drops the trailing ", " left by the last unit.
                    sNice = Left$(sNice, Len(sNice) - 2)
                End If
                oValue = sNice

            Case "DURATION2"
                ' The short form uses single-letter units, which the plural rules leave bare: 7322
                ' gives "2h, 2m, 2s", and zero gives empty text.
                lDuration = Val(oValue & "")
                sNice = ""
                If lDuration > 3600 Then
                    sNice = Translate("<1 h>", False, Int(lDuration / 3600)) & ", "
                    lDuration = lDuration Mod 3600
                End If
                If lDuration > 60 Then
                    sNice = sNice & Translate("<1 m>", False, Int(lDuration / 60)) & ", "
                    lDuration = lDuration Mod 60
                End If
                If lDuration > 0 Then
                    sNice = sNice & Translate("<1 s>", False, lDuration & "") & ", "
                End If
                If Len(sNice) > 0 Then
                    sNice = Left$(sNice, Len(sNice) - 2)
                End If
                oValue = sNice

            Case "DURATIONCLASS"
                Select Case UCase$(oValue)
                    Case "A" : oValue = "{{Over one hour}}"
                    Case "B" : oValue = "{{Over thirty minutes}}"
                    Case "C" : oValue = "{{Over five minutes}}"
                    Case "D" : oValue = "{{Over one minute}}"
                    Case "E" : oValue = "{{Less than one minute}}"
                    Case Else : oValue = oValue
                End Select

            Case "COSTCLASS"
                Select Case UCase$(oValue)
                    ' Cost bands show whole amounts in the current culture's currency format, with
                    ' a leading digit and no decimals.
                    Case "A" : oValue = "{{More than}} " & FormatCurrency(10, 0, TriState.True, TriState.UseDefault, TriState.UseDefault)
                    Case "B" : oValue = "{{More than}} " & FormatCurrency(5, 0, TriState.True, TriState.UseDefault, TriState.UseDefault)
                    Case "C" : oValue = "{{More than}} " & FormatCurrency(1, 0, TriState.True, TriState.UseDefault, TriState.UseDefault)
                    Case "D" : oValue = "{{Less than}} " & FormatCurrency(1, 0, TriState.True, TriState.UseDefault, TriState.UseDefault)
                    Case "E" : oValue = "({{No cost}})"
                    Case Else : oValue = oValue
                End Select

            Case "FLAG"
                Select Case UCase$(oValue)
                    Case "A" : oValue = "A - {{Green}}"
                    Case "B" : oValue = "B - {{Red}}"
                    Case "C" : oValue = "C - {{Blue}}"
                    Case "D" : oValue = "D - {{Yellow}}"
                    ' Unknown codes, including empty text, show "(No flag)".
                    Case Else : oValue = "({{No flag}})"
                End Select

        End Select

PROC_EXIT:
        ' Error handling also ends up here after resuming, so every value that reaches this point
        ' is returned with {{ and }} removed.
        Return Replace(Replace(oValue, "{{", ""), "}}", "")
        Exit Function
PROC_ERR:
        DealError(Err.Description & "  @  Translation.FormatNice")
        Resume Next
    End Function

    ''' <summary>
    ''' Translates a form's caption and its child controls through the private overload, without the
    ''' right-to-left settings the public TranslateComponent applies to forms.
    ''' </summary>
    Private Sub TranslateForm_Deprecated_DeleteMe(ByVal frm As System.Windows.Forms.Form)
        On Error GoTo PROC_ERR
        frm.Text = Translate(frm.Text)
        TranslateComponent(frm, False, frm.Controls)
PROC_EXIT:
        Exit Sub

PROC_ERR:
        DealError(Err.Description & "  @  Translation.Translatecomponent")
        Resume Next
    End Sub

    ''' <summary>
    ''' Entry point for translating a form, tool strip or tool-strip item and everything inside it.
    ''' It does nothing without a dictionary connection, though the unopened TEST connection passes
    ''' this check. A form first gets its caption and right-to-left settings, then each component is
    ''' dispatched on its exact type name.
    ''' </summary>
    Public Sub TranslateComponent(ByVal comp As System.ComponentModel.Component)
        On Error GoTo PROC_ERR

        If m_Conn Is Nothing Then Exit Sub

        ' IsSubclassOf matches only types derived from Form, as designer forms are; the form's
        ' name becomes the usage context.
        If comp.GetType.IsSubclassOf(GetType(System.Windows.Forms.Form)) Then
            m_dbgContext = DirectCast(comp, Form).Name
            DirectCast(comp, Form).Text = Translate(DirectCast(comp, Form).Text)
            DirectCast(comp, Form).RightToLeft = Me.RightToLeft
            DirectCast(comp, Form).RightToLeftLayout = m_RightToLeft
        End If

        ' Matching the full type name means classes derived from these tool-strip types fall to
        ' Case Else.
        Select Case UCase$(comp.GetType.ToString)
            Case "SYSTEM.WINDOWS.FORMS.TOOLSTRIP"
                Dim ts As ToolStrip = DirectCast(comp, ToolStrip)
                Dim tsi As ToolStripItem
                For Each tsi In ts.Items
                    If m_dbgCreate Then
                        ' An unnamed item is recorded under its strip's name followed by ".".
                        m_dbgContext = IIf(Len(tsi.Name) > 0, tsi.Name, ts.Name & ".")
                    End If
                    TranslateComponent(tsi)
                Next

            Case "SYSTEM.WINDOWS.FORMS.TOOLSTRIPSPLITBUTTON"
                Dim tsi As ToolStripSplitButton = DirectCast(comp, ToolStripSplitButton)
                Dim dd As ToolStripItem
                ' Split, drop-down and menu items translate their own text with accelerator
                ' handling, then recurse into their drop-down items.
                tsi.Text = Translate(tsi.Text, True)
                tsi.ToolTipText = Translate(tsi.ToolTipText, True)
                For Each dd In tsi.DropDownItems
                    If m_dbgCreate Then
                        m_dbgContext = IIf(Len(dd.Name) > 0, dd.Name, tsi.Name & ".")
                    End If
                    TranslateComponent(dd)
                Next

            Case "SYSTEM.WINDOWS.FORMS.TOOLSTRIPDROPDOWNBUTTON"
                Dim tsi As ToolStripDropDownButton = DirectCast(comp, ToolStripDropDownButton)
                Dim dd As ToolStripItem
                tsi.Text = Translate(tsi.Text, True)
                For Each dd In tsi.DropDownItems
                    If m_dbgCreate Then
                        m_dbgContext = IIf(Len(dd.Name) > 0, dd.Name, tsi.Name & ".")
                    End If
                    TranslateComponent(dd)
                Next

            Case "SYSTEM.WINDOWS.FORMS.TOOLSTRIPMENUITEM"
                Dim tsi As ToolStripMenuItem = DirectCast(comp, ToolStripMenuItem)
                Dim dd As ToolStripItem
                tsi.ToolTipText = Translate(tsi.ToolTipText, True)
                tsi.Text = Translate(tsi.Text, True)
                For Each dd In tsi.DropDownItems
                    If m_dbgCreate Then
                        m_dbgContext = IIf(Len(dd.Name) > 0, dd.Name, tsi.Name & ".")
                    End If
                    TranslateComponent(dd)
                Next

            Case "SYSTEM.WINDOWS.FORMS.TOOLSTRIPLABEL", "SYSTEM.WINDOWS.FORMS.TOOLSTRIPBUTTON"
                ' Late binding through CObj reaches the text and tooltip of both labels and
                ' buttons with one pair of statements.
                CObj(comp).tooltipText = Translate(CObj(comp).tooltipText, True)
                CObj(comp).Text = Translate(CObj(comp).text, True)

            Case "SYSTEM.WINDOWS.FORMS.CONTEXTMENUSTRIP"
                ' A ContextMenuStrip is a control, so TranslateControl handles it and walks its
                ' items.
                TranslateControl(comp)

            Case Else
                Dim comp2 As System.Windows.Forms.Control
                comp2 = TryCast(comp, System.Windows.Forms.Control)
                If Not comp2 Is Nothing Then
                    ' Controls whose type name contains one of these fragments, ignoring case,
                    ' have their children mirrored for right-to-left; other controls are walked
                    ' without mirroring. Both branches leave through Exit Sub, so the context
                    ' reset below is skipped for them.
                    If (InStr(comp2.GetType.ToString, "CONFIGCONTROL", CompareMethod.Text) > 0) Or (InStr(comp2.GetType.ToString, "ADDINS.CFG", CompareMethod.Text) > 0) _
                        Or (InStr(comp2.GetType.ToString, "ADDINS.CONFIG", CompareMethod.Text) > 0) Then
                        TranslateComponent(comp2, m_RightToLeft, comp2.Controls)
                        Exit Sub
                    Else
                        TranslateComponent(comp2, False, comp2.Controls)
                        Exit Sub
                    End If
                End If
        End Select

        ' Reached only after the tool-strip branches or for a non-control component; clearing the
        ' context keeps later lookups from recording a stale usage.
        m_dbgContext = ""

PROC_EXIT:
        Exit Sub

PROC_ERR:
        DealError(Err.Description & "  @  Translation.TranslateComponent")
        Resume Next
    End Sub

    ''' <summary>
    ''' Walks a control collection depth-first: each child is translated, optionally mirrored, and
    ''' then its own children are walked unless its type is in the UCCLIENTUI namespace. A Nothing
    ''' collection ends the walk at once.
    ''' </summary>
    Private Sub TranslateComponent(ByVal comp As System.ComponentModel.Component, ByVal bFixRtl As Boolean, ByVal controls As System.Windows.Forms.Control.ControlCollection)
        Dim bDirty As Boolean
        On Error GoTo PROC_ERR
        If controls Is Nothing Then Exit Sub
        Dim ctl As Control

        For Each ctl In controls
            If m_dbgCreate Then
                ' In building mode each control is recorded under its top-level control's name,
                ' usually its form, or its own name when it has none.
                If Not ctl.TopLevelControl Is Nothing Then
                    m_dbgContext = ctl.TopLevelControl.Name
                Else
                    m_dbgContext = ctl.Name
                End If
            End If
            TranslateControl(ctl)


            ' Fix RTL layout for Non-Docked controls
            If bFixRtl And (ctl.Dock = System.Windows.Forms.DockStyle.None) Then
                ' Mirroring reflects the control inside its parent: in a parent 400 wide, a
                ' control at left 10 and 100 wide moves to 290. Anchoring to one side is swapped
                ' to the other while the Top and Bottom bits (&H3) are kept; a control anchored to
                ' both sides or neither keeps its anchors.
                ctl.Left = ctl.Parent.Width - (ctl.Left + ctl.Width)
                If (ctl.Anchor And (AnchorStyles.Left Or AnchorStyles.Right)) = AnchorStyles.Left Then
                    ctl.Anchor = ((ctl.Anchor And &H3) Or (AnchorStyles.Right))

                ElseIf (ctl.Anchor And (AnchorStyles.Left Or AnchorStyles.Right)) = AnchorStyles.Right Then
                    ctl.Anchor = ((ctl.Anchor And &H3) Or (AnchorStyles.Left))
                End If
            End If

            ' "UCCLIENTUI." is eleven characters, and the "x" padding keeps Left$ working on
            ' shorter type names.
            If UCase(Left$(ctl.GetType.ToString & "x", 11)) = "UCCLIENTUI." Then
                'do not handle child controls of main module controls, parent will do it
            Else

                Select Case UCase$(ctl.GetType.Name)
                    Case "SPLITTERPANEL", "PANEL", "CALLPAGE"
                        ' Under right-to-left, a panel marks its subtree for mirroring through
                        ' bDirty, and its background image is flipped horizontally unless the
                        ' panel's name ends in "NORTL".
                        bDirty = (CInt(Me.RightToLeft) <> 0)
                        If DirectCast(ctl, Windows.Forms.Panel).BackgroundImage IsNot Nothing Then
                            If (Me.RightToLeft) And (Right("x" & ctl.Name, 5) <> "NORTL") Then
                                DirectCast(ctl, Windows.Forms.Panel).BackgroundImage.RotateFlip(RotateFlipType.RotateNoneFlipX)
                            End If
                        End If


                    Case "PICTUREBOX"
                        ' A picture is flipped only inside a subtree that is being mirrored, with
                        ' the same "NORTL" exemption.
                        If bFixRtl Then
                            If DirectCast(ctl, Windows.Forms.PictureBox).Image IsNot Nothing Then
                                If (Me.RightToLeft) And (Right("x" & ctl.Name, 5) <> "NORTL") Then
                                    DirectCast(ctl, Windows.Forms.PictureBox).Image.RotateFlip(RotateFlipType.RotateNoneFlipX)
                                End If
                            End If
                        End If

                    Case Else
                        bDirty = False
                End Select

                ' Children are mirrored when either the caller asked for it or this control is a
                ' right-to-left panel.
                If ctl.Controls.Count > 0 Then TranslateComponent(ctl, bFixRtl Or bDirty, ctl.Controls)
            End If
        Next ctl

PROC_EXIT:
        Exit Sub

PROC_ERR:
        DealError(Err.Description & "  @  Translation.TranslateComponent")
        Resume Next
    End Sub

    ''' <summary>
    ''' Applies the right-to-left setting to one control and translates what it shows, by exact type
    ''' name. Grids and list views get their column headers translated, menu strips hand each item
    ''' to TranslateComponent, many application controls are asked to translate themselves, and
    ''' containers, text boxes, browsers and similar controls are left as they are; any other
    ''' control has its Text translated with accelerator handling.
    ''' </summary>
    Public Sub TranslateControl(ByVal c As System.Windows.Forms.Control)
        On Error GoTo PROC_ERR
        Dim i As Int32
        Dim dg As System.Windows.Forms.DataGridView
        Dim lv As System.Windows.Forms.ListView
        Dim cms As System.Windows.Forms.ContextMenuStrip
        ' An error from setting RightToLeft is skipped silently rather than reported, then normal
        ' error handling is restored.
        On Error Resume Next
        c.RightToLeft = Me.RightToLeft
        On Error GoTo PROC_ERR

        Select Case UCase$(c.GetType.ToString)
            Case "SYSTEM.WINDOWS.FORMS.DATAGRIDVIEW", "UCCONFIG.CTLMONITORGRID", "UCCLIENTUI.CTLTABLE", "UCCLIENTUI.CUSTOMDATAGRIDVIEW"
                ' The assignment relies on implicit conversion, so each listed grid type must be a
                ' DataGridView for its columns to be reached.
                dg = c
                For i = 0 To dg.ColumnCount - 1
                    dg.Columns(i).HeaderText = Translate(dg.Columns(i).HeaderText)
                    dg.Columns(i).ToolTipText = Translate(dg.Columns(i).ToolTipText)
                Next

            Case "SYSTEM.WINDOWS.FORMS.LISTVIEW"
                lv = c
                For i = 0 To lv.Columns.Count - 1
                    lv.Columns(i).Text = Translate(lv.Columns(i).Text)
                Next

            Case "SYSTEM.WINDOWS.FORMS.CONTEXTMENUSTRIP", "SYSTEM.WINDOWS.FORMS.MENUSTRIP"

                Dim tsi As System.ComponentModel.Component
                ' Each item gets the strip's name as context and goes through TranslateComponent;
                ' the Return below ends the method once the items are done.
                For Each tsi In CObj(c).Items
                    If m_dbgCreate Then
                        m_dbgContext = c.Name
                    End If
                    TranslateComponent(tsi)
                Next
                Return

            Case "SYSTEM.WINDOWS.FORMS.CONTEXTMENUSTRIP", "SYSTEM.WINDOWS.FORMS.MENUSTRIP"
                cms = c
                Dim tsi As System.ComponentModel.Component
                For Each tsi In cms.Items
                    If m_dbgCreate Then
                        m_dbgContext = cms.Name
                    End If
                    TranslateComponent(tsi)
                Next

            ' Configuration panels have their children walked with mirroring when the language is
            ' right-to-left.
            Case "UCCLIENTUI.CTLCONFIGPANEL" : TranslateComponent(c, m_RightToLeft, c.Controls)
            Case "SYSTEM.WINDOWS.FORMS.PANEL" 'don't do children (to avoid duplication)
            Case "SYSTEM.WINDOWS.FORMS.TABLELAYOUTPANEL"
            ' Text boxes keep their Text untouched, so entered values are never looked up.
            Case "SYSTEM.WINDOWS.FORMS.TEXTBOX"
            Case "SYSTEM.WINDOWS.FORMS.MASKEDTEXTBOX"
            Case "SYSTEM.WINDOWS.FORMS.TOOLSTRIPTEXTBOX+TOOLSTRIPTEXTBOXCONTROL"
            ' These application controls translate themselves; the call is late-bound through
            ' CObj, so each such type must expose a parameterless Translate method.
            Case "UCCLIENTUI.SESSIONSTATUS", "UCCLIENTUI.CALLHISTORY" : CObj(c).Translate()
            Case "UCCLIENTUI.SESSIONSTATUS3", "UCCLIENTUI.CALLHISTORY3" : CObj(c).Translate()
            Case "UCCLIENTUI.PRESENCELIST", "UCCLIENTUI.CALLLIST" : CObj(c).Translate()
            Case "UCCLIENTUI.PRESENCELIST3", "UCCLIENTUI.CALLLIST3" : CObj(c).Translate()
            Case "UCCLIENTUI.MESSAGEHISTORY", "UCCLIENTUI.CHAT", "UCCLIENTUI.CTLMESSAGE" : CObj(c).Translate()
            Case "UCCLIENTUI.MESSAGEHISTORY3", "UCCLIENTUI.CHAT3" : CObj(c).Translate()
            Case "UCCLIENTUI.CTLMESSAGE3"
            Case "UCCLIENTUI.CONTACTS", "UCCLIENTUI.CONTACTS3", "UCCLIENTUI.CALLPAGE", "UCCLIENTUI.CALLPAGE2" : CObj(c).Translate()
            Case "UCCONFIG.CTLTOOLBAR", "UCCLIENTUI.PRESENCEVIEW", "UCCLIENTUI.PRESENCEVIEW2", "UCCLIENTUI.CTLTABS" : CObj(c).Translate()
            Case "UCCLIENTUI.CALLDUAL", "UCCLIENTUI.CALLPANEL", "UCCLIENTUI.CTLMENU" : CObj(c).Translate()
            Case "UCCLIENTUI.CALLITEM", "UCCLIENTUI.STATEBUTTON" : CObj(c).Translate()
            Case "UCCLIENTUI.CONTROLS.TRAYMENU3.CUSTOMTABCONTROL", "UCCLIENTUI.MENUBUTTON" : CObj(c).Translate()
            Case "UCCLIENTUI.CTLMAP", "UCCLIENTUI.CTLRSS"
            Case "UCCLIENTUI.CTLCUSTOMBUTTON", "UCCLIENTUI.CTLTEXTBOXFOCUSBORDER"
            Case "UCCLIENTUI.PICTUREBUTTON", "SYSTEM.WINDOWS.FORMS.HSCROLLBAR", "SYSTEM.WINDOWS.FORMS.VSCROLLBAR" 'do nothing
            Case "UCCLIENTUI.CTLBROWSER", "SYSTEM.WINDOWS.FORMS.WEBBROWSER"
            Case Else
                ' The control's Text is translated with accelerator handling, so "&OK" keeps an
                ' ampersand in the result.
                c.Text = Translate(c.Text, True)
        End Select

PROC_EXIT:
        Exit Sub
PROC_ERR:
        DealError(Err.Description & "  @  Translation.TranslateControl")
        Resume Next
    End Sub

    ''' <summary>
    ''' Formats a number of seconds showing at most iPlaces units, largest first; the last unit
    ''' shown is rounded and those before it truncated. With 3725 and two places, hours give 1 and
    ''' minutes Math.Round(125 / 60) = 2 with seconds dropped, producing "1 hour, 2 mins", or "1h
    ''' 2m" abbreviated with the default "hms".
    ''' </summary>
    Public Function TranslateDuration(ByVal iDuration As Int32, Optional ByVal iPlaces As Int32 = 2, Optional ByVal bAbbreviated As Boolean = False) As String
        On Error GoTo PROC_ERR

        Dim iAmount As Int32
        Dim sResult As String = ""

        ' Boundaries are strict: with two places, exactly 3600 seconds gives "60 mins, 0 secs".
        If iDuration > 3600 Then
            iAmount = IIf(iPlaces = 1, Math.Round(iDuration / 3600), Int(iDuration / 3600))
            If bAbbreviated Then
                sResult = iAmount & Mid$(m_HMS, 1, 1) & " "
            Else
                sResult = Translate("<1 hour>", False, iAmount) & ", "
            End If
            iDuration = iDuration Mod 3600
            iPlaces = iPlaces - 1
        End If
        If iDuration > 60 And iPlaces > 0 Then
            ' Math.Round rounds halves to even, so with one place left both 90 and 150 seconds
            ' show 2 minutes.
            iAmount = IIf(iPlaces = 1, Math.Round(iDuration / 60), Int(iDuration / 60))
            If bAbbreviated Then
                sResult = sResult & iAmount & Mid$(m_HMS, 2, 1) & " "
            Else
                sResult = sResult & Translate("<1 min>", False, iAmount) & ", "
            End If
            iDuration = iDuration Mod 60
            iPlaces = iPlaces - 1
        End If
        ' Seconds appear whenever a place remains, even when zero.
        If iPlaces > 0 Then
            If bAbbreviated Then
                sResult = sResult & iDuration & Mid$(m_HMS, 3, 1) & " "
            Else
                sResult = sResult & Translate("<1 sec>", False, iDuration) & ", "
            End If
        End If
        ' The last separator is removed: one trailing space in the short form, ", " otherwise.
        If bAbbreviated Then
            Return Left$(sResult, Len(sResult) - 1)
        Else
            Return Left$(sResult, Len(sResult) - 2)
        End If

PROC_EXIT:
        Exit Function
PROC_ERR:
        DealError(Err.Description & "  @  Translation.TranslateDuration")
        Resume Next
    End Function

    ''' <summary>
    ''' Describes a date relative to today: Today or the time of day, Yesterday, Tomorrow, or a
    ''' weekday name within a week either side, otherwise the current culture's short date. TimeSpan
    ''' values are returned in their own format and empty input as empty text.
    ''' </summary>
    Public Function TranslateDateTime(ByVal dDate As Object, ByVal bDateOnly As Boolean) As String
        Dim dDateValue As DateTime
        Dim tsTimeValue As TimeSpan

        On Error GoTo PROC_ERR

        If TypeOf (dDate) Is System.DateTime Then
            dDateValue = dDate
        ElseIf TypeOf (dDate) Is System.TimeSpan Then
            Return dDate.ToString
        Else
            If Len(dDate & "") = 0 Then
                Return ""
            End If
            ' Other values go through CDate; text it cannot read raises an error that PROC_ERR
            ' reports.
            dDateValue = CDate(dDate)
        End If

        tsTimeValue = dDateValue.TimeOfDay

        If dDateValue.Date = Date.Today Then
            If bDateOnly Then
                Return Translate("Today")
            Else
                ' With the time allowed, today's values show only the time of day in TimeSpan
                ' form, such as "14:05:09".
                Return tsTimeValue.ToString
            End If

        ElseIf dDateValue.Date = (DateAdd(DateInterval.Day, -1, Date.Today)) Then
            Return Translate("Yesterday")

        ElseIf dDateValue.Date = (DateAdd(DateInterval.Day, 1, Date.Today)) Then
            Return Translate("Tomorrow")

        ElseIf dDateValue.Date >= (DateAdd(DateInterval.Day, -7, Date.Today)) And dDateValue.Date <= (DateAdd(DateInterval.Day, -2, Date.Today)) Then
            Return Translate(Choose(Weekday(dDateValue, FirstDayOfWeek.Sunday), "Sunday", "Monday", "Tuesday", "Wednesday", "Thursday", "Friday", "Saturday"))

        ElseIf dDateValue.Date >= (DateAdd(DateInterval.Day, 2, Date.Today)) And dDateValue.Date <= (DateAdd(DateInterval.Day, 7, Date.Today)) Then
            ' Weekday names repeat, so a date five days ahead and one two days back give the same
            ' word.
            Return Translate(Choose(Weekday(dDateValue, FirstDayOfWeek.Sunday), "Sunday", "Monday", "Tuesday", "Wednesday", "Thursday", "Friday", "Saturday"))

        End If

        ' Anything further away uses the "d" short-date pattern of the current culture.
        Return Format(dDateValue, "d")
PROC_EXIT:
        Exit Function
PROC_ERR:
        DealError(Err.Description & "  @  Translation.TranslateDateTime")
        Resume Next
    End Function

    ''' <summary>
    ''' Hands a looked-up phrase to the translator window, if one was opened.
    ''' </summary>
    Private Sub DebugOutput(ByVal sContext As String, ByVal sOld As String, ByVal sNew As String)
        If m_dbgForm Is Nothing Then
            Exit Sub
        End If

        m_dbgForm.AddPhrase(sContext, sOld, sNew)
    End Sub

    ''' <summary>
    ''' Trims the text and builds it back to front one character at a time, so " ab" gives "ba".
    ''' </summary>
    Private Function Reverse(ByVal sText As String)
        On Error GoTo PROC_ERR
        Dim sResult As String = ""
        sText = Trim$(sText)
        Do While (Len(sText) > 0)
            sResult = sResult & Right(sText, 1)
            sText = Left(sText, Len(sText) - 1)
        Loop
        Return sResult
PROC_EXIT:
        Exit Function
PROC_ERR:
        DealError(Err.Description & "  @  Translation.Reverse")
        Resume Next
    End Function

    ''' <summary>
    ''' Chooses a language name from the Windows user language. Only the low ten bits, the primary
    ''' language, are compared, so regional variants share one name; English alone checks the full
    ''' identifier to tell British from US. Languages not listed, among them ARABIC and GREEK that
    ''' GetLanguageCode knows, fall back to ENGLISHUS, and CHINESET is never picked.
    ''' </summary>
    Public Function GetDefaultLanguage() As String

        On Error GoTo PROC_ERR
        Dim sValue As String
        Dim lIdentifier As Long
        lIdentifier = GetUserDefaultLangID()

        Select Case (lIdentifier And &H3FF)

            Case &H4 : sValue = "CHINESES"

            Case &H5 : sValue = "CESKY"

            Case &H6 : sValue = "DANSK"

            Case &H7 : sValue = "DEUTSCH"

            Case &H9

                sValue = "ENGLISHUS"
                ' &H409 is United States with a value of 9,
                ' &H809 is British
                If (lIdentifier = &H809) Then
                    sValue = "ENGLISHUK"
                End If

            Case &HA : sValue = "ESPANOL"

            Case &HC : sValue = "FRANCAIS"

            Case &HD : sValue = "HEBREW"

            Case &HE : sValue = "MAGYAR"

            Case &HF : sValue = "ICELANDIC"

            Case &H10 : sValue = "ITALIANO"

            Case &H11 : sValue = "JAPANESE"

            Case &H12 : sValue = "KOREAN"

            Case &H15 : sValue = "POLSKI"

            Case &H16 : sValue = "PORTUGUES"

            Case &H18 : sValue = "ROMANA"

            Case &H19 : sValue = "RUSSIAN"

            Case &H1D : sValue = "SVENSK"

            Case &H1F : sValue = "TURKISH"

            Case &H13 : sValue = "NEDERLANDS"

            Case &H14 : sValue = "NORSK"

            Case &H52 : sValue = "CYMRAEG"

            Case Else
                'default to USA
                sValue = "ENGLISHUS"

        End Select

        Return sValue

PROC_EXIT:
        Exit Function
PROC_ERR:
        DealError(Err.Description & "  @  Translation.GetDefaultLanguage")
        Resume Next
    End Function

    ''' <summary>
    ''' Reads the Words row for a phrase into a dbPacket named "Data", storing its English,
    ''' Translation, Usage and Notes columns under the same names. Without an open connection, or
    ''' with no matching row, the packet comes back without those values.
    ''' </summary>
    Friend Function GetData(ByVal sText As String) As dbPacket
        On Error GoTo PROC_ERR
        Dim cmd As OleDb.OleDbCommand
        Dim reader As OleDb.OleDbDataReader
        Dim xTypedText As dbPacket = New dbPacket("Data")
        ' A closed connection also covers the unopened TEST connection.
        If (m_Conn Is Nothing) OrElse (m_Conn.State = ConnectionState.Closed) Then 'added 3/8/13
            Return xTypedText
        End If
        cmd = New OleDb.OleDbCommand("select * from [Words] where [English] = @English", m_Conn)
        cmd.Parameters.AddWithValue("@English", sText)
        reader = cmd.ExecuteReader
        ' Only the first matching row is read.
        If reader.Read Then
            xTypedText.Value("English", Nothing) = reader.Item("English")
            xTypedText.Value("Translation", Nothing) = reader.Item("Translation")
            xTypedText.Value("Usage", Nothing) = reader.Item("Usage")
            xTypedText.Value("Notes", Nothing) = reader.Item("Notes")
        End If
        reader.Close()
        cmd.Dispose()

        Return xTypedText

PROC_EXIT:
        Exit Function
PROC_ERR:
        DealError(Err.Description & "  @  Translation.GetData")
        Resume Next
    End Function

    ''' <summary>
    ''' Writes a new Translation and Notes to the row whose English column equals sText; Usage is
    ''' left as it is, and no row is created when none matches.
    ''' </summary>
    Friend Sub SetData(ByVal sText As String, ByVal xData As dbPacket)
        Dim cmd As OleDb.OleDbCommand
        Dim sErr As String = ""
        On Error GoTo PROC_ERR

        cmd = Nothing
        cmd = New OleDb.OleDbCommand("update [Words] set [Translation]=@Translation, [Notes]=@Notes where [English] = @English", m_Conn)

        cmd.Parameters.AddWithValue("@Translation", xData.Value("Translation", Nothing))
        cmd.Parameters.AddWithValue("@Notes", xData.Value("Notes", Nothing))
        cmd.Parameters.AddWithValue("@English", sText)

        cmd.ExecuteNonQuery()
        ' A failed update sets sErr in PROC_ERR, and resuming leads here, so the message box shows
        ' only when the program was started with no command-line arguments.
        If Len(sErr) And Len(Command()) = 0 Then
            MsgBox("Could not update: " & sErr)
        End If
        cmd.Dispose()

PROC_EXIT:
        Exit Sub
PROC_ERR:
        sErr = Err.Description
        DealError(sErr & "  @  Translation.SetData")
        Resume Next
    End Sub

End Class
