Imports System.Drawing
Imports Autodesk.AutoCAD.ApplicationServices
Imports BlockPlotter
Imports Localization

''' <summary>
''' Plot Now, the batch run behind the licence check, cancel, the watchdog, resume
''' and saving.
''' </summary>
Public Class PlotTests
    ''' <summary>
    ''' Writes a drawing with a locked Frame layer, a 100 by 50 DG_TITLE_BLOCK and two model-space
    ''' inserts of it. One is at 10,20 at unit scale. The other is at 300,0 with X scale 0.5 and Y
    ''' scale 3, which gives a 50 by 150 window.
    ''' </summary>
    Private Shared Function TitleBlocks(ByVal folder As String, ByVal name As String) As String
        Return WriteDrawing(folder, name, "LAYER Frame LOCKED", "BLOCK DG_TITLE_BLOCK 0 0 100 50",
            "INSERT Model DG_TITLE_BLOCK 10 20 0", "INSERT Model DG_TITLE_BLOCK 300 0 0 0.5 3 1")
    End Function

    <Fact>
    Public Sub PlotNowStopsAtTheRefusedLicence()
        Dim folder = Reset()
        ' Host.Main loads the add-in, which activates the licence that StartTests shows refusing,
        ' so Plot Now must stop before any sheet.
        Host.Main({GetType(FrmBlockPlotter).Assembly.Location})
        Dim form = ReadyForm(TitleBlocks(folder, "a.dwg"))
        ' PerformClick does nothing on a disabled button, so the button is enabled by hand to
        ' reach the click handler.
        form.CmdPlot.Enabled = True
        ' With no answers given, Answering closes each message box the click opens with OK.
        Dim sheets = Plotted(Sub() Answering(Sub() form.CmdPlot.PerformClick()))
        Assert.Empty(sheets)
        Assert.False(File.Exists(Path.Combine(AppPath, "Erasers.txt")))
        Assert.Equal(0, Core.Application.GetSystemVariable("PSTYLEPOLICY"))
        ' After the refusal no Erasers.txt exists, PSTYLEPOLICY is still 0 and Plot Now is left
        ' enabled for another try.
        Assert.True(form.CmdPlot.Enabled)
    End Sub

    <Fact>
    Public Sub BatchRunPlotsEachOccurrenceAndFallsBackToExtents()
        Dim folder = Reset()
        Dim a = TitleBlocks(folder, "a.dwg")
        ' b.dwg holds no DG_TITLE_BLOCK, so its one sheet falls back to an Extents plot. That
        ' plot's window is the extent of the OTHER insert, 0,0 to 10,10.
        Dim b = WriteDrawing(folder, "b.dwg", "BLOCK OTHER 0 0 10 10", "INSERT Model OTHER 0 0 0")
        Dim form = ReadyForm(a, b)
        Dim sheets = Plotted(Sub() form.RunBatchPlot())
        Assert.Equal(3, sheets.Count)
        ' Documents come back lower-cased, hence ToLower on the capitalised temp folder. The
        ' window is the insert point plus the block size: 10,20 to 110,70. This wide window is
        ' expected at Degrees270 and the tall second one at Degrees000.
        Assert.Equal("PLOT document=" & a.ToLower() & "; layout=Model; device=PDF Writer.pc3; media=A3; type=Window; window=10,20,110,70; rotation=Degrees270; scale=ScaleToFit; style=monochrome.ctb", sheets(0))
        ' The second insert is scaled 0.5 by 3: 300+100*0.5=350 and 0+50*3=150.
        Assert.Contains("type=Window; window=300,0,350,150; rotation=Degrees000;", sheets(1))
        Assert.Contains("document=" & b.ToLower() & "; layout=Model;", sheets(2))
        Assert.Contains("type=Extents; window=0,0,10,10;", sheets(2))
        Dim rows = form.LstDrawings.Items.Cast(Of ListViewItem).ToList()
        ' Finished rows turn LemonChiffon and keep their order. Each tooltip carries the count, 2
        ' for a.dwg and 0 with Warning for the fallback.
        Assert.All(rows, Sub(r) Assert.Equal(Color.LemonChiffon, r.BackColor))
        Assert.Equal({a, b}, rows.Select(Function(r) r.Text))
        Assert.Equal(b & "!DG_TITLE_BLOCK!0Warning", rows(1).ToolTipText)
        Assert.Equal(StringTable.LoadString206() & a & StringTable.LoadString207() & "DG_TITLE_BLOCK" & StringTable.LoadString207() & "2", rows(0).ToolTipText)
        Dim erasers = File.ReadAllText(Path.Combine(AppPath, "Erasers.txt"))
        Assert.StartsWith("Marks File", erasers)
        Assert.EndsWith("The end:", erasers)
        ' At the end both Config files name b.dwg, Starting is back to 0, DrawingCounter and
        ' Crashed are cleared, and the start drawing is active again.
        Assert.Equal(b & "!2", ConfigValue("LastPlotted", "/DocumentElement/Blocks/FileName"))
        Assert.Equal(b, ConfigValue("NextFile", "/DocumentElement/Blocks/FileName"))
        Assert.Equal("0", ConfigValue("Questions", "/DocumentElement/Questions/Starting"))
        Assert.Equal(0, My.Settings.DrawingCounter)
        Assert.False(My.Settings.Crashed)
        Assert.Equal("Drawing1.dwg", Core.Application.DocumentManager.MdiActiveDocument.Name)
        ' Plotting the same list again, as Print does: saved, then run.
        form.SaveDrawingList()
        ' Rerunning the saved list yields the same sheets, so the end-of-run state does not make a
        ' second run skip drawings.
        Assert.Equal(sheets, Plotted(Sub() form.RunBatchPlot()))
    End Sub

    <Fact>
    Public Sub ExtentsFallbackPlotsOncePerCheckedSpace()
        Dim folder = Reset()
        ' The drawing has only LIMITS and no inserts. ReadyForm checks model space and ChkPS adds
        ' paper space, so Extents is plotted once in Model and once in Layout1.
        Dim form = ReadyForm(WriteDrawing(folder, "empty.dwg", "LIMITS 0 0 420 297"))
        form.ChkPS.Checked = True
        Dim sheets = Plotted(Sub() form.RunBatchPlot())
        Assert.Equal(2, sheets.Count)
        Assert.Contains("layout=Model;", sheets(0))
        Assert.Contains("layout=Layout1;", sheets(1))
        Assert.All(sheets, Sub(s) Assert.Contains("type=Extents;", s))
    End Sub

    <Fact>
    Public Sub BlockScaleModePlotsAtTheReferenceScale()
        Dim folder = Reset()
        Dim form = ReadyForm(WriteDrawing(folder, "scaled.dwg", "BLOCK DG_TITLE_BLOCK 0 0 10 20", "INSERT Model DG_TITLE_BLOCK 0 0 0 50 50 1"))
        ' Checking OptBlockScale opens a message box, which is answered with OK.
        Answering(Sub() form.OptBlockScale.Checked = True)
        Dim sheets = Plotted(Sub() form.RunBatchPlot())
        ' The 10 by 20 block at insert scale 50 gives a 500 by 1000 window, plotted at 1:50
        ' instead of fit-to-paper.
        Assert.Contains("window=0,0,500,1000; rotation=Degrees000; scale=1:50;", sheets.Single())
    End Sub

    <Fact>
    Public Sub MultipleBlockRunPlotsEveryCheckedBlockInBothSpaces()
        Dim folder = Reset()
        Dim form = ReadyForm(WriteDrawing(folder, "multi.dwg", "BLOCK TB1 0 0 10 10", "BLOCK TB2 0 0 20 10", "BLOCK tb3 0 0 5 5",
            "INSERT Model TB1 0 0 0", "INSERT Paper TB2 100 100 0", "INSERT Paper tb3 0 0 0"))
        form.ChkPS.Checked = True
        form.ChkLiBlocks.Items.AddRange({"TB1", "TB2", "TB3"})
        For i = 0 To 2
            form.ChkLiBlocks.SetItemChecked(i, True)
        Next
        ' The checked entry TB3 yields no sheet for the insert named tb3. Only TB1 at 0,0 and the
        ' 20 by 10 TB2 at 100,100 are plotted, and BockOccurance reads 2.
        Dim sheets = Plotted(Sub() form.RunBatchPlot())
        Assert.Equal({"0,0,10,10", "100,100,120,110"}, sheets.Select(Function(s) Field(s, "window")))
        Assert.Equal(2, My.Settings.BockOccurance)
    End Sub

    <Fact>
    Public Sub EntitiesOnALockedLayerStopNeitherPlottingNorErasing()
        Dim folder = Reset()
        Dim form = ReadyForm()
        Dim dwg = WriteDrawing(folder, "Locked.dwg", "LAYER Frame LOCKED", "BLOCK DG_TITLE_BLOCK 0 0 100 50", "BLOCK LOGO 0 0 5 5",
            "INSERT Model LOGO 0 0 0 1 1 1 Frame", "INSERT Model DG_TITLE_BLOCK 10 20 0", "INSERT Model DG_TITLE_BLOCK 300 0 0 1 1 1 Frame")
        FrmBlockPlotter.OpenADrawingFile(dwg)
        ' PlotBlockInAllSpaces works on the drawing that OpenADrawingFile made active, outside a
        ' batch run. The insert on the locked Frame layer is still plotted.
        Dim sheets = Plotted(Sub() BlockPlotting.BlockPlotUtilities.PlotBlockInAllSpaces("DG_TITLE_BLOCK"))
        Assert.Equal({"10,20,110,70", "300,0,400,50"}, sheets.Select(Function(s) Field(s, "window")))
        ' Erasing removes both DG_TITLE_BLOCK inserts, the locked one included, and the saved file
        ' keeps only LOGO.
        BlockPlotting.BlockPlotUtilities.EraseBlocksInActiveModel("DG_TITLE_BLOCK")
        form.SaveActiveDrawing()
        Assert.Equal({"INSERT Model LOGO 0 0 0 1 1 1 Frame"}, File.ReadAllLines(dwg).Where(Function(l) l.StartsWith("INSERT")))
    End Sub

    <Fact>
    Public Sub ADrawingThatCannotBeOpenedGetsItsStatusRow()
        Dim folder = Reset()
        Dim missing = Path.Combine(folder, "missing.dwg")
        ' missing.dwg is never written, so opening it fails while z.dwg still gives its two
        ' sheets.
        Dim form = ReadyForm(missing, TitleBlocks(folder, "z.dwg"))
        Dim sheets = Plotted(Sub() form.RunBatchPlot())
        Assert.Equal(2, sheets.Count)
        ' The failed row keeps its path, takes the load message as its tooltip and does not turn
        ' LemonChiffon.
        Dim row = form.LstDrawings.Items(0)
        Assert.Equal(missing, row.Text)
        Assert.StartsWith(missing & " cannot not be loaded.", row.ToolTipText)
        Assert.NotEqual(Color.LemonChiffon, row.BackColor)

        ' Multiple-block mode: the drawing the user has open is neither plotted nor discarded.
        Dim mine = TitleBlocks(folder, "Mine.dwg")
        FrmBlockPlotter.OpenADrawingFile(mine)
        Dim z = TitleBlocks(folder, "z.dwg")
        form = ReadyForm(missing, z)
        form.ChkLiBlocks.Items.Add("DG_TITLE_BLOCK", True)
        Dim said As List(Of String) = Nothing
        ' In multiple-block mode the load failure comes as a message box, worded unlike the
        ' single-block tooltip. The drawing opened beforehand stays active.
        sheets = Plotted(Sub() said = Answering(Sub() form.RunBatchPlot()))
        Assert.StartsWith(missing & " cannot be loaded.", said.Single())
        Assert.Equal({z, z}.Select(Function(d) d.ToLower()), sheets.Select(Function(s) Field(s, "document")))
        Assert.Equal(mine.ToLower(), Core.Application.DocumentManager.MdiActiveDocument.Name)
        Assert.NotEqual(Color.LemonChiffon, form.LstDrawings.Items(0).BackColor)
        Assert.Equal(z, ConfigValue("NextFile", "/DocumentElement/Blocks/FileName"))
    End Sub

    <Fact>
    Public Sub CancellingStopsBeforeTheNextDrawingAndRemovesFinishedRows()
        Dim folder = Reset()
        ' Each of the six drawings has one insert, so each finished drawing adds exactly one
        ' sheet.
        Dim drawings = Enumerable.Range(1, 6).Select(Function(i) WriteDrawing(folder, i & ".dwg", "BLOCK DG_TITLE_BLOCK 0 0 10 10", "INSERT Model DG_TITLE_BLOCK 0 0 0")).ToArray()
        Dim form = ReadyForm(drawings)
        ' The timer clicks Cancel once, as soon as two rows are LemonChiffon. Its Tick can only
        ' run while the batch run lets window messages through.
        Dim clicker As New Timer With {.Interval = 1}
        AddHandler clicker.Tick,
            Sub()
                If form.LstDrawings.Items.Cast(Of ListViewItem).Count(Function(r) r.BackColor = Color.LemonChiffon) < 2 Then Return
                clicker.Stop()
                form.CmdCancelPlot.PerformClick()
            End Sub
        clicker.Start()
        Dim said As List(Of String) = Nothing
        Dim sheets = Plotted(Sub() said = Answering(Sub() form.RunBatchPlot()))
        clicker.Dispose()
        Assert.Equal({"You have cancelled the print process. Printing Stopped. "}, said)
        ' At least three sheets are expected: two finished drawings plus the one in progress at
        ' the click. Fewer than six are expected, since the run stops before the next drawing.
        Assert.InRange(sheets.Count, 3, drawings.Length - 1)
        ' Finished rows are removed, leaving exactly the unplotted drawings in their order.
        Assert.Equal(drawings.Skip(sheets.Count), form.LstDrawings.Items.Cast(Of ListViewItem).Select(Function(i) i.Text))
        Assert.True(form.CmdPlot.Enabled)
    End Sub

    <Fact>
    Public Sub WatchdogMarksADrawingThatTakesLongerThanTheDelay()
        Dim folder = Reset()
        Dim form = ReadyForm(WriteDrawing(folder, "slow.dwg", "BLOCK DG_TITLE_BLOCK 0 0 10 10", "INSERT Model DG_TITLE_BLOCK 0 0 0"))
        ' The first window is held open 3500 ms before OK, longer than a DelayTime of 2.
        ' Afterwards Starting reads 1 and LblRestrt shows 0.
        My.Settings.DelayTime = 2
        My.Settings.PaperType = "A0"
        Answering(Sub() form.RunBatchPlot(), 3500)
        Assert.Equal("1", ConfigValue("Questions", "/DocumentElement/Questions/Starting"))
        Assert.Equal("0", form.LblRestrt.Text)
    End Sub

    <Fact>
    Public Sub StartAfterACrashResumesAfterTheDrawingInProgress()
        Dim folder = Reset()
        Dim drawings = {"a.dwg", "b.dwg", "c.dwg"}.Select(Function(n) TitleBlocks(folder, n)).ToArray()
        ' ReadyForm saves the three-drawing list. Disposing the form lets a fresh one start as it
        ' would after a crash.
        ReadyForm(drawings).Dispose()
        ' Crashed with DrawingCounter 0 marks a.dwg as in progress. c.dwg is opened first to check
        ' it stays open.
        My.Settings.Crashed = True
        My.Settings.DrawingCounter = 0
        FrmBlockPlotter.OpenADrawingFile(drawings(2))
        Dim form As New FrmBlockPlotter()
        Dim said As List(Of String) = Nothing
        ' Showing the form starts the resume. Its windows are answered Yes, OK, Yes.
        Dim sheets = Plotted(Sub() said = Answering(Sub()
                                                        form.Show()
                                                        System.Windows.Forms.Application.DoEvents()
                                                    End Sub, DialogResult.Yes, DialogResult.OK, DialogResult.Yes))
        Assert.Equal({"We've uncrashed the files for you", "are you sure?"}, said.Skip(1))
        ' a.dwg is skipped, b.dwg and c.dwg give two sheets each, and DrawingCounter ends at 3.
        Assert.Equal({drawings(1), drawings(1), drawings(2), drawings(2)}.Select(Function(d) d.ToLower()), sheets.Select(Function(s) Field(s, "document")))
        Assert.Equal("0", ConfigValue("Questions", "/DocumentElement/Questions/Starting"))
        Assert.False(My.Settings.Crashed)
        Assert.Equal(3, My.Settings.DrawingCounter)
        ' c.dwg was open before the resume, so it stays open.
        Assert.Equal(drawings(2).ToLower(), Core.Application.DocumentManager.MdiActiveDocument.Name)
    End Sub

    <Fact>
    Public Sub SaveActiveDrawingWritesTheOpenDrawingToItsPath()
        Dim folder = Reset()
        Dim dwg = TitleBlocks(folder, "Save.dwg")
        Dim form As New FrmBlockPlotter()
        ' UnlockAlllayers clears the lock on Frame in the active drawing before it is saved.
        FrmBlockPlotter.OpenADrawingFile(dwg)
        form.UnlockAlllayers()
        form.SaveActiveDrawing()
        ' The drawing is saved over its own path with no extra file. The scaled insert keeps its
        ' 0.5 and 3 scales.
        Assert.Equal({dwg}, Directory.GetFiles(folder))
        Dim saved = File.ReadAllLines(dwg)
        Assert.Contains("LAYER Frame", saved)
        Assert.Contains("INSERT Model DG_TITLE_BLOCK 300 0 0 0.5 3 1", saved)
    End Sub
End Class
