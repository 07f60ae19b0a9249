' Runs a polariser alignment through the trdDigiPolAlign worker and shows its progress. On load it
' draws the header and the Quit and Home buttons, starts two one-second timers, and then starts
' the worker. Each data tick redraws a status panel at y=94 and closes the form with DialogResult
' OK once the worker reports finished. Quit, Home and Escape never close the form themselves: they
' set the worker's finish flag, and the data timer closes the form when the worker finishes.
Option Strict On

Imports System.Drawing.Drawing2D
Public Class frmMenuServiceToolsPolalign
    Private WithEvents timerUpdateHeader As System.Windows.Forms.Timer = New System.Windows.Forms.Timer()
    Private WithEvents timerUpdateData As System.Windows.Forms.Timer = New System.Windows.Forms.Timer()

    ''' <summary>
    ''' Only the header timer is stopped here, because the data timer disables itself when the
    ''' worker finishes.
    ''' </summary>
    Private Sub frmMenuServiceToolsPolalign_Closing(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles MyBase.Closing
        timerUpdateHeader.Enabled = False
    End Sub

    Private Sub frmMenuServiceToolsPolalign_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles MyBase.KeyDown
        ' Escape is routed through the Quit mouse handlers using a synthetic left-button event at
        ' 0,0, so KeyDown shows Quit pressed and KeyUp requests the finish.
        Dim args As System.Windows.Forms.MouseEventArgs = New System.Windows.Forms.MouseEventArgs(System.Windows.Forms.MouseButtons.Left, 0, 0, 0, 0)
        ' This runs on every key, not only Escape.
        showcursor = True
        Select Case e.KeyCode
            Case Keys.Escape
                Call picQuit_MouseDown(sender, args)
        End Select
    End Sub

    Private Sub frmMenuServiceToolsPolalign_KeyUp(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles MyBase.KeyUp
        Dim args As System.Windows.Forms.MouseEventArgs = New System.Windows.Forms.MouseEventArgs(System.Windows.Forms.MouseButtons.Left, 0, 0, 0, 0)
        Select Case e.KeyCode
            Case Keys.Escape
                Call picQuit_MouseUp(sender, args)
        End Select
    End Sub

    Private Sub frmMenuServiceToolsPolalign_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Dim g As Graphics : g = Me.CreateGraphics : g.Dispose()
        Me.BackColor = mainbackcolour
        picSeparator.BackColor = separatorcolor
        Call updateQuit(1, Me.picQuit)
        Call updateHome(1, Me.picHome)
        ' Draws the header at once so it is not blank for the first second before the timer fires.
        Call timerUpdateHeader_Tick(sender, e)
        timerUpdateHeader.Interval = 1000 : timerUpdateHeader.Enabled = True
        timerUpdateData.Interval = 1000 : timerUpdateData.Enabled = True
        ' The worker starts after both timers are running, so its status is polled from the first
        ' second.
        trdDigiPolAlign.start()
    End Sub

    Private Sub timerUpdateHeader_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles timerUpdateHeader.Tick
        Call drawHeader(headerbitmap, "Polariser Alignment", False, False)
        picHeader.Image = headerbitmap
    End Sub

    Private Sub timerUpdateData_Tick() Handles timerUpdateData.Tick
        ' Paints straight onto the form rather than invalidating it. A new bitmap is built on each
        ' tick and disposed after drawing.
        Dim g As Graphics = Me.CreateGraphics : Dim values As Bitmap = updatevalues : g.DrawImage(values, 0, 94) : values.Dispose() : g.Dispose()
        ' In this single-line If, both the timer stop and the DialogResult assignment happen only
        ' when finished. Setting DialogResult is what closes the form.
        If trdDigiPolAlign.status = classThreadPolAlign.statuses.finished Then timerUpdateData.Enabled = False : Me.DialogResult = DialogResult.OK
    End Sub

    ''' <summary>
    ''' Builds a fresh bitmap the size of the box, draws the icon button into it, and hands it to
    ''' menus.showimage.
    ''' </summary>
    Private Sub updateQuit(ByVal buttonstate As Integer, ByVal picQuit As PictureBox)        'buttonstate : 0=disabled 1=up 2=down
        Dim bmp As New Bitmap(picQuit.Width, picQuit.Height)
        Call drawiconbutton(bmp, buttonstate, lang.keyrefs(1), MENUICONS_REDQUIT, True, buttoncolouropt)
        menus.showimage(picQuit, bmp)
    End Sub

    Private Sub updateHome(ByVal buttonstate As Integer, ByVal picHome As PictureBox)        'buttonstate : 0=disabled 1=up 2=down
        Dim bmp As New Bitmap(picHome.Width, picHome.Height)
        Call drawiconbutton(bmp, buttonstate, lang.keyrefs(35), MENUICONS_HOME, True, buttoncolouropt)
        menus.showimage(picHome, bmp)
    End Sub

    Private Sub picQuit_MouseDown(ByVal sender As System.Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles picQuit.MouseDown
        Call updateQuit(2, Me.picQuit)
    End Sub

    Private Sub picQuit_MouseUp(ByVal sender As System.Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles picQuit.MouseUp
        ' Only asks the worker to stop. The form stays open until the data timer sees the finished
        ' status.
        trdDigiPolAlign.finish = True
    End Sub

    Private Sub picHome_MouseDown(ByVal sender As System.Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles picHome.MouseDown
        Call updateHome(2, Me.picHome)
    End Sub

    Private Sub picHome_MouseUp(ByVal sender As System.Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles picHome.MouseUp
        trdDigiPolAlign.finish = True
        ' Besides stopping the worker, Home records a return-to-measurement request in menus.
        menus.quittomeasurementdisplay = CType(&HFF, classmenu.enumquittomeasdisplay)
    End Sub

    Private Sub frmMenuServiceToolsPolalign_Paint(ByVal sender As Object, ByVal e As System.Windows.Forms.PaintEventArgs) Handles MyBase.Paint
        ' Redraws the same panel on repaint, so the values come back after the form has been
        ' covered.
        Dim values As Bitmap = updatevalues : e.Graphics.DrawImage(values, 0, 94) : values.Dispose()
    End Sub

    ''' <summary>
    ''' Returns a new 480x400 bitmap that the caller must dispose. Each row is a label at x=16 and a
    ''' value at x=200, with rows 38 px apart.
    ''' </summary>
    Private Function updatevalues() As Bitmap
        Dim bmp As Bitmap
        Dim g As Graphics
        Dim gap As Integer
        Dim v, hstart, centrestart As Integer : v = 0
        Dim statusword As String() : gap = 38 : hstart = 16 : centrestart = 200
        bmp = New Bitmap(480, 400) : g = Graphics.FromImage(bmp)
        ' The worker's status indexes this array directly, so the order of the array must match
        ' the numeric values of the statuses.
        statusword = {"Idle", "Reading", "Homing", "Quering", "Finished"}
        g.Clear(mainbackcolour)
        With trdDigiPolAlign
            g.DrawString("Status:", ftmenuvalue, stdbrushblack, hstart, v) : g.DrawString(statusword(trdDigiPolAlign.status), ftmenuvalue, stdbrushblack, centrestart, v) : v += gap
            ' Detail rows appear only from the quering status onward. All five rows then sit at v
            ' = 38, 76, 114, 152 and 190, below the status row at 0.
            If trdDigiPolAlign.status >= classThreadPolAlign.statuses.quering Then
                g.DrawString("Steps:", ftmenuvalue, stdbrushblack, hstart, v) : g.DrawString(.steps.ToString, ftmenuvalue, stdbrushblack, centrestart, v) : v += gap
                ' The shown voltage is pmtset times 5, so a pmtset of 120 displays as 600.
                g.DrawString("PMT Voltage:", ftmenuvalue, stdbrushblack, hstart, v) : g.DrawString((.pmtset * 5).ToString, ftmenuvalue, stdbrushblack, centrestart, v) : v += gap
                g.DrawString("Range:", ftmenuvalue, stdbrushblack, hstart, v) : g.DrawString(.resistor.ToString, ftmenuvalue, stdbrushblack, centrestart, v) : v += gap
                g.DrawString("Fine Gain:", ftmenuvalue, stdbrushblack, hstart, v) : g.DrawString(.pot0.ToString, ftmenuvalue, stdbrushblack, centrestart, v) : v += gap
                g.DrawString("Signal:", ftmenuvalue, stdbrushblack, hstart, v) : g.DrawString(.signal.ToString, ftmenuvalue, stdbrushblack, centrestart, v)
            End If
        End With
        g.Dispose()
        Return (bmp)
    End Function

End Class
