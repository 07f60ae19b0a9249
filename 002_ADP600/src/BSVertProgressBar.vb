''' <summary>
''' A vertical counterpart of the segmented bar, with segments stacked from the bottom and sized
''' from the control width. The value setter clamps the value, recounts, and draws changed segments
''' through a short-lived Graphics from CreateGraphics. A drop to zero triggers a full Refresh
''' instead. Paint draws straight onto the screen without a buffer. Visible hides and restores the
''' control by shrinking it to zero size and then restoring the saved size, as in the horizontal
''' bar.
''' </summary>
Public Class BSVertProgressBar

#Region " Minimise code "
    Private _minimum As Single
    Private _maximum As Single
    Private _value As Single
    Private lastsegments As Integer = 0
    Private _visible As Boolean = True

    Private _widthbackup As Integer
    Private _heightbackup As Integer

    Property Visible() As Boolean
        Get
            Return _visible
        End Get
        Set(ByVal Value As Boolean)
            If Value = False Then
                If Value <> _visible Then
                    _visible = Value
                    _widthbackup = Me.Width
                    _heightbackup = Me.Height
                End If
                Me.Width = 0
                Me.Height = 0
            Else
                ' The saved size is restored only on a change from hidden to shown. lastsegments
                ' is reset so the repaint starts from empty.
                If Value <> _visible Then
                    _visible = Value
                    Me.Width = _widthbackup
                    Me.Height = _heightbackup
                    lastsegments = 0
                    calc_noofsegments()
                    Me.Refresh()
                End If
            End If
        End Set
    End Property

    Property minimum() As Single
        Get
            Return _minimum
        End Get
        Set(ByVal Value As Single)
            _minimum = Value
        End Set
    End Property

    Property maximum() As Single
        Get
            Return _maximum
        End Get
        Set(ByVal Value As Single)
            _maximum = Value
        End Set
    End Property

    Property value() As Single
        Get
            Return _value
        End Get
        Set(ByVal Value As Single)
            If Value > _maximum Then
                Value = _maximum
            ElseIf Value < _minimum Then
                Value = _minimum
            End If
            _value = Value

            calc_noofsegments()
            ' Refresh repaints the whole control at once, which clears every segment when the
            ' count falls to zero.
            If noofsegments <> lastsegments And _visible Then
                If noofsegments = 0 Then
                    Me.Refresh()
                    lastsegments = noofsegments
                Else
                    Using sg As Graphics = Me.CreateGraphics()
                        drawblocks(sg)
                    End Using
                    lastsegments = noofsegments
                End If
            ElseIf noofsegments = 0 And lastsegments = 0 Then
                _value = _maximum
                calc_noofsegments()
                _value = Value
                lastsegments = noofsegments
                noofsegments = 0
                Using sg As Graphics = Me.CreateGraphics()
                    drawblocks(sg)
                End Using
            End If
        End Set
    End Property

#End Region

    Private Sub BSProgressVertBar_Paint(ByVal sender As Object, ByVal e As System.Windows.Forms.PaintEventArgs) Handles MyBase.Paint

        'Clear the area on the screen

        If _visible = False Then Exit Sub
        e.Graphics.Clear(Me.BackColor)
        Using p As New Pen(Me.ForeColor, 1)
            e.Graphics.DrawRectangle(p, 0, 0, Me.Width - 1, Me.Height - 1)
        End Using
        drawblocks(e.Graphics)

    End Sub

    ''' <summary>
    ''' The top of slot i is at y = Height - (i + 1) * (segmentheight + 1) - 2, with x fixed at 3.
    ''' Example: at height 100 and segmentheight 10, slot 0 spans y 87 to 96. Filled slots are
    ''' followed by background slots up to lastsegments.
    ''' </summary>
    Private Sub drawblocks(ByVal g As Graphics)
        Dim segnum As Integer

        segnum = 0

        Using fgBrush As New SolidBrush(Me.ForeColor), bgBrush As New SolidBrush(Me.BackColor), fgPen As New Pen(Me.ForeColor, 1), bgPen As New Pen(Me.BackColor, 1)
            While segnum < noofsegments
                g.FillRectangle(fgBrush, 3, (Me.Height - (segnum + 1) * (segmentheight + 1) - 2), segmentwidth, segmentheight)
                segnum = segnum + 1
            End While

            While segnum <= lastsegments
                g.FillRectangle(bgBrush, 3, (Me.Height - (segnum + 1) * (segmentheight + 1) - 2), segmentwidth, segmentheight)
                segnum = segnum + 1
            End While
            ' The top row is redrawn in the back colour, and the outer rectangle is painted in the
            ' back colour over the fore-colour border drawn by Paint. This leaves the visible
            ' border one pixel in from the edge.
            g.DrawLine(bgPen, 2, 2, Me.Width - 4, 2)
            g.DrawRectangle(fgPen, 1, 1, Me.Width - 3, Me.Height - 3)
            g.DrawRectangle(bgPen, 0, 0, Me.Width - 1, Me.Height - 1)
        End Using
    End Sub

    Private noofsegments As Integer
    Private segmentwidth As Integer
    Private segmentheight As Integer
    ''' <summary>
    ''' The six pixels subtracted leave room for the border and its margins; segments are 0.75 as
    ''' tall as they are wide.
    ''' </summary>
    Private Sub BSProgressVertBar_Resize(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Resize
        segmentwidth = Me.Width - 6
        ' The product is rounded on assignment: width 20 gives 14 * 0.75 = 10.5, which rounds to
        ' even, giving 10.
        segmentheight = (Me.Width - 6) * 0.75
    End Sub

    Private Sub calc_noofsegments()
        If _minimum - _maximum <> 0 Then
            ' Example: height 100 and segmentheight 10 give 97 / 11 + 0.5 = 9.32, so a full bar
            ' has 9 segments.
            noofsegments = (value - _minimum) / (_maximum - _minimum) * ((Me.Height - 3) / (segmentheight + 1) + 0.5)
        Else
            noofsegments = 0
        End If

    End Sub

    ''' <summary>
    ''' Created at construction and released when the window handle is destroyed.
    ''' </summary>
    Dim g As Graphics

    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call

        'Create the Graphics Object
        g = Me.CreateGraphics()
    End Sub

    ''' <summary>
    ''' Setting g to Nothing after disposing means a later handle destruction skips it.
    ''' </summary>
    Private Sub BSVertProgressBar_HandleDestroyed(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.HandleDestroyed
        If g IsNot Nothing Then g.Dispose()
        g = Nothing
    End Sub
End Class
