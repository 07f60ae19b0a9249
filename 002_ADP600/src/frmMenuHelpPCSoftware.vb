''' <summary>
''' Shows one item's title, code, issue date and description, which the caller puts into the public
''' fields, and closes with a dialog result: OK from quit or home, Yes from copy-to-USB. Each button
''' is drawn as a bitmap, in state 1 when released and state 2 while pressed. Escape and
''' Shift+Escape call the quit and home mouse handlers, so the keyboard gives the same result as
''' clicking. One timer redraws the header every second, and an idle timer closes the form as though
''' home were pressed.
''' </summary>
Public Class frmMenuHelpPCSoftware

    Private WithEvents timerUpdateHeader As New Windows.Forms.Timer
    ''' <summary>
    ''' Set up by menus.setupIdleExit and restarted by each key event and each copy-to-USB press, so
    ''' activity postpones the idle close.
    ''' </summary>
    Private WithEvents timerIdleExit As New Windows.Forms.Timer

    ''' <summary>
    ''' Paint draws these fields as they stand, so the caller must set them before the form is
    ''' shown.
    ''' </summary>
    Public title As String
    Public code As String
    Public issuedate As String
    Public description As String

    ''' <summary>
    ''' Stops both timers so neither tick runs on a closing form.
    ''' </summary>
    Private Sub frmMenuHelpPCSoftware_Closing(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles Me.Closing
        timerUpdateHeader.Enabled = False
        timerIdleExit.Enabled = False
    End Sub
    Private Sub frmMenuHelpPCSoftware_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        Me.BackColor = mainbackcolour
        Me.picSeparator.BackColor = separatorcolor
        updateQuit(1)
        updateHome(1)
        updateCopytoUSB(1)
        ' Calling the tick once directly draws the header now instead of after the first
        ' one-second interval.
        Call timerUpdateHeader_Tick(sender, e)
        timerUpdateHeader.Interval = 1000
        timerUpdateHeader.Enabled = True
        menus.setupIdleExit(timerIdleExit, 0)
    End Sub
    Private Sub frmMenuHelpPCSoftware_Paint(ByVal sender As Object, ByVal e As System.Windows.Forms.PaintEventArgs) Handles Me.Paint


        Dim myrect As RectangleF
        Dim description As String
        Dim ys, x, valuex As Integer


        ' Labels sit at x 24 and values at x 144, with rows 38 px apart: y is 94, 132, 170, then
        ' 208 for the description.
        ys = 94
        x = 24
        valuex = 144

        e.Graphics.DrawString(lang.names(313), ftmenuvalue, stdbrushblack, x, ys)
        description = Me.title
        ' Only the title is shortened, to 480 - 144 - 8 = 328 px with "..." appended; the code and
        ' date are drawn in full.
        trimstring(e.Graphics, ftmenuvalue, description, "...", 480 - valuex - 8)
        e.Graphics.DrawString(description, ftmenuwesternvalue, stdbrushblack, valuex, ys)

        ys = ys + 38
        e.Graphics.DrawString(lang.names(314), ftmenuvalue, stdbrushblack, x, ys)
        e.Graphics.DrawString(Me.code, ftmenuwesternvalue, stdbrushblack, valuex, ys)

        ys = ys + 38
        e.Graphics.DrawString(lang.names(315), ftmenuvalue, stdbrushblack, x, ys)
        e.Graphics.DrawString(Me.issuedate, ftmenuwesternvalue, stdbrushblack, valuex, ys)

        ys = ys + 38
        ' The description wraps inside a box that runs from x 144 to 16 px short of the form's
        ' right edge and is 200 px tall.
        myrect = New RectangleF(valuex, ys, Me.Width - valuex - 16, 200)
        e.Graphics.DrawString(lang.names(316), ftmenuvalue, stdbrushblack, x, ys)
        e.Graphics.DrawString(Me.description, ftmenuwesternvalue, stdbrushblack, myrect, New StringFormat)

        ' The note box is fixed at 448 by 76 px from (16, 526), whatever the form's size.
        myrect = New RectangleF(16, 526, 448, 76)
        e.Graphics.DrawString(lang.dialogsnext(478, 2), ftmenuvalue, stdbrushblack, myrect, New StringFormat)

    End Sub
    Private Sub frmMenuHelpPCSoftware_KeyDown(ByVal sender As System.Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Me.KeyDown
        Dim args As New MouseEventArgs(MouseButtons.Left, 0, 0, 0, 0)

        showcursor = True
        menus.kickIdleExit(timerIdleExit)

        ' Keys other than Escape only restart the idle timer.
        Select Case e.KeyCode
            Case Keys.Escape
                If e.Shift Then
                    ' Nothing is passed for both arguments, because the called handlers use
                    ' neither.
                    Call Me.picHome_MouseDown(Nothing, Nothing)
                Else
                    Call Me.picQuit_MouseDown(Nothing, Nothing)
                End If
        End Select
    End Sub
    Private Sub frmMenuHelpPCSoftware_KeyUp(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Me.KeyUp
        Dim args As New MouseEventArgs(MouseButtons.Left, 0, 0, 0, 0)

        menus.kickIdleExit(timerIdleExit)

        Select Case e.KeyCode
            Case Keys.Escape
                If e.Shift Then
                    Call Me.picHome_MouseUp(Nothing, Nothing)
                Else
                    Call Me.picQuit_MouseUp(Nothing, Nothing)
                End If
        End Select

    End Sub
    Private Sub timerUpdateHeader_Tick(ByVal sender As Object, ByVal e As System.EventArgs) Handles timerUpdateHeader.Tick
        drawHeader(headerbitmap, lang.names(312), False, False)
        Me.picHeader.Image = headerbitmap
    End Sub
    Private Sub timerIdleExit_Tick(ByVal sender As Object, ByVal e As System.EventArgs) Handles timerIdleExit.Tick
        menus.actionIdleExit(timerIdleExit)
        ' An idle timeout behaves like a home release, so the home flag is set and the result is
        ' OK.
        Call Me.picHome_MouseUp(Me.picHome, Nothing)
    End Sub
    Private Sub updateQuit(ByVal buttonstate As Integer)

        ' A new bitmap sized to the picture box is drawn on every state change.
        Dim bmp As Bitmap = New Bitmap(Me.picQuit.Width, Me.picQuit.Height)

        drawiconbutton(bmp, buttonstate, lang.keyrefs(1), MENUICONS_REDQUIT, True, buttoncolouropt)
        menus.showimage(Me.picQuit, bmp)

    End Sub
    Private Sub updateHome(ByVal buttonstate As Integer)

        Dim bmp As Bitmap = New Bitmap(Me.picHome.Width, Me.picHome.Height)

        drawiconbutton(bmp, buttonstate, lang.keyrefs(35), MENUICONS_HOME, True, buttoncolouropt)
        menus.showimage(Me.picHome, bmp)

    End Sub
    Private Sub updateCopytoUSB(ByVal buttonstate As Integer)

        Dim bmp As Bitmap = New Bitmap(Me.picCopytoUSB.Width, Me.picCopytoUSB.Height)

        drawiconbutton(bmp, buttonstate, lang.names(311), MENUICONS_PLUS, True, buttoncolouropt)
        menus.showimage(Me.picCopytoUSB, bmp)

    End Sub
    Private Sub picQuit_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles picQuit.MouseDown
        updateQuit(2)
    End Sub
    Private Sub picQuit_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles picQuit.MouseUp
        ' Setting DialogResult closes the modal form.
        DialogResult = Windows.Forms.DialogResult.OK
    End Sub

    Private Sub picHome_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles picHome.MouseDown
        updateHome(2)
    End Sub
    Private Sub picHome_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles picHome.MouseUp
        ' The home flag is ORed in, so flags already in menus.quittomeasurementdisplay stay set
        ' after this form closes.
        menus.quittomeasurementdisplay = menus.quittomeasurementdisplay Or classmenu.enumquittomeasdisplay.homepress
        DialogResult = Windows.Forms.DialogResult.OK
    End Sub
    Private Sub picCopytoUSB_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles picCopytoUSB.MouseDown
        menus.kickIdleExit(timerIdleExit)
        updateCopytoUSB(2)
    End Sub


    ''' <summary>
    ''' Handles the copy-to-USB release and returns Yes, so the caller can tell it apart from the OK
    ''' given by quit and home.
    ''' </summary>
    Private Sub picPrint_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles picCopytoUSB.MouseUp
        Me.DialogResult = Windows.Forms.DialogResult.Yes
    End Sub


End Class
