' Shows a user guide as a series of PNG page images from the Bitmaps folder under userguidepath,
' drawn below a 78-pixel header. Load works out the shared file name stem and the page count.
' Touches and keys then share one navigation routine, because key presses are turned into
' synthetic MouseDown calls. The area below the header is split into a top quarter (first page), a
' bottom quarter (last page) and a middle band whose left, centre and right thirds go back, close
' the form and go forward. An overlay marking these zones shows for the first three page-number
' timer ticks, or can be toggled by tapping the header, and a page-number badge appears briefly
' after each move.
Imports Microsoft.WindowsCE.Forms

Public Class frmMenuHelpUserguide
    ''' <summary>
    ''' Redraws the header once a second; the second line of the header depends on showinstructions.
    ''' </summary>
    Private WithEvents timerUpdateHeader As New Windows.Forms.Timer
    ''' <summary>
    ''' Ticks once a second. Each tick hides the page badge, and the first three ticks also count
    ''' down showinstructionsstartup.
    ''' </summary>
    Private WithEvents timerHidePageNo As New Windows.Forms.Timer
    ''' <summary>
    ''' Started by menus.setupIdleExit and restarted by menus.kickIdleExit on every touch or key;
    ''' when it fires, the form closes with OK.
    ''' </summary>
    Private WithEvents timerIdleExit As New Windows.Forms.Timer

    ''' <summary>
    ''' Must contain a Bitmaps subfolder of PNG pages, and must be set before the form loads.
    ''' </summary>
    Public userguidepath As String = ""
    ''' <summary>
    ''' Zero-based; MouseDown clamps it to 0..noofpages-1, and drawPage adds 1 to it to build the
    ''' file name.
    ''' </summary>
    Public pageno As Integer = 0
    Public noofpages As Integer = 1
    ''' <summary>
    ''' Created once in Load and redrawn in place by drawPageIndicator after each move.
    ''' </summary>
    Private bmPageIndicator As Bitmap

    ''' <summary>
    ''' Example: screenheight 800 gives activeHeight 722 and a quarter of CInt(180.5) = 180 (rounds
    ''' to even), so homepos is 258 and endpos is 618.
    ''' </summary>
    Private activeHeight As Integer = screenheight - 78
    Private activeVertHeight As Integer = CInt(activeHeight / 4)
    Private homepos As Integer = 78 + activeVertHeight
    Private endpos As Integer = 78 + activeVertHeight * 3
    ''' <summary>
    ''' True while the zone lines and labels are drawn over the page.
    ''' </summary>
    Private showinstructions As Boolean = False

    ''' <summary>
    ''' Page n is this stem plus n as two digits plus ".png".
    ''' </summary>
    Private filenametemplate As String = ""
    ''' <summary>
    ''' Ticks left before the startup overlay is hidden automatically; 0 means no automatic hide is
    ''' pending.
    ''' </summary>
    Private showinstructionsstartup As Integer


    ''' <summary>
    ''' Stops the header, page-number and idle timers so they don't fire on a closing form.
    ''' </summary>
    Private Sub frmMenuHelpUserguide_Closing(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles MyBase.Closing
        timerUpdateHeader.Enabled = False
        timerHidePageNo.Enabled = False
        timerIdleExit.Enabled = False
    End Sub

    ''' <summary>
    ''' Maps each key to a point in one of the touch zones and runs it through the MouseDown
    ''' handler, so keys and touches act the same way.
    ''' </summary>
    Private Sub frmMenuHelpUserguide_Keydown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles MyBase.KeyDown
        menus.kickIdleExit(timerIdleExit)

        Select Case e.KeyCode
            Case Keys.Left
                ' X 0 is in the left third, so this goes back one page; Y is the middle-band
                ' midpoint (438 in the example).
                Me.frmMenuHelpUserguide_MouseDown(e, New System.Windows.Forms.MouseEventArgs(System.Windows.Forms.MouseButtons.Left, 0, 0, CInt(homepos + (endpos - homepos) / 2), 0))

            Case Keys.Right

                ' X 480 lies past two thirds of screenwidth whenever screenwidth is under 720, so
                ' this moves forward.
                Me.frmMenuHelpUserguide_MouseDown(e, New System.Windows.Forms.MouseEventArgs(System.Windows.Forms.MouseButtons.Left, 0, 480, CInt(homepos + (endpos - homepos) / 2), 0))

            Case Keys.Home, Keys.Up
                Me.frmMenuHelpUserguide_MouseDown(e, New System.Windows.Forms.MouseEventArgs(System.Windows.Forms.MouseButtons.Left, 0, 240, 0, 0))

            Case Keys.End, Keys.Down
                ' Y 800 lies below endpos (618 in the example), which selects the last page.
                Me.frmMenuHelpUserguide_MouseDown(e, New System.Windows.Forms.MouseEventArgs(System.Windows.Forms.MouseButtons.Left, 0, 240, 800, 0))

            Case Keys.Escape
                If e.Shift Then
                    ' Uses OR so any flags already set in quittomeasurementdisplay are kept.
                    menus.quittomeasurementdisplay = menus.quittomeasurementdisplay Or classmenu.enumquittomeasdisplay.homepress
                End If
                ' X 240 falls in the centre box when it lies between a third and two thirds of
                ' screenwidth, so the form closes with OK.
                Me.frmMenuHelpUserguide_MouseDown(e, New System.Windows.Forms.MouseEventArgs(System.Windows.Forms.MouseButtons.Left, 0, 240, CInt(homepos + (endpos - homepos) / 2), 0))
        End Select

    End Sub

    Private Sub frmMenuHelpUserguide_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        timerHidePageNo.Interval = 1000
        timerHidePageNo.Enabled = True

        Dim di As New System.IO.DirectoryInfo(Me.userguidepath & "\Bitmaps")
        Dim files() As System.IO.FileInfo = di.GetFiles("*.png")

        If files.Length = 0 Then
            ' With no pages, Cancel ends the dialog, and noofpages is still set to 0 below.
            Me.DialogResult = Windows.Forms.DialogResult.Cancel
        Else
            ' Drops the last six characters (the two-digit number and ".png"): "guide01.png" gives
            ' "guide".
            filenametemplate = files(0).Name.Substring(0, files(0).Name.Length - 6)
        End If

        pageno = 0
        noofpages = files.Length


        ' Places the badge 32 pixels in from the bottom-right corner of the screen.
        picPageNo.Left = screenwidth - picPageNo.Width - 32
        picPageNo.Top = screenheight - picPageNo.Height - 32

        bmPageIndicator = New Bitmap(picPageNo.Width, picPageNo.Height)
        Me.drawPageIndicator(bmPageIndicator)
        picPageNo.Image = bmPageIndicator
        picPageNo.Visible = True


        showinstructions = True
        ' The overlay shows from entry until the third tick of timerHidePageNo, unless a touch
        ' clears it sooner.
        showinstructionsstartup = 3
        timerUpdateHeader.Interval = 1000

        ' Called directly so the header appears at once rather than after the first one-second
        ' tick.
        Me.timerUpdateHeader_Tick(Nothing, Nothing)
        timerUpdateHeader.Enabled = True
        menus.setupIdleExit(timerIdleExit, 0)

    End Sub

    Private Sub timerUpdateHeader_Tick(ByVal sender As Object, ByVal e As System.EventArgs) Handles timerUpdateHeader.Tick
        colourandconnect.drawHeader(headerbitmap, lang.names(287), False, False)
        If showinstructions Then
            colourandconnect.drawHeaderTwoLines(headerbitmap, lang.names(287), lang.dialogsnext(426, 1))
        Else
            colourandconnect.drawHeaderTwoLines(headerbitmap, lang.names(287), lang.dialogsnext(424, 1))
        End If

        picHeader.Image = headerbitmap
    End Sub


    Private Sub timerIdleExit_Tick(ByVal sender As Object, ByVal e As System.EventArgs) Handles timerIdleExit.Tick
        menus.actionIdleExit(timerIdleExit)
        ' Setting DialogResult ends the dialog once the idle action has run.
        Me.DialogResult = Windows.Forms.DialogResult.OK
    End Sub

    Private Sub timerHidePageNo_Tick() Handles timerHidePageNo.Tick
        picPageNo.Visible = False
        If showinstructionsstartup > 0 Then
            showinstructionsstartup -= 1
            ' On the third tick the overlay is dropped, and the page is redrawn at once through a
            ' temporary Graphics outside a Paint event.
            If showinstructionsstartup = 0 Then
                showinstructions = False
                Me.timerUpdateHeader_Tick(Nothing, Nothing)
                Dim fg As Graphics = Me.CreateGraphics
                Me.drawPage(fg, showinstructions)
                fg.Dispose()
            End If
        End If
    End Sub

    ''' <summary>
    ''' Composes the page in an off-screen bitmap, then draws it at y 78, below the header.
    ''' </summary>
    Private Sub drawPage(ByRef g As Graphics, ByVal showinstructions As Boolean)
        ' Example: stem "guide" and pageno 4 give Bitmaps\guide05.png.
        Dim typefnm As String = userguidepath & "\Bitmaps\" & filenametemplate & (pageno + 1).ToString("00") & ".png"
        Dim success As Boolean = True

        Dim pagebitmap As Bitmap
        If System.IO.File.Exists(typefnm) Then
            pagebitmap = New Bitmap(typefnm)
        Else
            pagebitmap = New Bitmap(480, 722)
            success = False
        End If

        Dim sbred As New SolidBrush(Color.Red)


        ' define a new graphic area, lets call it bgraphicbitmap, using the image created in bitmap procedure.
        Dim bgraphicbitmap As Graphics = Graphics.FromImage(pagebitmap)

        If success Then
            If showinstructions Then
                Dim penwhite As New System.Drawing.Pen(System.Drawing.Color.White, 4)
                Dim penred As New System.Drawing.Pen(System.Drawing.Color.Red, 2)
                ' Bitmap coordinates are screen coordinates minus 78, because the bitmap is drawn
                ' at y 78.
                bgraphicbitmap.DrawLine(penwhite, 0, homepos - 78, screenwidth, homepos - 78)
                bgraphicbitmap.DrawLine(penwhite, 0, endpos - 78, screenwidth, endpos - 78)
                bgraphicbitmap.DrawLine(penwhite, CInt(screenwidth / 3), homepos - 78, CInt(screenwidth / 3), endpos - 78)

                bgraphicbitmap.DrawLine(penwhite, CInt(screenwidth / 3 * 2), homepos - 78, CInt(screenwidth / 3 * 2), endpos - 78)


                ' 2-pixel red lines drawn over the 4-pixel white ones leave a white edge, so the
                ' lines stay visible on dark or light pages.
                bgraphicbitmap.DrawLine(penred, 0, homepos - 78, screenwidth, homepos - 78)
                bgraphicbitmap.DrawLine(penred, 0, endpos - 78, screenwidth, endpos - 78)
                bgraphicbitmap.DrawLine(penred, CInt(screenwidth / 3), homepos - 78, CInt(screenwidth / 3), endpos - 78)

                bgraphicbitmap.DrawLine(penred, CInt(screenwidth / 3 * 2), homepos - 78, CInt(screenwidth / 3 * 2), endpos - 78)
                penwhite.Dispose()
                penred.Dispose()


                Dim stringsize As SizeF = bgraphicbitmap.MeasureString(globals.lang.keyrefs(35), ftmenubutton)
                ' Centred in the top band: y is homepos minus half a band minus half the text
                ' height, less the 78 offset.
                Call drawStringGlow(bgraphicbitmap, lang.keyrefs(35), _
                                     ftmenubutton, sbred, CInt(screenwidth / 2 - stringsize.Width / 2), CInt(homepos - (activeVertHeight / 2 + stringsize.Height / 2) - 78), Color.White, False)
                stringsize = bgraphicbitmap.MeasureString(globals.lang.keyrefs(40), ftmenubutton)
                Call drawStringGlow(bgraphicbitmap, lang.keyrefs(40), ftmenubutton, sbred, CInt(screenwidth / 2 - stringsize.Width / 2), CInt(endpos + (activeVertHeight / 2 - stringsize.Height / 2) - 78), Color.White, False)

                stringsize = bgraphicbitmap.MeasureString(globals.lang.keyrefs(26), ftmenubutton)
                ' Centred in the left third (x = screenwidth/6 minus half the text width) at the
                ' vertical middle of the middle band.
                Call drawStringGlow(bgraphicbitmap, lang.keyrefs(26), ftmenubutton, sbred, CInt(screenwidth / 3 / 2 - stringsize.Width / 2), CInt((endpos + homepos) / 2 - stringsize.Height / 2 - 78), Color.White, False)
                stringsize = bgraphicbitmap.MeasureString(globals.lang.keyrefs(41), ftmenubutton)
                Call drawStringGlow(bgraphicbitmap, lang.keyrefs(41), ftmenubutton, sbred, CInt(screenwidth / 3 * 2 + screenwidth / 3 / 2 - stringsize.Width / 2), CInt((endpos + homepos) / 2 - stringsize.Height / 2 - 78), Color.White, False)

                stringsize = bgraphicbitmap.MeasureString(globals.lang.keyrefs(1), ftmenubutton)
                Call drawStringGlow(bgraphicbitmap, lang.keyrefs(1), ftmenubutton, sbred, CInt(screenwidth / 2 - stringsize.Width / 2), CInt((endpos + homepos) / 2 - stringsize.Height / 2 - 78), Color.White, False)

            End If
        Else
            ' Shows the message and the full expected path, so a missing page can be traced.
            bgraphicbitmap.Clear(Color.White)
            bgraphicbitmap.DrawString("File not found!", ftmenubutton, sbtextonform, 16, 16)
            bgraphicbitmap.DrawString(typefnm, ftsmallfontnotbold, sbtextonform, New Rectangle(16, 42, screenwidth - 32, 60))
        End If

        ' All drawing objects are created and disposed on every call; nothing is kept between
        ' redraws.
        g.DrawImage(pagebitmap, 0, 78)
        sbred.Dispose()
        bgraphicbitmap.Dispose()
        pagebitmap.Dispose()
    End Sub

    Private Sub drawPageIndicator(ByRef bm As Bitmap)
        Dim marginon11 As Integer = 32

        Dim g As Graphics = Graphics.FromImage(bm)
        Dim sb As System.Text.StringBuilder = New System.Text.StringBuilder
        ' Fills the localized format with the 1-based page number and the page count.
        sb.AppendFormat(lang.dialogs(423), (pageno + 1).ToString, noofpages.ToString)
        Dim s As String = sb.ToString
        g.Clear(mainbackcolour)
        Dim penblack As New System.Drawing.Pen(System.Drawing.Color.Black)
        ' Width and height minus 1 keep the one-pixel border inside the bitmap.
        g.DrawRectangle(penblack, 0, 0, bm.Width - 1, bm.Height - 1)
        penblack.Dispose()
        Dim stringsize As SizeF = g.MeasureString(s, ftmenuvalue)
        g.DrawString(s, ftmenuvalue, sbtextonform, CSng(bm.Width / 2 - stringsize.Width / 2), CSng(bm.Height / 2 - stringsize.Height / 2))
        g.Dispose()
    End Sub


    ''' <summary>
    ''' Checks the top band first, then the bottom band, then the thirds of the middle band, so the
    ''' top and bottom quarters cover the full screen width.
    ''' </summary>
    Private Sub frmMenuHelpUserguide_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles MyBase.MouseDown
        menus.kickIdleExit(timerIdleExit)

        If e.Y < homepos Then
            pageno = 0
        ElseIf e.Y > endpos Then
            pageno = noofpages - 1
        ElseIf e.X < screenwidth / 3 Then
            pageno -= 1
        ElseIf e.X > screenwidth / 3 * 2 Then
            pageno += 1
        Else
            ' This is a touch in the center box.
            Me.DialogResult = Windows.Forms.DialogResult.OK
        End If

        ' Clamps the page, so going back on page 1 or forward on the last page stays put.
        If pageno < 0 Then
            pageno = 0
        ElseIf pageno > noofpages - 1 Then
            pageno = noofpages - 1
        End If

        ' Any touch or key dismisses the overlay and refreshes the header text to match.
        If showinstructions Then
            showinstructions = False
            Me.timerUpdateHeader_Tick(Nothing, Nothing)
        End If

        Dim fg As Graphics = Me.CreateGraphics
        Me.drawPage(fg, showinstructions)
        fg.Dispose()

        ' do a page show with possibly no instructions.
        timerHidePageNo.Enabled = False
        ' Disabling and re-enabling restarts the one-second interval, so the badge hides a full
        ' second after the latest move.
        timerHidePageNo.Enabled = True
        If Not picPageNo.Visible Then picPageNo.Visible = True
        Me.drawPageIndicator(bmPageIndicator)
        picPageNo.Image = bmPageIndicator
        picPageNo.Refresh()
    End Sub

    Private Sub frmMenuHelpUserguide_Paint(ByVal sender As Object, ByVal e As System.Windows.Forms.PaintEventArgs) Handles MyBase.Paint
        ' Repaints use the current overlay state, so uncovered areas show the same page as the
        ' last direct draw.
        Call Me.drawPage(e.Graphics, showinstructions)
    End Sub

    Private Sub picHeader_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles picHeader.Click
    End Sub

    Private Sub picHeader_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles picHeader.MouseDown
        menus.kickIdleExit(timerIdleExit)
        ' Zeroing the countdown stops the startup timer from hiding an overlay the user has just
        ' switched on.
        showinstructionsstartup = 0
        If showinstructions Then
            showinstructions = False
        Else
            showinstructions = True
        End If
        Me.timerUpdateHeader_Tick(Nothing, Nothing)
        Dim fg As Graphics = Me.CreateGraphics
        Me.drawPage(fg, showinstructions)
        fg.Dispose()
    End Sub

End Class
