' Shows a black screen with a countdown message redrawn at a random spot each second, then closes
' the dialog with OK once the count runs out. Load starts the one-second timer, and Paint also
' calls the tick handler, so every repaint counts down one second too.
Imports System.Drawing.Text

Public Class frmMenuMaintenanceCleanscreen

	''' <summary>
	''' Seconds still to show; Load sets it to 10, and each drawn message lowers it by one.
	''' </summary>
	Dim secondsleft As Integer

	Private Sub timerCountdown_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles timerCountdown.Tick
		'graphics
		Dim g As Graphics = Me.CreateGraphics 'cause last drawings (progressmessages) ARE BEHIND THE DIALOG !!
		Dim randgen As New Random

		If secondsleft > 0 Then
			Dim headerfont As Font = CreateFont(stdfontface, 16, CType(1, Microsoft.WindowsCE.Forms.LogFontWeight), Microsoft.WindowsCE.Forms.LogFontQuality.ClearType)

			Dim stm As New System.Text.StringBuilder
			stm.AppendFormat(lang.dialogsnext(259, 1), secondsleft.ToString)
			Dim tm As String = stm.ToString
			If secondsleft = 1 Then
				tm = tm.Replace("seconds", "second")
			End If

			Dim msize As SizeF = g.MeasureString(tm, headerfont)

			' The random spot keeps the text inside a 480 by 800 area; a 200-wide message gets x
			' from 0 to 279.
			Dim headx As Integer = randgen.Next(0, CInt(480 - msize.Width))
			Dim heady As Integer = randgen.Next(0, CInt(800 - msize.Height))
			g.Clear(Color.Black)
			Dim textbrush As New SolidBrush(Color.White)
			g.DrawString(tm, headerfont, textbrush, headx, heady)
			textbrush.Dispose()
			headerfont.Dispose()

			secondsleft -= 1
		Else
			timerCountdown.Enabled = False
			Me.DialogResult = Windows.Forms.DialogResult.OK
		End If
		g.Dispose()
	End Sub

	Private Sub frmMenuMaintenanceCleanscreen_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
		secondsleft = 10

		timerCountdown.Interval = 1000
		timerCountdown.Enabled = True
	End Sub

	Private Sub frmMenuMaintenanceCleanscreen_Paint(ByVal sender As Object, ByVal e As System.Windows.Forms.PaintEventArgs) Handles MyBase.Paint
		timerCountdown_Tick(Nothing, Nothing)
	End Sub
End Class
