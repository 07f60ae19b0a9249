''' <summary>
''' A horizontal segmented progress bar control. Setting value clamps it to minimum..maximum and
''' turns it into a count of filled segments, using the control width and the segment size worked
''' out on Resize. The bar is redrawn only when that count changes. Full repaints are built in the
''' off-screen bitmap and copied to the screen in one step; value-driven updates draw through a
''' window Graphics created in the constructor. Visible hides the bar by shrinking it to zero size
''' rather than through the base visibility. Set minimum and maximum before value, because value
''' clamps against them. A public overload draws a bar of the same style into any Graphics.
''' </summary>
Public Class BSProgressBar

#Region " Minimise code "
    Private _minimum As Single
    Private _maximum As Single
    Private _value As Single
    ''' <summary>
    ''' Segment count currently shown on screen. drawblocks erases slots from the new count up to
    ''' this one, so it must match what was last drawn.
    ''' </summary>
    Private lastsegments As Integer = 0
    Private _visible As Boolean = True

    ''' <summary>
    ''' Size saved on hiding so that Visible = True can restore it.
    ''' </summary>
    Private _widthbackup As Integer
    Private _heightbackup As Integer
    'temp bitmap to store for flicker
    Dim bmmeasbuff As New Bitmap(480, 272)
    ''' <summary>
    ''' Draws into the buffer bitmap. Both are replaced on each Resize and released in Disposed;
    ''' until the first non-zero Resize the buffer keeps its initial size.
    ''' </summary>
    Dim gb As Graphics = Graphics.FromImage(bmmeasbuff)

    Property Visible() As Boolean
        Get
            Return _visible
        End Get
        Set(ByVal Value As Boolean)
            ' The backup is taken only on a change from shown to hidden, so a second False does
            ' not overwrite the saved size with zero.
            If Value = False Then
                If Value <> _visible Then
                    _visible = Value
                    _widthbackup = Me.Width
                    _heightbackup = Me.Height
                End If
                Me.Width = 0
                Me.Height = 0
            Else
                If Value <> _visible Then
                    _visible = Value
                    Me.Width = _widthbackup
                    Me.Height = _heightbackup
                    ' Resetting lastsegments and recounting lets the repaint from Refresh start
                    ' from an empty bar.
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
            ' If maximum is below minimum, the first test wins and value becomes maximum.
            If Value > _maximum Then
                Value = _maximum
            ElseIf Value < _minimum Then
                Value = _minimum
            End If
            _value = Value

            calc_noofsegments()
            ' A drop to zero needs a full buffered redraw. Any other change lets drawblocks fill
            ' or erase only the segments between the old and new counts.
            If noofsegments <> lastsegments And _visible Then
                If noofsegments = 0 Then
                    drawProgressBar(g)
                    lastsegments = noofsegments
                Else
                    drawblocks(g)
                    lastsegments = noofsegments
                End If
            ElseIf noofsegments = 0 And lastsegments = 0 And _visible Then
                Dim savedvalue As Single = _value
                _value = _maximum
                calc_noofsegments()
                lastsegments = noofsegments
                noofsegments = 0
                drawblocks(g)
                _value = savedvalue
            End If
        End Set
    End Property

#End Region

    Private Sub BSProgressBar_Paint(ByVal sender As Object, ByVal e As System.Windows.Forms.PaintEventArgs) Handles MyBase.Paint
        'Clear the area on the screen
        drawProgressBar(e.Graphics)
    End Sub

    ''' <summary>
    ''' Clears the buffer, draws the border and the segments into it, then copies it to g in one
    ''' DrawImage to avoid flicker. Nothing is drawn while hidden.
    ''' </summary>
    Private Sub drawProgressBar(ByVal g As Graphics)
        If _visible = False Then Exit Sub
        gb.Clear(Me.BackColor)
        Using borderPen As New Pen(Me.ForeColor, 1)
            gb.DrawRectangle(borderPen, 0, 0, Me.Width - 1, Me.Height - 1)
        End Using
        drawblocks(gb)
        g.DrawImage(bmmeasbuff, 0, 0)
    End Sub

#Region " Public Functons "
    ''' <summary>
    ''' Draws a stand-alone bar inside outline, independent of this control's value and range.
    ''' Segments are 0.75 of the inner height wide. Only val &gt; max is clamped; val below min
    ''' gives a negative count, and the loop then draws no segments.
    ''' </summary>
    Public Sub drawProgressBar(ByRef g As Graphics, ByVal outline As Rectangle, ByVal backcolour As Color, ByVal forecolour As Color, ByVal val As Single, ByVal min As Single, ByVal max As Single)
        Dim segwidth As Double = (outline.Height - 4) * 0.75
        Dim segheight As Integer = outline.Height - 4
        Dim backCBrush As New SolidBrush(backcolour)
        Dim foreCBrush As New SolidBrush(forecolour)
        Dim backCPen As New Pen(backcolour, 1)
        Dim foreCPen As New Pen(forecolour, 1)
        Dim noofsegments As Integer
        Dim segnum As Integer
        Dim width As Integer = 0
        Dim totalwidth As Integer
        If val > max Then val = max

        g.FillRectangle(backCBrush, outline)
        Using borderPen As New Pen(Me.ForeColor, 1)
            gb.DrawRectangle(borderPen, outline.X, outline.Y, outline.Width - 1, outline.Height - 1)
        End Using

        'Now draw the segments
        If min - max <> 0 Then
            ' Example: a 100 by 20 outline gives segwidth 12, and val halfway through the range
            ' gives 0.5 * (99 / 13 + 0.5) = 4.06, which is stored as 4.
            noofsegments = (val - min) / (max - min) * ((outline.Width - 1) / (segwidth + 1) + 0.5)
        Else
            noofsegments = 0
        End If

        segnum = 0
        width = segwidth

        While segnum < noofsegments
            ' Right edge of the current segment. The + 0.5 can allow one segment more than fits:
            ' at width 100 and 8 segments, segment 7 ends at 2 + 91 + 12 = 105, so it is narrowed
            ' to 12 - 5 = 7.
            totalwidth = 2 + (segnum * (segwidth + 1)) + segwidth

            'Adjusting width for small widths
            If totalwidth > outline.Width Then
                width = segwidth - (totalwidth - outline.Width)
            End If
            g.FillRectangle(foreCBrush, CInt(outline.X + 2 + (segnum * (segwidth + 1))), outline.Y + 2, width, segheight)
            segnum = segnum + 1
        End While

        ' The background line over the right inner edge covers any overlap before the border is
        ' redrawn.
        g.DrawLine(backCPen, outline.X + outline.Width - 2, outline.Y + 1, outline.X + outline.Width - 2, outline.Y + outline.Height - 2)
        g.DrawRectangle(foreCPen, outline.X, outline.Y, outline.Width - 1, outline.Height - 1)

        backCBrush.Dispose()
        foreCBrush.Dispose()
        backCPen.Dispose()
        foreCPen.Dispose()

    End Sub
#End Region

#Region " Local Functions "

    ''' <summary>
    ''' Fills slots 0 to noofsegments - 1 in the fore colour, then paints slots up to lastsegments
    ''' one pixel wider in the back colour so that shrinking progress is erased. Slot i starts at x
    ''' = 2 + i * (segmentwidth + 1). Callers must run calc_noofsegments first.
    ''' </summary>
    Private Sub drawblocks(ByVal g As Graphics)
        Dim segnum As Integer

        Dim backCBrush As New SolidBrush(Me.BackColor)
        Dim foreCBrush As New SolidBrush(Me.ForeColor)

        Dim backCPen As New Pen(Me.BackColor, 1)
        Dim foreCPen As New Pen(Me.ForeColor, 1)

        segnum = 0

        While segnum < noofsegments
            g.FillRectangle(foreCBrush, 2 + segnum * (segmentwidth + 1), 2, segmentwidth, segmentheight)
            segnum = segnum + 1
        End While

        While segnum <= lastsegments
            g.FillRectangle(backCBrush, 2 + segnum * (segmentwidth + 1), 2, segmentwidth + 1, segmentheight)
            segnum = segnum + 1
        End While

        g.DrawLine(backCPen, Me.Width - 2, 1, Me.Width - 2, Me.Height - 2)
        g.DrawRectangle(foreCPen, 0, 0, Me.Width - 1, Me.Height - 1)

        backCBrush.Dispose()
        foreCBrush.Dispose()
        backCPen.Dispose()
        foreCPen.Dispose()
    End Sub

    Private noofsegments As Integer
    Private segmentwidth As Integer
    Private segmentheight As Integer
    ''' <summary>
    ''' Segment size follows the height; for example, height 20 gives width 12 and height 16. The
    ''' buffer is rebuilt only for a non-zero size, because hiding sets both dimensions to zero and
    ''' a bitmap cannot have zero size.
    ''' </summary>
    Private Sub BSProgressBar_Resize(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Resize
        segmentwidth = (Me.Height - 4) * 0.75
        segmentheight = Me.Height - 4
        If Me.Width > 0 And Me.Height > 0 Then
            gb.Dispose()
            bmmeasbuff.Dispose()
            bmmeasbuff = New Bitmap(Me.Width, Me.Height)
            gb = Graphics.FromImage(bmmeasbuff)
        End If
    End Sub

    Private Sub calc_noofsegments()
        If _minimum - _maximum <> 0 Then
            ' The result is rounded to the nearest integer on assignment. calc_noofsegments reads
            ' value through its getter, which lets the value setter swap _value in temporarily.
            noofsegments = (value - _minimum) / (_maximum - _minimum) * ((Me.Width - 1) / (segmentwidth + 1) + 0.5)
        Else
            noofsegments = 0
        End If

    End Sub

#End Region
    ''' <summary>
    ''' Window Graphics used by the value setter. It is released in Disposed.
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

    Private Sub BSProgressBar_Disposed(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Disposed
        If g IsNot Nothing Then g.Dispose()
        gb.Dispose()
        bmmeasbuff.Dispose()
    End Sub
End Class
