''' <summary>
''' A flat WinForms button derives its border, text, disabled-text and hover colours from a single
''' back colour, then paints its own text, optionally with a second, smaller line under it. Painting
''' runs from OnPaint to DrawBorderAndBackground, where the base button draws the background and
''' image while Text is temporarily blanked. It then goes through the DrawText overloads, which pick
''' a brush by Enabled and render with GDI+ or TextRenderer. The UIButtonValues, UIButtonState,
''' UIButtonContent and UIButtonShortText wrappers are created anew on each access and forward to
''' the same button. UIFramework supplies the colour arithmetic.
''' </summary>
Class UIButton
    Inherits Button

    ''' <summary>
    ''' True only while the base OnPaint runs, so the Text getter returns "" and the base class
    ''' draws no text over the text this class draws itself.
    ''' </summary>
    Private m_Painting As Boolean = False

    ''' <summary>
    ''' Brightening factor used by SetColor; with the default back colour (64,75,86) it gives a
    ''' border of (96,112,129), since 75×1.5=112.5 rounds to even.
    ''' </summary>
    Protected m_Multiplier As Single = 1.5F
    Protected m_BorderColor As Color
    Protected m_TextColor As Color
    ''' <summary>
    ''' These brushes belong to the button; SetColor recreates them and Dispose releases them.
    ''' </summary>
    Protected m_TextBrush As SolidBrush
    Protected m_DisabledTextColor As Color
    Protected m_DisabledTextBrush As SolidBrush
    Protected m_BackgroundBrush As SolidBrush
    Private m_ExtraText As String
    ''' <summary>
    ''' When true and the button is disabled, only the plain background is filled, so the base class
    ''' never draws Image.
    ''' </summary>
    Protected m_NoImageWhenDisabled As Boolean = False
    Private m_NoBottomLine As Boolean = False

    ''' <summary>
    ''' Hidden from the designer; when true, the bottom border row is painted over with the
    ''' background colour. Invalidate runs only on an actual change.
    ''' </summary>
    <ComponentModel.Browsable(False), ComponentModel.DesignerSerializationVisibilityAttribute(ComponentModel.DesignerSerializationVisibility.Hidden)> Public Property NoBottomLine() As Boolean
        Get
            Return m_NoBottomLine
        End Get
        Set(ByVal value As Boolean)
            If value <> m_NoBottomLine Then
                m_NoBottomLine = value
                Invalidate()
            End If
        End Set
    End Property

    ''' <summary>
    ''' The border is drawn by DrawBorderAndBackground, so the built-in flat border is set to zero;
    ''' SetColor must run here because painting relies on the brushes it creates.
    ''' </summary>
    Public Sub New()
        MyBase.New()
        MyBase.FlatStyle = Windows.Forms.FlatStyle.Flat
        MyBase.ForeColor = Color.White
        FlatAppearance.BorderSize = 0
        SetColor(Color.FromArgb(64, 75, 86))
    End Sub
    ''' <summary>
    ''' Everything is derived from c. For the default (64,75,86), the text colour is
    ''' Alpha(border,0.8)=(223,226,230) and the disabled colour is Alpha(border,0.2)=(128,141,154).
    ''' The old brushes are disposed before new ones replace them, so repeated colour changes do not
    ''' leak GDI objects.
    ''' </summary>
    Protected Overridable Sub SetColor(ByVal c As Color)
        MyBase.BackColor = c
        m_BorderColor = UIFramework.Brighten(c, m_Multiplier)
        m_TextColor = UIFramework.Alpha(m_BorderColor, 0.8F)
        DisposeBrushes()
        m_TextBrush = New SolidBrush(m_TextColor)
        m_DisabledTextColor = UIFramework.Alpha(m_BorderColor, 0.2F)
        m_DisabledTextBrush = New SolidBrush(m_DisabledTextColor)
        m_BackgroundBrush = New SolidBrush(c)
        ' Hover and pressed states both use the border colour, so the whole face takes the
        ' outline's shade.
        FlatAppearance.MouseOverBackColor = UIFramework.Brighten(c, m_Multiplier)
        FlatAppearance.MouseDownBackColor = UIFramework.Brighten(c, m_Multiplier)
    End Sub
    Private Sub DisposeBrushes()
        If m_TextBrush IsNot Nothing Then m_TextBrush.Dispose()
        If m_DisabledTextBrush IsNot Nothing Then m_DisabledTextBrush.Dispose()
        If m_BackgroundBrush IsNot Nothing Then m_BackgroundBrush.Dispose()
    End Sub
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then DisposeBrushes()
        MyBase.Dispose(disposing)
    End Sub
    Public Shadows Property FlatStyle() As FlatStyle
        Get
            Return MyBase.FlatStyle
        End Get
        Set(ByVal value As Windows.Forms.FlatStyle)

        End Set
    End Property
    ''' <summary>
    ''' Setting BackColor goes through SetColor, so border, text and hover colours always follow the
    ''' new background.
    ''' </summary>
    Public Overrides Property BackColor() As Color
        Get
            Return MyBase.BackColor
        End Get
        Set(ByVal value As Color)
            SetColor(value)
        End Set
    End Property
    Public Overrides Property ForeColor() As Color
        Get
            Return MyBase.ForeColor
        End Get
        Set(ByVal value As Color)

        End Set
    End Property
    Public Property PaletteMode() As Integer
        Get
            Return 0
        End Get
        Set(ByVal value As Integer)

        End Set
    End Property
    ''' <summary>
    ''' Each access returns a new stateless wrapper, so writes through it change this button
    ''' directly.
    ''' </summary>
    Public ReadOnly Property Values() As UIButtonValues
        Get
            Return New UIButtonValues(Me)
        End Get
    End Property
    Public ReadOnly Property StateCommon() As UIButtonState
        Get
            Return New UIButtonState(Me)
        End Get
    End Property
    ''' <summary>
    ''' When ExtraText is set, the client area is split: Text goes in the top half with the button
    ''' font, and ExtraText goes in the bottom half in 8.25pt sans serif, both with the same
    ''' alignment. "/=" divides as floating point and rounds, so a height of 51 gives a 26-pixel top
    ''' half and a bottom half starting at 26.
    ''' </summary>
    Protected Overrides Sub OnPaint(ByVal pevent As System.Windows.Forms.PaintEventArgs)
        DrawBorderAndBackground(pevent)
        If (Not String.IsNullOrEmpty(m_ExtraText)) Then
            Dim c As Rectangle = ClientRectangle
            c.Height /= 2
            DrawText(pevent.Graphics, c)
            c.Y += c.Height
            Using f As New Font(FontFamily.GenericSansSerif, 8.25, FontStyle.Regular)
                DrawText(pevent.Graphics, c, f, m_ExtraText, True, TextAlign)
            End Using
        Else
            DrawText(pevent.Graphics, ClientRectangle)
        End If
    End Sub
    ''' <summary>
    ''' The base paint runs inside the m_Painting window so that it contributes background and image
    ''' but no text.
    ''' </summary>
    Protected Sub DrawBorderAndBackground(ByVal pevent As System.Windows.Forms.PaintEventArgs)
        If (m_NoImageWhenDisabled AndAlso Not Enabled) Then
            pevent.Graphics.FillRectangle(m_BackgroundBrush, ClientRectangle)
        Else
            m_Painting = True
            MyBase.OnPaint(pevent)
            m_Painting = False
        End If
        Using p As New Pen(m_BorderColor)
            Dim c As Rectangle = ClientRectangle
            ' A 1-pixel pen's DrawRectangle covers width+1 by height+1, so the rectangle is shrunk
            ' by one to keep the outline inside the control.
            c.Width -= 1
            c.Height -= 1
            pevent.Graphics.DrawRectangle(p, c)
            If m_NoBottomLine Then
                c = ClientRectangle
                ' Only the last row is overpainted, from X=1 for Width-2 pixels, so the side
                ' border pixels at both ends are kept.
                c.Y = c.Height - 1
                c.Height = 1
                c.Width -= 2
                c.X += 1
                pevent.Graphics.FillRectangle(m_BackgroundBrush, c)
            End If
        End Using
    End Sub
    ''' <summary>
    ''' Overridable hook that draws Text with the button's own font and alignment; OnPaint uses it
    ''' for the main line.
    ''' </summary>
    Protected Overridable Sub DrawText(ByVal g As Graphics, ByVal c As Rectangle)
        DrawText(g, c, Font, Text, True, TextAlign)
    End Sub
    ''' <summary>
    ''' The brush is chosen by Enabled, so disabled text uses the faint colour made in SetColor.
    ''' </summary>
    Protected Sub DrawText(ByVal g As Graphics, ByVal c As Rectangle, ByVal f As Font, ByVal value As String, ByVal clearType As Boolean, ByVal align As ContentAlignment)
        If (Enabled) Then
            DrawText(g, c, m_TextBrush, f, value, clearType, align)
        Else
            DrawText(g, c, m_DisabledTextBrush, f, value, clearType, align)
        End If
    End Sub
    ''' <summary>
    ''' The clearType flag sets the Graphics hint, and the control's UseCompatibleTextRendering flag
    ''' chooses between GDI+ DrawString and TextRenderer. Any alignment outside the centre and left
    ''' groups becomes right or far, and any outside the middle and bottom groups becomes top.
    ''' </summary>
    Protected Sub DrawText(ByVal g As Graphics, ByVal c As Rectangle, ByVal col As SolidBrush, ByVal f As Font, ByVal value As String, ByVal clearType As Boolean, ByVal align As ContentAlignment)
        If (clearType) Then
            g.TextRenderingHint = Drawing.Text.TextRenderingHint.ClearTypeGridFit
        Else
            g.TextRenderingHint = Drawing.Text.TextRenderingHint.SingleBitPerPixelGridFit
        End If
        If (UseCompatibleTextRendering) Then
            ' GDI+ text rendering.
            Using sf As New StringFormat
                ' Alignment
                If (align = ContentAlignment.MiddleCenter OrElse align = ContentAlignment.TopCenter OrElse align = ContentAlignment.BottomCenter) Then
                    sf.Alignment = StringAlignment.Center
                ElseIf (align = ContentAlignment.MiddleLeft OrElse align = ContentAlignment.TopLeft OrElse align = ContentAlignment.BottomLeft) Then
                    sf.Alignment = StringAlignment.Near
                Else
                    sf.Alignment = StringAlignment.Far
                End If

                ' LineAlignment
                If (align = ContentAlignment.MiddleCenter OrElse align = ContentAlignment.MiddleLeft OrElse align = ContentAlignment.MiddleRight) Then
                    sf.LineAlignment = StringAlignment.Center
                ElseIf (align = ContentAlignment.BottomCenter OrElse align = ContentAlignment.BottomLeft OrElse align = ContentAlignment.BottomRight) Then
                    sf.LineAlignment = StringAlignment.Far
                Else
                    sf.LineAlignment = StringAlignment.Near
                End If
                ' Text that does not fit is cut at a word boundary rather than mid-word.
                sf.Trimming = StringTrimming.Word
                Dim rectF As New RectangleF(c.X, c.Y, c.Width, c.Height)
                g.DrawString(value, f, col, rectF, sf)
            End Using
        Else
            ' TextRenderer/GDI text rendering, not quite as nice as GDI+ 
            Dim destForm As TextFormatFlags = TextFormatFlags.Default
            'All flags can be found here: http://msdn.microsoft.com/en-us/library/system.windows.forms.textformatflags.aspx
            If align = ContentAlignment.MiddleCenter OrElse align = ContentAlignment.TopCenter OrElse align = ContentAlignment.BottomCenter Then
                destForm = destForm Or TextFormatFlags.HorizontalCenter
            ElseIf align = ContentAlignment.MiddleLeft OrElse align = ContentAlignment.TopLeft OrElse align = ContentAlignment.BottomLeft Then
                destForm = destForm Or TextFormatFlags.Default 'Makes no changes to destForm.
            Else
                destForm = destForm Or TextFormatFlags.Right
            End If
            If align = ContentAlignment.MiddleCenter OrElse align = ContentAlignment.MiddleLeft OrElse align = ContentAlignment.MiddleRight Then
                destForm = destForm Or TextFormatFlags.VerticalCenter
            ElseIf align = ContentAlignment.BottomCenter OrElse align = ContentAlignment.BottomLeft OrElse align = ContentAlignment.BottomRight Then
                destForm = destForm Or TextFormatFlags.Bottom
            Else
                destForm = destForm Or TextFormatFlags.Default
            End If
            ' TextRenderer takes a Color rather than a brush, so the brush's colour is passed.
            TextRenderer.DrawText(g, value, f, c, col.Color, destForm)
        End If
    End Sub
    ''' <summary>
    ''' Outside of painting this returns the real text, so callers and the DrawText path always see
    ''' the stored value.
    ''' </summary>
    Public Overrides Property Text() As String
        Get
            If m_Painting Then
                Return ""
            Else
                Return MyBase.Text
            End If
        End Get
        Set(ByVal value As String)
            MyBase.Text = value
        End Set
    End Property
    ''' <summary>
    ''' Setting this to Nothing or "" brings back the single centred-height layout on the next
    ''' paint.
    ''' </summary>
    Public Property ExtraText() As String
        Get
            Return m_ExtraText
        End Get
        Set(ByVal value As String)
            m_ExtraText = value
            Invalidate()
        End Set
    End Property
End Class
''' <summary>
''' A navigation step from StateCommon.Content down to ShortText; it holds nothing beyond the button
''' reference.
''' </summary>
Class UIButtonContent
    Inherits UIButtonProperty

    Public Sub New(ByVal b As UIButton)
        MyBase.New(b)
    End Sub
    Public ReadOnly Property ShortText() As UIButtonShortText
        Get
            Return New UIButtonShortText(m_Button)
        End Get
    End Property
End Class
''' <summary>
''' The shared base of the wrapper classes; the only state it keeps is the button it forwards to.
''' </summary>
Class UIButtonProperty
    Protected m_Button As UIButton
    Public Sub New(ByVal b As UIButton)
        m_Button = b
    End Sub
End Class
Class UIButtonShortText
    Inherits UIButtonProperty

    Public Sub New(ByVal b As UIButton)
        MyBase.New(b)
    End Sub
    ''' <summary>
    ''' Changes the font of the button itself, which DrawText uses for the main line.
    ''' </summary>
    Public Property Font() As Font
        Get
            Return m_Button.Font
        End Get
        Set(ByVal value As Font)
            m_Button.Font = value
        End Set
    End Property
    Public Property Trim() As Int32
        Get
            Return 0
        End Get
        Set(ByVal value As Int32)

        End Set
    End Property
End Class
Class UIButtonState
    Inherits UIButtonProperty

    Public Sub New(ByVal b As UIButton)
        MyBase.New(b)
    End Sub
    Public ReadOnly Property Content() As UIButtonContent
        Get
            Return New UIButtonContent(m_Button)
        End Get
    End Property
    Public ReadOnly Property Back() As UIButtonValues
        Get
            Return New UIButtonValues(m_Button)
        End Get
    End Property
End Class
''' <summary>
''' Text, ExtraText and Image read and write the underlying button, so setting ExtraText here also
''' triggers a repaint.
''' </summary>
Class UIButtonValues
    Inherits UIButtonProperty

    Public Sub New(ByVal b As UIButton)
        MyBase.New(b)
    End Sub
    Public Property Text() As String
        Get
            Return m_Button.Text
        End Get
        Set(ByVal value As String)
            m_Button.Text = value
        End Set
    End Property
    Public Property ExtraText() As String
        Get
            Return m_Button.ExtraText
        End Get
        Set(ByVal value As String)
            m_Button.ExtraText = value
        End Set
    End Property
    Public Property Image() As Image
        Get
            Return m_Button.Image
        End Get
        Set(ByVal value As Image)
            m_Button.Image = value
        End Set
    End Property
    Public Property Description() As String
        Get
            Return ""
        End Get
        Set(ByVal value As String)

        End Set
    End Property
    Public Property Heading() As String
        Get
            Return ""
        End Get
        Set(ByVal value As String)

        End Set
    End Property
End Class
''' <summary>
''' Shared colour helpers; each one builds its result with FromArgb(r,g,b), so the output is opaque
''' whatever the input alpha.
''' </summary>
Class UIFramework
    ''' <summary>
    ''' Each channel is scaled, then capped at 255. For example, (20,100,200)×1.5 gives
    ''' (30,150,300), which becomes (24,150,255).
    ''' </summary>
    Public Shared Function Brighten(ByVal c As Color, ByVal brightness As Single) As Color
        Dim r As Integer = c.R * brightness
        Dim g As Integer = c.G * brightness
        Dim b As Integer = c.B * brightness
        If (r > 255) Then
            r = 255
        End If
        If (g > 255) Then
            g = 255
        End If
        If (b > 255) Then
            b = 255
        End If
        ' Any channel below 32 is set to 24, which raises very dark values (black×1.5 becomes
        ' (24,24,24)) but lowers values from 25 to 31.
        If (r < 32) Then
            r = 24
        End If
        If (g < 32) Then
            g = 24
        End If
        If (b < 32) Then
            b = 24
        End If
        Return Color.FromArgb(r, g, b)
    End Function
    ''' <summary>
    ''' Adds amount to every channel and caps each at 255; for example, (250,10,0)+10 gives
    ''' (255,20,10).
    ''' </summary>
    Public Shared Function Add(ByVal c As Color, ByVal amount As Int32) As Color
        Dim r As Integer = c.R + amount
        Dim g As Integer = c.G + amount
        Dim b As Integer = c.B + amount
        If (r > 255) Then
            r = 255
        End If
        If (g > 255) Then
            g = 255
        End If
        If (b > 255) Then
            b = 255
        End If
        Return Color.FromArgb(r, g, b)
    End Function
    ''' <summary>
    ''' Blends toward white by a: 0 keeps the colour and 1 gives white. The Single results round
    ''' into Int32, so (96,112,129) at 0.8 gives (223,226,230).
    ''' </summary>
    Public Shared Function Alpha(ByVal c As Color, ByVal a As Single) As Color
        Dim channels As Int32() = {255 * a + c.R * (1 - a), 255 * a + c.G * (1 - a), 255 * a + c.B * (1 - a)}
        Return Color.FromArgb(channels(0), channels(1), channels(2))
    End Function
End Class

Enum UIPaletteMode
    Heavy
End Enum
