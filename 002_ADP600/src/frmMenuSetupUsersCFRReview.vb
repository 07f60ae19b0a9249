''' <summary>
''' A confirmation dialog that shows a user name and an action name beside an icon and a prompt. It
''' closes with Yes or No from the Yes and No buttons, or with OK from quit, home or the idle timer.
''' Load draws every button in state 1, cuts the icon from a sprite sheet, refreshes the header each
''' second and arms the idle-exit timer. Paint places labels, values and prompt, then moves the Yes
''' and No buttons under the prompt. Escape and Shift+Escape reuse the quit and home mouse handlers.
''' </summary>
Public Class frmMenuSetupUsersCFRReview

    ''' <summary>
    ''' Only Paint reads these, and this class never assigns them beyond the empty default, so the
    ''' caller must set them before the form is shown.
    ''' </summary>
    Public username As String = ""
    Public actname As String = ""

    Private WithEvents timerUpdateHeader As New Timer
    Private WithEvents timerIdleExit As New Timer


    ''' <summary>
    ''' Both timers are stopped here so that neither a header redraw nor the idle exit, which sets
    ''' DialogResult through picHome_MouseUp, can fire while the form closes.
    ''' </summary>
    Private Sub frmMenuSetupUsersCFRReview_Closing(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles MyBase.Closing
        timerUpdateHeader.Enabled = False
        timerIdleExit.Enabled = False
    End Sub
    Private Sub frmMenuSetupUsersCFRReview_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Dim bitmap As New Bitmap(73, 73)
        Dim g As Graphics


        BackColor = mainbackcolour
        picSeparator.BackColor = separatorcolor


        ' Buttons start in state 1; each MouseDown handler redraws its button with state 2 before
        ' the matching MouseUp sets the result.
        updateQuit(1)
        updateHome(1)
        updateYes(1)
        updateNo(1)

        g = Graphics.FromImage(bitmap)
        ' The source rectangle starts at y = 5 * 73 = 365, so the sixth 73-pixel cell of the
        ' sheet's first column is copied into the icon.
        g.DrawImage(My.Resources.bm_msgboxicons, New Rectangle(0, 0, 73, 73), New Rectangle(0, 5 * 73, 73, 73), GraphicsUnit.Pixel)

        picIcon.Image = bitmap

        ' One direct call draws the header at once instead of one second later, when the first
        ' tick comes.
        timerUpdateHeader_Tick(sender, e)
        timerUpdateHeader.Interval = 1000
        timerUpdateHeader.Enabled = True

        menus.setupIdleExit(timerIdleExit, 0)

    End Sub

    Private Sub frmMenuSetupUsersCFRReview_Paint(ByVal sender As Object, ByVal e As System.Windows.Forms.PaintEventArgs) Handles Me.Paint
        Dim itempos, itemheight As Integer
        Dim txt As String
        Dim valueleft, valuewidth As Integer

        itempos = picIcon.Location.Y



        ' Labels start 22 px right of the icon; valuewidth is really the x position where values
        ' are drawn, 248 by default.
        valueleft = picIcon.Left + picIcon.Width + 22
        valuewidth = 248
        ' A long label pushes the values right: if valueleft is 100 and the label measures 170,
        ' then 270 > 248, so values start at 100 + 170 + 16 = 286.
        If (valueleft + e.Graphics.MeasureString(lang.names(160) & ":", ftmenuvalue).Width > valuewidth) Then valuewidth = CInt(valueleft + e.Graphics.MeasureString(lang.names(160) & ":", ftmenuvalue).Width + 16)
        ' itemheight is used as the width limit for each value, whatever is left of a fixed 480
        ' after the value column and a 16 px margin; 480 - 248 - 16 = 216 by default.
        itemheight = 480 - valuewidth - 16

        e.Graphics.DrawString(lang.names(160) & ":", ftmenuvalue, stdbrushblack, valueleft, itempos)
        txt = username
        trimstring(e.Graphics, ftmenuvalue, txt, "...", itemheight)
        e.Graphics.DrawString(txt, ftmenuwesternbutton, stdbrushblack, valuewidth, itempos)
        ' Rows are 38 px apart, counted down from the icon's top edge.
        itempos = itempos + 38

        e.Graphics.DrawString(lang.names(161) & ":", ftmenuvalue, stdbrushblack, valueleft, itempos)
        txt = actname
        trimstring(e.Graphics, ftmenuvalue, txt, "...", itemheight)
        e.Graphics.DrawString(txt, ftmenuwesternbutton, stdbrushblack, valuewidth, itempos)
        itempos = itempos + 38

        ' The prompt wraps inside a box reaching 16 px short of the form's right edge and at most
        ' 200 px tall.
        Dim rectF1 As New RectangleF(valueleft, itempos, Me.Width - valueleft - 16, 200)
        e.Graphics.DrawString(lang.dialogsnext(149, 2), ftmenuvalue, stdbrushblack, rectF1, New StringFormat)
        ' The buttons sit a fixed 114 px below the prompt's top, however many lines the prompt
        ' wraps to.
        itempos = itempos + 114

        ' The buttons are moved on every paint, keeping their X and only setting their Y.
        picYes.Location = New Point(picYes.Location.X, itempos)
        picNo.Location = New Point(picNo.Location.X, itempos)

    End Sub


    Private Sub frmMenuSetupUsersCFRReview_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Me.KeyDown
        Dim mousedownevent As New MouseEventArgs(System.Windows.Forms.MouseButtons.XButton1, 0, 0, 0, 0)

        showcursor = True
        ' Each key press and release restarts the idle countdown, so using the keys keeps the
        ' dialog open.
        menus.kickIdleExit(timerIdleExit)

        Select Case e.KeyCode()
            Case Keys.Escape
                If e.Shift = True Then
                    ' The mouse handlers ignore their arguments, so Nothing is passed; KeyDown
                    ' shows the pressed look and KeyUp sets the result.
                    picHome_MouseDown(Nothing, Nothing)
                Else
                    picQuit_MouseDown(Nothing, Nothing)
                End If
        End Select

    End Sub


    Private Sub frmMenuSetupUsersCFRReview_KeyUp(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Me.KeyUp
        Dim mouseupevent As New MouseEventArgs(System.Windows.Forms.MouseButtons.XButton1, 0, 0, 0, 0)

        menus.kickIdleExit(timerIdleExit)

        Select Case e.KeyCode()
            Case Keys.Escape
                If e.Shift = True Then
                    picHome_MouseUp(Nothing, Nothing)
                Else
                    picQuit_MouseUp(Nothing, Nothing)
                End If
        End Select
    End Sub


    Private Sub timerUpdateHeader_Tick(ByVal sender As Object, ByVal e As System.EventArgs) Handles timerUpdateHeader.Tick
        drawHeader(headerbitmap, lang.names(163), False, False)
        picHeader.Image = headerbitmap
    End Sub


    Private Sub updateQuit(ByVal buttonstate As Integer)
        Dim bitmap As New Bitmap(picQuit.Width, picQuit.Height)

        drawiconbutton(bitmap, buttonstate, lang.keyrefs(1), MENUICONS_REDQUIT, True, buttoncolouropt)
        picQuit.Image = bitmap
    End Sub


    Private Sub updateHome(ByVal buttonstate As Integer)
        Dim bitmap As New Bitmap(picHome.Width, picHome.Height)

        drawiconbutton(bitmap, buttonstate, lang.keyrefs(35), MENUICONS_HOME, True, buttoncolouropt)
        picHome.Image = bitmap
    End Sub

    Private Sub updateYes(ByVal buttonstate As Integer)
        Dim bitmap As New Bitmap(picYes.Width, picYes.Height)

        drawiconbutton(bitmap, buttonstate, lang.keyrefs(18), MENUICONS_GREENTICK, True, buttoncolouropt)
        picYes.Image = bitmap
    End Sub

    Private Sub updateNo(ByVal buttonstate As Integer)
        Dim bitmap As New Bitmap(picNo.Width, picNo.Height)

        drawiconbutton(bitmap, buttonstate, lang.keyrefs(19), MENUICONS_REDCROSS, True, buttoncolouropt)
        picNo.Image = bitmap
    End Sub


    Private Sub picQuit_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles picQuit.MouseDown
        updateQuit(2)
    End Sub
    Private Sub picQuit_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles picQuit.MouseUp
        'No Shift function on this page so will propagate the same as a standard fascia key
        DialogResult = Windows.Forms.DialogResult.OK
    End Sub
    Private Sub picHome_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles picHome.MouseDown
        updateHome(2)
    End Sub
    Private Sub picHome_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles picHome.MouseUp
        ' Or adds the home-press flag without clearing flags already set, then the dialog closes
        ' with OK, as quit does.
        menus.quittomeasurementdisplay = menus.quittomeasurementdisplay Or classmenu.enumquittomeasdisplay.homepress
        DialogResult = Windows.Forms.DialogResult.OK
    End Sub

    Private Sub picYes_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles picYes.MouseDown
        updateYes(2)
    End Sub
    Private Sub picYes_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles picYes.MouseUp
        ' The result is set only on release, so the pressed image drawn on MouseDown shows first.
        DialogResult = Windows.Forms.DialogResult.Yes
    End Sub

    Private Sub picNo_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles picNo.MouseDown
        updateNo(2)
    End Sub
    Private Sub picNo_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles picNo.MouseUp
        DialogResult = Windows.Forms.DialogResult.No
    End Sub

    Private Sub timerIdleExit_Tick(ByVal sender As Object, ByVal e As System.EventArgs) Handles timerIdleExit.Tick
        ' After the idle-exit action the dialog leaves as if home had been pressed.
        menus.actionIdleExit(timerIdleExit)
        picHome_MouseUp(Nothing, Nothing)
    End Sub

End Class
