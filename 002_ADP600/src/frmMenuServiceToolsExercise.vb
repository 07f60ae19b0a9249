' Shows live progress of a polariser exercise run by the worker object trdDigiExercise, and lets
' the user stop it. Loading draws the buttons and header, starts two one-second timers and then
' starts the worker. The data timer and the Paint handler both draw the same values bitmap at y
' 94, so timed updates and repaints look alike. Quit, Home and Escape only set the worker's finish
' flag. The form closes with OK once the data timer sees the status reach finished.
Option Explicit On 
Option Strict On

Imports System.Drawing
Imports System.Windows.Forms
Imports System.Runtime.InteropServices
Imports System.Threading.Thread
Imports ADP600.modpolarimeter


Public Class frmMenuServiceToolsExercise

    ''' <summary>
    ''' Header and data are refreshed by separate timers, both ticking every second.
    ''' </summary>
    Private WithEvents timerUpdateHeader As New Timer
    Private WithEvents timerUpdateData As New Timer

    Private Sub frmMenuServiceToolsExercise_Closing(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles MyBase.Closing
        timerUpdateHeader.Enabled = False
    End Sub

    Private Sub frmMenuServiceToolsExercise_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles MyBase.KeyDown
        ' Escape is routed to the quit button handlers. KeyDown gives the pressed look through
        ' picQuit_MouseDown, and the matching KeyUp sends the finish request. The mouse arguments
        ' are a placeholder, since those handlers never read them.
        Dim nullMouseArgs As New MouseEventArgs(MouseButtons.Left, 0, 0, 0, 0)

        showcursor = True 'fixes a bug in the Opticon PX V70

        Select Case e.KeyCode
            Case Keys.Escape
                picQuit_MouseDown(sender, nullMouseArgs)
        End Select

    End Sub

    Private Sub frmMenuServiceToolsExercise_KeyUp(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles MyBase.KeyUp
        Dim nullMouseArgs As New MouseEventArgs(MouseButtons.Left, 0, 0, 0, 0)

        Select Case e.KeyCode
            Case Keys.Escape
                picQuit_MouseUp(sender, nullMouseArgs)
        End Select
    End Sub

    Private Sub frmMenuServiceToolsExercise_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load

        BackColor = mainbackcolour
        picSeparator.BackColor = separatorcolor

        updateQuit(1, picQuit)
        updateHome(1, picHome)
        ' Called directly so the header appears at once rather than after the first one-second
        ' tick.
        timerUpdateHeader_Tick(sender, e)

        timerUpdateHeader.Interval = 1000
        timerUpdateHeader.Enabled = True

        timerUpdateData.Interval = 1000
        timerUpdateData.Enabled = True

        trdDigiExercise.start()

    End Sub

    Private Sub timerUpdateHeader_Tick(ByVal sender As Object, ByVal e As EventArgs) Handles timerUpdateHeader.Tick

        Call drawHeader(headerbitmap, "Polariser Exerciser", False, False)
        picHeader.Image = headerbitmap

    End Sub

    ''' <summary>
    ''' Draws straight onto the form with CreateGraphics instead of invalidating it, so values
    ''' refresh without a full repaint. The values bitmap and the graphics are disposed on every
    ''' tick. DialogResult is set only here, so a quit request takes effect on the first tick after
    ''' the worker reports finished.
    ''' </summary>
    Private Sub timerUpdateData_Tick() Handles timerUpdateData.Tick

        Dim g As Graphics
        g = CreateGraphics()

        Dim bmpvalues As Bitmap = updatevalues()
        g.DrawImage(bmpvalues, 0, 94)
        bmpvalues.Dispose()
        g.Dispose()

        If trdDigiExercise.status = classThreadExercise.statuses.finished Then
            timerUpdateData.Enabled = False
            DialogResult = DialogResult.OK
        End If

    End Sub

    ''' <summary>
    ''' Builds a fresh bitmap sized to the picture box and hands it to menus.showimage. State 1 is
    ''' used at load and state 2 while the button is pressed.
    ''' </summary>
    Private Sub updateQuit(ByVal buttonstate As Integer, ByVal picQuit As PictureBox)

        Dim bmpquit As New Bitmap(picQuit.Width, picQuit.Height)

        drawiconbutton(bmpquit, buttonstate, lang.keyrefs(1), MENUICONS_REDQUIT, True, buttoncolouropt)

        menus.showimage(picQuit, bmpquit)

    End Sub

    Private Sub updateHome(ByVal buttonstate As Integer, ByVal picHome As PictureBox)

        Dim bmphome As New Bitmap(picHome.Width, picHome.Height)

        drawiconbutton(bmphome, buttonstate, lang.keyrefs(35), MENUICONS_HOME, True, buttoncolouropt)

        menus.showimage(picHome, bmphome)

    End Sub


    Private Sub picQuit_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles picQuit.MouseDown

        updateQuit(2, picQuit)

    End Sub

    Private Sub picQuit_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles picQuit.MouseUp

        ' Only requests a stop. The form stays open until the worker's status becomes finished.
        trdDigiExercise.finish = True

    End Sub


    Private Sub picHome_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles picHome.MouseDown
        updateHome(2, picHome)
    End Sub

    Private Sub picHome_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles picHome.MouseUp
        trdDigiExercise.finish = True
        ' Besides the finish request that Quit also makes, sets menus.quittomeasurementdisplay to
        ' the calibration menu choice.
        menus.quittomeasurementdisplay = classmenu.enumquittomeasdisplay.gocalibrationmenu
    End Sub


    ''' <summary>
    ''' Repaints restore the values area with the same bitmap that the data timer draws.
    ''' </summary>
    Private Sub frmMenuServiceToolsExercise_Paint(ByVal sender As Object, ByVal e As System.Windows.Forms.PaintEventArgs) Handles MyBase.Paint
        Dim bmpvalues As Bitmap = updatevalues()
        e.Graphics.DrawImage(bmpvalues, 0, 94)
        bmpvalues.Dispose()
    End Sub

    ''' <summary>
    ''' Renders four label and value rows into a 480 by 400 bitmap, which the caller must dispose.
    ''' Labels sit at x 16 and values at x 200, and rows advance 38 pixels. With the 94 offset used
    ''' by both callers, the rows land at form y 94, 132, 170 and 208.
    ''' </summary>
    Private Function updatevalues() As Bitmap

        Const valueleft As Integer = 16
        Const valueright As Integer = 200

        Dim rowinc As Integer = 0
        Dim rowheight As Integer = 38
        Dim rowx1 As Integer = valueleft
        Dim rowx2 As Integer = valueright

        Dim bmp As Bitmap
        bmp = New Bitmap(480, 400)
        Dim g As Graphics
        g = Graphics.FromImage(bmp)

        ' The worker's status value indexes this array directly, so it must stay within 0 to 3;
        ' for example, 1 shows Exercising. Direction indexes the second array in the same way and
        ' must be 0 or 1.
        Dim statustext() As String = {"Idle", "Exercising", "Quitting", "Finished"}
        Dim directiontext() As String = {"Forward", "Backwards"}

        g.Clear(mainbackcolour)

        Dim moto As classThreadExercise = trdDigiExercise

        g.DrawString("Status:", ftmenuvalue, stdbrushblack, rowx1, rowinc)
        g.DrawString(statustext(moto.status), ftmenuvalue, stdbrushblack, rowx2, rowinc)
        rowinc += rowheight

        g.DrawString("Steps:", ftmenuvalue, stdbrushblack, rowx1, rowinc)
        g.DrawString(moto.stepvalue.ToString, ftmenuvalue, stdbrushblack, rowx2, rowinc)
        rowinc += rowheight

        g.DrawString("Direction:", ftmenuvalue, stdbrushblack, rowx1, rowinc)
        g.DrawString(directiontext(moto.direction), ftmenuvalue, stdbrushblack, rowx2, rowinc)
        rowinc += rowheight

        g.DrawString("No of cycles:", ftmenuvalue, stdbrushblack, rowx1, rowinc)
        g.DrawString(moto.numberofcycles.ToString, ftmenuvalue, stdbrushblack, rowx2, rowinc)
        rowinc += rowheight

        moto = Nothing
        g.Dispose()

        Return bmp

    End Function

End Class
