''' <summary>
''' Shows the live progress of a background polariser pot alignment run, held in trdDigiPotAlign,
''' and lets the user stop it. Load draws the buttons and header, starts both timers, then starts
''' the alignment thread. Every 100 ms the data timer redraws the values whenever the thread has
''' flagged an update. When the thread reports finished, the timer sets DialogResult to OK. Quit,
''' Home and Escape do not close the form directly: they only set the thread's finish flag, and the
''' form waits for the thread to report finished.
''' </summary>
Public Class frmMenuServiceToolsPotalignment

#Region "Timer declarations"
    Private WithEvents timerUpdateHeader As New Timer
    Private WithEvents timerUpdateData As New Timer
#End Region

    Private Sub frmMenuServiceToolsPotalignment_Closing(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles Me.Closing

        ' Only the once-a-second header refresh is switched off here.
        timerUpdateHeader.Enabled = False

    End Sub

    Private Sub frmMenuServiceToolsPotalignment_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Me.KeyDown

        ' These synthetic mouse arguments let Escape reuse the Quit button handlers. KeyDown shows
        ' the pressed look, and KeyUp requests finish.
        Dim virtualmouseup As New MouseEventArgs(Windows.Forms.MouseButtons.Left, 0, 0, 0, 0)

        showcursor = True

        Select Case e.KeyCode
            Case 27 'escape key
                picQuit_MouseDown(sender, virtualmouseup)
        End Select

    End Sub

    Private Sub frmMenuServiceToolsPotalignment_KeyUp(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Me.KeyUp

        Dim virtualmouseup As New MouseEventArgs(Windows.Forms.MouseButtons.Left, 0, 0, 0, 0)

        Select Case e.KeyCode
            Case 27 'escape key
                picQuit_MouseUp(sender, virtualmouseup)
        End Select

    End Sub

    Private Sub frmMenuServiceToolsPotalignment_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load

        Me.BackColor = mainbackcolour
        Me.picSeparator.BackColor = separatorcolor

        updateQuit(1, picQuit)
        updateHome(1, picHome)

        ' Calling the tick handler directly draws the header at once, instead of leaving it blank
        ' for the first 1000 ms interval.
        timerUpdateHeader_Tick(sender, e)

        timerUpdateHeader.Interval = 1000
        timerUpdateHeader.Enabled = True

        timerUpdateData.Interval = 100
        timerUpdateData.Enabled = True

        ' The thread starts only after the data timer is running, so its first update is picked
        ' up.
        trdDigiPotAlign.start()

    End Sub

    Private Sub timerUpdateHeader_Tick(ByVal sender As Object, ByVal e As System.EventArgs) Handles timerUpdateHeader.Tick
        drawHeader(headerbitmap, "Polariser Pot Alignment", False, False)
        picHeader.Image = headerbitmap
    End Sub

    Private Sub timerUpdateData_Tick() Handles timerUpdateData.Tick

        Dim tempgraphics As Graphics = Me.CreateGraphics

        ' The thread sets the updated flag. Clearing it after drawing means each update is drawn
        ' once rather than every 100 ms. Drawing through CreateGraphics does not persist, so the
        ' Paint handler repaints the same values.
        If trdDigiPotAlign.updated Then

            Using valuesbitmap As Bitmap = updatevalues()
                tempgraphics.DrawImage(valuesbitmap, 0, 94)
            End Using

            trdDigiPotAlign.updated = False

        End If

        tempgraphics.Dispose()

        ' Finishing covers both a normal end and a finish requested by Quit or Home. Setting
        ' DialogResult ends a form shown with ShowDialog.
        If trdDigiPotAlign.status = modpolarimeter.classThreadPotAlign.statuses.finished Then
            timerUpdateData.Enabled = False
            Me.DialogResult = System.Windows.Forms.DialogResult.OK
        End If

    End Sub

    Private Sub updateQuit(ByVal buttonstate As Integer, ByVal picQuit As PictureBox)

        ' A buttonstate of 1 draws the normal look at load, and 2 draws the pressed look on
        ' MouseDown.
        Dim tempbitmap As New Bitmap(picQuit.Width, picQuit.Height)

        drawiconbutton(tempbitmap, buttonstate, lang.keyrefs(1), MENUICONS_REDQUIT, True, buttoncolouropt)

        menus.showimage(picQuit, tempbitmap)

    End Sub

    Private Sub updateHome(ByVal buttonstate As Integer, ByVal picHome As PictureBox)

        Dim tempbitmap As New Bitmap(picHome.Width, picHome.Height)


        drawiconbutton(tempbitmap, buttonstate, lang.keyrefs(35), MENUICONS_HOME, True, buttoncolouropt)

        menus.showimage(picHome, tempbitmap)

    End Sub

    Private Sub picQuit_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles picQuit.MouseDown
        updateQuit(2, picQuit)
    End Sub

    Private Sub picQuit_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles picQuit.MouseUp
        trdDigiPotAlign.finish = True
    End Sub

    Private Sub picHome_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles picHome.MouseDown
        updateHome(2, picHome)
    End Sub

    Private Sub picHome_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles picHome.MouseUp
        trdDigiPotAlign.finish = True
        ' Home does what Quit does and also sets the shared menus.quittomeasurementdisplay to 255,
        ' which Quit leaves unchanged.
        menus.quittomeasurementdisplay = 255
    End Sub

    Private Sub frmMenuServiceToolsPotalignment_Paint(ByVal sender As Object, ByVal e As System.Windows.Forms.PaintEventArgs) Handles Me.Paint

        Using valuesbitmap As Bitmap = updatevalues()
            e.Graphics.DrawImage(valuesbitmap, 0, 94)
        End Using
    End Sub

    ''' <summary>
    ''' Returns a new 480x400 bitmap that the caller must dispose. Both callers do so with Using.
    ''' The bitmap is drawn at y=94 on the form.
    ''' </summary>
    Private Function updatevalues() As Bitmap

        Dim tempbitmap As New Bitmap(480, 400)
        Dim tempgraphics As Graphics = Graphics.FromImage(tempbitmap)

        tempgraphics.Clear(mainbackcolour)

        Dim temppotalign As classThreadPotAlign = trdDigiPotAlign

        ' The status value is used directly as an index into this array. It must therefore be 0 to
        ' 3 in this order, or the lookup throws.
        Dim statusstring() As String = {"Idle", "Measuring", "Quitting", "Finished"}

        Dim currentpos As Integer = 0
        ' Rows sit 38 px apart, so status is at y=0, pot value at 38 and aim at 76. Labels start
        ' at x=16 and values at x=200.
        Dim rowadvance As Integer = 38
        Dim startxstr As Integer = 16
        Dim startxval As Integer = 200

        tempgraphics.DrawString("Status:", ftmenuvalue, stdbrushblack, startxstr, currentpos)
        tempgraphics.DrawString(statusstring(temppotalign.status), ftmenuvalue, stdbrushblack, startxval, currentpos)

        currentpos += rowadvance

        tempgraphics.DrawString("Pot Value:", ftmenuvalue, stdbrushblack, startxstr, currentpos)
        tempgraphics.DrawString(temppotalign.potvalue.ToString, ftmenuvalue, stdbrushblack, startxval, currentpos)

        currentpos += rowadvance

        tempgraphics.DrawString("Aim Value:", ftmenuvalue, stdbrushblack, startxstr, currentpos)
        ' The aim value is fixed text and is not read from the thread.
        tempgraphics.DrawString("2047", ftmenuvalue, stdbrushblack, startxval, currentpos)

        currentpos += rowadvance

        temppotalign = Nothing

        tempgraphics.Dispose()

        Return tempbitmap

    End Function

End Class
