Public Class BSVertProgressBar

#Region " Minimise code "
    Private _minimum As Single
    Private _maximum As Single
    Private _value As Single
    Private lastsegments As Integer = 0
    Private _visible As Boolean = True

    Private _widthbackup As Integer
    Private _heightbackup As Integer

    ''' <summary>
    ''' Uses the same hide-by-zero-size scheme as the horizontal bar.
    ''' </summary>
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
            If noofsegments <> lastsegments And _visible Then
                ' Unlike the horizontal bar, reaching zero blocks triggers a full Refresh.
                If noofsegments = 0 Then
                    Me.Refresh()
                Else
                    drawblocks(g)
                    lastsegments = noofsegments
                End If
            ElseIf noofsegments = 0 And lastsegments = 0 Then
                _value = _maximum
                calc_noofsegments()
                lastsegments = noofsegments
                noofsegments = 0
                drawblocks(g)
            End If
        End Set
    End Property

#End Region

    ''' <summary>
    ''' The outermost pixel ring is painted in the background colour, and the visible outline sits
    ''' one pixel inside it.
    ''' </summary>
    Private Sub BSProgressVertBar_Paint(ByVal sender As Object, ByVal e As System.Windows.Forms.PaintEventArgs) Handles MyBase.Paint

        'Clear the area on the screen

        If _visible = False Then Exit Sub
        e.Graphics.Clear(Me.BackColor)
        e.Graphics.DrawRectangle(New Pen(Me.ForeColor, 1), 0, 0, Me.Width - 1, Me.Height - 1)
        drawblocks(e.Graphics)

    End Sub

    ''' <summary>
    ''' Blocks stack upward from the bottom edge. With Height 641 and segmentheight 51, block 0
    ''' starts at y 641 - 52 - 2 = 587.
    ''' </summary>
    Private Sub drawblocks(ByVal g As Graphics)
        Dim segnum As Integer

        segnum = 0

        While segnum < noofsegments
            g.FillRectangle(New SolidBrush(Me.ForeColor), 3, (Me.Height - (segnum + 1) * (segmentheight + 1) - 2), segmentwidth, segmentheight)
            segnum = segnum + 1
        End While

        While segnum <= lastsegments
            g.FillRectangle(New SolidBrush(Me.BackColor), 3, (Me.Height - (segnum + 1) * (segmentheight + 1) - 2), segmentwidth, segmentheight)
            segnum = segnum + 1
        End While
        g.DrawLine(New Pen(Me.BackColor, 1), 2, 2, Me.Width - 4, 2)
        g.DrawRectangle(New Pen(Me.ForeColor, 1), 1, 1, Me.Width - 3, Me.Height - 3)
        g.DrawRectangle(New Pen(Me.BackColor, 1), 0, 0, Me.Width - 1, Me.Height - 1)
    End Sub

    Private noofsegments As Integer
    Private segmentwidth As Integer
    Private segmentheight As Integer
    ''' <summary>
    ''' Block size follows the width: Width 74 gives blocks 68 wide and 51 high.
    ''' </summary>
    Private Sub BSProgressVertBar_Resize(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Resize
        segmentwidth = Me.Width - 6
        segmentheight = (Me.Width - 6) * 0.75
    End Sub

    Private Sub calc_noofsegments()
        If _minimum - _maximum <> 0 Then
            ' For example, Height 641 gives 638/52 + 0.5 ≈ 12.77, so half the range shows 6
            ' blocks.
            noofsegments = (value - _minimum) / (_maximum - _minimum) * ((Me.Height - 3) / (segmentheight + 1) + 0.5)
        Else
            noofsegments = 0
        End If

    End Sub

    ''' <summary>
    ''' Kept from construction so the value setter can draw outside a Paint event.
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
End Class
