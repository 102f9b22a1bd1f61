' Stand-in for the pad control and the LCD signature pad it drives (a device, not rebuilt). The control
' paints the pad's 240 x 64 LCD; the mouse on the control is the pen.
Namespace Topaz
    Public Class SigPlusNET
        Inherits Control

        Private ReadOnly shown As New Bitmap(240, 64)       ' destination 0
        Private ReadOnly hidden As New Bitmap(240, 64)      ' destination 1
        Private ReadOnly points As New List(Of Point)
        Private ReadOnly hotSpots As New Dictionary(Of Integer, Rectangle)
        Private lcdWindow As New Rectangle(0, 0, 240, 64)
        Private sigWindow As New Rectangle(0, 0, 240, 64)
        Private tabletOn As Boolean
        Private lastPen As Point
        Private captureMode As Integer = 1
        Private compressionMode As Integer
        Private encryptionMode As Integer
        Private autoKey As New System.Text.StringBuilder

        Public Sub New()
            DoubleBuffered = True
            Draw(0, Sub(g) g.Clear(Color.White))
            Draw(1, Sub(g) g.Clear(Color.White))
        End Sub

        ' Draws on a buffer, then repaints at once when it is the shown one, as the pad's LCD changes at once.
        Private Sub Draw(dest As Integer, paint As Action(Of Graphics))
            Using g = Buffer(dest)
                paint(g)
            End Using
            If dest = 1 Then Return
            Refresh()
            If IsHandleCreated Then             ' shows the change now, while Form1 sleeps on the UI thread too
                Using g = CreateGraphics()
                    g.Flush()
                End Using
            End If
        End Sub

        ' Text is drawn and measured alike: black and white, as on the LCD.
        Private Function Buffer(dest As Integer) As Graphics
            Buffer = Graphics.FromImage(If(dest = 1, hidden, shown))
            Buffer.TextRenderingHint = Drawing.Text.TextRenderingHint.SingleBitPerPixelGridFit
        End Function

        Protected Overrides Sub OnPaint(e As PaintEventArgs)
            e.Graphics.InterpolationMode = Drawing2D.InterpolationMode.NearestNeighbor
            e.Graphics.PixelOffsetMode = Drawing2D.PixelOffsetMode.Half
            e.Graphics.DrawImage(shown, ClientRectangle)
            MyBase.OnPaint(e)
        End Sub

        Protected Overrides Sub OnMouseDown(e As MouseEventArgs)
            Pen(e, False)
            MyBase.OnMouseDown(e)
        End Sub

        Protected Overrides Sub OnMouseMove(e As MouseEventArgs)
            If e.Button = MouseButtons.Left Then Pen(e, True)
            MyBase.OnMouseMove(e)
        End Sub

        ' Adds a pen point in LCD coordinates and inks it, joined to the pen's last point while it is dragged.
        Private Sub Pen(e As MouseEventArgs, dragged As Boolean)
            If Not tabletOn Then Return
            Dim p As New Point(e.X * 240 \ Width, e.Y * 64 \ Height)
            Dim from As Point = If(dragged, lastPen, p)
            lastPen = p
            points.Add(p)
            Draw(0, Sub(g)
                        If captureMode = 2 Then g.SetClip(lcdWindow)
                        g.DrawLine(Pens.Black, from, p)
                        g.FillRectangle(Brushes.Black, p.X, p.Y, 1, 1)
                    End Sub)
        End Sub

        Public Sub SetTabletState(state As Integer)
            tabletOn = state = 1
        End Sub

        Public Sub LCDRefresh(mode As Integer, x As Integer, y As Integer, w As Integer, h As Integer)
            Dim area As Rectangle = Rectangle.Intersect(New Rectangle(x, y, w, h), New Rectangle(0, 0, 240, 64))
            Draw(0, Sub(g)
                        If mode = 0 Then g.FillRectangle(Brushes.White, area)
                        If mode = 2 Then g.DrawImage(hidden, area, area, GraphicsUnit.Pixel)
                        ' Mode 3 changes nothing in this stub. On the pad, LCDRefresh mode 3
                        ' writes the background buffer onto the shown screen transparently, as
                        ' mode 2 does opaquely.
                        If mode <> 1 Then Return
                        For px = area.Left To area.Right - 1
                            For py = area.Top To area.Bottom - 1
                                Dim c = shown.GetPixel(px, py)
                                shown.SetPixel(px, py, Color.FromArgb(255 - c.R, 255 - c.G, 255 - c.B))
                            Next
                        Next
                    End Sub)
        End Sub

        Public Sub SetTranslateBitmapEnable(enable As Boolean)
        End Sub

        Public Sub LCDSendGraphic(dest As Integer, mode As Integer, x As Integer, y As Integer, graphic As Bitmap)
            Draw(dest, Sub(g) g.DrawImage(graphic, New Rectangle(x, y, graphic.Width, graphic.Height)))
        End Sub

        Public Sub LCDWriteString(dest As Integer, mode As Integer, x As Integer, y As Integer, font As Font, text As String)
            ' The mode argument is ignored here, and text is always drawn in black. On the pad,
            ' the mode chooses among the same clear, complement, opaque and transparent writes as
            ' LCDRefresh.
            Draw(dest, Sub(g) g.DrawString(text, font, Brushes.Black, x, y))
        End Sub

        Public Function LCDStringWidth(font As Font, text As String) As Integer
            Return CInt(Math.Ceiling(Measure(font, text).Width))
        End Function

        Public Function LCDStringHeight(font As Font, text As String) As Integer
            Return CInt(Math.Ceiling(Measure(font, text).Height))
        End Function

        Private Function Measure(font As Font, text As String) As SizeF
            Using g = Buffer(0)
                Return g.MeasureString(text, font)
            End Using
        End Function

        Public Sub KeyPadAddHotSpot(key As Integer, coords As Integer, x As Integer, y As Integer, w As Integer, h As Integer)
            hotSpots(key) = New Rectangle(x, y, w, h)
        End Sub

        Public Function KeyPadQueryHotSpot(key As Integer) As Integer
            If Not hotSpots.ContainsKey(key) Then Return 0
            Return points.FindAll(Function(p) hotSpots(key).Contains(p)).Count
        End Function

        Public Sub KeyPadClearHotSpotList()
            hotSpots.Clear()
        End Sub

        Public Sub LCDSetWindow(x As Integer, y As Integer, w As Integer, h As Integer)
            lcdWindow = New Rectangle(x, y, w, h)
        End Sub

        Public Sub SetSigWindow(coords As Integer, x As Integer, y As Integer, w As Integer, h As Integer)
            sigWindow = New Rectangle(x, y, w, h)
        End Sub

        Public Sub SetLCDCaptureMode(mode As Integer)
            captureMode = mode
        End Sub

        Public Sub ClearSigWindow(location As Integer)
            points.RemoveAll(Function(p) Not sigWindow.Contains(p))
        End Sub

        Public Sub ClearTablet()
            points.Clear()
        End Sub

        Public Function NumberOfTabletPoints() As Integer
            Return points.Count
        End Function

        Public Sub SetSigCompressionMode(mode As Integer)
            compressionMode = mode
        End Sub

        Public Sub AutoKeyStart()
            autoKey.Clear()
        End Sub

        Public Sub SetAutoKeyData(data As String)
            autoKey.Append(data)
        End Sub

        ''' <summary>
        ''' This stub's body is empty, so the key text is read only when GetSigString encrypts.
        ''' SigPlusNET turns the AutoKey data into the encryption key at this call.
        ''' </summary>
        Public Sub AutoKeyFinish()
        End Sub

        Public Sub SetEncryptionMode(mode As Integer)
            encryptionMode = mode
        End Sub

        ' The points as text, deflated when compression is on, and AES-encrypted with a key hashed from the
        ' AutoKey data when encryption is on.
        Public Function GetSigString() As String
            Dim bytes = System.Text.Encoding.ASCII.GetBytes(String.Join(" ", points))
            If compressionMode > 0 Then
                Using buffer As New IO.MemoryStream
                    Using deflate As New IO.Compression.DeflateStream(buffer, IO.Compression.CompressionMode.Compress)
                        deflate.Write(bytes, 0, bytes.Length)
                    End Using
                    bytes = buffer.ToArray()
                End Using
            End If
            If encryptionMode > 0 Then
                Using aes = Security.Cryptography.Aes.Create(), sha = Security.Cryptography.SHA256.Create()
                    aes.Key = sha.ComputeHash(System.Text.Encoding.UTF8.GetBytes(autoKey.ToString()))
                    aes.IV = New Byte(15) {}
                    bytes = aes.CreateEncryptor().TransformFinalBlock(bytes, 0, bytes.Length)
                End Using
            End If
            Return Convert.ToBase64String(bytes)
        End Function
    End Class
End Namespace
