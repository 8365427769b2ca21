Imports System.Reflection

''' <summary>
''' Drives the main form end to end on one dedicated STA thread. Each test queues its body through
''' OnUiThread, which blocks the test's own thread until the body finishes and then rethrows any
''' failure. Helpers write numbered PNG sequences into fresh temp folders, load one through the
''' open-file button, and start a render while a timer presses OK on any dialogs that open. Private
''' members of frmMain are reached by reflection, and WaitFor pumps messages until an asynchronous
''' render hands the button back as "Render".
''' </summary>
Public Class FrmMainTests

    ''' <summary>
    ''' Reads a private instance field by name; if no field has that name, GetField returns Nothing
    ''' and the call fails with a null reference instead of a clear message.
    ''' </summary>
    Private Shared Function Field(form As frmMain, name As String) As Object
        Return GetType(frmMain).GetField(name, BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(form)
    End Function

    ' Mono's Windows Forms hands worker events to the first thread that used it, so every test runs on one STA thread.
    Private Shared ReadOnly work As New Concurrent.BlockingCollection(Of Action)
    ''' <summary>
    ''' The shared initializer starts the thread once, on first use of the class, so all queued test
    ''' bodies run on that same thread.
    ''' </summary>
    Private Shared ReadOnly ui As Thread = StartUiThread()

    Private Shared Function StartUiThread() As Thread
        Dim thread As New Thread(Sub()
                                     ' GetConsumingEnumerable blocks while the queue is empty and
                                     ' never ends because nothing completes the collection;
                                     ' IsBackground lets the test process exit anyway.
                                     For Each item In work.GetConsumingEnumerable()
                                         item()
                                     Next
                                 End Sub) With {.IsBackground = True}
        ' The apartment state has to be set before Start, and Windows Forms common dialogs such as
        ' the font and folder browsers need an STA thread.
        thread.SetApartmentState(ApartmentState.STA)
        thread.Start()
        Return thread
    End Function

    Private Shared Sub OnUiThread(body As Action)
        Dim failure As Exception = Nothing
        Using finished As New ManualResetEventSlim()
            work.Add(Sub()
                         ' Catching here keeps the consuming loop alive, so one failing test does
                         ' not stop later tests from running.
                         Try
                             body()
                         Catch ex As Exception
                             failure = ex
                         Finally
                             finished.Set()
                         End Try
                     End Sub)
            ' Waits with no timeout, so a body that never returns hangs the whole run.
            finished.Wait()
        End Using
        ' Rethrows on the test's thread, keeping the original exception as InnerException, so
        ' xUnit reports it against the right test.
        If failure IsNot Nothing Then Throw New Exception(failure.Message, failure)
    End Sub

    ' Runs the body with the main form shown, as the program runs it.
    Private Shared Sub WithForm(body As Action(Of frmMain))
        OnUiThread(Sub()
                       ' Disposing after the body gives every test a fresh frmMain.
                       Using form As New frmMain()
                           form.Show()
                           body(form)
                       End Using
                   End Sub)
    End Sub

    ' Presses the default button of each dialog the program opens, as a user pressing OK would.
    Private Shared Function AcceptDialogs(owner As Form) As Windows.Forms.Timer
        ' Timer ticks arrive through the message loop, so they fire only while a modal dialog's
        ' loop or DoEvents is pumping messages.
        Dim timer As New Windows.Forms.Timer With {.Interval = 300}
        AddHandler timer.Tick, Sub()
                                   ' ToList takes a snapshot because clicking OK closes the
                                   ' dialog, which would change OpenForms in the middle of the
                                   ' enumeration.
                                   For Each dialog As Form In Application.OpenForms.Cast(Of Form).ToList()
                                       ' The owner is skipped so the main form's own default
                                       ' button is never clicked.
                                       If dialog IsNot owner AndAlso dialog.AcceptButton IsNot Nothing Then dialog.AcceptButton.PerformClick()
                                   Next
                               End Sub
        timer.Start()
        ' Callers wrap this in Using, and disposing the timer stops it once the action has
        ' returned.
        Return timer
    End Function

    Private Shared Sub WaitFor(condition As Func(Of Boolean))
        Dim deadline = DateTime.Now.AddSeconds(60)
        ' DoEvents lets the UI thread keep handling messages such as render progress while it
        ' waits here on that same thread.
        Do Until condition() OrElse DateTime.Now > deadline
            Application.DoEvents()
            Thread.Sleep(20)
        Loop
        ' Checks the condition once more, so a success that arrives right at the deadline still
        ' passes.
        Assert.True(condition(), "timed out")
    End Sub

    Private Shared Function NewFolder() As String
        ' Format "N" gives 32 hex digits with no hyphens, so each call gets a new, empty folder.
        Dim dir = Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString("N"))
        Directory.CreateDirectory(dir)
        Return dir
    End Function

    ' Writes frame0001.png .. frame000N.png of the given size, each filled by paint.
    Private Shared Function MakeSequence(count As Integer, width As Integer, height As Integer, paint As Action(Of Graphics)) As String
        Dim dir = NewFolder()
        For i = 1 To count
            Using frame As New Bitmap(width, height), g = Graphics.FromImage(frame)
                paint(g)
                ' "0000" pads the number to four digits: i = 2 writes frame0002.png, the name the
                ' tests look for.
                frame.Save(Path.Combine(dir, "frame" & i.ToString("0000") & ".png"), Imaging.ImageFormat.Png)
            End Using
        Next
        Return dir
    End Function

    Private Shared Sub Load(form As frmMain, file As String)
        ' The file name is set before the click, so when the dialog is accepted it returns this
        ' path.
        form.OpenFile.FileName = file
        Using AcceptDialogs(form)
            ' The click happens inside the Using, so the accept timer is running while the modal
            ' dialog is open.
            form.btnSelectFolder.PerformClick()
        End Using
    End Sub

    ' Loads the sequence's second frame and starts rendering into a new folder, which it returns.
    Private Shared Function StartRender(form As frmMain, sequence As String) As String
        ' Starting at the second frame lets tests check that frame0001 is left out.
        Load(form, Path.Combine(sequence, "frame0002.png"))
        Dim output = NewFolder()
        ' The folder browser is preset, so pressing OK chooses the new output folder.
        form.FolderBrowser.SelectedPath = output
        Using AcceptDialogs(form)
            form.btnRender.PerformClick()
        End Using
        Return output
    End Function

    Private Shared Function Render(form As frmMain, sequence As String) As String
        Dim output = StartRender(form, sequence)
        ' The caption goes back to "Render" only when the render has finished or been cancelled.
        WaitFor(Function() form.btnRender.Text = "Render")
        Return output
    End Function

    Private Shared Sub SetResolution(form As frmMain, value As Integer)
        form.trkResolution.Value = value
        ' Setting Value in code raises no Scroll event, so OnScroll is invoked by reflection to
        ' run the form's handler as a drag would.
        GetType(TrackBar).GetMethod("OnScroll", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(form.trkResolution, {EventArgs.Empty})
    End Sub

    Private Shared Function Pixels(image As Bitmap) As List(Of Color)
        Dim all As New List(Of Color)
        For y = 0 To image.Height - 1
            For x = 0 To image.Width - 1
                ' Each pixel is rebuilt from its ARGB value, so list checks against colours made
                ' with FromArgb compare by value alone.
                all.Add(Color.FromArgb(image.GetPixel(x, y).ToArgb()))
            Next
        Next
        Return all
    End Function

    <Fact>
    Public Sub StartOpensTheMainFormWithAsciiChosen()
        Dim title As String = Nothing, chosen As Object = Nothing, asciiShown As Boolean
        OnUiThread(Sub()
                       ' Application.Run blocks until the main form closes, so a timer inside its
                       ' message loop reads the form and then closes it, which ends Run.
                       Dim timer As New Windows.Forms.Timer With {.Interval = 500}
                       AddHandler timer.Tick, Sub()
                                                  timer.Stop()
                                                  Dim main = Application.OpenForms.OfType(Of frmMain).Single()
                                                  title = main.Text
                                                  chosen = main.cmbEffect.SelectedItem
                                                  asciiShown = main.asciiSettings.Visible
                                                  main.Close()
                                              End Sub
                       timer.Start()
                       Video_Effects.My.MyProject.Application.Run(New String() {})
                   End Sub)
        Assert.Equal("Video Effects", title)
        Assert.Equal("Ascii", chosen)
        Assert.True(asciiShown)
    End Sub

    <Fact>
    Public Sub LoadGathersFramesFromTheChosenOneUntilANumberIsMissing()
        Dim sequence = MakeSequence(5, 8, 6, Sub(g) g.Clear(Color.Gray))
        ' The copy gives a file whose name does not fit the numbered pattern.
        File.Copy(Path.Combine(sequence, "frame0001.png"), Path.Combine(sequence, "clip.png"))
        WithForm(Sub(form)
                     Load(form, Path.Combine(sequence, "frame0002.png"))
                     ' Starting at frame0002 collects 0002 to 0005 and stops at 0006, the first
                     ' number with no file; frame0001 is never added.
                     Assert.Equal({"frame0002.png", "frame0003.png", "frame0004.png", "frame0005.png"},
                                  CType(Field(form, "fileList"), List(Of String)).Select(Function(f) Path.GetFileName(f)))
                     Assert.True(form.btnRender.Enabled)

                     Load(form, Path.Combine(sequence, "clip.png"))
                     Assert.False(form.btnRender.Enabled)
                 End Sub)
    End Sub

    <Fact>
    Public Sub EffectChoiceSwitchesTheSettingsPanel()
        WithForm(Sub(form)
                     form.cmbEffect.SelectedItem = "Pointillism"
                     Assert.False(form.asciiSettings.Visible)
                     form.cmbEffect.SelectedItem = "Ascii"
                     Assert.True(form.asciiSettings.Visible)
                 End Sub)
    End Sub

    <Fact>
    Public Sub ResolutionSliderIsInvertedAndClampedAtTwo()
        WithForm(Sub(form)
                     ' The asserted values fit resolution = 50 minus the slider value, raised to 2
                     ' when lower: 40 gives 10, and 50 gives 0, which becomes 2.
                     SetResolution(form, 40)
                     Assert.Equal(10, Field(form, "resolution"))
                     SetResolution(form, 50)
                     Assert.Equal(2, Field(form, "resolution"))
                 End Sub)
    End Sub

    <Fact>
    Public Sub AnalyzeImageSamplesEveryResolutionPixelsWithItsOwnIndex()
        WithForm(Sub(form)
                     SetResolution(form, 47)
                     ' Red = x*30 and green = y*50 make every pixel distinct, so each sample can
                     ' be matched to its exact source pixel.
                     Dim image As New Bitmap(7, 5)
                     For y = 0 To 4
                         For x = 0 To 6
                             image.SetPixel(x, y, Color.FromArgb(255, x * 30, y * 50, 7))
                         Next
                     Next
                     Dim samples = CType(GetType(frmMain).GetMethod("analyzeImage", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(form, {image}), Collections.IList)
                     ' With a step of 3 on a 7x5 image, x takes 0, 3, 6 and y takes 0, 3, giving
                     ' six samples in row-major order.
                     Dim expected = {New Point(0, 0), New Point(3, 0), New Point(6, 0), New Point(0, 3), New Point(3, 3), New Point(6, 3)}
                     Assert.Equal(expected.Length, samples.Count)
                     For i = 0 To expected.Length - 1
                         ' Members of the returned items are reached by late binding, since the
                         ' element type is private to the form.
                         Assert.Equal(expected(i), samples(i).location)
                         Assert.Equal(image.GetPixel(expected(i).X, expected(i).Y), samples(i).clr)
                         Assert.Equal(i, samples(i).index)
                     Next
                 End Sub)
    End Sub

    <Fact>
    Public Sub PointillismRenderSavesEachFrameAsDotsOnBlack()
        ' The left half is transparent, so its samples draw nothing and the black background shows.
        Dim sequence = MakeSequence(3, 200, 60, Sub(g) g.FillRectangle(New SolidBrush(Color.FromArgb(200, 40, 40)), 100, 0, 100, 60))
        WithForm(Sub(form)
                     form.cmbEffect.SelectedItem = "Pointillism"
                     Dim output = Render(form, sequence)
                     ' Only frames from the chosen one onward are written, and each keeps its
                     ' source file name.
                     Assert.Equal({"frame0002.png", "frame0003.png"}, Directory.GetFiles(output).Select(Function(f) Path.GetFileName(f)).OrderBy(Function(f) f))
                     Using frame As New Bitmap(Path.Combine(output, "frame0003.png"))
                         Assert.Equal(New Size(200, 60), frame.Size)
                         ' (10,30) lies in the transparent left half and (180,30) in the red right
                         ' half.
                         Assert.Equal(Color.Black.ToArgb(), frame.GetPixel(10, 30).ToArgb())
                         Assert.Equal(Color.FromArgb(200, 40, 40).ToArgb(), frame.GetPixel(180, 30).ToArgb())
                     End Using
                 End Sub)
    End Sub

    <Fact>
    Public Sub AsciiRenderSavesDarkGlyphsOnWhiteByDefault()
        Dim sequence = MakeSequence(3, 120, 60, Sub(g) g.Clear(Color.FromArgb(90, 90, 90)))
        WithForm(Sub(form)
                     Dim output = Render(form, sequence)
                     ' Two outputs, because the render starts at frame0002 of a three-frame
                     ' sequence.
                     Assert.Equal(2, Directory.GetFiles(output).Length)
                     Using frame As New Bitmap(Path.Combine(output, "frame0002.png"))
                         Dim colours = Pixels(frame)
                         Assert.Contains(Color.FromArgb(255, 255, 255), colours)
                         Assert.Contains(colours, Function(c) c.R < 60)
                         ' Colour is off by default, so every pixel, glyph or background, must be
                         ' a grey with R = G = B.
                         Assert.All(colours, Sub(c) Assert.True(c.R = c.G AndAlso c.G = c.B))
                     End Using
                 End Sub)
    End Sub

    <Fact>
    Public Sub AsciiSettingsGiveColouredGlyphsOnBlackAndTheFontDialogNamesTheFamily()
        Dim sequence = MakeSequence(2, 120, 60, Sub(g) g.Clear(Color.FromArgb(200, 40, 40)))
        WithForm(Sub(form)
                     form.chkColor.Checked = True
                     form.radBlack.Checked = True
                     Using frame As New Bitmap(Path.Combine(Render(form, sequence), "frame0002.png"))
                         Dim colours = Pixels(frame)
                         ' With colour and the black background chosen, glyphs take the source red
                         ' and no white background appears.
                         Assert.Contains(Color.FromArgb(0, 0, 0), colours)
                         Assert.Contains(Color.FromArgb(200, 40, 40), colours)
                         Assert.DoesNotContain(Color.FromArgb(255, 255, 255), colours)
                     End Using

                     Using AcceptDialogs(form)
                         form.btnFont.PerformClick()
                     End Using
                     ' The label has to change from its "Arial" default to the family the accepted
                     ' font dialog holds.
                     Assert.NotEqual("Arial", form.lblFont.Text)
                     Assert.Equal(form.FontBrowser.Font.FontFamily.Name, form.lblFont.Text)
                 End Sub)
    End Sub

    <Fact>
    Public Sub CancelStopsTheRenderBeforeTheLastFrame()
        ' Forty frames at the finest resolution make the render long enough that the cancel
        ' arrives while it is still running.
        Dim sequence = MakeSequence(40, 200, 150, Sub(g) g.Clear(Color.Gray))
        WithForm(Sub(form)
                     SetResolution(form, 50)
                     Dim output = StartRender(form, sequence)
                     ' Waiting for the first output file makes sure the render is under way before
                     ' cancelling.
                     WaitFor(Function() Directory.GetFiles(output).Length > 0)
                     Assert.Equal("Cancel", form.btnRender.Text)
                     form.btnRender.PerformClick()
                     WaitFor(Function() form.btnRender.Text = "Render")
                     ' Starting at frame0002 would give 39 files, so at most 38 shows that at
                     ' least the last frame was skipped.
                     Assert.InRange(Directory.GetFiles(output).Length, 1, 38)
                 End Sub)
    End Sub
End Class
