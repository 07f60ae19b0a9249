' Runs the instrument's power-up sequence and then acts as the main measurement screen: a
' borderless 480x800 form with a header strip, a measurement panel and picture-box buttons. Load
' shows the power-up screen modally, starts the ports and device links, gives this form to
' digipolfullread, then sizes one off-screen bitmap per button from its picture box. It then
' switches to the configured language, starts the header timers, shows the optional unlock and
' setup-wizard dialogs in turn, and draws the buttons. Field initialisers run before
' InitializeComponent, so the controls exist only from the constructor body onward.
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Public Class frmMeasurementDisplay
    Inherits System.Windows.Forms.Form

    Private keypresseddown As Boolean
    Private readingexpanded As Boolean
    Private lastkeypressdate As DateTime ' Autologout - time of last key press
    Public sw As New System.Diagnostics.Stopwatch() ' to time duration in dev display press.

    'strip these from existing images
    Dim bmRead As Bitmap
    Dim bmPrint As Bitmap
    Dim bmZero As Bitmap
    Dim bmMenu As Bitmap
    Dim bmMethod As Bitmap
    Dim bmData As Bitmap
    Dim bmPower As Bitmap
    Dim bmConfig As Bitmap
    Dim bmCaption As Bitmap
    Dim bmMeasurement As Bitmap ' required for custom coloured reading font
    Dim bmExpand As Bitmap

    'Header related items
    Public WithEvents timerUpdateHeader As New Timer
    Public WithEvents timerHalfSecond As New Timer
    Public WithEvents timerLogoutMessage As New Timer
    Private WithEvents timerButtonHeld As New Timer
    Private WithEvents timerScreensaver As New Timer
    ''' <summary>
    ''' This runs as a field initialiser, before InitializeComponent, so the Graphics is taken from
    ''' the form before its size and controls are set.
    ''' </summary>
    Private gform As Graphics = Me.CreateGraphics
    ''' <summary>
    ''' Matches picHeader exactly: 480x78 at (0,0).
    ''' </summary>
    Private headerbitmap As New Bitmap(480, 78)
    Private headercolour As Color
    Private showuserlogoutmessage As Boolean

    Private keyHeldDown As String

    'On display related items
    Private ondisplay As ondisplayopts = ondisplayopts.blank

    ' Form hide/show status for animation purposes
    Public formAway As Boolean = False ' form hiding (hidden)
    Public formHome As Boolean = True ' form showing (showing)
    Private formAwayRestartUpdateStatusAnim As Boolean = False

    Public Sub New()
        InitializeComponent()
    End Sub

    ''' <summary>
    ''' Power-up: the loading screen loads the databases and settings, then the device links, the
    ''' comms, the button bitmaps and the timers of this screen are set going.
    ''' </summary>
    Private Sub frmMeasurementDisplay_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' The power-up screen draws its first messages with the fonts the language brings.
        lang.loadavailable(False)
        lang.loadlanguage("ENGLISH")
        ' ShowDialog blocks, so nothing below runs until the power-up screen closes.
        frmPowerUpLoading.ShowDialog()
        initialiseports()
        instrument.softwareinfo.CollectData()
        digipolstartup.startup()
        digiTECCollect.start()
        setSerialPorts()
        digipolfullread.SetMeasForm(Me)

        ' These sizes are read from the picture boxes, so this needs InitializeComponent to have
        ' run first; a 216x76 button gets a 216x76 bitmap.
        bmRead = New Bitmap(picButRead.Width, picButRead.Height)
        bmPrint = New Bitmap(picButPrint.Width, picButPrint.Height)
        bmZero = New Bitmap(picButZero.Width, picButZero.Height)
        bmMenu = New Bitmap(picButMenu.Width, picButMenu.Height)
        bmMethod = New Bitmap(picButMethod.Width, picButMethod.Height)
        bmData = New Bitmap(picButData.Width, picButData.Height)
        bmConfig = New Bitmap(picButRCP.Width, picButRCP.Height)
        bmMeasurement = New Bitmap(picMeasurePanel.Width, picMeasurePanel.Height)
        bmExpand = New Bitmap(picButExpand.Width, picButExpand.Height)

        ' Intervals are in milliseconds: half a second, one second and two seconds. Only the
        ' header timer is enabled here.
        timerHalfSecond.Interval = 500
        timerUpdateHeader.Interval = 1000
        timerButtonHeld.Interval = 2000
        ' Replaces the English loaded for the power-up screen before any header drawing starts.
        lang.loadlanguage(config.disp.language)
        timerUpdateHeader.Enabled = True
        frmBlankScreen.timerDrawInfoHeader.Enabled = True

        ' Both dialogs are modal and run in this order, so the buttons are drawn only after each
        ' one closes.
        If config.service.startuplock Then frmUnlockScreen.ShowDialog()
        If config.service.setupwizard Then frmMenuSetupWizard.ShowDialog()
        updateButtons(1)
        formReturning()
    End Sub

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmMeasurementDisplay))
        Me.timerUpdateMeasureDisplay = New System.Windows.Forms.Timer()
        Me.timerDisableKeyCursor = New System.Windows.Forms.Timer()
        Me.picButExpand = New System.Windows.Forms.PictureBox()
        Me.picMeasurePanel = New System.Windows.Forms.PictureBox()
        Me.picSeparator1 = New System.Windows.Forms.PictureBox()
        Me.picSeparator2 = New System.Windows.Forms.PictureBox()
        Me.picButRCP = New System.Windows.Forms.PictureBox()
        Me.picSeparator0 = New System.Windows.Forms.PictureBox()
        Me.picButMenu = New System.Windows.Forms.PictureBox()
        Me.picButZero = New System.Windows.Forms.PictureBox()
        Me.picButPrint = New System.Windows.Forms.PictureBox()
        Me.picButRead = New System.Windows.Forms.PictureBox()
        Me.picHeader = New System.Windows.Forms.PictureBox()
        Me.picButMethod = New System.Windows.Forms.PictureBox()
        Me.picSource = New System.Windows.Forms.PictureBox()
        Me.imagelistIcons = New System.Windows.Forms.ImageList()
        Me.picPopup = New System.Windows.Forms.PictureBox()
        Me.picButData = New System.Windows.Forms.PictureBox()
        Me.PictureBoxWait = New System.Windows.Forms.PictureBox()
        Me.picExporting = New System.Windows.Forms.PictureBox()
        Me.SuspendLayout()
        '
        'timerUpdateMeasureDisplay
        '
        Me.timerUpdateMeasureDisplay.Enabled = True
        '
        'timerDisableKeyCursor
        '
        Me.timerDisableKeyCursor.Interval = 30000
        '
        'picButExpand
        '
        Me.picButExpand.Location = New System.Drawing.Point(388, 246)
        Me.picButExpand.Name = "picButExpand"
        Me.picButExpand.Size = New System.Drawing.Size(76, 76)
        '
        'picMeasurePanel
        '
        Me.picMeasurePanel.BackColor = System.Drawing.Color.White
        Me.picMeasurePanel.Location = New System.Drawing.Point(0, 78)
        Me.picMeasurePanel.Name = "picMeasurePanel"
        Me.picMeasurePanel.Size = New System.Drawing.Size(480, 252)
        '
        'picSeparator1
        '
        Me.picSeparator1.BackColor = System.Drawing.Color.FromArgb(CType(CType(64, Byte), Integer), CType(CType(64, Byte), Integer), CType(CType(64, Byte), Integer))
        Me.picSeparator1.Location = New System.Drawing.Point(0, 510)
        Me.picSeparator1.Name = "picSeparator1"
        Me.picSeparator1.Size = New System.Drawing.Size(480, 4)
        '
        'picSeparator2
        '
        Me.picSeparator2.BackColor = System.Drawing.Color.FromArgb(CType(CType(64, Byte), Integer), CType(CType(64, Byte), Integer), CType(CType(64, Byte), Integer))
        Me.picSeparator2.Location = New System.Drawing.Point(0, 696)
        Me.picSeparator2.Name = "picSeparator2"
        Me.picSeparator2.Size = New System.Drawing.Size(480, 4)
        '
        'picButRCP
        '
        Me.picButRCP.Location = New System.Drawing.Point(248, 342)
        Me.picButRCP.Name = "picButRCP"
        Me.picButRCP.Size = New System.Drawing.Size(216, 160)
        '
        'picSeparator0
        '
        Me.picSeparator0.BackColor = System.Drawing.Color.FromArgb(CType(CType(64, Byte), Integer), CType(CType(64, Byte), Integer), CType(CType(64, Byte), Integer))
        Me.picSeparator0.Location = New System.Drawing.Point(0, 330)
        Me.picSeparator0.Name = "picSeparator0"
        Me.picSeparator0.Size = New System.Drawing.Size(480, 4)
        '
        'picButMenu
        '
        Me.picButMenu.Location = New System.Drawing.Point(16, 708)
        Me.picButMenu.Name = "picButMenu"
        Me.picButMenu.Size = New System.Drawing.Size(216, 76)
        '
        'picButZero
        '
        Me.picButZero.Location = New System.Drawing.Point(248, 612)
        Me.picButZero.Name = "picButZero"
        Me.picButZero.Size = New System.Drawing.Size(216, 76)
        '
        'picButPrint
        '
        Me.picButPrint.Location = New System.Drawing.Point(248, 522)
        Me.picButPrint.Name = "picButPrint"
        Me.picButPrint.Size = New System.Drawing.Size(216, 76)
        '
        'picButRead
        '
        Me.picButRead.Location = New System.Drawing.Point(16, 522)
        Me.picButRead.Name = "picButRead"
        Me.picButRead.Size = New System.Drawing.Size(216, 168)
        '
        'picHeader
        '
        Me.picHeader.BackColor = System.Drawing.Color.Black
        Me.picHeader.Location = New System.Drawing.Point(0, 0)
        Me.picHeader.Name = "picHeader"
        Me.picHeader.Size = New System.Drawing.Size(480, 78)
        '
        'picButMethod
        '
        Me.picButMethod.Location = New System.Drawing.Point(16, 342)
        Me.picButMethod.Name = "picButMethod"
        Me.picButMethod.Size = New System.Drawing.Size(216, 160)
        '
        'picSource
        '
        Me.picSource.Location = New System.Drawing.Point(0, 330)
        Me.picSource.Name = "picSource"
        Me.picSource.Size = New System.Drawing.Size(480, 180)
        Me.picSource.Visible = False
        '
        'imagelistIcons
        '
        Me.imagelistIcons.ImageSize = New System.Drawing.Size(73, 73)
        Me.imagelistIcons.Images.Clear()
        Me.imagelistIcons.Images.Add(CType(resources.GetObject("resource"), System.Drawing.Image))
        Me.imagelistIcons.Images.Add(CType(resources.GetObject("resource1"), System.Drawing.Image))
        '
        'picPopup
        '
        Me.picPopup.BackColor = System.Drawing.Color.Gray
        Me.picPopup.Location = New System.Drawing.Point(85, 383)
        Me.picPopup.Name = "picPopup"
        Me.picPopup.Size = New System.Drawing.Size(310, 35)
        Me.picPopup.Visible = False
        '
        'picButData
        '
        Me.picButData.Location = New System.Drawing.Point(248, 708)
        Me.picButData.Name = "picButData"
        Me.picButData.Size = New System.Drawing.Size(216, 76)
        '
        'PictureBoxWait
        '
        Me.PictureBoxWait.Image = CType(resources.GetObject("PictureBoxWait.Image"), System.Drawing.Image)
        Me.PictureBoxWait.Location = New System.Drawing.Point(40, 364)
        Me.PictureBoxWait.Name = "PictureBoxWait"
        Me.PictureBoxWait.Size = New System.Drawing.Size(73, 73)
        Me.PictureBoxWait.Visible = False
        '
        'picExporting
        '
        Me.picExporting.BackColor = System.Drawing.Color.Gray
        Me.picExporting.Location = New System.Drawing.Point(40, 356)
        Me.picExporting.Name = "picExporting"
        Me.picExporting.Size = New System.Drawing.Size(400, 88)
        Me.picExporting.Visible = False
        '
        'frmMeasurementDisplay
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(96.0!, 96.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi
        Me.AutoScroll = True
        Me.BackColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(128, Byte), Integer), CType(CType(255, Byte), Integer))
        Me.ClientSize = New System.Drawing.Size(480, 800)
        Me.ControlBox = False
        Me.Controls.Add(Me.PictureBoxWait)
        Me.Controls.Add(Me.picExporting)
        Me.Controls.Add(Me.picButData)
        Me.Controls.Add(Me.picPopup)
        Me.Controls.Add(Me.picButMethod)
        Me.Controls.Add(Me.picButExpand)
        Me.Controls.Add(Me.picMeasurePanel)
        Me.Controls.Add(Me.picSeparator1)
        Me.Controls.Add(Me.picSeparator2)
        Me.Controls.Add(Me.picButRCP)
        Me.Controls.Add(Me.picSeparator0)
        Me.Controls.Add(Me.picButMenu)
        Me.Controls.Add(Me.picButZero)
        Me.Controls.Add(Me.picButPrint)
        Me.Controls.Add(Me.picButRead)
        Me.Controls.Add(Me.picHeader)
        Me.Controls.Add(Me.picSource)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.None
        Me.KeyPreview = True
        Me.Name = "frmMeasurementDisplay"
        Me.Text = "frmMeasurementDisplay"
        Me.ResumeLayout(False)

    End Sub
    ''' <summary>
    ''' Vertical layout in pixels: header 0–78, measure panel 78–330, separators at 330, 510 and
    ''' 696, method/RCP 342–502, read/print/zero 522–690, menu/data 708–784.
    ''' </summary>
    Friend WithEvents picButRead As System.Windows.Forms.PictureBox
    Friend WithEvents picButPrint As System.Windows.Forms.PictureBox
    Friend WithEvents picButZero As System.Windows.Forms.PictureBox
    Friend WithEvents picButMenu As System.Windows.Forms.PictureBox
    Friend WithEvents picSeparator0 As System.Windows.Forms.PictureBox
    Friend WithEvents picHeader As System.Windows.Forms.PictureBox
    Friend WithEvents picButRCP As System.Windows.Forms.PictureBox
    Friend WithEvents picSeparator1 As System.Windows.Forms.PictureBox
    Friend WithEvents picMeasurePanel As System.Windows.Forms.PictureBox
    ''' <summary>
    ''' Enabled at construction with the default Timer interval of 100 ms.
    ''' </summary>
    Friend WithEvents timerUpdateMeasureDisplay As System.Windows.Forms.Timer
    ''' <summary>
    ''' Interval 30000 ms, i.e. 30 seconds, once enabled.
    ''' </summary>
    Friend WithEvents timerDisableKeyCursor As System.Windows.Forms.Timer
    Friend WithEvents picButExpand As System.Windows.Forms.PictureBox
    Friend WithEvents picSeparator2 As System.Windows.Forms.PictureBox
    Friend WithEvents picButMethod As System.Windows.Forms.PictureBox
    ''' <summary>
    ''' Hidden, and covers the method/RCP band: 480x180 from y=330.
    ''' </summary>
    Friend WithEvents picSource As System.Windows.Forms.PictureBox
    Friend WithEvents imagelistIcons As System.Windows.Forms.ImageList
    ''' <summary>
    ''' Hidden; centred horizontally, since 85 + 310 + 85 = 480.
    ''' </summary>
    Friend WithEvents picPopup As System.Windows.Forms.PictureBox
    Friend WithEvents picButData As System.Windows.Forms.PictureBox
    ''' <summary>
    ''' Hidden; 73x73, the same size as the images in imagelistIcons.
    ''' </summary>
    Friend WithEvents PictureBoxWait As System.Windows.Forms.PictureBox
    ''' <summary>
    ''' Hidden; centred horizontally, since 40 + 400 + 40 = 480.
    ''' </summary>
    Friend WithEvents picExporting As System.Windows.Forms.PictureBox
End Class
