Imports BlockPlotter

''' <summary>
''' The window's settings, options, drawing list and block list.
''' </summary>
Public Class WindowTests
    <Fact>
    Public Sub LoadListsPrintersAndStylesAndRestoresTheSavedChoices()
        Reset()
        ' These choices, saved before Show, are loaded into the combo boxes. Because PS is set and
        ' MS keeps its default, only paper space is checked.
        My.Settings.PlotterName = "PDF Writer.pc3"
        My.Settings.PaperType = "A3"
        My.Settings.PlotStyle = "grayscale.ctb"
        My.Settings.PS = True
        Dim form As New FrmBlockPlotter()
        form.Show()
        ' None heads the printer list, before the pc3 plotters.
        Assert.Equal({"None", "Large Format.pc3", "PDF Writer.pc3"}, form.CboPrinters.Items.Cast(Of String))
        Assert.Equal({"grayscale.ctb", "monochrome.ctb"}, form.CboPlotStyles.Items.Cast(Of String))
        Assert.Equal("PDF Writer.pc3", form.CboPrinters.Text)
        Assert.Equal("A3", form.CboPaperSize.Text)
        Assert.Equal("grayscale.ctb", form.CboPlotStyles.Text)
        Assert.False(form.ChkMS.Checked)
        Assert.True(form.ChkPS.Checked)
    End Sub

    <Fact>
    Public Sub ChoosingAPrinterListsItsPaperSizesWithoutParenthesesAndSavesTheChoice()
        Reset()
        Dim form As New FrmBlockPlotter()
        form.Show()
        ' Choosing a printer fills its paper sizes without parentheses. Each choice is written to
        ' My.Settings at once.
        form.CboPrinters.Text = "PDF Writer.pc3"
        Assert.Equal({"A4", "A3", "Letter"}, form.CboPaperSize.Items.Cast(Of String))
        form.CboPaperSize.Text = "Letter"
        Assert.Equal("PDF Writer.pc3", My.Settings.PlotterName)
        Assert.Equal("Letter", My.Settings.PaperType)
        form.CboPlotStyles.Text = "monochrome.ctb"
        Assert.Equal("monochrome.ctb", My.Settings.PlotStyle)
    End Sub

    <Fact>
    Public Sub PlotNowIsEnabledOnlyWhenNoChoiceIsNone()
        Reset()
        Dim form As New FrmBlockPlotter()
        form.Show()
        form.CboPrinters.Text = "PDF Writer.pc3"
        form.CboPaperSize.Text = "A4"
        form.CboPlotStyles.Text = "monochrome.ctb"
        ' Plot Now needs a printer, paper and style chosen. Setting either the block name or the
        ' printer to None disables it.
        Assert.True(form.CmdPlot.Enabled)
        form.TxtBlockName.Text = "None"
        Assert.False(form.CmdPlot.Enabled)
        form.TxtBlockName.Text = "DG_TITLE_BLOCK"
        form.CboPrinters.Text = "None"
        Assert.False(form.CmdPlot.Enabled)
    End Sub

    <Fact>
    Public Sub PlotOptionsAreSaved()
        Reset()
        Dim form As New FrmBlockPlotter()
        form.Show()
        ' Fit is the default. Checking OptBlockScale opens one message and flips both settings.
        Assert.True(My.Settings.PrintBlockToFit)
        Dim said = Answering(Sub() form.OptBlockScale.Checked = True, DialogResult.OK)
        Assert.Single(said)
        Assert.True(My.Settings.PrintBlockToScale)
        Assert.False(My.Settings.PrintBlockToFit)
        ' Multiple-block mode enables the block-list frame and disables the single-block one.
        form.OptPrtintMultipleBlocks.Checked = True
        Assert.True(My.Settings.PrtintMultipleBlocks)
        Assert.True(form.FraGetBlocks.Enabled)
        Assert.False(form.FraSingleBlock.Enabled)
        form.ChkMS.Checked = True
        form.ChkPS.Checked = True
        Assert.True(My.Settings.MS AndAlso My.Settings.PS)
    End Sub

    <Fact>
    Public Sub ClearingBothSpacesBringsBackTheOneJustCleared()
        Reset()
        Dim form As New FrmBlockPlotter()
        form.Show()
        form.ChkMS.Checked = True
        ' Unchecking the only checked space opens a message and checks it again, so its setting
        ' stays true. Paper space behaves the same when it is the only one checked.
        Dim said = Answering(Sub() form.ChkMS.Checked = False, DialogResult.OK)
        Assert.Single(said)
        Assert.True(form.ChkMS.Checked)
        Assert.True(My.Settings.MS)
        form.ChkPS.Checked = True
        form.ChkMS.Checked = False
        Answering(Sub() form.ChkPS.Checked = False, DialogResult.OK)
        Assert.True(form.ChkPS.Checked)
        Assert.False(form.ChkMS.Checked)
        Assert.True(My.Settings.PS)
        Assert.False(My.Settings.MS)
    End Sub

    <Fact>
    Public Sub PickingAFolderListsItsDrawingsAndSetsTitlelessOnesAside()
        Dim folder = Reset()
        Dim first = WriteDrawing(folder, "a.dwg", "INSERT Model DG_TITLE_BLOCK 0 0 0")
        Dim nested = WriteDrawing(folder, Path.Combine("sub", "b.dwg"), "INSERT Model DG_TITLE_BLOCK 0 0 0")
        Dim titleless = WriteDrawing(folder, "c_DG_TITLE_BLOCK.dwg", "")
        WriteDrawing(folder, "notes.txt", "")
        My.Settings.TemplatePath = folder
        Dim form As New FrmBlockPlotter()
        form.Show()
        ' The four windows are answered OK, OK, No, OK in order. The second counts 3 drawings,
        ' including the subfolder's and leaving out notes.txt.
        Dim said = Answering(Sub() form.CmdBrowse.PerformClick(), DialogResult.OK, DialogResult.OK, DialogResult.No, DialogResult.OK)
        Assert.Equal("3 Drawings in the selected folder.", said(1))
        ' The empty c_DG_TITLE_BLOCK.dwg is reported as titleless and kept out of both the list
        ' and SelectedDrawings.
        Assert.Contains(titleless & " is titleless.", said(3))
        Assert.Equal({first, nested}, form.LstDrawings.Items.Cast(Of ListViewItem).Select(Function(i) i.Text))
        Assert.Equal(first & "|" & nested, ConfigValue("SelectedDrawings", "/DocumentElement/SelectedDrawings/FileName"))
        ' The picked folder is shown, CommencePrinting is cleared and Plot Now is enabled.
        Assert.Equal(folder, form.TxtFolderPath.Text)
        Assert.False(My.Settings.CommencePrinting)
        Assert.True(form.CmdPlot.Enabled)
    End Sub

    <Fact>
    Public Sub RemovingAndClearingRowsRewritesTheSavedList()
        Reset()
        Dim form As New FrmBlockPlotter()
        form.Show()
        form.LstDrawings.Items.Add("a.dwg")
        form.LstDrawings.Items.Add("b.dwg")
        form.LstDrawings.Items(0).Selected = True
        ' PerformClick ignores a disabled button, so CmdDelet is enabled by hand.
        form.CmdDelet.Enabled = True
        form.CmdDelet.PerformClick()
        ' Removing a row rewrites SelectedDrawings. Clearing empties it, disables Plot Now and
        ' sets the total to 0.
        Assert.Equal("b.dwg", ConfigValue("SelectedDrawings", "/DocumentElement/SelectedDrawings/FileName"))
        Assert.True(form.CmdClearAll.Enabled)
        form.CmdClearAll.PerformClick()
        Assert.Equal("", ConfigValue("SelectedDrawings", "/DocumentElement/SelectedDrawings/FileName"))
        Assert.False(form.CmdPlot.Enabled)
        Assert.Equal("0", form.LblTotal.Text)
    End Sub

    <Fact>
    Public Sub PickingADrawingListsTheBlocksPlacedInItsSpaces()
        Dim folder = Reset()
        Dim dwg = WriteDrawing(folder, "blocks.dwg",
            "LAYER Frame LOCKED", "BLOCK TB1 0 0 10 10", "BLOCK TB2 0 0 10 10", "BLOCK UNUSED 0 0 1 1",
            "INSERT Model TB1 0 0 0", "INSERT Paper TB2 5 5 0 1 1 1 Frame", "INSERT Model TB1 50 0 0")
        Dim form As New FrmBlockPlotter()
        form.Show()
        form.TabControl1.SelectedTab = form.TabPrintSettings
        form.OptPrtintMultipleBlocks.Checked = True
        ' The path is typed into the file dialog and opened.
        Answering(Sub() form.CmdBrowseToFile.PerformClick(), dwg, DialogResult.OK)
        ' TB1 is listed once despite two inserts, and TB2 is listed though it sits on a locked
        ' layer. UNUSED has no insert, so it is not listed. The start drawing remains active.
        Assert.Equal({"TB1", "TB2"}, form.ChkLiBlocks.Items.Cast(Of String))
        Assert.Equal(dwg, My.Settings.DrawiingPath)
        Assert.Equal("Drawing1.dwg", Autodesk.AutoCAD.ApplicationServices.Core.Application.DocumentManager.MdiActiveDocument.Name)
    End Sub

    <Fact>
    Public Sub SettingsNeverAssignedKeepTheirDefaultsThroughASave()
        Reset()
        ' A first start: no user.config yet (Mono keeps it in a folder named after the program).
        Dim saved = Path.DirectorySeparatorChar & Path.GetFileName(Reflection.Assembly.GetEntryAssembly().Location) & "_"
        ' Deleting the user.config kept under the entry program's folder makes this a first start.
        For Each config In Directory.GetFiles(Environment.GetFolderPath(Environment.SpecialFolder.LocalApplicationData), "user.config", SearchOption.AllDirectories)
            If config.Contains(saved) Then File.Delete(config)
        Next
        ' Only DelayTime is assigned before Save. The reloaded copy keeps it, and every unassigned
        ' setting keeps its default.
        Dim first As New My.MySettings()
        first.DelayTime = 20
        first.Save()
        Dim reloaded As New My.MySettings()
        Assert.Equal(20, reloaded.DelayTime)
        Assert.Equal("None", reloaded.PlotterName)
        Assert.Equal("None", reloaded.PlotStyle)
        Assert.Equal("0", reloaded.Iz)
    End Sub

    <Fact>
    Public Sub ClosingSavesTheDelay()
        Reset()
        My.Settings.DelayTime = 20
        Dim form As New FrmBlockPlotter()
        form.Show()
        ' Closing the window saves DelayTime as 55, replacing the 20 set before.
        form.CmdClose.PerformClick()
        Assert.Equal(55, My.Settings.DelayTime)
    End Sub
End Class
