''' <summary>
''' Shows a read-only summary of the user at `userindex` and lets the operator leave through Quit or
''' Home. The summary is painted directly onto the form in `Paint`. Some rows are hidden or replaced
''' by placeholder text, depending on `users.selectiontype`, `users.protectionlevel` and the lockout
''' settings. Both leave paths set `DialogResult`, and Home also sets a flag in
''' `menus.quittomeasurementdisplay`. The Escape keys and the idle timer reuse the same button
''' handlers, and `Closing` stops both timers.
''' </summary>
Public Class frmMenuSetupUsersUserInfo

    ''' <summary>
    ''' Must be set before the form is painted, because every row in `Paint` reads
    ''' `users.member(userindex)`.
    ''' </summary>
    Public userindex As Integer
    Private WithEvents timerUpdateHeader As New Timer()
    Private WithEvents timerIdleExit As New Timer()

    Private Sub frmMenuSetupUsersUserInfo_Closing(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles Me.Closing

        ' Stopping the timers here keeps a late idle tick from running `picHome_MouseUp` while the
        ' form is closing.
        timerUpdateHeader.Enabled = False
        timerIdleExit.Enabled = False

    End Sub

    Private Sub frmMenuSetupUsersUserInfo_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Load

        Me.BackColor = mainbackcolour
        Me.picSeparator.BackColor = separatorcolor

        ' State 1 draws the button at rest; the `MouseDown` handlers redraw it with state 2.
        Call updateQuit(1)
        Call updateHome(1)

        ' Drawing the header once here shows it straight away instead of after the first 1000 ms
        ' tick.
        Call timerUpdateHeader_Tick(sender, e)
        timerUpdateHeader.Interval = 1000
        timerUpdateHeader.Enabled = True

        menus.setupIdleExit(timerIdleExit, 0)

    End Sub

    Private Sub frmMenuSetupUsersUserInfo_Paint(ByVal sender As Object, ByVal e As System.Windows.Forms.PaintEventArgs) Handles Me.Paint

        ' Rows are stacked from y = 94 in steps of 30, so the first three rows sit at 94, 124 and
        ' 154.
        Dim topstart As Integer = 94
        Dim topstep As Integer = 30
        Dim partstr As String

        Call e.Graphics.Clear(mainbackcolour)

        Call drawVersionData(e.Graphics, topstart, lang.names(160) + ":", users.member(userindex).name, "")
        topstart += topstep

        Call drawVersionData(e.Graphics, topstart, lang.names(396) + ":", users.member(userindex).actualname, "")
        topstart += topstep

        Call drawVersionData(e.Graphics, topstart, lang.names(395) + ":", users.member(userindex).usertype, "")
        topstart += topstep

        ' The PIN row is skipped for network authorisation. Under cfr protection it shows a
        ' language text between asterisks instead of the PIN, and an empty PIN also gets its own
        ' asterisked text.
        If users.selectiontype <> classusers.selectiontypes.networkauthorisation Then
            If users.protectionlevel = classusers.protectionlevels.cfr = True Then
                Call drawVersionData(e.Graphics, topstart, lang.names(397) + ":", "* " + lang.names(400) + " *", "")
            Else
                If users.member(userindex).pin = "" Then
                    Call drawVersionData(e.Graphics, topstart, lang.names(397) + ":", "* " + lang.names(401) + " *", "")
                Else
                    Call drawVersionData(e.Graphics, topstart, lang.names(397) + ":", users.member(userindex).pin, "")
                End If
            End If
            ' Advancing only inside this block means the rows below move up when the PIN row is
            ' absent.
            topstart += topstep
        End If

        ' Only whether a tag is set is shown, as one of two language values, never the tag itself.
        partstr = lang.values(7)
        If users.member(userindex).tagid <> "" Then
            partstr = lang.values(80)
        End If

        Call drawVersionData(e.Graphics, topstart, lang.names(398) + ":", partstr, "")
        topstart += topstep

        ' The active value offsets into `lang.values`, so 0 picks `values(2)` and 1 picks
        ' `values(3)`.
        Call drawVersionData(e.Graphics, topstart, lang.names(391) + ":", lang.values(2 + users.member(userindex).active), "")
        topstart += topstep

        ' The date uses the configured date format plus a 24-hour time.
        Call drawVersionData(e.Graphics, topstart, lang.names(392) + ":", users.member(userindex).dob.ToString(config.datetime.currentdateformat() + " HH:mm:ss"), "")
        topstart += topstep

        If users.selectiontype <> classusers.selectiontypes.networkauthorisation Then
            Call drawVersionData(e.Graphics, topstart, lang.names(394) + ":", users.member(userindex).lastpinchange.ToString(config.datetime.currentdateformat() + " HH:mm:ss"), "")
            topstart += topstep
            ' A `userlockout` of 0 never shows this row. With a `userlockout` of 3, the row
            ' appears once `failedlogin` reaches 3.
            If users.userlockout > 0 And users.member(userindex).failedlogin >= users.userlockout Then
                Call drawVersionData(e.Graphics, topstart, lang.names(413) + ":", users.member(userindex).lockedoutinfo, "")
            End If
        End If

    End Sub

    ''' <summary>
    ''' Escape acts as a Quit press and Shift+Escape as a Home press: the key-down redraws the
    ''' button pressed, and the matching key-up closes the form. Any key restarts the idle timer.
    ''' </summary>
    Private Sub frmMenuSetupUsersUserInfo_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Me.KeyDown

        Dim args As MouseEventArgs = New MouseEventArgs(Windows.Forms.MouseButtons.Left, 0, 0, 0, 0)

        showcursor = True

        menus.kickIdleExit(timerIdleExit)

        Select Case e.KeyCode
            Case Windows.Forms.Keys.Escape
                If e.Shift = True Then
                    Call picHome_MouseDown(Nothing, Nothing)
                Else
                    Call picQuit_MouseDown(Nothing, Nothing)
                End If
        End Select

    End Sub

    Private Sub frmMenuSetupUsersUserInfo_KeyUp(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Me.KeyUp

        Dim args As MouseEventArgs = New MouseEventArgs(Windows.Forms.MouseButtons.Left, 0, 0, 0, 0)

        menus.kickIdleExit(timerIdleExit)

        Select Case e.KeyCode
            Case Windows.Forms.Keys.Escape
                If e.Shift = True Then
                    Call picHome_MouseUp(Nothing, Nothing)
                Else
                    Call picQuit_MouseUp(Nothing, Nothing)
                End If
        End Select

    End Sub

    Private Sub timerUpdateHeader_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles timerUpdateHeader.Tick

        ' The header is drawn into the shared `headerbitmap` and then assigned to `picHeader`.
        Call drawHeader(headerbitmap, lang.names(4), False, False)
        picHeader.Image = headerbitmap

    End Sub

    Private Sub updateQuit(ByVal buttonstate As Integer)

        ' Each redraw builds a new bitmap sized to the picture box.
        Dim outputBMP As New Bitmap(picQuit.Width, picQuit.Height)

        Call drawiconbutton(outputBMP, buttonstate, lang.keyrefs(1), MENUICONS_REDQUIT, True, buttoncolouropt)
        menus.showimage(picQuit, outputBMP)

    End Sub

    Private Sub updateHome(ByVal buttonstate As Integer)

        Dim outputBMP As New Bitmap(picHome.Width, picHome.Height)

        Call drawiconbutton(outputBMP, buttonstate, lang.keyrefs(35), MENUICONS_HOME, True, buttoncolouropt)
        menus.showimage(picHome, outputBMP)

    End Sub

    Private Sub picQuit_MouseDown(ByVal sender As System.Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles picQuit.MouseDown

        Call updateQuit(2)

    End Sub

    Private Sub picQuit_MouseUp(ByVal sender As System.Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles picQuit.MouseUp

        ' Setting `DialogResult` ends the form when it was shown with `ShowDialog`.
        Me.DialogResult = Windows.Forms.DialogResult.OK

    End Sub

    Private Sub picHome_MouseDown(ByVal sender As System.Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles picHome.MouseDown

        Call updateHome(2)

    End Sub

    Private Sub picHome_MouseUp(ByVal sender As System.Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles picHome.MouseUp

        ' The `Or` adds the `homepress` flag while keeping any flags already set.
        menus.quittomeasurementdisplay = menus.quittomeasurementdisplay Or classmenu.enumquittomeasdisplay.homepress
        Me.DialogResult = Windows.Forms.DialogResult.OK

    End Sub

    Private Sub timerIdleExit_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles timerIdleExit.Tick

        ' When idle time runs out, the form leaves exactly as a Home press does.
        menus.actionIdleExit(timerIdleExit)

        Call picHome_MouseUp(Nothing, Nothing)

    End Sub

End Class
