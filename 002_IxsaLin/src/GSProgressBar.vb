' Draws a custom progress bar. OnPaint clears the client area to a surrounding color, fills a
' white inset frame, and covers part of that frame's width with a vertical gradient; the covered
' fraction is (Value − Minimum)/(Maximum − Minimum). It then draws a three-line bevel with trimmed
' corners on top. The Minimum, Maximum and Value setters keep the current value between the bounds
' and request repaints. Value invalidates only the strip between the old and new fill edges, so
' only that part is repainted, while ColorScheme and the surrounding color are read afresh by
' OnPaint on each paint.
Imports System.Drawing.Drawing2D

''' -----------------------------------------------------------------------------
''' Project	 : GSProgressBar
'''
''' -----------------------------------------------------------------------------
Public Class GSProgressBar

#Region "Class Variables"
   Private min As Integer = 0              'Minimum Value
   Private max As Integer = 100            'Maximum Value
   Private val As Integer = 0              'Current Value
   Private m_BackColor As Color = Color.Gray 'Backcolor For Exterior (Surrounding) Progress Bar

#End Region

#Region "Public Enumerations"
   ''' <summary>
   ''' OnPaint picks gradient colors from this value: GS_BLUE and GS_BLACK have their own color
   ''' pairs, and any other value, including GS_GREEN, keeps the default pair.
   ''' </summary>
   Public Enum GSPB_COLORSCHEME
      GS_GREEN = 0
      GS_BLUE = 1
      GS_BLACK = 2
   End Enum

#End Region

#Region "Constructors"
    Public Sub New()
        MyBase.New()
        InitializeComponent()

        'Add Initialization after InitializeComponent() call

        m_BackColor = Color.Gray
    End Sub
#End Region

#Region "Framework Overrides"
   ''' <summary>
   ''' Every coordinate in OnPaint and Draw3DBorder comes from the client rectangle, so a resize has
   ''' to invalidate the whole control.
   ''' </summary>
   Protected Overrides Sub OnResize(ByVal e As System.EventArgs)
      'Force Redraw On Resize
      Me.Invalidate()
      MyBase.OnResize(e)
   End Sub
   Protected Overrides Sub OnPaint(ByVal e As System.Windows.Forms.PaintEventArgs)
      Dim g As Graphics = e.Graphics
      ' The Minimum setter can make both bounds equal when it is given exactly the current
      ' maximum, so this guard is reachable; in that case not even the background is cleared.
      If max = min Then Exit Sub
      Dim rcFrame As Rectangle
      Dim brush As SolidBrush
      Dim brush2 As LinearGradientBrush
      ' Gives the fill ratio from 0 to 1; for example Minimum 0, Maximum 100 and Value 25 give
      ' 0.25.
      Dim percent As Decimal = CDec((val - min) / (max - min))
      Dim c1 As Color = Color.FromArgb(30, 200, 200)
      Dim c2 As Color = Color.FromArgb(15, 20, 20)
      brush = New SolidBrush(Color.White)

      If m_ColorScheme = GSPB_COLORSCHEME.GS_BLUE Then
         c1 = Color.FromArgb(110, 170, 230)
         c2 = Color.FromArgb(20, 25, 50)
      ElseIf m_ColorScheme = GSPB_COLORSCHEME.GS_BLACK Then
         c1 = Color.FromArgb(210, 215, 210)
         c2 = Color.FromArgb(25, 25, 25)
      End If

      ' The frame is inset 3 pixels on every side, which leaves room for the three bevel lines
      ' drawn by Draw3DBorder.
      g.Clear(m_BackColor)
      rcFrame.X = Me.ClientRectangle.Left + 3
      rcFrame.Y = Me.ClientRectangle.Top + 3
      rcFrame.Height = Me.ClientRectangle.Height - 6
      rcFrame.Width = Me.ClientRectangle.Width - 6
      g.FillRectangle(brush, rcFrame)
      ' Only the width is scaled, and it grows from the left edge: a 206-pixel-wide control has a
      ' 200-pixel frame, and a ratio of 0.25 fills 50 pixels of it.
      rcFrame.Width = CInt(rcFrame.Width * percent)
      ' At or near the minimum the width rounds to 0, and LinearGradientBrush rejects an empty
      ' rectangle, so the gradient is skipped then.
      If rcFrame.Width > 0 Then
         brush2 = New LinearGradientBrush(rcFrame, c1, _
            c2, LinearGradientMode.Vertical)
         g.FillRectangle(brush2, rcFrame)
         brush2.Dispose()
      End If
      ' The bevel is drawn last so that it overlays the edges of the frame and the fill.
      Draw3DBorder(g)
      brush.Dispose()
   End Sub

#End Region

#Region "Class Properties"
   ''' <summary>
   ''' A value above the current maximum moves both bounds, so Maximum 100 followed by Minimum 150
   ''' gives 150 and 151. A negative value with a non-negative maximum sets the minimum to 0, and
   ''' any other value is taken as given. Value is then pulled up if it falls below the new minimum.
   ''' </summary>
   Public Property Minimum() As Integer
      Get
         Return min
      End Get
      Set(ByVal Value As Integer)
         If Value < 0 Then
            min = 0
         End If
         If Value > max Then
            min = Value
            max = Value + 1
         End If
         If Value >= 0 And Value <= max Then
            min = Value
         End If
         If val < min Then
            val = min
         End If

         If Visible Then
            Invalidate()
         End If
      End Set
   End Property
   ''' <summary>
   ''' The maximum always ends above the minimum. A value equal to the minimum becomes minimum + 1,
   ''' and a value below the minimum also drags the minimum down: with Minimum 10, Maximum 5 gives 5
   ''' and 6, and Maximum 10 gives 11. Value is pulled down if it exceeds the new maximum.
   ''' </summary>
   Public Property Maximum() As Integer
      Get
         Return max
      End Get
      Set(ByVal Value As Integer)
         If Value < min Then
            min = Value
            max = Value + 1
         End If

         If Value > min Then
            max = Value
         Else
            max = Value + 1
         End If

         If val > max Then
            val = max
         End If

         If Visible Then
            Try
               Invalidate()
            Catch

            End Try

         End If
      End Set
   End Property
   ''' <summary>
   ''' OnPaint uses this color for the cleared area and for the corner pixels; the setter also
   ''' copies it into the inherited BackColor.
   ''' </summary>
   Public Property GSBackcolor() As Color
      Get
         Return m_BackColor
      End Get
      Set(ByVal Value As Color)
         m_BackColor = Value
         Me.BackColor = m_BackColor
      End Set
   End Property
#End Region

#Region "Added to Control Improve Perf"
    ''' <summary>
    ''' The value is clamped to the range from Minimum to Maximum. Instead of repainting the whole
    ''' control, the setter works out the old and new fill widths with the same geometry as OnPaint
    ''' and invalidates only the strip between them.
    ''' </summary>
    Public Property Value() As Integer
        Get
            Return val
        End Get
        Set(ByVal myVal As Integer)
            Dim myRC, rFC As Rectangle
            Dim oldValue As Integer = val
            If myVal < min Then
                val = min
            ElseIf myVal > max Then
                val = max
            Else
                val = myVal
            End If
            myRC.X = Me.ClientRectangle.Left + 3
            myRC.Y = Me.ClientRectangle.Top + 3
            myRC.Height = Me.ClientRectangle.Height - 6
            myRC.Width = Me.ClientRectangle.Width - 6

            rFC.X = Me.ClientRectangle.Left + 3
            rFC.Y = Me.ClientRectangle.Top + 3
            rFC.Height = Me.ClientRectangle.Height - 6
            rFC.Width = Me.ClientRectangle.Width - 6

            ' Equal bounds would divide by zero below, and OnPaint draws nothing for them.
            If max = min Then Exit Property
            ' Uses the same scaling as OnPaint, applied once to the new value and below once to
            ' the old value.
            Dim percent As Decimal = CDec((val - min) / (max - min))
            myRC.Width = CInt(myRC.Width * percent)

            percent = CDec((oldValue - min) / (max - min))
            rFC.Width = CInt(rFC.Width * percent)

            Dim rRC As Rectangle
            rRC = New Rectangle

            ' The strip starts at whichever fill edge lies further left. With a 200-pixel frame,
            ' range 0 to 100 and a value moving from 25 to 40, the fills are 50 and 80 pixels, so
            ' the strip starts at x 53 with width 30.
            If myRC.Width > rFC.Width Then
                rRC.X = rFC.X + rFC.Width
                rRC.Width = myRC.Width - rFC.Width
            Else
                rRC.X = myRC.X + myRC.Width
                rRC.Width = rFC.Width - myRC.Width
            End If
            ' The strip's Y stays 0 and its height is the full control height, so the frame and
            ' bevel rows inside that column range are repainted as well. Equal old and new widths
            ' give an empty strip.
            rRC.Height = Me.Height
            Invalidate(rRC)
        End Set
    End Property
#End Region

#Region "Public Property Provide Color Scheme Selection"
    Private m_ColorScheme As GSPB_COLORSCHEME
    ''' <summary>
    ''' Any change repaints the whole control, because the gradient colors are chosen inside
    ''' OnPaint.
    ''' </summary>
    Public Property ColorScheme() As GSPB_COLORSCHEME
        Get
            Return m_ColorScheme
        End Get
        Set(ByVal myColorScheme As GSPB_COLORSCHEME)
            m_ColorScheme = myColorScheme
            Me.Invalidate()
        End Set
    End Property
#End Region

#Region "Private Routines"
    ''' <summary>
    ''' Draws three lines along each side, dark gray on the outside, then black, then white on the
    ''' inside, all within the 3-pixel margin that OnPaint leaves. It then paints three pixels at
    ''' each corner in the surrounding color, so the corners look rounded.
    ''' </summary>
    Private Sub Draw3DBorder(ByVal g As Graphics)
        ' The stock white pen is 1 pixel wide, so the right and bottom lines are pulled in by one
        ' pixel to stay within the client area, whose last column is Width − 1.
        Dim offset As Integer = CInt(Pens.White.Width)

        g.DrawLine(Pens.DarkGray, _
                New Point(Me.ClientRectangle.Left + 2, Me.ClientRectangle.Top), _
                New Point(Me.ClientRectangle.Width - 2 - offset, Me.ClientRectangle.Top))

        g.DrawLine(Pens.Black, _
                New Point(Me.ClientRectangle.Left + 1, Me.ClientRectangle.Top + 1), _
                New Point(Me.ClientRectangle.Width - 1 - offset, Me.ClientRectangle.Top + 1))

        g.DrawLine(Pens.White, _
                New Point(Me.ClientRectangle.Left + 2, Me.ClientRectangle.Top + 2), _
                New Point(Me.ClientRectangle.Width - 2 - offset, Me.ClientRectangle.Top + 2))

        g.DrawLine(Pens.DarkGray, _
                New Point(Me.ClientRectangle.Left, Me.ClientRectangle.Top + 2), _
                New Point(Me.ClientRectangle.Left, Me.ClientRectangle.Height - 2 - offset))

        g.DrawLine(Pens.Black, _
                New Point(Me.ClientRectangle.Left + 1, Me.ClientRectangle.Top + 1), _
                New Point(Me.ClientRectangle.Left + 1, Me.ClientRectangle.Height - 1 - offset))

        g.DrawLine(Pens.White, _
                New Point(Me.ClientRectangle.Left + 2, Me.ClientRectangle.Top + 2), _
                New Point(Me.ClientRectangle.Left + 2, Me.ClientRectangle.Height - 2 - offset))

        g.DrawLine(Pens.DarkGray, _
                New Point(Me.ClientRectangle.Left + 2, Me.ClientRectangle.Height - offset), _
                New Point(Me.ClientRectangle.Width - 2 - offset, Me.ClientRectangle.Height - offset))

        g.DrawLine(Pens.Black, _
                New Point(Me.ClientRectangle.Left + 1, Me.ClientRectangle.Height - 1 - offset), _
                New Point(Me.ClientRectangle.Width - 1 - offset, Me.ClientRectangle.Height - 1 - offset))

        g.DrawLine(Pens.White, _
                New Point(Me.ClientRectangle.Left + 2, Me.ClientRectangle.Height - 2 - offset), _
                New Point(Me.ClientRectangle.Width - 2 - offset, Me.ClientRectangle.Height - 2 - offset))

        g.DrawLine(Pens.DarkGray, _
                New Point(Me.ClientRectangle.Width - offset, Me.ClientRectangle.Top + 2), _
                New Point(Me.ClientRectangle.Width - offset, Me.ClientRectangle.Height - 2 - offset))

        g.DrawLine(Pens.Black, _
                New Point(Me.ClientRectangle.Width - 1 - offset, Me.ClientRectangle.Top + 1), _
                New Point(Me.ClientRectangle.Width - 1 - offset, Me.ClientRectangle.Height - 2 - offset))

        g.DrawLine(Pens.White, _
                New Point(Me.ClientRectangle.Width - 2 - offset, Me.ClientRectangle.Top + 2), _
                New Point(Me.ClientRectangle.Width - 2 - offset, Me.ClientRectangle.Height - 2 - offset))

        ' A pen is created here because the surrounding color is set by the user; this pen is
        ' disposed at the end, while the shared stock Pens are left alone.
        Dim BackColorPen As New Pen(m_BackColor)
        g.DrawLine(BackColorPen, 0, 0, 1, 0)
        g.DrawLine(BackColorPen, 0, 0, 0, 1)
        g.DrawLine(BackColorPen, 0, Me.ClientRectangle.Height - 2, 0, Me.ClientRectangle.Height - 1)
        g.DrawLine(BackColorPen, 0, Me.ClientRectangle.Height - 1, 1, Me.ClientRectangle.Height - 1)

        g.DrawLine(BackColorPen, Me.ClientRectangle.Width - 2, 0, Me.ClientRectangle.Width - 1, 0)
        g.DrawLine(BackColorPen, Me.ClientRectangle.Width - 1, 0, Me.ClientRectangle.Width - 1, 1)
        g.DrawLine(BackColorPen, Me.ClientRectangle.Width - 1, Me.ClientRectangle.Height - 2, Me.ClientRectangle.Width - 1, Me.ClientRectangle.Height - 1)
        g.DrawLine(BackColorPen, Me.ClientRectangle.Width - 2, Me.ClientRectangle.Height - 1, Me.ClientRectangle.Width - 1, Me.ClientRectangle.Height - 1)
        BackColorPen.Dispose()
    End Sub

    Private Sub GSProgressBar_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

    End Sub
#End Region

End Class
