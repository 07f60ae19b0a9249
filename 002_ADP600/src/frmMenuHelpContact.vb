' Shows contact information as a full-width image under a header, with Quit and Home buttons drawn
' as bitmaps. On load it looks for a replacement contact picture on SD memory, checking the user
' folder first, and uses it only if its size matches the built-in resource. Paint then draws
' whichever image was chosen. A one-second timer redraws the shared header, and an idle timer
' closes the form the same way a Home press does. Escape on the keyboard mirrors the buttons: key
' down shows the pressed state and key up closes.
Imports System.Windows.Forms
Imports System.Drawing
Imports System.Drawing.Imaging
Imports System.Runtime.InteropServices.Marshal
Imports System.IO

Public Class frmMenuHelpContact
    Dim WithEvents timerUpdateHeader As New Timer
    Dim WithEvents timerIdleExit As New Timer
    
    ''' <summary>
    ''' Holds the loaded replacement picture. It is kept even when its size does not match, and it
    ''' is disposed on closing.
    ''' </summary>
    Private bmcustom As Bitmap
    ''' <summary>
    ''' True only when bmcustom exists and has exactly the built-in image's width and height.
    ''' </summary>
    Private custombitmap As Boolean

    Private Sub frmMenuHelpContact_Closing(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles MyBase.Closing
        timerUpdateHeader.Enabled = False
        timerIdleExit.Enabled = False
        custombitmap = False
        If bmcustom IsNot Nothing Then
            bmcustom.Dispose()
            bmcustom = Nothing
        End If
    End Sub

    Private Sub frmMenuHelpContact_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles MyBase.KeyDown
        ' Dummy left-button arguments let the key handlers reuse the mouse handlers, which never
        ' read the coordinates.
        Dim ee As New MouseEventArgs(MouseButtons.Left, 0, 0, 0, 0)
        showcursor = True
        menus.kickIdleExit(timerIdleExit)
        Select Case e.KeyCode
            Case Keys.Escape
                ' Shift+Escape acts as Home and plain Escape acts as Quit. KeyUp uses the same
                ' split, so press and release reach the same button.
                If e.Shift Then
                    picHome_MouseDown(sender, ee)
                Else
                    picQuit_MouseDown(sender, ee)
                End If
        End Select
    End Sub

    Private Sub frmMenuHelpContact_KeyUp(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles MyBase.KeyUp
        Dim ee As New MouseEventArgs(MouseButtons.Left, 0, 0, 0, 0)
        menus.kickIdleExit(timerIdleExit)
        Select Case e.KeyCode
            Case Keys.Escape
                If e.Shift Then
                    picHome_MouseUp(sender, ee)
                Else
                    picQuit_MouseUp(sender, ee)
                End If
        End Select
    End Sub

    Private Sub frmMenuHelpContact_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Me.BackColor = mainbackcolour
        picSeparator.BackColor = separatorcolor
        globalheadericon = 9
        updateQuit(1, picQuit)
        updateHome(1, picHome)
        custombitmap = False
        ' The user folder wins. The second path is tried only when the user file is absent, even
        ' if the user file then fails the size check.
        If File.Exists("\SDMemory\ADP600\User\Pictures\contactinfo.png") Then
            bmcustom = New Bitmap("\SDMemory\ADP600\User\Pictures\contactinfo.png")
            If bmcustom.Width = My.Resources.bm_contactinfo.Width And bmcustom.Height = My.Resources.bm_contactinfo.Height Then
                custombitmap = True
            End If
        ElseIf File.Exists("\SDMemory\ADP600\Pictures\contactinfo.png") Then
            bmcustom = New Bitmap("\SDMemory\ADP600\Pictures\contactinfo.png")
            If bmcustom.Width = My.Resources.bm_contactinfo.Width And bmcustom.Height = My.Resources.bm_contactinfo.Height Then
                custombitmap = True
            End If
        End If
        ' Calling the tick handler directly draws the header at once instead of after the first
        ' one-second interval.
        timerUpdateHeader_Tick(sender, e)
        timerUpdateHeader.Interval = 1000
        timerUpdateHeader.Enabled = True
        menus.setupIdleExit(timerIdleExit, 0)
    End Sub

    Private Sub timerUpdateHeader_Tick(ByVal sender As Object, ByVal e As System.EventArgs) Handles timerUpdateHeader.Tick
        colourandconnect.drawHeader(headerbitmap, lang.names(286), False, False)
        picHeader.Image = headerbitmap
    End Sub

    Private Sub timerIdleExit_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles timerIdleExit.Tick
        menus.actionIdleExit(timerIdleExit)
        ' Idle timeout exits exactly like a Home press. The Nothing arguments are harmless because
        ' picHome_MouseUp ignores them.
        picHome_MouseUp(picHome, Nothing)
    End Sub

    ''' <summary>
    ''' Draws a fresh button bitmap sized to the picture box. State 1 is used at load and state 2 on
    ''' mouse down.
    ''' </summary>
    Private Sub updateQuit(ByVal buttonstate As Integer, ByVal picQuit As PictureBox)
        Dim bm As New Bitmap(picQuit.Width, picQuit.Height)
        drawiconbutton(bm, buttonstate, lang.keyrefs(1), MENUICONS_REDQUIT, True, buttoncolouropt)
        menus.showimage(picQuit, bm)
    End Sub

    Private Sub updateHome(ByVal buttonstate As Integer, ByVal picHome As PictureBox)
        Dim bm As New Bitmap(picHome.Width, picHome.Height)
        drawiconbutton(bm, buttonstate, lang.keyrefs(35), MENUICONS_HOME, True, buttoncolouropt)
        menus.showimage(picHome, bm)
    End Sub

    Private Sub picQuit_MouseDown(ByVal sender As System.Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles picQuit.MouseDown
        updateQuit(2, picQuit)
    End Sub

    Private Sub picQuit_MouseUp(ByVal sender As System.Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles picQuit.MouseUp
        ' Setting DialogResult closes the form when it is shown modally and returns OK to the
        ' caller.
        Me.DialogResult = Windows.Forms.DialogResult.OK
    End Sub

    Private Sub picHome_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles picHome.MouseDown
        updateHome(2, picHome)
    End Sub

    Private Sub picHome_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles picHome.MouseUp
        ' OR adds the homepress flag without clearing any flags already set, so the menus that
        ' opened this form can also unwind on return.
        menus.quittomeasurementdisplay = menus.quittomeasurementdisplay Or classmenu.enumquittomeasdisplay.homepress
        Me.DialogResult = Windows.Forms.DialogResult.OK
    End Sub

    'Display the custom contact bitmap if present, otherwise the built-in one
    Private Sub frmMenuHelpContact_Paint(ByVal sender As System.Object, ByVal e As System.Windows.Forms.PaintEventArgs) Handles MyBase.Paint
        If custombitmap = True Then
            ' Both images are drawn at x 0, y 78, so the replacement must match the built-in size
            ' to fill the same area.
            e.Graphics.DrawImage(bmcustom, 0, 78)
        Else
            e.Graphics.DrawImage(My.Resources.bm_contactinfo, 0, 78)
        End If
    End Sub

End Class
