' Turns a numbered image sequence into stylised frames and saves each one, under its own file
' name, in a chosen output folder. Each frame is drawn either as randomly sized coloured circles
' or as font glyphs picked by brightness. Choosing one file builds the sequence by counting up its
' trailing digits. Render then starts a BackgroundWorker that, for each frame, samples a grid,
' draws into builtImage through gr, saves, reports progress and repaints the preview. The settings
' controls write plain fields that the worker reads between and during frames.
Imports System.Drawing.Drawing2D
Imports System.Threading
Imports System.ComponentModel

Public Class frmMain

    ''' <summary>
    ''' Replaced by a bitmap the size of the first frame each time Render starts, and used as the
    ''' lock object by both the worker and Preview_Paint.
    ''' </summary>
    Dim builtImage As New Bitmap(720, 486)
    ''' <summary>
    ''' Draws into builtImage; it is created in btnRender_Click, so the worker and
    ''' RunWorkerCompleted rely on Render having run first.
    ''' </summary>
    Dim gr As Graphics
    Dim RandomClass As New Random
    Dim fileList As New List(Of String)

    Dim outputDir As String
    ''' <summary>
    ''' Grid spacing in pixels for sampling, the smallest circle diameter, and one more than the
    ''' glyph font size.
    ''' </summary>
    Dim resolution As Integer = 25
    Dim bgColor As Color = Color.White
    Dim isColor As Boolean = False

    ''' <summary>
    ''' Set by btnFont_Click while the worker runs; the worker clears it and rebuilds its glyph
    ''' table before the next frame.
    ''' </summary>
    Dim bFontChanged As Boolean

    Dim currentEffect As EffectType = EffectType.Pointillism
    Dim currentFont As Font = New Font("Arial", 32, FontStyle.Bold)

    ''' <summary>
    ''' Samples of the most recently analysed frame; generatePixelList takes its count and indexes
    ''' from here.
    ''' </summary>
    Dim imagePoints As New List(Of imageData)
    Private Structure imageData
        Dim location As Point
        Dim clr As Drawing.Color
        Dim index As Integer
    End Structure
    Private Structure charData
        Dim whitePixels As Integer
        Dim chr As Char
    End Structure
    Private Enum EffectType
        Pointillism = 0
        Ascii = 1
    End Enum
    ''' <summary>
    ''' One circle to draw: its square size, and the position in imagePoints of the sample it
    ''' colours.
    ''' </summary>
    Private Structure pixel
        Dim sz As Size
        Dim index As Integer
    End Structure

    Private Sub frmMain_Load(sender As System.Object, e As System.EventArgs) Handles MyBase.Load
        ' Setting the index raises cmbEffect_SelectedIndexChanged, which sets currentEffect and
        ' the visible settings panel.
        cmbEffect.SelectedIndex = 1
    End Sub
    ''' <summary>
    ''' Draws characters 0 to 255 white on black and counts their lit pixels, keeping only
    ''' characters with at least one. It returns them sorted from fewest to most lit pixels, so a
    ''' higher index means a denser glyph.
    ''' </summary>
    Private Function analyzeFont(ByVal fnt As Font) As List(Of charData)
        Dim sampleImage As New Bitmap(32, 32)
        Dim sampleGraphics As Graphics = Graphics.FromImage(sampleImage)

        Dim filledChars As New List(Of charData)
        Dim sortedChars As New List(Of charData)

        Dim currentSample As charData
        For i = 0 To 255
            currentSample.whitePixels = 0
            currentSample.chr = Chr(i)

            sampleGraphics.Clear(Color.Black)
            sampleGraphics.DrawString(Chr(i), fnt, Brushes.White, New Point(0, 0))

            For y = 0 To sampleImage.Height - 1
                For x = 0 To sampleImage.Width - 1
                    ' Opaque black has the lowest signed ARGB value of any opaque colour, so any
                    ' pixel touched by the white glyph counts as lit.
                    If sampleImage.GetPixel(x, y).ToArgb > Color.Black.ToArgb Then
                        currentSample.whitePixels += 1
                    End If
                Next
            Next
            If currentSample.whitePixels > 0 Then
                filledChars.Add(currentSample)
            End If
        Next
        sortedChars.Clear()
        ' 32 × 32 = 1024 is the most lit pixels possible, so every kept character is moved. GoTo
        ' RESCAN restarts the scan after RemoveAt shifts the indexes, and characters with equal
        ' counts stay in character order.
        For i = 0 To sampleImage.Width * sampleImage.Height
RESCAN:
            For ix = 0 To filledChars.Count - 1
                If filledChars.Item(ix).whitePixels = i Then
                    sortedChars.Add(filledChars.Item(ix))
                    filledChars.RemoveAt(ix)
                    GoTo RESCAN
                End If
            Next
        Next
        sampleGraphics.Dispose()
        sampleImage.Dispose()
        Return sortedChars
    End Function
    ''' <summary>
    ''' Mean of the three channels as a Double from 0 to 255, for example (255, 0, 0) gives 85.
    ''' </summary>
    Private Function averageRGB(ByVal clr As Color)
        Return (CInt(clr.R) + CInt(clr.G) + CInt(clr.B)) / 3
    End Function

    ''' <summary>
    ''' The button text toggles between Render and Cancel. The first file fixes the output size and
    ''' the sample grid used to build the worker's circle list.
    ''' </summary>
    Private Sub btnRender_Click(sender As System.Object, e As System.EventArgs) Handles btnRender.Click
        If btnRender.Text = "Render" Then
            If FolderBrowser.ShowDialog = Windows.Forms.DialogResult.OK Then
                Progress.Style = ProgressBarStyle.Marquee
                outputDir = FolderBrowser.SelectedPath

                Dim sampleImage As New Bitmap(fileList.Item(0))
                builtImage = New Bitmap(sampleImage.Width, sampleImage.Height)
                gr = Graphics.FromImage(builtImage)
                imagePoints = analyzeImage(sampleImage)
                sampleImage.Dispose()
                If RenderThread.IsBusy Then
                    RenderThread.CancelAsync()
                    RenderThread.RunWorkerAsync()
                Else
                    RenderThread.RunWorkerAsync()
                End If
                btnRender.Text = "Cancel"
            End If
        Else
            RenderThread.CancelAsync()
        End If
    End Sub

    ''' <summary>
    ''' Handles one frame per pass. When it runs past the last file, indexing fileList throws, which
    ''' ends the loop.
    ''' </summary>
    Private Sub RenderThread_DoWork(sender As System.Object, e As System.ComponentModel.DoWorkEventArgs) Handles RenderThread.DoWork
        Dim currentFrame As Integer
        Try
            Dim glyphBrush As SolidBrush
            Dim asciiList As List(Of charData)
            Dim pDir As Point
            Dim pSize As Size
            Dim pOffset As Point
            Dim pIndex As Integer
            Dim imagePixels As New List(Of pixel)

            ' Built before the loop in either mode, so switching to Ascii mid-render already has a
            ' table.
            asciiList = analyzeFont(currentFont)
            If currentEffect = EffectType.Pointillism Then
                ' Built once from the first frame's grid and reused, so every frame gets the same
                ' circle sizes and drawing order.
                imagePixels = generatePixelList()
            End If

            While RenderThread.CancellationPending = False


                If bFontChanged = True Then
                    bFontChanged = False
                    asciiList = analyzeFont(currentFont)
                End If
                Thread.Sleep(10)

                Dim ipIndex As Long = 0
                Using frameImage As New Bitmap(fileList.Item(currentFrame))
                    ' Resampled every frame, so a resolution change takes effect on the next
                    ' frame.
                    imagePoints = analyzeImage(frameImage)
                End Using
                ' Keeps Preview_Paint from drawing builtImage while this frame is half-drawn.
                SyncLock builtImage
                    If imagePoints.Count > 0 Then

                        If currentEffect = EffectType.Pointillism Then
                            gr.Clear(Color.Black)
                        Else
                            gr.Clear(bgColor)
                        End If
                        gr.SmoothingMode = SmoothingMode.AntiAlias

                        Select Case currentEffect
                            Case EffectType.Pointillism
' If the grid size changed, indexing with the old circle list throws. The handler rebuilds the
' list from the new imagePoints and jumps back here. ipIndex is not reset, so drawing resumes from
' the failed position.
REDO:
                                Try
                                    Do While ipIndex <= imagePoints.Count - 1
                                        pDir = New Point(RandomClass.Next(-1, 1), RandomClass.Next(-1, 1))
                                        pSize = imagePixels.Item(ipIndex).sz
                                        ' Half the size, so the circle is centred on the sample
                                        ' point: a 30-pixel circle at (100, 50) fills from (85,
                                        ' 35).
                                        pOffset = New Point(pSize.Width / 2, pSize.Height / 2)
                                        pIndex = imagePixels.Item(ipIndex).index
                                        ipIndex += 1
                                        ' Circles are drawn in the shuffled order, so later ones
                                        ' overlap earlier ones at random.
                                        gr.FillEllipse(New SolidBrush(imagePoints.Item(pIndex).clr), New Rectangle(imagePoints.Item(pIndex).location - pOffset, pSize))
                                    Loop
                                Catch
                                    imagePixels = generatePixelList()
                                    GoTo REDO
                                End Try
                            Case EffectType.Ascii
                                For i = 0 To imagePoints.Count - 1
                                    ' In colour mode each glyph takes its sample's colour.
                                    ' Otherwise it is white on a black background and black on any
                                    ' other.
                                    If isColor = True Then
                                        glyphBrush = New SolidBrush(imagePoints.Item(i).clr)
                                    Else
                                        If bgColor = Color.Black Then
                                            glyphBrush = Brushes.White
                                        Else
                                            glyphBrush = Brushes.Black
                                        End If
                                    End If
                                    ' Keeps the glyph font size, resolution − 1, at 1 or more.
                                    If resolution < 2 Then
                                        resolution = 2
                                    End If
                                    If bgColor = Color.Black Then
                                        ' On black, brighter samples get denser glyphs. With 96
                                        ' kept glyphs, an average of 128 gives 128 × 95 / 255 ≈
                                        ' 47.7, which rounds to index 48.
                                        Dim currentAscii As charData = asciiList.Item(averageRGB(imagePoints.Item(i).clr) * ((asciiList.Count - 1) / 255))
                                        gr.DrawString(currentAscii.chr, New Font(currentFont.FontFamily, resolution - 1, currentFont.Style), glyphBrush, imagePoints.Item(i).location)
                                    Else
                                        ' On other backgrounds brightness is inverted, so dark
                                        ' samples get dense glyphs.
                                        Dim currentAscii As charData = asciiList.Item((255 - averageRGB(imagePoints.Item(i).clr)) * ((asciiList.Count - 1) / 255))
                                        gr.DrawString(currentAscii.chr, New Font(currentFont.FontFamily, resolution - 1, currentFont.Style), glyphBrush, imagePoints.Item(i).location)
                                    End If
                                Next
                        End Select
                    End If
                    builtImage.Save(IO.Path.Combine(outputDir, IO.Path.GetFileName(fileList.Item(currentFrame))))
                    currentFrame += 1
                    ' With 5 files, the first frame reports 1 / 4 × 100 = 25. The last frame
                    ' reports 125, which ProgressChanged ignores.
                    RenderThread.ReportProgress((currentFrame / (fileList.Count - 1)) * 100)
                End SyncLock
                Preview.Invalidate()

            End While
        Catch ex As Exception
            ' After the last frame, fileList.Item(currentFrame) throws, and this handler is what
            ' ends the render loop. An error before that goes on to RunWorkerCompleted.
            RenderThread.CancelAsync()
            ' Rethrows only errors raised before the end of the list, so they reach
            ' RunWorkerCompleted's e.Error.
            If currentFrame < fileList.Count Then Throw
        End Try
    End Sub
    ''' <summary>
    ''' Samples the frame every resolution pixels across and down from (0, 0). Each sample keeps its
    ''' point, that pixel's colour and its own position in the list as index.
    ''' </summary>
    Private Function analyzeImage(ByVal img As Bitmap) As List(Of imageData)
        Dim returnList As New List(Of imageData)
        Dim currentPoint As imageData

        ' A 720 × 486 frame at resolution 25 gives 29 × 20 = 580 samples, ending at x = 700 and y
        ' = 475.
        For y = 0 To img.Height - 1 Step resolution
            For x = 0 To img.Width - 1 Step resolution
                currentPoint.location = New Point(x, y)
                currentPoint.clr = img.GetPixel(x, y)
                currentPoint.index = returnList.Count
                returnList.Add(currentPoint)
            Next
        Next
        Return returnList
    End Function
    ''' <summary>
    ''' Gives each current sample a square size from resolution to 4 × resolution − 1, since the
    ''' upper bound of Next is excluded. It then shuffles the entries by removing random elements
    ''' into a new list.
    ''' </summary>
    Private Function generatePixelList() As List(Of pixel)
        Dim tempList As New List(Of pixel)
        Dim renderList As New List(Of pixel)

        Dim newPixel As pixel

        For i = 0 To imagePoints.Count - 1
            newPixel.index = imagePoints.Item(i).index
            newPixel.sz.Width = RandomClass.Next(resolution, (resolution * 4))
            newPixel.sz.Height = newPixel.sz.Width
            tempList.Add(newPixel)
        Next
        Do While tempList.Count <> 0
            Dim index As Integer = RandomClass.Next(0, tempList.Count)
            renderList.Add(tempList.Item(index))
            tempList.RemoveAt(index)
        Loop
        Return renderList
    End Function
    ''' <summary>
    ''' Stretches builtImage to the control's size under the same lock the worker holds while
    ''' drawing.
    ''' </summary>
    Private Sub Preview_Paint(sender As System.Object, e As System.Windows.Forms.PaintEventArgs) Handles Preview.Paint
        SyncLock builtImage
            e.Graphics.DrawImage(builtImage, 0, 0, Preview.Width, Preview.Height)
        End SyncLock
    End Sub

    ''' <summary>
    ''' From the chosen file it strips the extension and splits off the trailing run of digits. It
    ''' then adds files while consecutively numbered ones exist: frame0007.png gives frame0007,
    ''' frame0008 and so on, up to the first gap. Earlier numbers are not included.
    ''' </summary>
    Private Sub btnSelectFolder_Click(sender As System.Object, e As System.EventArgs) Handles btnSelectFolder.Click

        If OpenFile.ShowDialog = Windows.Forms.DialogResult.OK Then
            fileList.Clear()
            Dim startFile As String = OpenFile.FileName
            Dim extension As String = "." & startFile.Split(".")(startFile.Split(".").Length - 1)
            startFile = startFile.Substring(0, startFile.Length - extension.Length)
            Dim filenum As String
            Dim filename As String

            ' A name without trailing digits cannot be counted up, so Render stays disabled.
            If IsNumeric(startFile.Chars(startFile.Length() - 1)) Then
                Dim ix As Integer = 0
                While (IsNumeric(startFile.Chars(startFile.Length() - 1 - ix)))
                    ix += 1
                End While
                filename = startFile.Substring(0, startFile.Length - ix)
                filenum = startFile.Substring(filename.Length, ix)
                While (My.Computer.FileSystem.FileExists(filename & filenum & extension))
                    fileList.Add(filename & filenum & extension)
                    ' Pads to the original digit width; a number that outgrows it, such as 9999 +
                    ' 1, gives 10000 unpadded.
                    filenum = addZeros(CInt(filenum) + 1, ix)
                End While
                btnRender.Enabled = True
            Else
                MsgBox("Invalid Image Sequence")
                btnRender.Enabled = False
            End If
        End If
    End Sub
    ''' <summary>
    ''' Left-pads with zeros to the given length: (8, 4) gives 0008, and longer numbers are returned
    ''' unchanged.
    ''' </summary>
    Private Function addZeros(ByVal number As Integer, ByVal length As Integer) As String
        Dim returnString As String = number
        Do While returnString.Length < length
            returnString = "0" & returnString
        Loop
        Return returnString
    End Function

    Private Sub RenderThread_ProgressChanged(sender As System.Object, e As System.ComponentModel.ProgressChangedEventArgs) Handles RenderThread.ProgressChanged
        ' Only values from 0 to 100 reach the bar; overshoot from the last frames is dropped.
        If e.ProgressPercentage > -1 And e.ProgressPercentage < 101 Then
            Progress.Style = ProgressBarStyle.Blocks
            Progress.Value = e.ProgressPercentage
        End If
    End Sub

    ''' <summary>
    ''' Runs after both cancellation and a normal end; it restores the button, blanks the output
    ''' bitmap and shows any error the worker rethrew.
    ''' </summary>
    Private Sub RenderThread_RunWorkerCompleted(sender As System.Object, e As System.ComponentModel.RunWorkerCompletedEventArgs) Handles RenderThread.RunWorkerCompleted
        btnRender.Text = "Render"
        Progress.Value = 0
        gr.Clear(Color.Black)
        If e.Error IsNot Nothing Then MsgBox(e.Error.Message)
    End Sub

    Private Sub cmbEffect_SelectedIndexChanged(sender As System.Object, e As System.EventArgs) Handles cmbEffect.SelectedIndexChanged
        ' Matches on the item text; any other item leaves the current effect unchanged.
        If cmbEffect.SelectedItem = "Pointillism" Then
            currentEffect = EffectType.Pointillism
            pointillismSettings.Visible = True
            asciiSettings.Visible = False
        ElseIf cmbEffect.SelectedItem = "Ascii" Then
            currentEffect = EffectType.Ascii
            pointillismSettings.Visible = False
            asciiSettings.Visible = True
        End If
    End Sub

    Private Sub trkResolution_Scroll(sender As System.Object, e As System.EventArgs) Handles trkResolution.Scroll
        ' The slider is inverted, so moving it toward Maximum makes the grid finer. With Maximum
        ' 50, a value of 20 gives 30, and 49 or 50 gives 2.
        If trkResolution.Maximum - trkResolution.Value > 1 Then
            resolution = trkResolution.Maximum - trkResolution.Value
        Else
            resolution = 2
        End If
    End Sub

    Private Sub chkColor_CheckedChanged(sender As System.Object, e As System.EventArgs) Handles chkColor.CheckedChanged
        isColor = chkColor.Checked
    End Sub

    Private Sub radWhite_CheckedChanged(sender As System.Object, e As System.EventArgs) Handles radWhite.CheckedChanged
        If radWhite.Checked = True Then
            bgColor = Color.White
        Else
            bgColor = Color.Black
        End If
    End Sub

    ''' <summary>
    ''' While idle, the next render reads currentFont at start; while rendering, the flag makes the
    ''' worker rebuild its glyph table.
    ''' </summary>
    Private Sub btnFont_Click(sender As System.Object, e As System.EventArgs) Handles btnFont.Click
        Try
            If FontBrowser.ShowDialog = Windows.Forms.DialogResult.OK Then
                currentFont = FontBrowser.Font
                lblFont.Text = currentFont.FontFamily.Name
                If RenderThread.IsBusy Then
                    bFontChanged = True
                End If
            End If
        Catch ex As Exception
            MsgBox(ex.Message)
        End Try
    End Sub
End Class
