' Shows the submitter, reviewer and approver signatures of the result held in
' frmMenuDataSaved.loadeditem, and lets the logged-in user add a pass or fail signature with a
' comment. Paint draws the three signature blocks down the form, sharing one y position that
' drawSignatureDetails moves down by reference. updateSign works out from the user's approval
' level and the unsigned slots whether signing is possible and stores that in signenabled.
' picSign_MouseUp checks that flag before asking for a re-login, a pass/fail choice and a comment,
' then saves every unsigned slot the user's level covers. Keys are routed through the same
' MouseDown/MouseUp handlers, and the header and idle-exit timers run until the form closes.
Imports Microsoft.WindowsCE.Forms

Public Class frmMenuDataSavedResultSignatures

    'Timers
    Private WithEvents timerUpdateHeader As New System.Windows.Forms.Timer
    ''' <summary>
    ''' Its interval is set by menus.setupIdleExit; it is stopped while a key or the sign dialog is
    ''' being handled and restarted with kickIdleExit, and when it fires it acts as a home press.
    ''' </summary>
    Private WithEvents timerIdleExit As New System.Windows.Forms.Timer

    'Local variables
    Dim signenabled As Boolean

    Public Sub New()

        ' This call is required by the Windows Form Designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.

    End Sub

    ''' <summary>
    ''' Both timers are stopped here so that neither a header redraw nor an idle home exit runs
    ''' after the form has closed.
    ''' </summary>
    Private Sub frmMenuDataSavedResultSignatures_Closing(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles Me.Closing

        'Disable the timer
        timerUpdateHeader.Enabled = False

        'Disable the timer
        timerIdleExit.Enabled = False

    End Sub

    Private Sub frmMenuDataSavedResultSignatures_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load

        'Set the background colours for the form
        Me.BackColor = mainbackcolour
        picSeparator.BackColor = separatorcolor

        'Create the quit icon
        updateQuit(1, picQuit)

        'Create the home icon
        updateHome(1, picHome)

        'Create the sign icon
        updateSign(1)

        'Update the header area
        timerUpdateHeader_Tick(sender, e)
        ' The direct tick call above draws the header at once; after that the timer redraws it
        ' every 1000 ms.
        timerUpdateHeader.Interval = 1000
        timerUpdateHeader.Enabled = True

        'Setup the idle exit time
        menus.setupIdleExit(Me.timerIdleExit, 0)

    End Sub

    ''' <summary>
    ''' Fonts are created on every paint and disposed at the end of this handler.
    ''' </summary>
    Private Sub frmMenuDataSavedResultSignatures_Paint(ByVal sender As Object, ByVal e As System.Windows.Forms.PaintEventArgs) Handles Me.Paint

        Dim ftsmalltitles, ftsmallcaptions, ftsmallvalues As Font
        Dim figurestr As String = ""

        ' Despite its name, xtextvalue is the running y position. It is passed ByRef, so each
        ' drawSignatureDetails call leaves it below its own block: each block moves it 8 rows of
        ' 22, so the blocks start at y 94, 270 and 446.
        Dim xtextvalue As Integer = 94
        ' xcol2 is the x of the icon and the captions, and xcol3 is the x of the values.
        Dim xcol2 As Integer = 24
        Dim xcol3 As Integer = 115
        Dim yspacingnormal As Integer = 22

        '**************************************************************
        'Setup font
        '**************************************************************

        ftsmallcaptions = CreateFont(ftmenuvalue.Name, 12, LogFontWeight.Regular, LogFontQuality.ClearType)
        ' Only the title font is bold; the caption and value fonts are built with the same
        ' settings.
        ftsmalltitles = CreateFont(ftmenuvalue.Name, 12, LogFontWeight.Bold, LogFontQuality.ClearType)
        ftsmallvalues = CreateFont(ftmenuvalue.Name, 12, LogFontWeight.Regular, LogFontQuality.ClearType)

        'Draw the details of each signature
        With frmMenuDataSaved.loadeditem

            ' The order of these three calls sets the top-to-bottom order of the blocks, because
            ' each one starts where the previous one left the y position.
            drawSignatureDetails(e.Graphics, xtextvalue, .signaturesubmitter, lang.names(381), yspacingnormal, xcol2, xcol3, ftsmalltitles, ftsmallcaptions, ftsmallvalues)
            drawSignatureDetails(e.Graphics, xtextvalue, .signaturereviewer, lang.names(382), yspacingnormal, xcol2, xcol3, ftsmalltitles, ftsmallcaptions, ftsmallvalues)
            drawSignatureDetails(e.Graphics, xtextvalue, .signatureapprover, lang.names(383), yspacingnormal, xcol2, xcol3, ftsmalltitles, ftsmallcaptions, ftsmallvalues)

        End With

        ' These fonts belong to this paint only, so they are released here rather than kept for
        ' the next one.
        ftsmallcaptions.Dispose()
        ftsmalltitles.Dispose()
        ftsmallvalues.Dispose()

    End Sub


    ''' <summary>
    ''' The MouseDown handlers are called with Nothing for both arguments, so they must not use
    ''' them. The idle timer is restarted afterwards only when menus.action is not quit.
    ''' </summary>
    Private Sub frmMenuDataSavedResultSignatures_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Me.KeyDown

        'Show the cursor on keypress
        showcursor = True

        'Disable the timer
        timerIdleExit.Enabled = False

        Select Case e.KeyCode

            'Exit with escape key
            Case Keys.Escape
                ' Shift+Escape behaves as home and plain Escape as quit.
                If e.Shift Then
                    picHome_MouseDown(Nothing, Nothing)
                Else
                    picQuit_MouseDown(Nothing, Nothing)
                End If

            'Sign Option
            Case Keys.Space
                ' Space presses the sign button, which also recomputes signenabled.
                picSign_MouseDown(Nothing, Nothing)

        End Select

        'Re-enable the timer
        If menus.action <> classmenu.menuaction.quit Then
            menus.kickIdleExit(Me.timerIdleExit)
        End If

    End Sub

    ''' <summary>
    ''' This completes the press started in KeyDown. For Escape the MouseUp handler sets
    ''' DialogResult, which closes the form.
    ''' </summary>
    Private Sub frmMenuDataSavedResultSignatures_KeyUp(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Me.KeyUp

        'Re-enable the timer
        menus.kickIdleExit(Me.timerIdleExit)

        Select Case e.KeyCode

            'Exit with escape key
            Case Keys.Escape
                If e.Shift Then
                    picHome_MouseUp(Nothing, Nothing)
                Else
                    picQuit_MouseUp(Nothing, Nothing)
                End If

            'Sign Option
            Case Keys.Space
                picSign_MouseUp(Nothing, Nothing)

        End Select

    End Sub

    ''' <summary>
    ''' Redraws the shared headerbitmap once a second and reassigns it, so the picture box shows the
    ''' new drawing.
    ''' </summary>
    Private Sub timerUpdateHeader_Tick(ByVal sender As Object, ByVal e As System.EventArgs) Handles timerUpdateHeader.Tick

        'Draw the header at the top of the form
        drawHeader(headerbitmap, lang.names(380), False, False)
        picHeader.Image = headerbitmap

    End Sub

    Private Sub timerIdleExit_Tick(ByVal sender As Object, ByVal e As System.EventArgs) Handles timerIdleExit.Tick

        'Has the menu expired without the user selecting an option
        menus.actionIdleExit(Me.timerIdleExit)
        ' Acting as a home release closes the form with the homepress flag set.
        picHome_MouseUp(picHome, Nothing)

    End Sub


    ''' <summary>
    ''' buttonstate is 1 for normal and 2 for pressed. The button is drawn into a fresh bitmap and
    ''' then handed to menus.showimage.
    ''' </summary>
    Private Sub updateQuit(ByVal buttonstate As Integer, ByVal picQuit As PictureBox)

        Dim bufbm As Bitmap

        'Create a new bitmap for drawing everything into,
        'draw to it then display it within the picturebox
        'control. Draw() event seemd to flash the screen
        bufbm = New Bitmap(picQuit.Width, picQuit.Height)

        drawiconbutton(bufbm, buttonstate, lang.keyrefs(1), MENUICONS_REDQUIT, True, buttoncolouropt)
        menus.showimage(picQuit, bufbm)

    End Sub

    ''' <summary>
    ''' Same drawing scheme as updateQuit, using the home icon and key reference 35.
    ''' </summary>
    Private Sub updateHome(ByVal buttonstate As Integer, ByVal picHome As PictureBox)

        Dim bufbm As Bitmap

        'Create a new bitmap for drawing everything into
        bufbm = New Bitmap(picHome.Width, picHome.Height)

        drawiconbutton(bufbm, buttonstate, lang.keyrefs(35), MENUICONS_HOME, True, buttoncolouropt)
        menus.showimage(picHome, bufbm)

    End Sub

    ''' <summary>
    ''' Recomputes signenabled on every redraw of the button. Levels add up: a level 1 user can only
    ''' sign the submitter slot, while a level 3 user can sign any of the three.
    ''' </summary>
    Private Sub updateSign(ByVal buttonstate As Integer)

        Dim bufbm As Bitmap

        'Create a new bitmap for drawing everything into
        bufbm = New Bitmap(picSign.Width, picSign.Height)

        'check current user has signature !
        signenabled = False
        With frmMenuDataSaved.loadeditem

            ' Example: a level 2 user with the submitter already signed and the reviewer unsigned
            ' still gets signenabled True from the reviewer check.
            If users.member(users.loggedin).returnApprovalLevel >= 1 AndAlso .signaturesubmitter.result = classresult.classsignature.signresult.notsigned Then
                signenabled = True
            End If

            If users.member(users.loggedin).returnApprovalLevel >= 2 AndAlso .signaturereviewer.result = classresult.classsignature.signresult.notsigned Then
                signenabled = True
            End If

            If users.member(users.loggedin).returnApprovalLevel >= 3 AndAlso .signatureapprover.result = classresult.classsignature.signresult.notsigned Then
                signenabled = True
            End If

        End With

        ' State 0 is drawn whenever signing is not possible, so the button never shows as pressed
        ' in that case.
        If signenabled = False Then buttonstate = 0

        drawiconbutton(bufbm, buttonstate, lang.names(386), MENUICONS_SIGN, True, buttoncolouropt)
        menus.showimage(picSign, bufbm)

    End Sub

    ''' <summary>
    ''' Calling updateSign here refreshes signenabled just before MouseUp reads it.
    ''' </summary>
    Private Sub picSign_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles picSign.MouseDown

        'Re-enable the timer
        menus.kickIdleExit(Me.timerIdleExit)

        'Show the dialog as pressed
        updateSign(2)

    End Sub

    Private Sub picSign_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles picSign.MouseUp

        Dim answer As Byte
        Dim userprev As Byte
        Dim dateandtime As DateTime
        Dim apprvallvlitm As modpolarimeter.classresult.classsignature
        Dim apprvallvlstr As String
        Dim apprvallvl As Integer
        Dim inputresult As modpolarimeter.classresult.classsignature.signresult

        'Disable the timer
        timerIdleExit.Enabled = False

        'Only when the current user may sign
        If signenabled Then

            ' The current user is kept so they can be logged back in if the login is cancelled or
            ' a different user logs in.
            userprev = users.loggedin

            'Login
            If users.login(lang.names(384)) Then

                'Same user
                If users.loggedin = userprev Then

                    'Do you really wanna sign - Pass, Fail or Back?
                    answer = msgpopup.showdialogicons(lang.names(384), lang.dialogsnext(613, 1), lang.keyrefsmuli(50, 51), 4, False, False, False, 25, 26, 0, 0)
                    ' Answer 1 means pass and 2 means fail; any other answer leaves the signatures
                    ' untouched.
                    If answer = 1 Or answer = 2 Then

                        'Setup the input based on whether pass or fail
                        If answer = 1 Then
                            inputresult = classresult.classsignature.signresult.pass
                        ElseIf answer = 2 Then
                            inputresult = classresult.classsignature.signresult.fail
                        Else
                            inputresult = classresult.classsignature.signresult.notsigned
                        End If

                        'Then do the comment
                        alphain.title = lang.names(384)
                        ' The comment dialog starts with "-" as its text and accepts up to 24
                        ' characters; what it returns becomes the comment of every slot signed
                        ' below.
                        alphain.caption = lang.names(379) & ":"
                        alphain.text = "-"
                        alphain.maxtextlen = 24
                        alphain.allowcase = True
                        alphain.lcase = True
                        alphain.showdialog()

                        ' Only Enter saves; leaving the comment dialog any other way signs
                        ' nothing.
                        If alphain.action = classalphain.alphainaction.enter Then

                            'Setup the values
                            dateandtime = Now
                            ' One timestamp is taken before the loop, so every slot signed in this
                            ' pass carries the same date and time.
                            apprvallvlitm = Nothing
                            apprvallvlstr = ""

                            'Loop through all applicable approval user levels
                            apprvallvl = 1

                            ' Tries levels 1 to 3 in order and signs each one at or below the
                            ' user's level. Example: a level 3 user with the submitter already
                            ' signed gets both the reviewer and approver slots filled with the
                            ' same result and comment.
                            Do

                                If users.member(users.loggedin).returnApprovalLevel >= apprvallvl Then

                                    Select Case apprvallvl

                                        Case 1
                                            apprvallvlitm = frmMenuDataSaved.loadeditem.signaturesubmitter
                                            apprvallvlstr = "submitter"

                                        Case 2
                                            apprvallvlitm = frmMenuDataSaved.loadeditem.signaturereviewer
                                            apprvallvlstr = "reviewer"

                                        Case 3
                                            apprvallvlitm = frmMenuDataSaved.loadeditem.signatureapprover
                                            apprvallvlstr = "approver"

                                    End Select

                                    'Save the details
                                    If apprvallvlitm.result = classresult.classsignature.signresult.notsigned Then
                                        ' Only unsigned slots are written, so an existing
                                        ' signature is never overwritten.
                                        apprvallvlitm.result = inputresult
                                        apprvallvlitm.datetime = dateandtime
                                        apprvallvlitm.name = users.member(users.loggedin).actualname
                                        apprvallvlitm.type = users.member(users.loggedin).usertype
                                        apprvallvlitm.comment = alphain.text
                                        ' The slot name string and loadeditem.i are passed to save
                                        ' along with True.
                                        apprvallvlitm.save(apprvallvlstr, frmMenuDataSaved.loadeditem.i, True)
                                    End If

                                End If

                                apprvallvl += 1
                            Loop While apprvallvl <= 3

                            'Created a signature so ensure we have a new file df02 created
                            SQL.DB_Open(False, "", "")

                            ' Repaints the form so Paint draws the new signature details.
                            Refresh()

                        End If

                    End If

                Else
                    'log back in user1
                    users.loginuser(userprev, "")
                    ' A different user logged in, so the original user is restored and a message
                    ' is shown; nothing is signed.
                    msgpopup.showdialog(lang.names(384), lang.dialogsnext(615, 3), "", 7, _
                        False, False, False, False, False, True)
                End If

            Else
                'cancelled login, so log back in user1
                users.loginuser(userprev, "")
            End If

        End If

        'Return to normal
        updateSign(1)

        'Quit directly back to the data screen?
        If menus.quittomeasurementdisplay = classmenu.enumquittomeasdisplay.no Then

            'Re-enable the timer
            menus.kickIdleExit(Me.timerIdleExit)

        Else

            'Go direct to the data screen
            picHome_MouseUp(Nothing, Nothing)

        End If

    End Sub

    ''' <summary>
    ''' Only the pressed image is drawn here; the form closes on MouseUp.
    ''' </summary>
    Private Sub picQuit_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles picQuit.MouseDown

        'Show the press
        updateQuit(2, picQuit)

    End Sub

    ''' <summary>
    ''' Quit closes with OK without setting homepress, which returns to the previous menu.
    ''' </summary>
    Private Sub picQuit_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles picQuit.MouseUp

        'Return to the test if the user selects quit
        Me.DialogResult = Windows.Forms.DialogResult.OK
    End Sub

    Private Sub picHome_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles picHome.MouseDown

        'Show the press
        updateHome(2, picHome)

    End Sub


    Private Sub picHome_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles picHome.MouseUp

        ' The OR keeps any flags already set and adds homepress. picSign_MouseUp reads the same
        ' flag after signing to decide whether to go straight home.
        menus.quittomeasurementdisplay = menus.quittomeasurementdisplay Or classmenu.enumquittomeasdisplay.homepress
        Me.DialogResult = Windows.Forms.DialogResult.OK

    End Sub

    ''' <summary>
    ''' Draws a title row, then result, date, time, name, type and comment rows, in the same order
    ''' whether signed or not, so the layout is fixed. Each row except comment advances ypos by
    ''' linespacingnormal.
    ''' </summary>
    Private Sub drawSignatureDetails(ByRef g As Graphics, ByRef ypos As Integer, ByVal signature As modpolarimeter.classresult.classsignature, _
    ByVal caption As String, ByVal linespacingnormal As Integer, ByVal xposColA As Integer, ByVal xposColB As Integer, _
    ByRef ftsmalltitles As Font, ByRef ftsmallcaptions As Font, ByRef ftsmallvalues As Font)

        'Title - will contain the pass / fail icon
        drawSignatureStatusIcon(g, xposColA, ypos, signature, caption, ftsmalltitles)
        ypos += linespacingnormal

        'Result
        g.DrawString(lang.names(385) & ":", ftsmallcaptions, stdbrushblack, xposColA, ypos) 'Result
        ' resultstring(False) gives the text shown for the current pass, fail or not-signed state.
        g.DrawString(signature.resultstring(False), ftsmallvalues, stdbrushblack, xposColB, ypos)
        ypos += linespacingnormal

        'All the rest
        If signature.result = classresult.classsignature.signresult.notsigned Then

            'Date
            g.DrawString(lang.names(136), ftsmallcaptions, stdbrushblack, xposColA, ypos)
            ' Unsigned slots show "-" for every field instead of their stored values.
            g.DrawString("-", ftsmallvalues, stdbrushblack, xposColB, ypos)
            ypos += linespacingnormal

            'Time
            g.DrawString(lang.names(89), ftsmallcaptions, stdbrushblack, xposColA, ypos)
            g.DrawString("-", ftsmallvalues, stdbrushblack, xposColB, ypos)
            ypos += linespacingnormal

            'Name
            g.DrawString(lang.names(76), ftsmallcaptions, stdbrushblack, xposColA, ypos)
            g.DrawString("-", ftsmallvalues, stdbrushblack, xposColB, ypos)
            ypos += linespacingnormal

            'Type
            g.DrawString(lang.names(199) & ":", ftsmallcaptions, stdbrushblack, xposColA, ypos)
            g.DrawString("-", ftsmallvalues, stdbrushblack, xposColB, ypos)
            ypos += linespacingnormal

            'Comment
            g.DrawString(lang.names(379) & ":", ftsmallcaptions, stdbrushblack, xposColA, ypos)
            g.DrawString("-", ftsmallvalues, stdbrushblack, xposColB, ypos)

        Else

            'Date
            g.DrawString(lang.names(136), ftsmallcaptions, stdbrushblack, xposColA, ypos)
            ' The date follows the configured format, while the time always uses a fixed 24-hour
            ' pattern.
            g.DrawString(signature.datetime.ToString(config.datetime.currentdateformat), ftsmallvalues, stdbrushblack, xposColB, ypos)
            ypos += linespacingnormal

            'Time
            g.DrawString(lang.names(89), ftsmallcaptions, stdbrushblack, xposColA, ypos)
            g.DrawString(signature.datetime.ToString("HH:mm:ss"), ftsmallvalues, stdbrushblack, xposColB, ypos)
            ypos += linespacingnormal

            'Name
            g.DrawString(lang.names(76), ftsmallcaptions, stdbrushblack, xposColA, ypos)
            g.DrawString(signature.name, ftsmallvalues, stdbrushblack, xposColB, ypos)
            ypos += linespacingnormal

            'Type
            g.DrawString(lang.names(199) & ":", ftsmallcaptions, stdbrushblack, xposColA, ypos)
            g.DrawString(signature.type, ftsmallvalues, stdbrushblack, xposColB, ypos)
            ypos += linespacingnormal

            'Comment
            g.DrawString(lang.names(379) & ":", ftsmallcaptions, stdbrushblack, xposColA, ypos)
            g.DrawString(signature.comment, ftsmallvalues, stdbrushblack, xposColB, ypos)

        End If
        ' Two extra steps after the comment row leave the comment row's height plus one blank row
        ' before the next block.
        ypos += linespacingnormal
        ypos += linespacingnormal

    End Sub

    ''' <summary>
    ''' The indicator bitmap holds 15-pixel-wide cells: x offset 0 is used for unsigned or any other
    ''' state, 15 for fail and 30 for pass. The icon sits 1 pixel lower than y and the caption
    ''' starts 22 pixels to its right.
    ''' </summary>
    Private Sub drawSignatureStatusIcon(ByRef g As Graphics, ByVal x As Integer, ByVal y As Integer, ByVal signature As modpolarimeter.classresult.classsignature, ByVal caption As String, ByVal ft As Font)

        Dim pass As Integer = 0

        'Icon
        If signature.result = classresult.classsignature.signresult.fail Then
            pass = 15
        ElseIf signature.result = classresult.classsignature.signresult.pass Then
            pass = 30
        End If
        g.DrawImage(My.Resources.bm_signatureindicators, New Rectangle(x, y + 1, 15, 15), New Rectangle(pass, 0, 15, 15), GraphicsUnit.Pixel)

        'Caption
        g.DrawString(caption, ft, sbtextonform, x + 22, y)

    End Sub

End Class
