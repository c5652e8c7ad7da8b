Imports System.Drawing
Imports System.Windows.Forms

' One form that hosts PBProgressBars, one for each job of the control.
Module Example

    ''' <summary>
    ''' Each bar gets its place from Bounds: five 300 by 30 rows at y 10, 50, 90, 130 and 170 end at
    ''' y 200, and the vertical bar spans x 330 to 360, so all six fit inside the 370 by 210 client
    ''' area.
    ''' </summary>
    Sub Main()
        Dim f As New Form With {.Text = "PBProgressBar", .ClientSize = New Size(370, 210)}

        Dim prozent As New PBProgressBar With {.Bounds = New Rectangle(10, 10, 300, 30), .Value = 60, .ProzentAnzeige = True}

        Dim komplementaer As New PBProgressBar With {.Bounds = New Rectangle(10, 50, 300, 30), .Value = 70,
            .LinksNachRechts = False, .Komplementaer = True}

        Dim text As New PBProgressBar With {.Bounds = New Rectangle(10, 90, 300, 30), .Value = 45,
            .GlasTheme = PBProgressBar.GlassTheme.Halb, .TextAnzeige = True, .Farbverlauf = True,
            .ProzentFontClr = Color.Yellow, .ProzentFontClr2 = Color.OrangeRed, .Text = "Kopiere Dateien"}

        ' No Value is set here, so the marquee bar keeps the control's default Value.
        Dim marquee As New PBProgressBar With {.Bounds = New Rectangle(10, 130, 300, 30), .MarqueeBreite = 80,
            .MarqueeAnimationSpeed = 20, .Style = ProgressBarStyle.Marquee}

        Dim continuous As New PBProgressBar With {.Bounds = New Rectangle(10, 170, 300, 30), .Value = 80,
            .BalkenFarbeOben = Color.LimeGreen, .BalkenFarbeUnten = Color.DarkGreen,
            .MarqueeAnimationSpeed = 20, .Style = ProgressBarStyle.Continuous}

        Dim vertikal As New PBProgressBar With {.Bounds = New Rectangle(330, 10, 30, 190), .Value = 35,
            .Horizontal = False, .LinksNachRechts = False, .GlasTheme = PBProgressBar.GlassTheme.Drittel}

        ' AddRange adds all six bars to the form in a single call.
        f.Controls.AddRange({prozent, komplementaer, text, marquee, continuous, vertikal})
        ' Application.Run shows the form and blocks in its message loop until the form is closed.
        Application.Run(f)
    End Sub

End Module
