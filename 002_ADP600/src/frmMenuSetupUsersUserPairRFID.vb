' A modal dialog that pairs an RFID tag with one user, chosen by userindex, which the caller sets
' before showing the form and reads back through result afterwards. Load purges the reader's
' receive buffer and then starts a one-second header refresh, a half-second flashing tag symbol,
' the timerCheckRFID polling loop and the idle-exit countdown. A polling tick that reads a tag
' checks it against the other users, stores it or rejects it, and closes the dialog. Quit, Home
' and Clear close with result quit, and Closing stops all four timers.
Imports system.Text
Imports System.Threading
Imports O2S.Components.PDF4NET
Imports System.Drawing.Drawing2D
Imports Microsoft.WindowsCE.Forms

Public Class frmMenuSetupUsersUserPairRFID
    Private WithEvents timerUpdateHeader As New System.Windows.Forms.Timer
    Private WithEvents timerRFIDSymbolFlash As New System.Windows.Forms.Timer
    Private WithEvents timerIdleExit As New System.Windows.Forms.Timer
    Public userindex As Integer
    Public result As results
    ''' <summary>
    ''' Toggles between 0 and 1 to pick which of two sprite frames timerRFIDSymbolFlash_Tick draws.
    ''' </summary>
    Private rfidflashingframe As Byte
    ''' <summary>
    ''' The caller reads this outcome after the dialog closes; notunique means the tag already
    ''' belongs to a different user and nothing was stored.
    ''' </summary>
    Public Enum results
        quit
        pairsuccessful
        notunique
    End Enum

    ''' <summary>
    ''' Stopping every timer here keeps the reader from being polled, and the idle exit from firing
    ''' a home press, after the form has closed.
    ''' </summary>
    Private Sub frmMenuSetupUsersUserPairRFID_Closing(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles Me.Closing
        timerRFIDSymbolFlash.Enabled = False
        timerCheckRFID.Enabled = False
        timerUpdateHeader.Enabled = False
        timerIdleExit.Enabled = False
    End Sub

    Private Sub frmMenuSetupUsersUserPairRFID_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Me.KeyDown
        ' Keys are routed to the button handlers with a dummy left click at the origin: KeyDown
        ' draws the pressed button, and the matching KeyUp performs the action.
        Dim mousep As New MouseEventArgs(Windows.Forms.MouseButtons.Left, 0, 0, 0, 0)
        showcursor = True
        ' Any key press restarts the idle countdown.
        menus.setupIdleExit(timerIdleExit, 0)
        Select Case e.KeyCode
            Case Keys.Escape
                If e.Shift Then
                    Call picHome_MouseDown(sender, mousep)
                Else
                    Call picQuit_MouseDown(sender, mousep)
                End If
            Case Keys.Back
                Call picClear_MouseDown(sender, mousep)
        End Select
    End Sub

    Private Sub frmMenuSetupUsersUserPairRFID_KeyUp(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Me.KeyUp
        Dim mousep As New MouseEventArgs(Windows.Forms.MouseButtons.Left, 0, 0, 0, 0)
        menus.setupIdleExit(timerIdleExit, 0)
        Select Case e.KeyCode
            Case Keys.Escape
                If e.Shift Then
                    Call picHome_MouseUp(sender, mousep)
                Else
                    Call picQuit_MouseUp(sender, mousep)
                End If
            Case Keys.Back
                Call picClear_MouseUp(sender, mousep)
        End Select
    End Sub

    Private Sub frmMenuSetupUsersUserPairRFID_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Dim getstatus As D2XX_mod.FT_STATUS
        Dim stringbuilder As New Text.StringBuilder

        Me.BackColor = mainbackcolour
        picSeparator.BackColor = separatorcolor
        ' The localised caption is a format string that takes the user's name as its first
        ' argument.
        labPairRFIDCaption.Text = stringbuilder.AppendFormat(lang.dialogsnext(157, 1), users.member(userindex).name).ToString
        labPairRFIDCaption.Font = ftmenubutton
        Call updateQuit(1, picQuit)
        Call updateHome(1, picHome)
        Call updateClear(1, picClear)
        ' The receive buffer is purged before polling starts so that bytes left over from before
        ' the dialog opened are not taken as a tag.
        getstatus = FT_Purge(ftdi_rfid_handle, D2XX_mod.FT_PURGE_.FT_PURGE_RX)
        ' Draws the header at once instead of waiting for the first one-second tick.
        Call timerUpdateHeader_Tick(sender, e)
        timerUpdateHeader.Interval = 1000
        timerUpdateHeader.Enabled = True
        timerCheckRFID.Enabled = True
        timerRFIDSymbolFlash.Interval = 500
        timerRFIDSymbolFlash.Enabled = True
        ' The direct tick below XORs this 0 into 1, so the first frame drawn is the one at x = 72.
        rfidflashingframe = 0
        Call timerRFIDSymbolFlash_Tick(Nothing, Nothing)
        menus.setupIdleExit(timerIdleExit, 0)
    End Sub

    ''' <summary>
    ''' buttonstate 1 draws the normal button and 2 draws it pressed. The result is a new bitmap
    ''' sized to the control, and it replaces the control's image.
    ''' </summary>
    Private Sub updateQuit(ByVal buttonstate As Integer, ByVal picQuit As PictureBox)
        Dim bmQuit As New Bitmap(picQuit.Width, picQuit.Height)
        Dim gQuit As System.Drawing.Graphics = System.Drawing.Graphics.FromImage(bmQuit)

        drawiconbutton(bmQuit, buttonstate, lang.keyrefs(1), MENUICONS_REDQUIT, True, buttoncolouropt)
        picQuit.Image = bmQuit
        gQuit.Dispose()
    End Sub
    Private Sub updateHome(ByVal buttonstate As Integer, ByVal picHome As PictureBox)
        Dim bmnext As New Bitmap(picHome.Width, picHome.Height)
        Dim gnext As System.Drawing.Graphics = System.Drawing.Graphics.FromImage(bmnext)

        drawiconbutton(bmnext, buttonstate, lang.keyrefs(35), MENUICONS_HOME, True, buttoncolouropt)
        picHome.Image = bmnext
        gnext.Dispose()
    End Sub
    Private Sub updateClear(ByVal buttonstate As Integer, ByVal picButton As PictureBox)
        Dim bm As New Bitmap(picButton.Width, picButton.Height)
        Dim g As System.Drawing.Graphics = System.Drawing.Graphics.FromImage(bm)

        drawiconbutton(bm, buttonstate, lang.keyrefs(9), MENUICONS_MINUS, True, buttoncolouropt)
        picButton.Image = bm
        g.Dispose()
    End Sub
    Private Sub picQuit_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles picQuit.MouseDown
        Call updateQuit(2, picQuit)
    End Sub
    Private Sub picQuit_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles picQuit.MouseUp
        result = results.quit
        Me.DialogResult = Windows.Forms.DialogResult.OK
    End Sub
    Private Sub picHome_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles picHome.MouseDown
        Call updateHome(2, picHome)
    End Sub
    Private Sub picHome_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles picHome.MouseUp
        ' The Or adds the homepress bit and keeps any flags already set, so the caller can return
        ' to the measurement display.
        menus.quittomeasurementdisplay = menus.quittomeasurementdisplay Or classmenu.enumquittomeasdisplay.homepress
        result = results.quit
        Me.DialogResult = Windows.Forms.DialogResult.OK
    End Sub
    Private Sub timerUpdateHeader_Tick(ByVal sender As Object, ByVal e As System.EventArgs) Handles timerUpdateHeader.Tick
        Call drawHeader(headerbitmap, lang.names(168), False, False)
        picHeader.Image = headerbitmap
    End Sub
    Private Sub timerCheckRFID_Tick(ByVal sender As Object, ByVal e As System.EventArgs) Handles timerCheckRFID.Tick
        Dim haveid As Boolean = True
        Dim idread As Boolean = False
        Dim tagid As String = ""

        ' Polling stops while a read is in progress so ticks cannot overlap. It restarts only when
        ' no tag arrived, which leaves it off once the dialog is closing.
        timerCheckRFID.Enabled = False
        If ftdi.ReadRFID(ftdi_rfid_handle, tagid) Then
            Dim userfoundindex As Integer = 0

            ' A match is reported as index plus one, and zero means no user holds the tag. For
            ' example, a tag held by member 3 gives 4, which becomes 3. If 3 equals userindex, the
            ' tag is being re-paired to its own user and is accepted.
            users.findtagid(tagid, userfoundindex)
            If userfoundindex > 0 Then
                userfoundindex -= 1
                If userfoundindex <> userindex Then
                    haveid = False
                End If
            End If
            If haveid Then
                ' Only the first ten characters are stored, so a read must return at least ten.
                users.member(userindex).tagid = tagid.Substring(0, 10)
                result = results.pairsuccessful
            Else
                result = results.notunique
            End If
            idread = True
            Me.DialogResult = Windows.Forms.DialogResult.OK
        End If

        If Not idread Then
            timerCheckRFID.Enabled = True
        End If
    End Sub

    Private Sub timerIdleExit_Tick(ByVal sender As Object, ByVal e As System.EventArgs) Handles timerIdleExit.Tick
        ' An idle timeout is handled exactly like a Home press.
        menus.actionIdleExit(timerIdleExit)
        Call picHome_MouseUp(picHome, Nothing)
    End Sub
    Private Sub picClear_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles picClear.MouseDown
        Call updateClear(2, picClear)
    End Sub
    Private Sub picClear_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles picClear.MouseUp
        ' Clear unpairs the user by emptying the stored tag. It still reports quit, not a pairing.
        users.member(userindex).tagid = ""
        result = results.quit
        Me.DialogResult = Windows.Forms.DialogResult.OK
    End Sub

    Private Sub timerRFIDSymbolFlash_Tick(ByVal sender As Object, ByVal e As System.EventArgs) Handles timerRFIDSymbolFlash.Tick
        Dim bm As New Bitmap(picRFIDSymbol.Width, picRFIDSymbol.Height)
        Dim g As System.Drawing.Graphics = System.Drawing.Graphics.FromImage(bm)
        Dim imageframecoords As Rectangle
        Dim bitmapcoords As Rectangle

        ' Each tick flips the frame between 0 and 1.
        rfidflashingframe = rfidflashingframe Xor CByte(1)

        ' The previous frame is wiped first because the sprite is drawn onto a fresh bitmap that
        ' must match the form background.
        g.Clear(mainbackcolour)

        ' The source x is 36 × (1 + frame), so frame 0 takes x = 36 and frame 1 takes x = 72. Both
        ' are 36 × 26 cells on row y = 78 of the sprite sheet, drawn at (31, 7) in the picture
        ' box.
        imageframecoords = New Rectangle(36 * (1 + rfidflashingframe), 78, 36, 26)
        bitmapcoords = New Rectangle(31, 7, 36, 26)
        g.DrawImage(My.Resources.bm_RFIDsymbols, bitmapcoords, imageframecoords, GraphicsUnit.Pixel)

        picRFIDSymbol.Image = bm
        g.Dispose()
    End Sub

End Class
