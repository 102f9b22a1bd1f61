Imports System.Net
Imports sigplusnet_vbnet_lcd15_web

' Drives Form1 as the program joins it: Start Demo, pen strokes on the pad control, Timer1 ticking under
' Application.DoEvents. What is checked is what the user sees: the pad's painted LCD and the form.
Public Class PadFlowTests
    Implements IDisposable

    Private ReadOnly form As New Form1

    Public Sub New()
        form.Show()
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        form.Close()
    End Sub

    ' The pad's painted image, one string a LCD row, "#" where it is dark.
    Private Shared Function Lcd(pad As Control) As String()
        Using image As New Bitmap(pad.Width, pad.Height)
            pad.DrawToBitmap(image, New Rectangle(Point.Empty, pad.Size))
            Return Enumerable.Range(0, 64).Select(Function(y) String.Concat(Enumerable.Range(0, 240).Select(
                Function(x) If(image.GetPixel((2 * x + 1) * pad.Width \ 480, (2 * y + 1) * pad.Height \ 128).R < 128, "#", ".")))).ToArray()
        End Using
    End Function

    ' Every LCD image the pad paints from now on, the ones shown while Form1 sleeps too.
    Private Function Frames() As List(Of String())
        Frames = New List(Of String())
        Dim seen = Frames
        AddHandler form.SigPlusNET1.Invalidated, Sub() seen.Add(Lcd(form.SigPlusNET1))
    End Function

    ' Whether the LCD shows text written at (x, y) in Form1's font: all its dark pixels are dark there.
    Private Function Shows(x As Integer, y As Integer, text As String, Optional screen As String() = Nothing) As Boolean
        Dim written As New Topaz.SigPlusNET With {.Size = form.SigPlusNET1.Size}
        written.LCDWriteString(0, 2, x, y, New Font("Arial", 9, FontStyle.Regular), text)
        Dim want = Lcd(written), seen = If(screen, Lcd(form.SigPlusNET1))
        Return Enumerable.Range(0, 64).All(Function(row) Enumerable.Range(0, 240).All(Function(col) want(row)(col) = "." OrElse seen(row)(col) = "#"))
    End Function

    ' The pen pressed at the first LCD point and dragged through the others.
    Private Sub Pen(ParamArray points As Point())
        For i = 0 To points.Length - 1
            Dim e As New MouseEventArgs(MouseButtons.Left, 1, (2 * points(i).X + 1) * form.SigPlusNET1.Width \ 480, (2 * points(i).Y + 1) * form.SigPlusNET1.Height \ 128, 0)
            GetType(Control).GetMethod(If(i = 0, "OnMouseDown", "OnMouseMove"), Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(form.SigPlusNET1, {e})
        Next
    End Sub

    ' Lets Timer1 tick until done holds or five seconds pass.
    Private Shared Function Pump(done As Func(Of Boolean)) As Boolean
        Dim deadline = Date.Now.AddSeconds(5)
        Do Until done() OrElse Date.Now > deadline
            Application.DoEvents()
            Threading.Thread.Sleep(10)
        Loop
        Return done()
    End Function

    Private Shared ReadOnly [Continue] As New Point(32, 47), ExitBack As New Point(205, 47), Clear As New Point(36, 12), Ok As New Point(206, 12)

    ' Start Demo, then Continue on the terms; returns the terms screen.
    Private Function BindingText() As String()
        form.cmdStart.PerformClick()
        BindingText = Lcd(form.SigPlusNET1)
        Pen([Continue])
        Assert.True(Pump(Function() Shows(200, 45, "Back")))
    End Function

    ' On to the signing strip; returns its screen before any ink.
    Private Function Signing() As String()
        BindingText()
        Pen([Continue])
        Assert.True(Pump(Function() Lcd(form.SigPlusNET1).All(Function(row) Not row.Contains("#"))))
        Return Lcd(form.SigPlusNET1)
    End Function

    ' The pad after FormClosing: tablet off, and once on again, no hot spots, ink anywhere, points kept anywhere.
    Private Sub AssertReset(tap As Point, key As Integer)
        Pen(tap)
        Assert.Equal(0, form.SigPlusNET1.NumberOfTabletPoints)
        form.SigPlusNET1.SetTabletState(1)
        Pen(tap)
        Assert.Equal(0, form.SigPlusNET1.KeyPadQueryHotSpot(key))
        form.SigPlusNET1.ClearSigWindow(1)
        Assert.Equal(1, form.SigPlusNET1.NumberOfTabletPoints)
        Assert.Equal("#"c, Lcd(form.SigPlusNET1)(tap.Y)(tap.X))
    End Sub

    <Fact>
    Public Sub StartDemoShowsTheTermsWrappedWithContinueAndExit()
        form.cmdStart.PerformClick()
        form.cmdStart.PerformClick()        ' pressed again, it fetches the graphics again and starts over
        Dim screen = Lcd(form.SigPlusNET1)
        Dim lines = Enumerable.Range(1, 39).Count(Function(y) screen(y).Contains("#") AndAlso Not screen(y - 1).Contains("#"))
        Assert.True(lines > 1, String.Join(vbLf, screen))
        Assert.All(screen, Sub(row) Assert.Equal("."c, row(239)))
        Assert.True(Shows(15, 45, "Continue") AndAlso Shows(200, 45, "Exit"))
        Pen(New Point(120, 36))
        Assert.Equal(1, form.SigPlusNET1.NumberOfTabletPoints)
    End Sub

    <Fact>
    Public Sub ContinueOnTheTermsShowsTheBindingTextWithContinueAndBack()
        Dim terms = BindingText()
        Assert.False(Shows(200, 45, "Exit"))
        Assert.True(Shows(15, 45, "Continue"))
        Assert.NotEqual(terms.Take(40), Lcd(form.SigPlusNET1).Take(40))
    End Sub

    <Fact>
    Public Sub ExitOnTheTermsResetsThePadAndCloses()
        form.cmdStart.PerformClick()
        Pen(ExitBack)
        Assert.True(Pump(Function() form.IsDisposed))
        AssertReset([Continue], 0)
    End Sub

    <Fact>
    Public Sub BackOnTheBindingTextShowsTheTermsAgain()
        Dim terms = BindingText()
        Pen(ExitBack)
        Assert.True(Pump(Function() Lcd(form.SigPlusNET1).SequenceEqual(terms)))
        Pen([Continue])
        Assert.True(Pump(Function() Shows(200, 45, "Back")))
    End Sub

    <Fact>
    Public Sub ContinueOnTheBindingTextOpensTheSigningStripThatInks()
        Signing()
        Pen(New Point(30, 30), New Point(120, 50), New Point(200, 30))
        Dim screen = Lcd(form.SigPlusNET1)
        Assert.Contains("#", screen(30).Substring(25, 10))
        Assert.Contains("#", screen(50).Substring(115, 10))
    End Sub

    <Fact>
    Public Sub ClearInTheSigningStripWipesTheInk()
        Dim blank = Signing()
        Pen(New Point(30, 30), New Point(200, 50))
        Pen(Clear)
        Assert.True(Pump(Function() Lcd(form.SigPlusNET1).SequenceEqual(blank)))
        Assert.Equal(0, form.SigPlusNET1.NumberOfTabletPoints)
    End Sub

    <Fact>
    Public Sub OkWithASignatureShowsCaptureCompleteAndCloses()
        Signing()
        Dim shown = Frames()
        Pen(New Point(30, 30), New Point(200, 50))
        Pen(Ok)
        Assert.True(Pump(Function() form.IsDisposed))
        Assert.Contains(shown, Function(screen) Shows(35, 25, "Signature capture complete.", screen))
    End Sub

    <Fact>
    Public Sub OkWithNoInkShowsPleaseAndTheStripAgain()
        Dim blank = Signing()
        Dim shown = Frames()
        Pen(Ok)
        Assert.True(Pump(Function() shown.Any(Function(screen) screen(10)(215) = "#"c)))     ' OK flashed
        Assert.False(form.IsDisposed)
        Assert.Equal(blank, Lcd(form.SigPlusNET1))
        Pen(New Point(30, 30), New Point(200, 50))
        Pen(Ok)
        Assert.True(Pump(Function() form.IsDisposed))
    End Sub

    <Fact>
    Public Sub ClosingOnTheSigningStripResetsThePad()
        Signing()
        form.Close()
        AssertReset(Ok, 3)
    End Sub

    <Fact>
    Public Sub AFailedDownloadThrowsBeforeTheTabletStarts()
        Dim proxy = WebRequest.DefaultWebProxy
        WebRequest.DefaultWebProxy = New WebProxy("http://127.0.0.1:9")     ' nothing listens there
        Try
            Assert.Throws(Of WebException)(Sub() form.cmdStart.PerformClick())
        Finally
            WebRequest.DefaultWebProxy = proxy
        End Try
        Pen(New Point(120, 36))
        Assert.Equal(0, form.SigPlusNET1.NumberOfTabletPoints)
    End Sub
End Class
