Imports System.Drawing
Imports System.Windows.Forms
Imports Xunit

' Mono's Windows Forms runs every form and timer on one message loop, so the tests run one at a time.
<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' Each test builds a bar, either renders it off screen or shows it in a form and pumps the message
''' loop, then compares pixel colours. Because NewBar uses solid colours, each pixel matches exactly
''' one painted part.
''' </summary>
Public Class PBProgressBarTests

    ' Solid colours: background red, bar blue, glass lime (off unless a test sets its alpha).
    Private Shared Function NewBar(w As Integer, h As Integer, value As Integer) As PBProgressBar
        ' Both glass alphas are 0, so the glass is invisible and bar and background pixels show
        ' their plain colour unless a test raises the alpha.
        Dim pb As New PBProgressBar With {.Size = New Size(w, h), .Value = value,
            .HintergrundFarbeOben = Color.Red, .HintergrundFarbeUnten = Color.Red,
            .BalkenFarbeOben = Color.Blue, .BalkenFarbeUnten = Color.Blue, .GlassFarbe = Color.Lime,
            .GlassTransparenzOben = 0, .GlassTransparenzUnten = 0, .MarqueeAnimationSpeed = 5}
        Return pb
    End Function

    Private Shared Function Render(pb As PBProgressBar) As Bitmap
        Dim bmp As New Bitmap(pb.Width, pb.Height)
        ' DrawToBitmap paints the control into the bitmap without a shown form, so the static
        ' tests need no message loop.
        pb.DrawToBitmap(bmp, New Rectangle(0, 0, pb.Width, pb.Height))
        Return bmp
    End Function

    Private Shared Function Show(pb As PBProgressBar) As Form
        ' The client area is 20 pixels larger than the bar in each direction.
        Dim f As New Form With {.ClientSize = New Size(pb.Width + 20, pb.Height + 20)}
        f.Controls.Add(pb)
        f.Show()
        Return f
    End Function

    ' Runs only the message loop until the condition holds, 10 seconds at most.
    Private Shared Function Pump(done As Func(Of Boolean), Optional ms As Integer = 10000) As Boolean
        Dim sw = Diagnostics.Stopwatch.StartNew()
        ' The Sleep stops the loop from spinning busily; the callers' conditions each render a
        ' fresh bitmap, so every check sees the current frame.
        While Not done() AndAlso sw.ElapsedMilliseconds < ms
            Application.DoEvents()
            Threading.Thread.Sleep(5)
        End While
        ' done() is evaluated once more, so a condition that becomes true on the last pass still
        ' counts, and a timeout returns False.
        Return done()
    End Function

    Private Shared Function Clr(bmp As Bitmap, x As Integer, y As Integer) As Integer
        Return bmp.GetPixel(x, y).ToArgb()
    End Function

    ' Positions of the pixels of colour c along the middle row (horizontal) or column.
    Private Shared Function Run(bmp As Bitmap, c As Color, horizontal As Boolean) As List(Of Integer)
        Dim found As New List(Of Integer)
        For i = 0 To If(horizontal, bmp.Width, bmp.Height) - 1
            ' Integer division picks the middle line, for example row 15 of a bar 30 high.
            Dim p = If(horizontal, bmp.GetPixel(i, bmp.Height \ 2), bmp.GetPixel(bmp.Width \ 2, i))
            ' Full ARGB values are compared, so blended edge pixels do not match and are left out.
            If p.ToArgb() = c.ToArgb() Then found.Add(i)
        Next
        Return found
    End Function

    Private Shared Function Pixels(bmp As Bitmap, c As Color) As List(Of Point)
        Dim found As New List(Of Point)
        For x = 0 To bmp.Width - 1
            For y = 0 To bmp.Height - 1
                ' Every pixel is read with GetPixel, one call each.
                If bmp.GetPixel(x, y).ToArgb() = c.ToArgb() Then found.Add(New Point(x, y))
            Next
        Next
        Return found
    End Function

    <Fact>
    Sub BlocksBarPaintsBackgroundBarAndHalfGlass()
        Dim pb = NewBar(200, 30, 40)
        pb.GlassTransparenzOben = 255 : pb.GlassTransparenzUnten = 255 : pb.GlasTheme = PBProgressBar.GlassTheme.Halb
        Dim bmp = Render(pb)
        ' The glass is opaque over the top half, so x 40 is lime above and plain blue below.
        Assert.Equal(Color.Lime.ToArgb(), Clr(bmp, 40, 5))
        Assert.Equal(Color.Blue.ToArgb(), Clr(bmp, 40, 25))
        Assert.Equal(Color.Red.ToArgb(), Clr(bmp, 150, 15))
        ' Value 40 of 0..100 on a width of 200 fills 80 pixels, so x 82 lies just past the fill.
        Assert.Equal(Color.Red.ToArgb(), Clr(bmp, 82, 15))
    End Sub

    <Theory>
    <InlineData(True, True, 40, 150)>
    <InlineData(True, False, 160, 40)>
    <InlineData(False, True, 40, 150)>
    <InlineData(False, False, 160, 40)>
    Sub BarGrowsFromTheChosenEdge(horizontal As Boolean, forward As Boolean, barAt As Integer, backgroundAt As Integer)
        ' For the vertical case the sizes swap, keeping the long axis 200 pixels.
        Dim pb = NewBar(If(horizontal, 200, 30), If(horizontal, 30, 200), 40)
        ' Value 70 in the range 50..100 fills 40 %, as Value 40 in 0..100 does.
        pb.Horizontal = horizontal : pb.LinksNachRechts = forward : pb.Minimum = 50 : pb.Value = 70
        Dim bmp = Render(pb)
        ' Row or column 15 is the middle of the 30-pixel short axis.
        Dim px = Function(i As Integer) If(horizontal, Clr(bmp, i, 15), Clr(bmp, 15, i))
        Assert.Equal(Color.Blue.ToArgb(), px(barAt))
        Assert.Equal(Color.Red.ToArgb(), px(backgroundAt))
    End Sub

    <Fact>
    Sub GlassTransparencyIsClampedTo0To255()
        Dim pb = NewBar(200, 30, 40)
        pb.GlassTransparenzOben = 999 : pb.GlassTransparenzUnten = 999
        Dim bmp = Render(pb)
        ' At x 40, inside the bar, rows 0 and 29 are both expected to be glass with the default
        ' theme, so 999 must act as 255.
        Assert.Equal({Color.Lime.ToArgb(), Color.Lime.ToArgb()}, {Clr(bmp, 40, 0), Clr(bmp, 40, 29)})
        pb.GlassTransparenzOben = -5 : pb.GlassTransparenzUnten = -5
        bmp = Render(pb)
        ' −5 must act as 0: the glass disappears and the bar's blue shows.
        Assert.Equal({Color.Blue.ToArgb(), Color.Blue.ToArgb()}, {Clr(bmp, 40, 0), Clr(bmp, 40, 29)})
    End Sub

    ' MarqueeBreite 0 gives a block 50 wide, also after a Continuous highlight has narrowed.
    <Theory>
    <InlineData(True)>
    <InlineData(False)>
    Sub MarqueeBlockMovesAndWraps(horizontal As Boolean)
        Dim pb = NewBar(If(horizontal, 200, 20), If(horizontal, 20, 200), 50)
        pb.Horizontal = horizontal : pb.MarqueeBreite = 0 : pb.Style = ProgressBarStyle.Continuous
        pb.GlassTransparenzOben = 255 : pb.GlassTransparenzUnten = 255
        Dim f = Show(pb)
        Dim glass = Function() Run(Render(pb), Color.Lime, horizontal)
        ' The test first waits for a Continuous highlight narrower than 50 that does not start at
        ' 0. The later width check therefore shows that width 50 comes from MarqueeBreite 0 and is
        ' not left over. DefaultIfEmpty turns an empty frame into a failed check instead of an
        ' exception.
        Assert.True(Pump(Function() glass().Count < 50 AndAlso glass().DefaultIfEmpty(0).First() > 0), "no narrowed highlight")
        ' With the glass transparent again, only the blue marquee block is measured.
        pb.GlassTransparenzOben = 0 : pb.GlassTransparenzUnten = 0 : pb.Style = ProgressBarStyle.Marquee
        Dim block = Function() Run(Render(pb), Color.Blue, horizontal)
        Assert.True(Pump(Function() block().Count = 50), "no block 50 wide")
        ' A start beyond 120 shows that the block travelled; a start at 0 afterwards shows that it
        ' wrapped.
        Assert.True(Pump(Function() block().DefaultIfEmpty(-1).First() > 120), "the block does not move along the bar")
        Assert.True(Pump(Function() block().DefaultIfEmpty(-1).First() = 0), "the block does not wrap to the start")
        f.Close()
    End Sub

    <Fact>
    Sub ContinuousBarKeepsRepaintingOnScreen()
        Dim pb = NewBar(300, 30, 40)
        pb.MarqueeAnimationSpeed = 30 : pb.Style = ProgressBarStyle.Continuous
        Dim paints As Integer = 0
        ' Paint fires only for on-screen painting, so this counts animation frames, not
        ' DrawToBitmap calls.
        AddHandler pb.Paint, Sub() paints += 1
        Dim f = Show(pb)
        Assert.True(Pump(Function() paints >= 10), "painted " & paints & " times")
        ' Blocks stops the animation: over ten more intervals no paint comes.
        pb.Style = ProgressBarStyle.Blocks
        ' Pumping for 100 ms with a condition that is never true drains paints already queued
        ' before the count is taken.
        Pump(Function() False, 100)
        Dim after = paints
        Assert.False(Pump(Function() paints > after, 300), "still painting after Style Blocks")
        f.Close()
    End Sub

    <Theory>
    <InlineData(True)>
    <InlineData(False)>
    Sub ContinuousHighlightNarrowsIntoFillEndAndRestarts(horizontal As Boolean)
        Dim pb = NewBar(If(horizontal, 200, 20), If(horizontal, 20, 200), 50)
        pb.Horizontal = horizontal : pb.MarqueeBreite = 20 : pb.Style = ProgressBarStyle.Continuous
        ' Value 75 in the range 50..100 ends the fill at 100, as Value 50 in 0..100 does.
        pb.GlassTransparenzOben = 255 : pb.GlassTransparenzUnten = 255 : pb.Minimum = 50 : pb.Value = 75
        Dim f = Show(pb)
        Dim glass As List(Of Integer) = Nothing
        ' frame asserts on every polled frame and always returns True. A highlight beyond the fill
        ' end therefore fails the test at once from inside Pump.
        Dim frame = Function()
                        glass = Run(Render(pb), Color.Lime, horizontal)
                        Assert.True(glass.Count = 0 OrElse glass.Last() < 100, "highlight beyond the fill end")
                        Return True
                    End Function
        ' The test waits for a highlight narrower than MarqueeBreite 20 that ends on pixel 99, the
        ' last filled one.
        Assert.True(Pump(Function() frame() AndAlso glass.Count > 0 AndAlso glass.Count < 20 AndAlso glass.Last() = 99))
        ' Once the highlight is back at position 0, it has restarted.
        Assert.True(Pump(Function() frame() AndAlso glass.Count > 0 AndAlso glass.First() = 0))
        f.Close()
    End Sub

    <Fact>
    Sub PercentageIsCentredInItsColour()
        Dim pb = NewBar(200, 30, 50)
        pb.ProzentAnzeige = True : pb.ProzentFontClr = Color.Yellow
        Dim text = Pixels(Render(pb), Color.Yellow)
        Assert.NotEmpty(text)
        ' The centre of a 200 by 30 bar is (100, 15), so the yellow text's mean position must fall
        ' near it.
        Assert.InRange(text.Average(Function(p) p.X), 80, 120)
        Assert.InRange(text.Average(Function(p) p.Y), 10, 20)
    End Sub

    ' Background red complements to cyan, bar blue to yellow.
    <Theory>
    <InlineData(47, True)>
    <InlineData(48, False)>
    Sub KomplementaerTakesBackgroundUpTo47PercentElseBar(value As Integer, onBackground As Boolean)
        ' Value 50 + value in the range 50..150 is value %.
        Dim pb = NewBar(200, 30, value)
        ' Value is set last, after the range is moved, so it ends at 50 + value.
        pb.Komplementaer = True : pb.Maximum = 150 : pb.Minimum = 50 : pb.Value = 50 + value
        Dim bmp = Render(pb)
        Assert.Equal(onBackground, Pixels(bmp, Color.Cyan).Count > 0)
        Assert.Equal(Not onBackground, Pixels(bmp, Color.Yellow).Count > 0)
    End Sub

    <Fact>
    Sub CustomTextIsPaintedAndRepaintsWhenSet()
        ' Value 0 leaves the bar empty.
        Dim pb = NewBar(200, 30, 0)
        pb.TextAnzeige = True : pb.ProzentFontClr = Color.Yellow
        Dim paints As Integer = 0
        AddHandler pb.Paint, Sub() paints += 1
        Dim f = Show(pb)
        ' The test waits for the first paint, so the count taken next excludes painting on show.
        Pump(Function() paints > 0)
        Dim before = paints
        pb.Text = "Hallo"
        Assert.True(Pump(Function() paints > before), "setting Text did not repaint")
        Assert.NotEmpty(Pixels(Render(pb), Color.Yellow))
        f.Close()
    End Sub

    ' The gradient runs from ProzentFontClr (red) to ProzentFontClr2 (lime); 9 is no direction.
    <Theory>
    <InlineData(0, True, True)>
    <InlineData(1, True, False)>
    <InlineData(2, False, True)>
    <InlineData(3, False, False)>
    <InlineData(9, True, True)>
    Sub GradientTextRunsInItsDirection(direction As Integer, horizontal As Boolean, redFirst As Boolean)
        Dim pb = NewBar(200, 60, 0)
        ' A black background lets blank count the pixels that text did not touch.
        pb.HintergrundFarbeOben = Color.Black : pb.HintergrundFarbeUnten = Color.Black
        pb.TextAnzeige = True : pb.Text = "MMMM" : pb.Farbverlauf = True
        pb.FarbverlaufRichtung = direction : pb.ProzentFontClr = Color.Red : pb.ProzentFontClr2 = Color.Lime
        Dim bmp = Render(pb)
        Dim blank = Pixels(bmp, Color.Black).Count
        ' With sign 1, best finds the pixel where red most exceeds green, the reddest; with −1 it
        ' finds the greenest. It returns that pixel's X or Y along the tested axis, and ties keep
        ' the first pixel found in the x-then-y scan.
        Dim best = Function(sign As Integer)
                       Dim pt As Point, most As Integer = Integer.MinValue
                       For x = 0 To bmp.Width - 1
                           For y = 0 To bmp.Height - 1
                               Dim c = bmp.GetPixel(x, y)
                               If sign * (CInt(c.R) - c.G) > most Then most = sign * (CInt(c.R) - c.G) : pt = New Point(x, y)
                           Next
                       Next
                       Return If(horizontal, pt.X, pt.Y)
                   End Function
        Assert.True(blank < bmp.Width * bmp.Height, "no text painted")
        ' redFirst means the reddest pixel comes before the greenest along the axis; direction 9
        ' is expected to act like 0.
        Assert.Equal(redFirst, best(1) < best(-1))
    End Sub

    <Fact>
    Sub OptionsExcludeEachOther()
        Dim pb As New PBProgressBar
        ' Turning on TextAnzeige clears ProzentAnzeige, and the reverse holds too.
        pb.ProzentAnzeige = True : pb.TextAnzeige = True
        Assert.False(pb.ProzentAnzeige)
        pb.ProzentAnzeige = True
        Assert.False(pb.TextAnzeige)
        ' Komplementaer switches ProzentAnzeige on and clears TextAnzeige and Farbverlauf.
        pb.TextAnzeige = True : pb.Farbverlauf = True : pb.Komplementaer = True
        Assert.True(pb.ProzentAnzeige)
        Assert.False(pb.TextAnzeige)
        Assert.False(pb.Farbverlauf)
        ' Farbverlauf clears Komplementaer, and so does TextAnzeige below.
        pb.Farbverlauf = True
        Assert.False(pb.Komplementaer)
        pb.Komplementaer = True : pb.TextAnzeige = True
        Assert.False(pb.Komplementaer)
    End Sub

End Class
