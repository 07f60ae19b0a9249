' Language-selection step of a setup wizard. On load it builds two parallel arrays: English
' language names, used for loading, and each language's name in its own tongue, used as button
' text. To get the native names it switches lang.loaded for a moment. It then shows one
' picture-box button per language, up to twelve, and draws the quit, home and header images. A
' timer redraws the header every second until the form closes. Pressing a button, by touch or a
' digit key, draws it pressed; releasing it loads that language, saves it if it changed, and sets
' DialogResult to OK.
Imports System.Drawing.Drawing2D
Imports System.Data.SqlServerCe
Imports Microsoft.WindowsCE.Forms

Public Class frmMenuSetupWizardLang
    ''' <summary>
    ''' Native language names, index-aligned with availablelanguagesinenglish, so index i is the
    ''' same language in both arrays.
    ''' </summary>
    Dim availablelanguages() As String
    Dim availablelanguagesinenglish() As String
    Dim selectablelanaguages As Integer
    ''' <summary>
    ''' Language loaded when the form opened; on release it decides whether the choice counts as a
    ''' change to log and save.
    ''' </summary>
    Dim backupselectedlanguage As String
    Private WithEvents timerUpdateHeader As New Timer
    ''' <summary>
    ''' Stops the timer so Tick no longer redraws the header once the form is closing.
    ''' </summary>
    Private Sub frmMenuSetupWizardLang_Closing(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles Me.Closing
        timerUpdateHeader.Enabled = False
    End Sub
    Private Sub frmMenuSetupWizardLang_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        Me.BackColor = mainbackcolour
        picSeparator.BackColor = separatorcolor

        availablelanguagesinenglish = lang.selectablelanguages_string(True)
        ' Sized from the English list so both arrays keep the same indexes.
        ReDim availablelanguages(UBound(availablelanguagesinenglish))
        Dim oldloaded As String
        oldloaded = lang.loaded
        Dim englishlanguages() As String = lang.selectablelanguages_string(True)
        ' Each pass loads language i and takes element i of that language's own list, which is its
        ' own name. For example, with i = 2 the third language is loaded and supplies its
        ' self-name. This relies on every language listing the languages in the same order.
        For i = 0 To englishlanguages.Count() - 1
            lang.loaded = englishlanguages(i)
            availablelanguages(i) = lang.selectablelanguages_string(False)(i)
        Next
        ' Restores the language that was active before the loop, so building the list leaves lang
        ' unchanged.
        lang.loaded = oldloaded
        backupselectedlanguage = lang.loaded

        arrangebuttons()

        updateQuit(0, picQuit)
        updateHome(0, picHome)
        updatelangbuttons(1)
        labInstructions.Font = ftmenubutton

        ' Draws the header once straight away; otherwise it would first appear only after the
        ' one-second interval.
        timerUpdateHeader_Tick(sender, e)
        timerUpdateHeader.Interval = 1000
        timerUpdateHeader.Enabled = True
    End Sub
    Private Sub frmMenuSetupWizardLang_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Me.KeyDown
        Dim args As New MouseEventArgs(MouseButtons.Left, 0, 0, 0, 0)
        showcursor = True
        Select Case e.KeyCode
            ' Keys.D1 has code 49, so digits 1–9 map to indexes 0–8. For example, '3' is 51,
            ' giving index 2 and picLang2. Keys for hidden buttons are ignored, and buttons 10–12
            ' have no key.
            Case Keys.D1 To Keys.D9
                Dim thispic As PictureBox
                thispic = returnpicLang(e.KeyCode - 49)
                If thispic.Visible Then picLang_MouseDown(thispic, Nothing)
        End Select
    End Sub
    ''' <summary>
    ''' Mirrors KeyDown, so a digit key press and release acts like tapping the button.
    ''' </summary>
    Private Sub frmMenuSetupWizardLang_KeyUp(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Me.KeyUp
        Dim args As New MouseEventArgs(MouseButtons.Left, 0, 0, 0, 0)
        Select Case e.KeyCode
            Case Keys.D1 To Keys.D9
                Dim thispic As PictureBox
                thispic = returnpicLang(e.KeyCode - 49)
                If thispic.Visible Then picLang_MouseUp(thispic, Nothing)
        End Select
    End Sub
    ''' <summary>
    ''' Shows buttons only for indexes that have a language. Six or fewer languages get
    ''' 448-pixel-wide buttons; more languages get 216-pixel buttons.
    ''' </summary>
    Private Sub arrangebuttons()
        For i = 0 To 11
            returnpicLang(i).Visible = (availablelanguages.Count() > i)
            If availablelanguages.Count() <= 6 Then
                returnpicLang(i).Width = 448
            Else
                returnpicLang(i).Width = 216
            End If
        Next
    End Sub
    ''' <summary>
    ''' Maps 0–11 to the fixed button controls; any other index returns Nothing.
    ''' </summary>
    Private Function returnpicLang(ByVal index As Integer) As PictureBox
        Select Case index
            Case 0
                Return picLang0
            Case 1
                Return picLang1
            Case 2
                Return picLang2
            Case 3
                Return picLang3
            Case 4
                Return picLang4
            Case 5
                Return picLang5
            Case 6
                Return picLang6
            Case 7
                Return picLang7
            Case 8
                Return picLang8
            Case 9
                Return picLang9
            Case 10
                Return picLang10
            Case 11
                Return picLang11
        End Select
        Return Nothing
    End Function
    ''' <summary>
    ''' Each button's Tag must hold its 0-based index; the value is converted implicitly to Integer.
    ''' </summary>
    Private Function returnpicindex(ByVal picobject As PictureBox) As Integer
        Return picobject.Tag
    End Function
    Private Sub updatelangbuttons(ByVal buttonstate As Integer)
        For i = 0 To availablelanguages.Count() - 1
            If availablelanguages.Count() > i Then
                ' Buttons are numbered from 1, so index i is drawn with number i + 1.
                updateLangButton(buttonstate, availablelanguages(i), i + 1, 0, returnpicLang(i))
            End If
        Next
    End Sub
    Private Sub timerUpdateHeader_Tick(ByVal sender As Object, ByVal e As System.EventArgs) Handles timerUpdateHeader.Tick
        drawHeader(headerbitmap, lang.names(12), False, False)
        picHeader.Image = headerbitmap
    End Sub
    Private Sub updateQuit(ByVal buttonstate As Integer, ByVal picQuit As PictureBox)
        Dim butbitmap As Bitmap
        butbitmap = New Bitmap(picQuit.Width, picQuit.Height)
        drawiconbutton(butbitmap, buttonstate, lang.keyrefs(1), MENUICONS_REDQUIT, True, buttoncolouropt)
        picQuit.Image = butbitmap
    End Sub
    Private Sub updateHome(ByVal buttonstate As Integer, ByVal picHome As PictureBox)
        Dim butbitmap As Bitmap
        butbitmap = New Bitmap(picHome.Width, picHome.Height)
        drawiconbutton(butbitmap, buttonstate, lang.keyrefs(35), MENUICONS_HOME, True, buttoncolouropt)
        picHome.Image = butbitmap
    End Sub
    Private Sub updateLangButton(ByVal buttonstate As Integer, _
                                 ByVal text As String, _
                                 ByVal indexno As Integer, _
                                 ByVal icon As Integer, _
                                 ByRef picbutton As PictureBox)
        Dim butbitmap As Bitmap
        butbitmap = New Bitmap(picbutton.Width, picbutton.Height)
        Dim ft As Font
        ft = ftmenubutton
        ' indexno is 1-based, so the English name is read at indexno - 1. Chinese and Japanese use
        ' the Chinese font face, and every other language uses the western face.
        If availablelanguagesinenglish(indexno - 1).ToLower() = "chinese" Or availablelanguagesinenglish(indexno - 1).ToLower() = "japanese" Then
            ft = CreateFont(stdchinfontface, stdfontsize, LogFontWeight.Bold, LogFontQuality.ClearType)
        Else
            ft = CreateFont(stdwestfontface, stdfontsize, LogFontWeight.Bold, LogFontQuality.ClearType)
        End If
        ' Capitalises the first letter, so "deutsch" is drawn as "Deutsch".
        drawmenuiconbutton(butbitmap, icon, buttoncolouropt, buttonstate, (text.Substring(0, 1).ToUpper() & text.Substring(1)), indexno, ft, 20, Nothing)
        ' The font is created fresh on each call, so it is disposed once drawing is done.
        ft.Dispose()
        ' Swaps in the new bitmap first, then disposes the replaced one to avoid leaking a bitmap
        ' on every redraw.
        Dim oldimage As Image = picbutton.Image
        picbutton.Image = butbitmap
        If oldimage IsNot Nothing AndAlso oldimage IsNot butbitmap Then oldimage.Dispose()
    End Sub
    Private Sub picLang_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles picLang0.MouseDown, picLang1.MouseDown, picLang2.MouseDown, picLang3.MouseDown, picLang4.MouseDown, picLang5.MouseDown, picLang6.MouseDown, picLang7.MouseDown, picLang8.MouseDown, picLang9.MouseDown, picLang10.MouseDown, picLang11.MouseDown
        ' State 2 draws the pressed look for the button whose Tag index is taken from sender.
        updateLangButton(2, availablelanguages(returnpicindex(sender)), returnpicindex(sender) + 1, 0, sender)
    End Sub
    Private Sub picLang_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles picLang0.MouseUp, picLang1.MouseUp, picLang2.MouseUp, picLang3.MouseUp, picLang4.MouseUp, picLang5.MouseUp, picLang6.MouseUp, picLang7.MouseUp, picLang8.MouseUp, picLang9.MouseUp, picLang10.MouseUp, picLang11.MouseUp
        ' Loads by the English name. Only a language different from the one at form open is logged
        ' and written to the display config.
        lang.loadlanguage(availablelanguagesinenglish(returnpicindex(sender)))
        If lang.loaded <> backupselectedlanguage Then
            syslog.add(classsyslog.types.notice, "Language changed to " & lang.loaded.ToLower() & ".")
            config.disp.language = lang.loaded
            config.disp.save(True)
        End If
        Me.DialogResult = Windows.Forms.DialogResult.OK
    End Sub
End Class
