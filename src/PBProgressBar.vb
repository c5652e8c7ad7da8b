' Draws a ProgressBar entirely by its own Paint handler, with a gradient background and bar, a
' translucent glass layer, and optional percentage or custom text. The bar runs horizontally or
' vertically and fills from either end. Two form timers animate it by advancing the shared fields
' xOffset and _MB and then invalidating, and Grafik reads those fields on the next repaint. One
' timer sweeps a block across the whole control in Marquee style, and the other sweeps a glare
' over the filled part in Continuous style. Setting Style through this class starts and stops the
' timers, and the display properties switch each other off so that percentage and custom text are
' not drawn together.
Imports System.Drawing
Imports System.Drawing.Drawing2D
Imports System.ComponentModel
Imports System.Windows.Forms

''' <summary>
''' Keeps the inherited Value, Minimum, Maximum and Style and adds the settings in the Eigenschaften
''' region. Most setters only store the value, so a change shows at the next repaint, while Text
''' also calls Invalidate.
''' </summary>
Public Class PBProgressBar
    Inherits ProgressBar

#Region "Events"


    ''' <summary>
    ''' Runs only in Marquee style, and each tick moves the block across the full length of the
    ''' control.
    ''' </summary>
    Private timer1 As New Timer
    ''' <summary>
    ''' Runs only in Continuous style, and each tick moves the glare within the filled part.
    ''' </summary>
    Private timer2 As New Timer

    ''' <summary>
    ''' Wraps the block only after it has fully left the far edge. With width 200 and _MB 50,
    ''' xOffset steps -50, -48, and so on, and once it has reached 250 the next tick puts it back at
    ''' -50, so the block re-enters from hidden. Vertical mode uses Height the same way, with
    ''' xOffset as the vertical position.
    ''' </summary>
    Private Sub Timer1_Tick()
        If _HT = True Then
            If xOffset >= Width + _MB Then xOffset = -_MB Else xOffset += 2
        Else
            If xOffset >= Height + _MB Then xOffset = -_MB Else xOffset += 2
        End If
        Invalidate()
    End Sub

    ''' <summary>
    ''' Moves the glare toward the fill end x and shrinks it there, so it does not run past the
    ''' filled part. With x 100 and _MB 50, xOffset climbs by 2 from -50. From 50 on, each tick
    ''' takes 2 from _MB and adds 2 to xOffset, so the right edge xOffset + _MB stays at 100 while
    ''' the block narrows. At xOffset 100 and _MB 0 the first test holds, and _MB is reset to
    ''' MarqueeBreite with xOffset at its negative.
    ''' </summary>
    Private Sub Timer2_Tick()
        If _HT Then
            Dim thewidth As Integer = ClientRectangle.Width
            Dim marqueerange As Integer = (Me.Maximum - Me.Minimum)
            ' Uses the same pixel length as the bar in Grafik, so the glare stops where the drawn
            ' fill ends.
            Dim x As Integer = (thewidth / marqueerange) * (Value - Minimum)
            If xOffset >= x + _MB Then
                _MB = MarqueeBreite : xOffset = -_MB
            ElseIf xOffset >= x - _MB Then
                _MB -= 2 : xOffset += 2
            Else
                xOffset += 2
            End If
        Else
            Dim theheight As Integer = ClientRectangle.Height
            Dim marqueerange As Integer = (Me.Maximum - Me.Minimum)
            ' Vertical counterpart, giving the fill length along the height.
            Dim x As Integer = (theheight / marqueerange) * (Value - Minimum)
            If xOffset >= x + _MB Then
                _MB = MarqueeBreite : xOffset = -_MB
            ElseIf xOffset >= x - _MB Then
                _MB -= 2 : xOffset += 2
            Else
                xOffset += 2
            End If
        End If
        Invalidate()
    End Sub

    ''' <summary>
    ''' Stored in _TN and used as a divisor for the glass thickness across the bar: 1 covers all of
    ''' it, 2 half, 3 a third and 4 a quarter.
    ''' </summary>
    Public Enum GlassTheme
        Voll = 1
        Halb = 2
        Drittel = 3
        Viertel = 4
    End Enum

    ''' <summary>
    ''' Paints the layers in the order background, bar, glass, then text, so each later fill covers
    ''' the earlier ones. Horizontal mode uses brushes that run top to bottom. Vertical mode
    ''' recomputes y as the filled height, sets x to the full width and builds brushes that run left
    ''' to right, so the upper and lower colors lie side by side.
    ''' </summary>
    Private Sub Grafik(ByVal sender As Object, ByVal e As System.Windows.Forms.PaintEventArgs) Handles Me.Paint
        e.Graphics.SmoothingMode = SmoothingMode.HighQuality
        Dim Hoehe As Integer = Me.ClientRectangle.Height
        Dim Breite As Integer = Me.ClientRectangle.Width
        Dim relativwert As Integer = (Maximum - Minimum)
        Dim y As Integer = Me.ClientRectangle.Height
        ' VB "/" divides as Double and the result is rounded into the Integer. Example: width 200,
        ' range 100, Value 40 above Minimum gives 2.0 * 40 = 80 pixels.
        Dim x As Integer = (Breite / relativwert) * (Value - Minimum)
        Dim HFarbeOben As Color = _HFO
        Dim HFarbeUnten As Color = _HFU
        Dim FarbeOben As Color = _BFO
        Dim FarbeUnten As Color = _BFU
        ' Both glass colors share the RGB of _GF and differ only in alpha: _TrO at the top and
        ' _TrU at the bottom. The transparency setters keep both within 0 to 255.
        Dim GlaeserOben As Color = Color.FromArgb(_TrO, _GF)
        Dim GlaeserUnten As Color = Color.FromArgb(_TrU, _GF)
        Dim Hintergrund As New LinearGradientBrush(New Point(0, 0), New Point(0, Hoehe), HFarbeOben, HFarbeUnten)
        Dim Balken As New LinearGradientBrush(New Point(0, 0), New Point(0, y), FarbeOben, FarbeUnten)
        Dim Glas As New LinearGradientBrush(New Point(0, 0), New Point(0, y), GlaeserOben, GlaeserUnten)

        ' Example: Value 30 in 0..120 gives 25. Value 1 in 0..3 gives 33.33, stored as 33.
        Dim PRZ As Integer = ((Value - Minimum) / relativwert) * 100

        ' Blocks style draws a static bar with no animated element, since the Style setter stops
        ' both timers.
        If Me.Style() = ProgressBarStyle.Blocks Then
            If _HT = True Then
                If _FR = True Then

                    e.Graphics.FillRectangle(Hintergrund, 0, 0, Breite, Hoehe)
                    e.Graphics.FillRectangle(Balken, 0, 0, x, y)
                    ' Integer division by _TN sets the glass height. For example, bar height 30
                    ' with _TN 2 covers the upper 15 pixels.
                    e.Graphics.FillRectangle(Glas, 0, 0, x, y \ _TN)
                Else

                    e.Graphics.FillRectangle(Hintergrund, 0, 0, Breite, Hoehe)
                    ' Anchors the bar at the right edge. For example, width 200 and x 80 fill
                    ' pixels 120 to 200.
                    e.Graphics.FillRectangle(Balken, Breite - x, 0, x, y)
                    e.Graphics.FillRectangle(Glas, Breite - x, 0, x, y \ _TN)
                End If
            Else
                ' Converts the fill to a height and spans the full width. The glass then covers
                ' the left x \ _TN pixels instead of the upper part.
                y = (Hoehe / relativwert) * (Value - Minimum)
                x = (Me.ClientRectangle.Width)
                Dim Hpkt As Point = New Point(0, 0)
                Dim Hpkt2 As Point = New Point(Breite, 0)
                Dim Bpkt As Point = New Point(0, 0)
                Dim Bpkt2 As Point = New Point(x, 0)
                Dim Gpkt As Point = New Point(0, 0)
                Dim Gpkt2 As Point = New Point(x, 0)

                Dim Hintergrund2 As New LinearGradientBrush(Hpkt, Hpkt2, HFarbeOben, HFarbeUnten)
                Dim Balken2 As New LinearGradientBrush(Bpkt, Bpkt2, FarbeOben, FarbeUnten)
                Dim Glas2 As New LinearGradientBrush(Gpkt, Gpkt2, GlaeserOben, GlaeserUnten)

                If _FR = True Then
                    e.Graphics.FillRectangle(Hintergrund2, 0, 0, Breite, Hoehe)
                    e.Graphics.FillRectangle(Balken2, 0, 0, x, y)
                    e.Graphics.FillRectangle(Glas2, 0, 0, x \ _TN, y)
                Else
                    e.Graphics.FillRectangle(Hintergrund2, 0, 0, Breite, Hoehe)
                    ' Anchors the bar at the bottom. For example, height 100 with fill 40 starts
                    ' the bar at 60.
                    e.Graphics.FillRectangle(Balken2, 0, Hoehe - y, x, y)
                    e.Graphics.FillRectangle(Glas2, 0, Hoehe - y, x \ _TN, y)

                End If
            End If
        ElseIf Style() = ProgressBarStyle.Marquee Then

            ' Marquee style draws only the block at xOffset with width _MB over the background, so
            ' Value has no effect on what is drawn here.
            If _HT = True Then
                e.Graphics.FillRectangle(Hintergrund, 0, 0, Breite, Hoehe)
                Dim Bpt1 As New Point(xOffset, 0)
                Dim Bpt2 As New Point(_MB + xOffset, y)
                Dim Brum As New LinearGradientBrush(Bpt1, Bpt2, _BFO, _BFU)
                Dim Grum As New LinearGradientBrush(Bpt1, Bpt2, GlaeserOben, GlaeserUnten)
                e.Graphics.FillRectangle(Brum, New Rectangle(xOffset, 0, _MB, y))
                ' Here y / _TN is a Double that is rounded into the Integer argument, not
                ' truncated as with \ in Blocks style. For example, height 30 with _TN 4 gives 8
                ' here but 7 there.
                e.Graphics.FillRectangle(Grum, New Rectangle(xOffset, 0, _MB, y / _TN))
            Else
                ' In vertical Marquee, the block spans the full width with height _MB at vertical
                ' position xOffset.
                y = (Hoehe / relativwert) * (Value - Minimum)
                x = (Me.ClientRectangle.Width)
                Dim Hpkt As Point = New Point(0, 0)
                Dim Hpkt2 As Point = New Point(Breite, 0)
                Dim Hintergrund2 As New LinearGradientBrush(Hpkt, Hpkt2, HFarbeOben, HFarbeUnten)
                e.Graphics.FillRectangle(Hintergrund2, 0, 0, Breite, Hoehe)
                Dim Bpt1 As New Point(0, xOffset)
                Dim Bpt2 As New Point(x, _MB + xOffset)
                Dim Brum As New LinearGradientBrush(Bpt1, Bpt2, _BFO, _BFU)
                Dim Grum As New LinearGradientBrush(Bpt1, Bpt2, GlaeserOben, GlaeserUnten)
                e.Graphics.FillRectangle(Brum, New Rectangle(0, xOffset, x, _MB))
                e.Graphics.FillRectangle(Grum, New Rectangle(0, xOffset, x / _TN, _MB))

            End If
        Else

            ' Continuous style draws the fill from the left or top edge without checking
            ' LinksNachRechts. The glass appears only as the moving glare placed by Timer2_Tick.
            If _HT = True Then
                e.Graphics.FillRectangle(Hintergrund, 0, 0, Breite, Hoehe)

                e.Graphics.FillRectangle(Balken, 0, 0, x, y)
                Dim Bpt1 As New Point(xOffset, 0)
                Dim Bpt2 As New Point(_MB + xOffset, y)
                Dim Grum As New LinearGradientBrush(Bpt1, Bpt2, GlaeserOben, GlaeserUnten)
                e.Graphics.FillRectangle(Grum, New Rectangle(xOffset, 0, _MB, y / _TN))
            Else
                y = (Hoehe / relativwert) * (Value - Minimum)
                x = (Me.ClientRectangle.Width)
                Dim Hpkt As Point = New Point(0, 0)
                Dim Hpkt2 As Point = New Point(Breite, 0)
                Dim Hintergrund2 As New LinearGradientBrush(Hpkt, Hpkt2, HFarbeOben, HFarbeUnten)
                Dim Bpkt As Point = New Point(0, 0)
                Dim Bpkt2 As Point = New Point(x, 0)
                Dim Balken2 As New LinearGradientBrush(Bpkt, Bpkt2, FarbeOben, FarbeUnten)
                e.Graphics.FillRectangle(Hintergrund2, 0, 0, Breite, Hoehe)
                e.Graphics.FillRectangle(Balken2, 0, 0, x, y)

                Dim Bpt1 As New Point(0, xOffset)
                Dim Bpt2 As New Point(x, _MB + xOffset)
                Dim Grum As New LinearGradientBrush(Bpt1, Bpt2, GlaeserOben, GlaeserUnten)
                e.Graphics.FillRectangle(Grum, New Rectangle(0, xOffset, x / _TN, _MB))
            End If
        End If


        ' The percentage is drawn only when ProzentAnzeige is set. PRZ is computed before the
        ' branches, so it is the same value in every style.
        If _PrA = True Then
            Dim b1 As New SolidBrush(KomplementaerFarbe(_HFU))
            Dim b2 As New SolidBrush(KomplementaerFarbe(_BFU))

            ' Centers the label by subtracting half the measured size from the client center. The
            ' Double results are rounded into the Point.
            Dim StringLocation As New Point((Breite / 2) - (MeasureString(PRZ.ToString + " %", _Font.Name, _Font.Size).Width / 2), (Hoehe / 2) - (MeasureString(PRZ.ToString + " %", _Font.Name, _Font.Size).Height / 2))
            If _KF = True Then
                ' At 47 percent or less the text brush is the complement of the lower background
                ' color, and from 48 on it is the complement of the lower bar color.
                If PRZ <= 47 Then
                    e.Graphics.DrawString(PRZ.ToString + " %", _Font, b1, StringLocation)
                Else
                    e.Graphics.DrawString(PRZ.ToString + " %", _Font, b2, StringLocation)
                End If
            Else
                e.Graphics.DrawString(PRZ.ToString + " %", _Font, New SolidBrush(_FontClr), StringLocation)
            End If
        End If

        ' Custom text from the Text property, centered the same way as the percentage.
        If _CT = True Then
            Dim StringLocation As New Point((Breite / 2) - (MeasureString(_Txt, _Font.Name, _Font.Size).Width / 2), (Hoehe / 2) - (MeasureString(_Txt, _Font.Name, _Font.Size).Height / 2))
            If _FV = True Then
                Dim gp As New GraphicsPath
                ' Fills the text outline with a gradient from _FontClr to _FontClr2 across the
                ' measured text box. Each direction only swaps or turns the start and end points
                ' of the brush, and any other value is drawn left to right.
                gp.AddString(_Txt, _Font.FontFamily, _Font.Style, _Font.Size, StringLocation, StringFormat.GenericDefault)
                Select Case _FvR
                    Case VerlaufRichtung.LinksRechts
                        e.Graphics.FillPath(New LinearGradientBrush(StringLocation, New Point(StringLocation.X + MeasureString(_Txt, _Font.Name, _Font.Size).Width, StringLocation.Y), _FontClr, _FontClr2), gp)
                    Case VerlaufRichtung.RechtLinks
                        e.Graphics.FillPath(New LinearGradientBrush(New Point(StringLocation.X + MeasureString(_Txt, _Font.Name, _Font.Size).Width, StringLocation.Y), StringLocation, _FontClr, _FontClr2), gp)
                    Case VerlaufRichtung.ObenUnten
                        e.Graphics.FillPath(New LinearGradientBrush(StringLocation, New Point(StringLocation.X, StringLocation.Y + MeasureString(_Txt, _Font.Name, _Font.Size).Height), _FontClr, _FontClr2), gp)
                    Case VerlaufRichtung.UntenOben
                        e.Graphics.FillPath(New LinearGradientBrush(New Point(StringLocation.X, StringLocation.Y + MeasureString(_Txt, _Font.Name, _Font.Size).Height), StringLocation, _FontClr, _FontClr2), gp)
                    Case Else
                        e.Graphics.FillPath(New LinearGradientBrush(StringLocation, New Point(StringLocation.X + MeasureString(_Txt, _Font.Name, _Font.Size).Width, StringLocation.Y), _FontClr, _FontClr2), gp)
                End Select
                ' Returns early so the plain DrawString below is skipped. Nothing follows in the
                ' handler, so no other layer is lost.
                Exit Sub
            End If

            e.Graphics.DrawString(_Txt, _Font, New SolidBrush(_FontClr), StringLocation)
        End If
    End Sub

#End Region

    ''' <summary>
    ''' Backing fields for the properties below. Their initializers are the defaults a new control
    ''' paints with.
    ''' </summary>
    Private _BFO As Color = Color.SteelBlue
    Private _BFU As Color = Color.Navy
    Private _HFO As Color = Color.DimGray
    Private _HFU As Color = Color.DarkGray
    Private _GF As Color = Color.White
    Private _TrO As Integer = 100
    Private _TrU As Integer = 40
    Private _PrA As Boolean = False
    Private _Font As New Font("Microsoft Sans Serif", 12, FontStyle.Bold)
    Private _FontClr As Color = Color.White
    Private _FontClr2 As Color = Color.White
    Private _KF As Boolean = False
    Private _FR As Boolean = True
    Private _HT As Boolean = True
    Private _CT As Boolean = False
    Private _Txt As String = ""
    ''' <summary>
    ''' Holds the GlasTheme value as an Integer so it can be used directly as a divisor in Grafik.
    ''' </summary>
    Private _TN As Integer = 1
    Private _FV As Boolean = False
    Private _FvR As VerlaufRichtung = VerlaufRichtung.LinksRechts
    ''' <summary>
    ''' _MB is the current block width, which Timer2_Tick narrows. _MB2 keeps the configured width,
    ''' which MarqueeBreite returns and which restores _MB.
    ''' </summary>
    Private _MB As Integer = 50
    Private _MB2 As Integer = 50
    ''' <summary>
    ''' Starts one block width left of the origin, so the first frame shows the block entering from
    ''' hidden. _MB is declared earlier, so this reads its 50.
    ''' </summary>
    Private xOffset As Integer = -_MB

#Region "Eigenschaften"

    ''' <summary>
    ''' Zero or negative input falls back to 50. Both fields are set, so a new width takes effect
    ''' even in the middle of a sweep.
    ''' </summary>
    <Category("PB"), Description("Die Breite des Marquee")> _
    Public Property MarqueeBreite As Integer
        Get
            Return _MB2
        End Get
        Set(value As Integer)
            If value <= 0 Then
                _MB = 50
                _MB2 = 50
            Else
                _MB = value
                _MB2 = value
            End If
        End Set
    End Property

    <Category("PB"), Description("Die Richtung des Farbverlaufs"), DefaultValue(0)> _
    Public Property FarbverlaufRichtung() As VerlaufRichtung
        Get
            Return _FvR
        End Get
        Set(ByVal value As VerlaufRichtung)
            _FvR = value
        End Set
    End Property

    ''' <summary>
    ''' Turning gradient text on clears Komplementaer. Turning it off changes no other flag.
    ''' </summary>
    <Category("PB"), Description("Ermöglicht einen Farbverlauf des Textes, deaktiviert Komplementaer"), DefaultValue(False)> _
    Public Property Farbverlauf() As Boolean
        Get
            Return _FV
        End Get
        Set(ByVal value As Boolean)
            _FV = value
            If _FV = True Then _KF = False
        End Set
    End Property

    <Category("PB"), Description("Bestimmt das Theme des Glaseffekts der ProgressBar"), DefaultValue(1)> _
    Public Property GlasTheme As GlassTheme
        Get
            ' The Integer in _TN is converted back to the enum on read.
            Return _TN
        End Get
        Set(value As GlassTheme)
            _TN = value
        End Set
    End Property

    ''' <summary>
    ''' Turning custom text on clears ProzentAnzeige and Komplementaer. Turning it off restores
    ''' neither.
    ''' </summary>
    <Category("PB"), Description("Ermöglicht eine Texteingabe, deaktiviert die Prozentanzeige"), DefaultValue(False)> _
    Public Property TextAnzeige As Boolean
        Get
            Return _CT
        End Get
        Set(value As Boolean)
            _CT = value
            If _CT = True Then
                _PrA = False
            End If
            If _CT = True Then _KF = False
        End Set
    End Property

    ''' <summary>
    ''' Stores the label in _Txt instead of the inherited text and repaints at once. The attributes
    ''' make it visible in the designer and serialized there.
    ''' </summary>
    <Browsable(True), EditorBrowsable(CType(-1, EditorBrowsableState)), DesignerSerializationVisibility(DesignerSerializationVisibility.Visible), Category("PB"), Description("Legt einen Text fest, der auf die ProgressBar geschrieben wird")> _
    Public Overrides Property Text As String
        Get
            Return _Txt
        End Get
        Set(value As String)
            _Txt = value
            Invalidate()
        End Set
    End Property

    ''' <summary>
    ''' When true, horizontal bars fill from the left and vertical bars from the top. Only Blocks
    ''' style reads it.
    ''' </summary>
    <Category("PB"), Description("Gibt an ob von links nach rechts befüllt wird, bzw. von oben nach unten"), DefaultValue(True)> _
    Public Property LinksNachRechts As Boolean
        Get
            Return _FR
        End Get
        Set(value As Boolean)
            _FR = value
        End Set
    End Property

    ''' <summary>
    ''' Chooses both the painting branch in Grafik and which dimension the tick handlers measure
    ''' against.
    ''' </summary>
    <Category("PB"), Description("Gibt an ob horizontal befüllt wird"), DefaultValue(True)> _
    Public Property Horizontal As Boolean
        Get
            Return _HT
        End Get
        Set(value As Boolean)
            _HT = value
        End Set
    End Property

    <Category("PB"), Description("Die obere Balkenfarbe")> _
    Public Property BalkenFarbeOben As Color
        Get
            Return _BFO
        End Get
        Set(ByVal Value As Color)
            _BFO = Value
        End Set
    End Property

    <Category("PB"), Description("Die untere Balkenfarbe")> _
    Public Property BalkenFarbeUnten As Color
        Get
            Return _BFU
        End Get
        Set(ByVal Value As Color)
            _BFU = Value
        End Set
    End Property

    <Category("PB"), Description("Die obere Hintergrundfarbe")> _
    Public Property HintergrundFarbeOben As Color
        Get
            Return _HFO
        End Get
        Set(ByVal Value As Color)
            _HFO = Value
        End Set
    End Property

    <Category("PB"), Description("Die untere Hintergrundfarbe")> _
    Public Property HintergrundFarbeUnten As Color
        Get
            Return _HFU
        End Get
        Set(ByVal Value As Color)
            _HFU = Value
        End Set
    End Property

    <Category("PB"), Description("Die Glasfarbe")> _
    Public Property GlassFarbe As Color
        Get
            Return _GF
        End Get
        Set(ByVal Value As Color)
            _GF = Value
        End Set
    End Property

    <Category("PB"), Description("Die Glastransparenz oben"), DefaultValue(100)> _
    Public Property GlassTransparenzOben As Integer
        Get
            Return _TrO
        End Get
        Set(ByVal Value As Integer)
            ' Clamped because the value becomes the alpha argument of Color.FromArgb in Grafik,
            ' which accepts only 0 to 255.
            If Value < 0 Then
                Value = 0
            ElseIf Value > 255 Then
                Value = 255
            End If
            _TrO = Value
        End Set
    End Property

    <Category("PB"), Description("Die Glastransparenz unten"), DefaultValue(40)> _
    Public Property GlassTransparenzUnten As Integer
        Get
            Return _TrU
        End Get
        Set(ByVal Value As Integer)
            If Value < 0 Then
                Value = 0
            ElseIf Value > 255 Then
                Value = 255
            End If
            _TrU = Value
        End Set
    End Property

    ''' <summary>
    ''' Turning it on clears TextAnzeige. Komplementaer matters only while this is true.
    ''' </summary>
    <Category("PB"), Description("Prozentangabe anzeigen, deaktiviert Textanzeige"), DefaultValue(False)> _
    Public Property ProzentAnzeige As Boolean
        Get
            Return _PrA
        End Get
        Set(value As Boolean)
            _PrA = value
            If _PrA = True Then
                _CT = False
            End If
        End Set
    End Property

    ''' <summary>
    ''' Shared by the percentage and the custom text. MeasureString builds a separate font from only
    ''' its name and size.
    ''' </summary>
    <Category("PB"), Description("Prozentangabe Schrift")> _
    Public Property ProzentFont As Font
        Get
            Return _Font
        End Get
        Set(ByVal value As Font)
            _Font = value
        End Set
    End Property

    ''' <summary>
    ''' Used only as the end color of the text gradient.
    ''' </summary>
    <Category("PB"), Description("Schriftfarbe 2 für Farbverlauf")> _
    Public Property ProzentFontClr2 As Color
        Get
            Return _FontClr2
        End Get
        Set(ByVal Value As Color)
            _FontClr2 = Value
        End Set
    End Property

    ''' <summary>
    ''' Brush color for plain percentage and custom text, and the start color of the text gradient.
    ''' </summary>
    <Category("PB"), Description("Schriftfarbe")> _
    Public Property ProzentFontClr As Color
        Get
            Return _FontClr
        End Get
        Set(ByVal Value As Color)
            _FontClr = Value
        End Set
    End Property

    ''' <summary>
    ''' Turning it on forces the percentage on and turns off custom text and gradient text, so only
    ''' one text mode stays active.
    ''' </summary>
    <Category("PB"), Description("Prozentangabe Schriftfarbe Komplementär"), DefaultValue(False)> _
    Public Property Komplementaer As Boolean
        Get
            Return _KF
        End Get
        Set(ByVal Value As Boolean)
            _KF = Value
            If _KF = True Then
                _PrA = True
                _CT = False
                _FV = False
            End If
        End Set
    End Property

#End Region

#Region "Geerbte eigenschaften"

    ''' <summary>
    ''' Shadows the base property so that both timer intervals follow it. Both timers tick at this
    ''' rate in milliseconds.
    ''' </summary>
    Public Overloads Property MarqueeAnimationSpeed As Integer
        Get
            Return MyBase.MarqueeAnimationSpeed
        End Get
        Set(value As Integer)
            MyBase.MarqueeAnimationSpeed = value
            timer1.Interval = value
            timer2.Interval = value
        End Set
    End Property


    ''' <summary>
    ''' Only Continuous and Marquee start a timer, and each starts just the timer its animation
    ''' needs, stopping the other.
    ''' </summary>
    Public Overloads Property Style As ProgressBarStyle
        Get
            Return MyBase.Style
        End Get
        Set(value As ProgressBarStyle)
            MyBase.Style = value
            If MyBase.Style = ProgressBarStyle.Blocks Then
                timer1.Stop()
                timer2.Stop()
            ElseIf MyBase.Style = ProgressBarStyle.Continuous Then
                timer1.Stop()
                timer2.Start()
            Else
                ' The marquee block takes the configured width, not that of a narrowed highlight.
                _MB = _MB2
                timer1.Start()
                timer2.Stop()
            End If
        End Set
    End Property

    ''' <summary>
    ''' Hidden from the property grid because Grafik paints with its own color fields and not these.
    ''' </summary>
    <Browsable(False)> _
    <EditorBrowsable(EditorBrowsableState.Always)> _
    Public Overrides Property ForeColor As Color
        Get
            Return MyBase.ForeColor
        End Get
        Set(ByVal value As Color)
            MyBase.ForeColor = value
        End Set
    End Property

    <Browsable(False), EditorBrowsable(EditorBrowsableState.Always)> _
    Public Overrides Property BackColor As Color
        Get
            Return MyBase.BackColor
        End Get
        Set(ByVal value As Color)
            MyBase.BackColor = value
        End Set
    End Property

#End Region

#Region "Funktionen"

    ''' <summary>
    ''' Subtracts each channel from 255 and takes the absolute value, which gives 255 minus the
    ''' channel, with full alpha. For example, (0, 0, 128) becomes (255, 255, 127).
    ''' </summary>
    Private Function KomplementaerFarbe(clr As Color) As Color
        Dim b, g, r As Integer
        r = clr.R
        g = clr.G
        b = clr.B
        Dim rkf, gkf, bkf As Integer
        rkf = r - 255 : gkf = g - 255 : bkf = b - 255
        If rkf < 0 Then rkf = rkf * -1
        If gkf < 0 Then gkf = gkf * -1
        If bkf < 0 Then bkf = bkf * -1
        Return Color.FromArgb(rkf, gkf, bkf)
    End Function

    ''' <summary>
    ''' Measures text without a visible surface and returns the size in pixels for the centering in
    ''' Grafik.
    ''' </summary>
    Private Function MeasureString(ByVal Text As String, ByVal FontName As String, ByVal FontSize As Single) As SizeF
        Dim fFont As New Font(FontName, FontSize)
        ' A 1×1 bitmap only provides a Graphics for measuring. All three are disposed before returning.
        Dim bmp As New Bitmap(1, 1)
        Dim g As Graphics = Graphics.FromImage(bmp)
        Dim sizef As SizeF = g.MeasureString(Text, fFont)
        fFont.Dispose()
        g.Dispose()
        bmp.Dispose()
        Return sizef
    End Function

#End Region

    ''' <summary>
    ''' UserPaint makes the Paint event, which Grafik handles, draw the control. Both timers start
    ''' disabled with the base animation speed, and only the Style setter starts them.
    ''' </summary>
    Sub New()
        SetStyle(ControlStyles.UserPaint, True) 'Own Painting Process
        SetStyle(ControlStyles.DoubleBuffer, True) 'Double Buffer
        SetStyle(ControlStyles.SupportsTransparentBackColor, True)
        timer1.Enabled = False
        timer1.Interval = MyBase.MarqueeAnimationSpeed
        AddHandler timer1.Tick, AddressOf Timer1_Tick

        timer2.Enabled = False
        timer2.Interval = MyBase.MarqueeAnimationSpeed
        AddHandler timer2.Tick, AddressOf Timer2_Tick
    End Sub

    ''' <summary>
    ''' Both timers are disposed only when disposing is true, before the base control releases its
    ''' own resources.
    ''' </summary>
    Protected Overrides Sub Dispose(disposing As Boolean)
        If disposing Then timer1.Dispose() : timer2.Dispose()
        MyBase.Dispose(disposing)
    End Sub


    ''' <summary>
    ''' Sets the gradient direction for custom text. 0 matches the DefaultValue declared on
    ''' FarbverlaufRichtung.
    ''' </summary>
    Public Enum VerlaufRichtung
        LinksRechts = 0
        RechtLinks = 1
        ObenUnten = 2
        UntenOben = 3
    End Enum


End Class
