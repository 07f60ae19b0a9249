''' <summary>
''' Shows a screen-alignment image and returns OK when pressed inside the screen's central ninth;
''' Paint draws the image at the origin.
''' </summary>
Public Class frmMenuServiceToolsScreenalign

    Private Sub frmMenuServiceToolsScreenalign_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles MyBase.MouseDown

        Dim bupressed As Boolean = False


        ' Bounds are strict: a 900-pixel width accepts X from 301 to 599.
        If e.X > globals.screenwidth / 3 And e.X < globals.screenwidth / 3 * 2 Then
            If e.Y > globals.screenheight / 3 And e.Y < globals.screenheight / 3 * 2 Then
                ' Closes the form when it is shown modally.
                DialogResult = Windows.Forms.DialogResult.OK
            End If
        End If
    End Sub

    Private Sub frmMenuServiceToolsScreenalign_Paint(ByVal sender As Object, ByVal e As System.Windows.Forms.PaintEventArgs) Handles MyBase.Paint
        Using bm As System.Drawing.Image = My.Resources.bm_screenalignment
            e.Graphics.DrawImage(bm, 0, 0)
        End Using
    End Sub
End Class
