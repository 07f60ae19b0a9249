''' <summary>
''' Shows the details of one syslog event on a fixed layout and lets the user attach one comment to
''' it. The public event fields are read by Paint and the button drawing but never set here, except
''' eventcomment and commentchanged, so the caller must assign them before showing the form. The
''' comment button opens alphain text entry, confirms through msgpopup and saves through
''' syslog.addcomment. Escape, Shift+Escape and Enter stand in for the quit, home and comment
''' buttons: KeyDown draws the pressed image and KeyUp performs the action. One timer redraws the
''' header each second, and the other leaves to home after idle time.
''' </summary>
Public Class frmMenuDataSyslogEvent
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Identifies the event to syslog.addcomment when a comment is saved.
    ''' </summary>
    Public eventi As Long
    Public eventdate As String
    Public eventtime As String
    Public eventtype As String
    Public eventuser As String
    Public eventtext As String
    Public eventcomment As String
    ''' <summary>
    ''' Nonzero shows lang.values(3) in the exported row, zero shows lang.values(2).
    ''' </summary>
    Public eventexported As Byte
    ''' <summary>
    ''' Reset on Load and set True only after addcomment succeeds, so the caller can read it after
    ''' the dialog closes to see whether the log changed.
    ''' </summary>
    Public commentchanged As Boolean

    Private WithEvents timerUpdateHeader As New Windows.Forms.Timer
    Private WithEvents timerIdleExit As New Windows.Forms.Timer

    Private Sub frmMenuDataSyslogEvent_Closing(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles Me.Closing
        ' Stops both timers so neither a header redraw nor an idle exit fires while the form is
        ' closing.
        timerUpdateHeader.Enabled = False
        timerIdleExit.Enabled = False
    End Sub

    Private Sub frmMenuDataSyslogEvent_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

        commentchanged = False

        Me.BackColor = mainbackcolour
        picSeparator.BackColor = separatorcolor

        ' In this form state 1 is the button at rest and 2 is the pressed state drawn on mouse or
        ' key down.
        updateQuit(1, picQuit)
        updateHome(1, picHome)
        updateComment(1)

        ' Called directly so the header appears at once instead of after the first 1000 ms tick.
        timerUpdateHeader_Tick(sender, e)
        timerUpdateHeader.Interval = 1000
        timerUpdateHeader.Enabled = True

        ' Every key and mouse handler below kicks this timer, and its tick sends the form home.
        menus.setupIdleExit(timerIdleExit, 0)

    End Sub

    Private Sub frmMenuDataSyslogEvent_Paint(ByVal sender As Object, ByVal e As System.Windows.Forms.PaintEventArgs) Handles Me.Paint

        Dim rect As RectangleF
        Dim labelText As String = ""
        Dim xlabel, datecolumn, timecolumn, timecolumnright As Integer
        ' Rows start at y 94 and step 38 pixels; labels sit at x 24 and values at x 128. The time
        ' label is at 248 and the time value is at 352.
        Dim ylabel As Integer = 94
        xlabel = 24
        datecolumn = 128
        timecolumn = 248
        timecolumnright = 352

        labelText = lang.names(136)
        ' Each label is trimmed to the gap before the next column less 8 pixels, so 128 - 24 - 8 =
        ' 96 pixels here.
        trimstring(e.Graphics, ftmenuvalue, labelText, "...", datecolumn - xlabel - 8)
        e.Graphics.DrawString(labelText, ftmenuvalue, stdbrushblack, xlabel, ylabel)

        e.Graphics.DrawString(eventdate, ftmenuwesternvalue, stdbrushblack, datecolumn, ylabel)

        labelText = lang.names(89)
        trimstring(e.Graphics, ftmenuvalue, labelText, "...", timecolumnright - timecolumn - 8)
        e.Graphics.DrawString(labelText, ftmenuvalue, stdbrushblack, timecolumn, ylabel)

        e.Graphics.DrawString(eventtime, ftmenuwesternvalue, stdbrushblack, timecolumnright, ylabel)

        ylabel += 38

        labelText = lang.names(200) + ":"
        trimstring(e.Graphics, ftmenuvalue, labelText, "...", datecolumn - xlabel - 8)
        e.Graphics.DrawString(labelText, ftmenuvalue, stdbrushblack, xlabel, ylabel)

        labelText = eventuser
        ' The user name may run to 480 - 128 - 16 = 336 pixels.
        trimstring(e.Graphics, ftmenuvalue, labelText, "...", 480 - datecolumn - 16)
        e.Graphics.DrawString(labelText, ftmenuwesternvalue, stdbrushblack, datecolumn, ylabel)

        ylabel += 38

        labelText = lang.names(199) + ":"
        trimstring(e.Graphics, ftmenuvalue, labelText, "...", datecolumn - xlabel - 8)
        e.Graphics.DrawString(labelText, ftmenuvalue, stdbrushblack, xlabel, ylabel)

        e.Graphics.DrawString(eventtype, ftmenuwesternvalue, stdbrushblack, datecolumn, ylabel)

        ylabel += 38

        labelText = lang.names(201) + ":"
        trimstring(e.Graphics, ftmenuvalue, labelText, "...", datecolumn - xlabel - 8)
        e.Graphics.DrawString(labelText, ftmenuvalue, stdbrushblack, xlabel, ylabel)

        ' The event text wraps in a box 144 pixels narrower than the form and up to 200 pixels
        ' tall.
        rect = New RectangleF(datecolumn, ylabel, Me.Width - datecolumn - 16, 200)
        DrawStringLeftAlign(e.Graphics, eventtext, ftmenuvalue, stdbrushblack, rect)

        Dim labelrowsheight As Integer = measuretextheight(eventtext, rect, ftmenuwesternvalue)

        ' The next row starts below the wrapped text, so with a text height of 40 the exported row
        ' is 57 pixels below the text row.
        ylabel = ylabel + 17 + labelrowsheight

        labelText = lang.names(376) + ":"
        trimstring(e.Graphics, ftmenuvalue, labelText, "...", datecolumn - xlabel - 8)
        e.Graphics.DrawString(labelText, ftmenuvalue, stdbrushblack, xlabel, ylabel)

        If eventexported <> 0 Then
            labelText = lang.values(3)
        Else
            labelText = lang.values(2)
        End If
        e.Graphics.DrawString(labelText, ftmenuvalue, stdbrushblack, datecolumn, ylabel)

        ' The result is stored back on every paint, so the tested and drawn comment is whatever
        ' commentcurrentdate returns.
        eventcomment = syslog.commentcurrentdate(eventcomment)
        If eventcomment <> "" Then

            ylabel += 38

            labelText = lang.names(379) + ":"
            trimstring(e.Graphics, ftmenuvalue, labelText, "...", datecolumn - xlabel - 8)
            e.Graphics.DrawString(labelText, ftmenuvalue, stdbrushblack, xlabel, ylabel)

            rect = New RectangleF(datecolumn, ylabel, Me.Width - datecolumn - 16, 200)
            ' Splits at the first "]" so that "[name,stamp]" from picComment_MouseUp is on one
            ' line and the comment text is on the next. If there is no "]", IndexOf gives -1,
            ' which yields an empty first line followed by the whole comment.
            labelText = eventcomment.Substring(0, eventcomment.IndexOf("]") + 1) + vbCrLf + eventcomment.Substring(eventcomment.IndexOf("]") + 1)
            DrawStringLeftAlign(e.Graphics, labelText, ftmenuwesternvalue, stdbrushblack, rect)

        End If

    End Sub

    Private Sub frmMenuDataSyslogEvent_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles MyBase.KeyDown

        Dim localmouseeventargs As New MouseEventArgs(MouseButtons.Left, 0, 0, 0, 0)

        showcursor = True
        menus.kickIdleExit(timerIdleExit)

        ' KeyDown only draws the pressed state, and KeyUp performs the action, like
        ' mouse down and up on the buttons.
        Select Case e.KeyCode
            ' Shift+Escape goes home, plain Escape quits and Enter starts the comment entry.
            Case Keys.Escape
                If e.Shift Then
                    'shift has been pressed, go home
                    picHome_MouseDown(Nothing, Nothing)
                Else
                    picQuit_MouseDown(Nothing, Nothing)
                End If
            Case Keys.Enter
                picComment_MouseDown(Nothing, Nothing)
        End Select

    End Sub

    Private Sub frmMenuDataSyslogEvent_KeyUp(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles MyBase.KeyUp

        Dim localmouseeventargs As New MouseEventArgs(MouseButtons.Left, 0, 0, 0, 0)

        menus.kickIdleExit(timerIdleExit)

        Select Case e.KeyCode
            Case Keys.Escape
                If e.Shift Then
                    'shift has been pressed, go home
                    picHome_MouseUp(Nothing, Nothing)
                Else
                    picQuit_MouseUp(Nothing, Nothing)
                End If
            Case Keys.Enter
                picComment_MouseUp(Nothing, Nothing)
        End Select

    End Sub

    Private Sub timerUpdateHeader_Tick(ByVal sender As Object, ByVal e As System.EventArgs) Handles timerUpdateHeader.Tick
        ' Redrawn every second, presumably so that a clock or status in the header stays current.
        drawHeader(headerbitmap, lang.names(196), False, False)
        picHeader.Image = headerbitmap
    End Sub

    Private Sub timerIdleExit_Tick(ByVal sender As Object, ByVal e As System.EventArgs) Handles timerIdleExit.Tick
        menus.actionIdleExit(timerIdleExit)
        ' Takes the same route as pressing Home, which sets the home flag and closes the form.
        picHome_MouseUp(Me.picHome, Nothing)
    End Sub

    Private Sub updateQuit(ByVal buttonstate As Integer, ByVal picQuit As Windows.Forms.PictureBox)
        ' A new bitmap at the picture box size is drawn by drawiconbutton and handed to
        ' menus.showimage.
        Dim bitmap As New Bitmap(picQuit.Width, picQuit.Height)
        Dim graphics As Drawing.Graphics = drawing.Graphics.FromImage(bitmap)
        drawiconbutton(bitmap, buttonstate, lang.keyrefs(1), MENUICONS_REDQUIT, True, buttoncolouropt)
        graphics.Dispose()
        menus.showimage(picQuit, bitmap)
    End Sub

    Private Sub updateHome(ByVal buttonstate As Integer, ByVal picHome As Windows.Forms.PictureBox)
        Dim bitmap As New Bitmap(picHome.Width, picHome.Height)
        Dim graphics As Drawing.Graphics = drawing.Graphics.FromImage(bitmap)
        drawiconbutton(bitmap, buttonstate, lang.keyrefs(35), MENUICONS_HOME, True, buttoncolouropt)
        graphics.Dispose()
        menus.showimage(picHome, bitmap)
    End Sub

    Private Sub updateComment(ByVal buttonstate As Integer)
        Dim bitmap As New Bitmap(picComment.Width, picComment.Height)
        Dim graphics As Drawing.Graphics = drawing.Graphics.FromImage(bitmap)
        ' Once a comment exists the button is always drawn in state 0 whatever state is asked for,
        ' matching MouseUp, which does nothing when a comment is present.
        If eventcomment = "" Then
            drawiconbutton(bitmap, buttonstate, lang.names(379), MENUICONS_COMMENT, True, buttoncolouropt)
        Else
            drawiconbutton(bitmap, 0, lang.names(379), MENUICONS_COMMENT, True, buttoncolouropt)
        End If

        graphics.Dispose()
        menus.showimage(picComment, bitmap)
    End Sub

    Private Sub picQuit_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles picQuit.MouseDown
        updateQuit(2, picQuit)
    End Sub

    Private Sub picQuit_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles picQuit.MouseUp
        ' Setting DialogResult closes the form when it is shown modally and returns OK to the
        ' caller.
        Me.DialogResult = DialogResult.OK
    End Sub

    Private Sub picHome_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles picHome.MouseDown
        updateHome(2, picHome)
    End Sub

    Private Sub picHome_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles picHome.MouseUp
        ' The OR keeps any flags already set and adds homepress, so the calling menus can see that
        ' the user asked to go home.
        menus.quittomeasurementdisplay = menus.quittomeasurementdisplay Or classmenu.enumquittomeasdisplay.homepress
        Me.DialogResult = DialogResult.OK
    End Sub

    Private Sub picComment_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles picComment.MouseDown
        updateComment(2)
    End Sub

    Private Sub picComment_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles picComment.MouseUp

        'insert comment
        Dim exitflag As Boolean

        ' Idle exit is held off while the modal entry and confirmation dialogs are open, and it is
        ' restarted at the end.
        timerIdleExit.Enabled = False

        ' A comment can only be added when none exists, so this form never overwrites one.
        If (Me.eventcomment = "") Then
            exitflag = False
            alphain.title = lang.names(196)
            alphain.caption = lang.names(379) + ":"
            alphain.allowcase = True
            alphain.maxtextlen = 100
            alphain.note = ""
            alphain.text = ""

            Do
                alphain.showdialog()
                ' Case entry is allowed only on the first showing; any re-shown entry after the
                ' confirmation has it off.
                alphain.allowcase = False

                If alphain.action = classalphain.alphainaction.enter Then

                    ' The confirmation repeats the event text and the typed comment. Answer 1
                    ' saves, 32 leaves without saving, and any other answer loops back to the
                    ' entry dialog.
                    Dim answer As Byte = msgpopup.showdialogicons(lang.names(196), lang.dialogsnext(619, 4) & vbCrLf & vbCrLf + lang.names(387) + ": " + eventtext + vbCrLf + vbCrLf + lang.names(379) + ": " + alphain.text, _
                        lang.keyrefsmuli(New Integer() {18, 19}), 6, False, False, False, 25, 26, 0, 0)

                    If answer = 1 Then
                        ' Stored as "[user,stamp]text"; the Paint split at "]" relies on this
                        ' shape.
                        eventcomment = "[" + users.member(users.loggedin).name + "," + Now.ToString(config.datetime.dateformatstring(0) & " HH:mm:ss") + "]" + alphain.text
                        ' On failure the comment is cleared so the button stays usable and Paint
                        ' shows no comment row. The loop still ends.
                        If Not syslog.addcomment(Me.eventi, Me.eventcomment, False) Then
                            msgpopup.showdialog(lang.names(196), "An error occured saving the comment.", "", 7, False, False, False, False, False, True)
                            eventcomment = ""
                        Else
                            commentchanged = True
                        End If
                        exitflag = True

                    ElseIf answer = 32 Then
                        exitflag = True
                    End If

                Else
                    ' Any entry action other than enter abandons the comment.
                    exitflag = True
                End If

            Loop Until exitflag

            ' If a dialog shown above set a quit flag, the form follows the home route instead of
            ' staying open.
            If menus.quittomeasurementdisplay Then
                Call picHome_MouseUp(Nothing, Nothing)
            End If

        End If

        menus.kickIdleExit(timerIdleExit)
        ' Redraws the button at rest; after a successful save, updateComment draws it in state 0.
        updateComment(1)

    End Sub

    Private Sub frmMenuDataSyslogEvent_MouseDown(ByVal sender As System.Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles MyBase.MouseDown
        menus.kickIdleExit(timerIdleExit)
    End Sub

    Private Sub frmMenuDataSyslogEvent_MouseUp(ByVal sender As System.Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles MyBase.MouseUp
        menus.kickIdleExit(timerIdleExit)
    End Sub

End Class
