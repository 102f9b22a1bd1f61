Imports System
Imports System.Drawing
Imports System.Net
Imports Topaz

''' <summary>
''' Drives a two-screen flow on the pad's LCD by polling hot spots from Timer1. Screen 1 shows the
''' terms with Continue and Exit. Screen 2 shows the binding text with Continue and Back. Continue
''' on screen 2 opens the signing strip, where hot spots 2 and 3 respond.
''' </summary>
Public Class Form1
    'Added a form Closing event to reset Tablet to handle forced close (Alt+F4 etc.)

    Dim sign As Bitmap
    Dim ok As Bitmap
    Dim clear As Bitmap
    Dim please As Bitmap

    Dim lcdX As Integer         ' LCD Info
    Dim lcdY As Integer         ' LCD Info
    Dim lcdSize As Integer      ' LCD Info

    ''' <summary>
    ''' Holds 1 while the terms screen is shown and 2 from the binding-text screen on. After start,
    ''' only Timer1_Tick changes it.
    ''' </summary>
    Dim screen As Integer       'Current Screen
    ''' <summary>
    ''' Both strings go to AutoKey when Okay is pressed, so they must hold exactly the text the
    ''' signer was shown.
    ''' </summary>
    Dim termsText As String     ' Autokey data member variables
    Dim bindingText As String   'Autokey data member variables

    Private Sub cmdStart_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdStart.Click
        Dim wc As New WebClient

        Dim signUrl As String = "http://www.signaturepad.example/images/Sign.bmp"
        Dim okUrl As String = "http://www.signaturepad.example/images/OK.bmp"
        Dim clearUrl As String = "http://www.signaturepad.example/images/CLEAR.bmp"
        Dim pleaseUrl As String = "http://www.signaturepad.example/images/please.bmp"

        ' The downloads run before the tablet is started, so a failed request throws here and
        ' leaves the pad untouched.
        sign = New Bitmap(New IO.MemoryStream(wc.DownloadData(signUrl)))
        ok = New Bitmap(New IO.MemoryStream(wc.DownloadData(okUrl)))
        clear = New Bitmap(New IO.MemoryStream(wc.DownloadData(clearUrl)))
        please = New Bitmap(New IO.MemoryStream(wc.DownloadData(pleaseUrl)))

        wc = Nothing


        SigPlusNET1.SetTabletState(1)       ' Start the Tablet

        ' =========DISPLAY THE LCD START SCREEN =========
        SigPlusNET1.LCDRefresh(0, 0, 0, 240, 64)    'set the background of the tablet to white(0,255,255,255)
        ' Must come before the LCDSendGraphic calls it is meant to affect.
        SigPlusNET1.SetTranslateBitmapEnable(False)   ' LCD to process the bitmap as received without additional translation
        SigPlusNET1.LCDSendGraphic(1, 2, 0, 20, sign)       'Display the Sign here graphic on the LCD
        SigPlusNET1.LCDSendGraphic(1, 2, 207, 4, ok)        'Display the okay graphic on the LCD
        SigPlusNET1.LCDSendGraphic(1, 2, 15, 4, clear)   'Display the Clear button on the LCD

        ' ================================================
        ' ============ DISPLAY THE Text ================
        lcdX = 240          'get and set the width of the Tablet's LCD screen
        lcdY = 64

        Dim i As Integer                ' generic loop counter
        Dim w As Integer, h As Integer    ' width, height of text
        Dim StrLine As String, StrOut As String     ' lines of text to display
        Dim arrWords() As String        ' array of the words in the string


        ' sample string data
        Dim myFont As New Font("Arial", 9, FontStyle.Regular)          ' font to dispaly in
        ' Changing this text changes what the signature is bound to. Keep it identical to the copy
        ' set in the Back branch of Timer1_Tick.
        termsText = "These are sample terms and conditions. Please press Continue."

        ' split the string into an array of words
        arrWords = termsText.Split(" "c)
        StrOut = ""             ' line to display
        StrLine = ""            ' current line being measured

        Dim TextY As Integer        ' Y location on screen
        TextY = 0

        ' create two strings: one current string being measured,
        ' and a string to display
        For i = 0 To arrWords.Length - 1
            ' Greedy word wrap that adds words until a line reaches lcdX pixels. Example: if
            ' "...Please" measures 230 and "...Please press" measures 250, the line ends at
            ' "Please" and "press" starts the next line. This block is repeated twice in
            ' Timer1_Tick, so keep the copies alike.
            StrLine = StrLine & arrWords(i)
            w = SigPlusNET1.LCDStringWidth(myFont, StrLine)
            ' if the current accumulated string is less than the size of the
            ' screen, store the accumulated string and attempt to add, with
            ' space another word
            If w < lcdX Then
                StrOut = StrLine
                ' The trailing space is kept in StrOut only while it still fits, so it never
                ' pushes a line past lcdX.
                StrLine = StrLine & " "
                w = SigPlusNET1.LCDStringWidth(myFont, StrLine)
                If w < lcdX Then
                    StrOut = StrLine
                End If
                ' we determined a complete line of text to display on the LCD
            Else
                ' The height of the line that overflowed sets how far TextY moves down for the
                ' next line.
                h = SigPlusNET1.LCDStringHeight(myFont, StrLine)
                SigPlusNET1.LCDWriteString(0, 2, 0, TextY, myFont, StrOut)
                StrLine = ""
                StrOut = ""
                TextY = TextY + h
                ' need to reset the counter so that the word is not missed
                ' for the next line
                i -= 1
            End If
        Next i
        ' if anything is left from the string, display it
        If StrOut <> "" Then
            ' Writes the last line, which the loop never flushes because it ends without an
            ' overflow.
            SigPlusNET1.LCDWriteString(0, 2, 0, TextY, myFont, StrOut)
        End If
        'Display the two bottom options
        SigPlusNET1.LCDWriteString(0, 2, 15, 45, myFont, "Continue")
        SigPlusNET1.LCDWriteString(0, 2, 200, 45, myFont, "Exit")


        ' ======= ADD HOT SPOTS ==========
        ' one hot spot for each button
        SigPlusNET1.KeyPadAddHotSpot(0, 1, 12, 40, 40, 15)
        ' Each hot spot box covers its label. Continue is drawn at (15,45), inside x 12 to 52 and
        ' y 40 to 55. Exit is drawn at (200,45), inside x 195 to 215.
        SigPlusNET1.KeyPadAddHotSpot(1, 1, 195, 40, 20, 15)
        SigPlusNET1.ClearTablet()

        ' A 1x1 window leaves almost no inking area, so pen strokes on the text screens do not
        ' draw. Screen 2 widens it to the signing strip.
        SigPlusNET1.LCDSetWindow(0, 0, 1, 1)
        SigPlusNET1.SetSigWindow(1, 0, 0, 1, 1)   ' tells the tablet engine the signature window within the LCDSetWindow address space

        SigPlusNET1.SetLCDCaptureMode(2)        ' Enable Mode 2
        Timer1.Enabled = True               ' start I/O processing with the tablet
        ' Setting this after the timer starts is fine, because Tick runs on the UI thread only
        ' after this handler returns.
        screen = 1                          ' screen displayed is the first one

    End Sub

    Private Sub Timer1_Tick(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles Timer1.Tick

        ' ======== Check the signature box status ========

        If SigPlusNET1.KeyPadQueryHotSpot(0) > 0 Then
            ' The timer stays off while the pad is redrawn. It is turned back on, with capture
            ' mode 2, at the end of the block.
            Timer1.Enabled = False

            ' ======== Screens ===========
            If screen = 1 Then                  'Screen #1

                SigPlusNET1.ClearSigWindow(1)       'No signature while in window
                SigPlusNET1.LCDRefresh(1, 16, 45, 50, 15)    ' refresh the hot spot area
                SigPlusNET1.ClearTablet()                 ' clear out the current tablet

                ' =========new LCD SCREEN ==========
                SigPlusNET1.LCDRefresh(0, 0, 0, 240, 64)    'set the background of the tablet to white(0,255,255,255)
                Dim i As Integer                ' generic loop counter
                Dim w As Integer, h As Integer    ' width, height of text
                Dim StrLine As String, StrOut As String     ' lines of text to display
                Dim arrWords() As String        ' array of the words in the string


                ' sample string data
                Dim myFont As New Font("Arial", 9, FontStyle.Regular)          ' font to dispaly in
                bindingText = "We'll bind the signature to all the displayed text. Please press Continue."

                ' split the string into an array of words
                arrWords = bindingText.Split(" "c)
                StrOut = ""             ' line to display
                StrLine = ""            ' current line being measured

                Dim TextY As Integer        ' Y location on screen
                TextY = 0

                ' create two strings: one current string being measured,
                ' and a string to display
                For i = 0 To arrWords.Length - 1
                    StrLine = StrLine & arrWords(i)
                    w = SigPlusNET1.LCDStringWidth(myFont, StrLine)
                    ' if the current accumulated string is less than the size of the
                    ' screen, store the accumulated string and attempt to add, with
                    ' space another word
                    If w < lcdX Then
                        StrOut = StrLine
                        StrLine = StrLine & " "
                        w = SigPlusNET1.LCDStringWidth(myFont, StrLine)
                        If w < lcdX Then
                            StrOut = StrLine
                        End If
                        ' we determined a complete line of text to display on the LCD
                    Else
                        h = SigPlusNET1.LCDStringHeight(myFont, StrLine)
                        SigPlusNET1.LCDWriteString(0, 2, 0, TextY, myFont, StrOut)
                        StrLine = ""
                        StrOut = ""
                        TextY = TextY + h
                        ' need to reset the counter so that the word is not missed
                        ' for the next line
                        i -= 1
                    End If
                Next i
                ' if anything is left from the string, display it
                If StrOut <> "" Then
                    SigPlusNET1.LCDWriteString(0, 2, 0, TextY, myFont, StrOut)
                End If

                ' Display the two bottom options
                SigPlusNET1.LCDWriteString(0, 2, 15, 45, myFont, "Continue")
                SigPlusNET1.LCDWriteString(0, 2, 200, 45, myFont, "Back")

                ' Hot spots 0 and 1 stay in place, so the same two boxes act as Continue and Back
                ' here.
                screen = 2                 ' move to the next screen

            ElseIf screen = 2 Then              'Screen #2

                ' Reached by Continue on screen 2. screen stays 2, and once hot spots 0 and 1 are
                ' removed, only 2 and 3 respond from then on.
                SigPlusNET1.ClearSigWindow(1)       'No signature while in window
                SigPlusNET1.LCDRefresh(1, 16, 45, 50, 15)    ' refresh the hot spot area
                SigPlusNET1.LCDRefresh(2, 0, 0, 240, 64)    'set the background of the tablet to white(0,255,255,255)
                SigPlusNET1.ClearTablet()                 ' clear out the current tablet

                ' Clear out current hot spot list
                SigPlusNET1.KeyPadClearHotSpotList()

                ' ======= Sign here button ================
                SigPlusNET1.KeyPadAddHotSpot(2, 1, 10, 5, 53, 17)

                ' =======  Okay Button ==================
                SigPlusNET1.KeyPadAddHotSpot(3, 1, 197, 5, 19, 17)

                ' ====== Setting up the signature Window on the LCD Screen ======

                SigPlusNET1.LCDSetWindow(0, 22, 238, 40)
                ' The strip starts where the button hot spots end (y 5 + 17 = 22). Hot spot 2 (x
                ' 10 to 63) sits over the Clear graphic drawn at (15,4), and hot spot 3 (x 197 to
                ' 216) sits over OK at (207,4).
                SigPlusNET1.SetSigWindow(1, 0, 22, 240, 40)          ' tells the tablet engine the signature window within the LCDSetWindow address space

            End If

            '======== Restarting Input process from screen #1 ====

            Timer1.Enabled = True  'Turn Timer back on for events to take place - in this case for LCD
            SigPlusNET1.SetLCDCaptureMode(2)   ' we need to reset LCD mode when starting back up the Timers.

        End If

        ' ======== Exit/back button status ===========

        If SigPlusNET1.KeyPadQueryHotSpot(1) > 0 Then
            Timer1.Enabled = False

            ' Box 1 is Exit on screen 1 and Back on screen 2.
            If screen = 1 Then    ' if on screen 1 then button acts as exit button.

                SigPlusNET1.ClearSigWindow(1)       'No signature while in window
                SigPlusNET1.LCDRefresh(1, 200, 45, 20, 15)    ' refresh the hot spot area
                SigPlusNET1.SetLCDCaptureMode(1)    ' reset the LCD screen 2 to be sure.
                SigPlusNET1.LCDRefresh(0, 0, 0, 240, 64)    'set the background of the tablet to white(0,255,255,255)
                ' The tablet is stopped before exit, and FormClosing repeats the reset.
                SigPlusNET1.SetTabletState(0)       'stop the Tablet too!
                Application.Exit()                  ' Close the App if the exit button is hit
                Exit Sub                            ' FormClosing has reset the pad; restart nothing

            ElseIf screen = 2 Then              'Go back to screen #1

                SigPlusNET1.ClearSigWindow(1)       'No signature while in window
                SigPlusNET1.LCDRefresh(1, 200, 45, 25, 15)     'refresh the back button hot spot
                SigPlusNET1.ClearTablet()         'Clear out the tablet as you move to the first screen
                SigPlusNET1.LCDRefresh(0, 0, 0, 240, 64)    'set the background of the tablet to white(0,255,255,255)
                ' =========Display the LCD 1 SCREEN AGAIN FOR THE FIRST TIME==========
                Dim i As Integer                ' generic loop counter
                Dim w As Integer, h As Integer    ' width, height of text
                Dim StrLine As String, StrOut As String     ' lines of text to display
                Dim arrWords() As String        ' array of the words in the string
                ' sample string data
                Dim myFont As New Font("Arial", 9, FontStyle.Regular)          ' font to dispaly in
                ' Must match the string set in cmdStart_Click so that AutoKey binds to the text
                ' shown.
                termsText = "These are sample terms and conditions. Please press Continue."
                ' split the string into an array of words
                arrWords = termsText.Split(" "c)
                StrOut = ""             ' line to display
                StrLine = ""            ' current line being measured
                Dim TextY As Integer        ' Y location on screen
                TextY = 0
                ' create two strings: one current string being measured,
                ' and a string to display
                For i = 0 To arrWords.Length - 1
                    StrLine = StrLine & arrWords(i)
                    w = SigPlusNET1.LCDStringWidth(myFont, StrLine)
                    ' if the current accumulated string is less than the size of the
                    ' screen, store the accumulated string and attempt to add, with
                    ' space another word
                    If w < lcdX Then
                        StrOut = StrLine
                        StrLine = StrLine & " "
                        w = SigPlusNET1.LCDStringWidth(myFont, StrLine)
                        If w < lcdX Then
                            StrOut = StrLine
                        End If
                        ' we determined a complete line of text to display on the LCD
                    Else
                        h = SigPlusNET1.LCDStringHeight(myFont, StrLine)
                        SigPlusNET1.LCDWriteString(0, 2, 0, TextY, myFont, StrOut)
                        StrLine = ""
                        StrOut = ""
                        TextY = TextY + h
                        ' need to reset the counter so that the word is not missed
                        ' for the next line
                        i -= 1
                    End If
                Next i
                ' if anything is left from the string, display it
                If StrOut <> "" Then
                    SigPlusNET1.LCDWriteString(0, 2, 0, TextY, myFont, StrOut)
                End If
                ' ============ Write the two buttons ===============
                SigPlusNET1.LCDWriteString(0, 2, 15, 45, myFont, "Continue")
                SigPlusNET1.LCDWriteString(0, 2, 200, 45, myFont, "Exit")

                ' ======= ADD HOT SPOTS ==========
                ' one hot spot for each button
                SigPlusNET1.KeyPadAddHotSpot(0, 1, 12, 40, 40, 15)
                SigPlusNET1.KeyPadAddHotSpot(1, 1, 195, 40, 20, 15)
                '======= end first screen again =======
                SigPlusNET1.ClearTablet()
                screen = 1

            End If

            '======== Restarting Input process from screen #2 ====

            Timer1.Enabled = True
            SigPlusNET1.SetLCDCaptureMode(2)

        End If

        ' ======== Sign here button status ========

        If SigPlusNET1.KeyPadQueryHotSpot(2) > 0 Then
            ' Sign here button was pushed, keypad returns > 0 if depressed
            SigPlusNET1.ClearSigWindow(1)       'No signature while in window
            ' Hot spot 2 wipes the collected ink and redraws the strip so the signer can start
            ' over. screen and the hot spots stay unchanged.
            Timer1.Enabled = False
            SigPlusNET1.LCDRefresh(1, 10, 0, 53, 17)    ' refresh the hot spot area
            SigPlusNET1.LCDRefresh(2, 0, 0, 240, 64)    'set the background of the tablet to white(0,255,255,255)
            SigPlusNET1.ClearTablet()           ' clear out the current tablet

            Timer1.Enabled = True
        End If

        ' ======== Okay button status ========

        If SigPlusNET1.KeyPadQueryHotSpot(3) > 0 Then
            ' Okay button was pushed.
            SigPlusNET1.ClearSigWindow(1)       'No signature while in window
            ' Reachable only after screen 2 has set bindingText and added hot spot 3, so both
            ' AutoKey strings hold the displayed text here.
            Timer1.Enabled = False
            SigPlusNET1.SetSigCompressionMode(1)       'Set the compression mode to 1.

            ' Begin sending data to tablet package
            SigPlusNET1.AutoKeyStart()
            ' Fed in display order, with the terms first.
            SigPlusNET1.SetAutoKeyData(termsText) ' tell the tablet package what the signature is bound to on the screen.
            SigPlusNET1.SetAutoKeyData(bindingText) ' tell the tablet package what the signature is bound to on the screen.
            ' End sending data to tablet package
            SigPlusNET1.AutoKeyFinish()

            ' turn encryption on MODE 2
            SigPlusNET1.SetEncryptionMode(2)

            ' Compression, AutoKey data and encryption mode are all set before this call, so the
            ' returned string is produced under them.
            Dim sigstring As String = SigPlusNET1.GetSigString

            SigPlusNET1.LCDRefresh(1, 210, 3, 14, 14)    ' refresh the hot spot area

            ' Zero points means Okay was pressed with nothing written. The pad shows the please
            ' graphic, clears, and waits on the same signing strip.
            If SigPlusNET1.NumberOfTabletPoints > 0 Then
                SigPlusNET1.LCDRefresh(0, 0, 0, 240, 64)    'set the background of the tablet to white(0,255,255,255)
                ' =========DISPLAY THE LCD INFO================
                Dim myFont As New Font("Arial", 9, FontStyle.Regular)          ' font to dispaly in
                SigPlusNET1.LCDWriteString(0, 2, 35, 25, myFont, "Signature capture complete.")
                ' Blocks the UI thread so the message stays on the LCD for 2 s before
                ' Application.Exit raises FormClosing.
                System.Threading.Thread.Sleep(2000)            ' wait for two seconds
                Application.Exit()          'Close the Sample source
            Else
                SigPlusNET1.LCDRefresh(0, 0, 0, 240, 64)    'set the background of the tablet to white(0,255,255,255)
                SigPlusNET1.LCDSendGraphic(0, 2, 4, 20, please)
                ' A blocking pause so the please graphic is seen before the strip is cleared.
                System.Threading.Thread.Sleep(750)      ' wait for .75 seconds
                SigPlusNET1.ClearTablet()                 ' clear out the current tablet
                SigPlusNET1.LCDRefresh(2, 0, 0, 240, 64)    'set the background of the tablet to white(0,255,255,255)
                SigPlusNET1.SetLCDCaptureMode(2)        ' restart the Enable Mode 2
                Timer1.Enabled = True
            End If


        End If

        SigPlusNET1.ClearSigWindow(1)
    End Sub

    ''' <summary>
    ''' Restores a full 240x64 window, clears the hot spots, and sets mode 1 and the tablet off.
    ''' This runs both on a forced close such as Alt+F4 and on Application.Exit.
    ''' </summary>
    Private Sub Form1_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        'Reset Tablet back to original configuration 
        SigPlusNET1.LCDRefresh(0, 0, 0, 240, 64)    'set the background of the tablet to white(0,255,255,255)
        SigPlusNET1.LCDSetWindow(0, 0, 240, 64)
        SigPlusNET1.SetSigWindow(1, 0, 0, 240, 64)   ' tells the tablet engine the signature window within the LCDSetWindow address space
        SigPlusNET1.KeyPadClearHotSpotList()            'Clear out the hot spot list
        SigPlusNET1.SetLCDCaptureMode(1)                'ensure reset to LCD Mode 1
        SigPlusNET1.SetTabletState(0)       'stop the Tablet
    End Sub

End Class
