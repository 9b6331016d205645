' Shows a randomly chosen picture, cropped to a wide banner, together with the titles of upcoming
' appointments and tasks. A thread-pool timer ticks every 15 seconds, moves to the UI thread to
' update the title clock, then calls Redraw, which starts a full refresh at most once a minute.
' RenderPage runs on a pool thread and loads the picture and queries the device. It then hands the
' results to DrawPage on the UI thread through BeginInvoke. Every method sends errors to DealError
' and resumes at the next statement.
Option Strict On
Option Explicit On
Imports UCClient
Public Class ctlHomePagePhoto
    ''' <summary>
    ''' Starts a day in the past so the first Redraw passes the one-minute throttle.
    ''' </summary>
    Private m_LastPicDate As Date = DateAdd(DateInterval.Day, -1, Now())
    Public Sub Redraw()
        On Error GoTo L0 : GoTo L1
L0:     Call DealError(Err.Description & "  @  ctlHomePagePhoto.Redraw") : Resume Next
L1:

        If Not Me.Created Then Exit Sub
        ' With 15-second ticks, a call 45 seconds after the last refresh returns here, so a render
        ' starts about every fourth tick.
        If DateDiff(DateInterval.Second, m_LastPicDate, Now()) < 60 Then Exit Sub
        m_LastPicDate = Now() 'Prevent other threads from starting

        System.Threading.ThreadPool.QueueUserWorkItem(AddressOf RenderPage, Nothing)
    End Sub

    ''' <summary>
    ''' Fires first 15 seconds after construction and then every 15 seconds, always on a pool
    ''' thread.
    ''' </summary>
    Private WithEvents Timer15 As New System.Threading.Timer(AddressOf RedrawInterval, Nothing, 15000, 15000)
    Private Delegate Sub Delegate_RedrawInterval(ByVal state As Object)
    Private Sub RedrawInterval(ByVal state As Object)
        On Error GoTo L0 : GoTo L1
L0:     Call DealError(Err.Description & "  @  ctlHomePagePhoto.RedrawInterval") : Resume Next
L1:

        ' A pool-thread call posts itself to the UI thread and returns, so only the UI-thread pass
        ' touches the controls.
        If Me.InvokeRequired Then Me.BeginInvoke(New Delegate_RedrawInterval(AddressOf RedrawInterval), New Object() {state}) : Exit Sub
        Me.InfoTitle.Text = Format(Now(), "dddd, dd MMM yy  ") & Format(Now(), "t")
        Call Redraw()
    End Sub

    Public Sub RenderPage(ByVal state As Object)
        On Error GoTo L0 : GoTo L1
L0:     Call DealError(Err.Description & " @ ctlHomePagePhoto.RenderPage") : Resume Next
L1:
        ' The temporary PictureBox's image is copied into an independent Bitmap and then disposed.
        ' An empty filename leaves pPicture Nothing, and DrawPage then keeps the current
        ' background.
        Dim MyPic As System.Windows.Forms.PictureBox = New System.Windows.Forms.PictureBox()
        Dim pPicture As System.Drawing.Bitmap = Nothing

        Dim pFilename As String = ScreensaverFile()

        If Len(pFilename) = 0 Then
            MyPic.Image = Nothing
        Else
            MyPic.Load(pFilename)
            pPicture = New Bitmap(MyPic.Image)
            MyPic.Image.Dispose()
        End If
        MyPic.Dispose()

        bShowDiary = IsTrue(GetSetting("User\HomePage\Appointments", ""))
        bShowTasks = IsTrue(GetSetting("User\HomePage\Tasks", ""))

        Dim resAppoints As dbResult = Nothing
        Dim resTasks As dbResult = Nothing

        If bShowDiary Then
            ' Asks for at most 5 items from today to two days ahead. If gDevice lacks the
            ' interface, the failed cast is resumed past and the result stays Nothing.
            resAppoints = CType(gDevice, UCClient.Interfaces.IDeviceCalendar).GetAppointments(Date.Today, DateAdd(DateInterval.Day, 2, Now()), 5)
        End If
        If bShowTasks Then
            resTasks = CType(gDevice, UCClient.Interfaces.IDeviceTasks).GetTasks(Date.Today, DateAdd(DateInterval.Day, 2, Now()), 5)
        End If

        Me.BeginInvoke(New Delegate_DrawPage(AddressOf DrawPage), New Object() {pPicture, resAppoints, resTasks})

    End Sub
    Private bShowDiary As Boolean = True, bShowTasks As Boolean = True

    Public Delegate Sub Delegate_DrawPage(ByVal pPicture As Bitmap, ByVal resAppoints As dbResult, ByVal resTasks As dbResult)
    Public Sub DrawPage(ByVal pPicture As Bitmap, ByVal resAppoints As dbResult, ByVal resTasks As dbResult)
        On Error GoTo L0 : GoTo L1
L0:     Call DealError(Err.Description & " @ ctlHomePagePhoto.DrawPage") : Resume Next
L1:

        If pPicture IsNot Nothing Then

            Dim oldBg As Drawing.Image = BackgroundImage
            Dim ratio As Double = pPicture.Width / pPicture.Height
            ' The target shape is 450:220, about 2.045. For an 800x600 image the ratio is 1.33, so
            ' HH is 391 and the image is drawn 130 pixels up, keeping rows 130 to 521.
            If ratio < (450 / 220) Then

                'Crop top/ bottom
                Dim HH As Integer = CInt(pPicture.Width / (450 / 220))
                Dim bmp As Bitmap = New Bitmap(pPicture.Width, HH)
                Dim g As Graphics = Graphics.FromImage(bmp)
                g.DrawImage(pPicture, 0, -CInt(HH / 3), pPicture.Width, pPicture.Height)
                g.Dispose()
                BackgroundImage = bmp

            Else
                'Crop sides
                Dim WW As Integer = CInt(pPicture.Height * (450 / 220))
                Dim bmp As Bitmap = New Bitmap(WW, pPicture.Height)
                Dim g As Graphics = Graphics.FromImage(bmp)
                g.DrawImage(pPicture, 0, 0, pPicture.Width, pPicture.Height)
                g.Dispose()
                BackgroundImage = bmp

            End If
            ' The old background is disposed only after the new one is assigned, so the control
            ' never shows a disposed image.
            If oldBg IsNot Nothing AndAlso oldBg IsNot BackgroundImage Then oldBg.Dispose()
            pPicture.Dispose()

        End If

        ShowAppointmentsTasks(resAppoints, resTasks)


        ' Refreshes the title clock. Its Redraw call usually returns early because the stamp was
        ' set less than a minute ago.
        Call RedrawInterval(Nothing)

    End Sub

    Public Function ScreensaverFile() As String
        On Error GoTo L0 : GoTo L1
L0:     Call DealError(Err.Description & "  @  ctlHomePagePhoto.ScreensaverFile") : Resume Next
L1:

        ScreensaverFile = GetSetting("\User\HomePage\Directory", "")
        If Len(ScreensaverFile) = 0 Then ScreensaverFile = Environment.GetFolderPath(System.Environment.SpecialFolder.MyPictures)
        Dim Files = My.Computer.FileSystem.GetFiles(ScreensaverFile, Microsoft.VisualBasic.FileIO.SearchOption.SearchTopLevelOnly, "*.png", "*.bmp", "*.jpg", "*.gif")
        If Files.Count = 0 Then
            ' Used when the chosen folder has no matching images at its top level.
            ScreensaverFile = "C:\Users\Public\Pictures"
            Files = My.Computer.FileSystem.GetFiles(ScreensaverFile, Microsoft.VisualBasic.FileIO.SearchOption.SearchTopLevelOnly, "*.png", "*.bmp", "*.jpg", "*.gif")
        End If

        'Random
        Randomize()
        ' Pic runs from 1 to Count. For example, with Count 4 and Rnd 0.9, Int(4.6) is 4 and
        ' Files(3) is picked.
        Dim Pic As Integer = CInt(Int(Rnd() * Files.Count + 1))
        If Files.Count = 0 Then ScreensaverFile = "" Else ScreensaverFile = Files(Pic - 1)

    End Function

    Public Sub ShowAppointmentsTasks(ByVal resAppoints As dbResult, ByVal resTasks As dbResult)
        On Error GoTo L0 : GoTo L1
L0:     Call DealError(Err.Description & "  @  ctlHomePagePhoto.ShowAppointments") : Resume Next
L1:

        Dim sFeed As New System.Text.StringBuilder

        If resAppoints IsNot Nothing Then
            ' NOTREADY shows a waiting message, while any other failure adds nothing for that
            ' list.
            If resAppoints.ErrorCode = "NOTREADY" Then
                sFeed.AppendLine("Loading calendar" & vbCrLf & "Please wait...")
            ElseIf resAppoints.Success Then
                For Each pckt As dbPacket In resAppoints.Entities
                    sFeed.AppendLine(CStr(pckt.Value("Title")))
                Next
                sFeed.AppendLine()
            End If
        End If

        If resTasks IsNot Nothing Then
            If resTasks.ErrorCode = "NOTREADY" Then
                sFeed.AppendLine("Loading tasks" & vbCrLf & "Please wait...")
            ElseIf resTasks.Success Then
                For Each pckt As dbPacket In resTasks.Entities
                    sFeed.AppendLine(CStr(pckt.Value("Title")))
                Next
                sFeed.AppendLine()
            End If
        End If

        ' Replaces the whole body, which is empty when neither result is present and successful.
        InfoBody.Text = sFeed.ToString

    End Sub

End Class
