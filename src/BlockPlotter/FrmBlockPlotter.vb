' Gathers AutoCAD drawing files and plot choices, then opens each drawing in turn, unlocks its
' layers, and plots either one named block or each checked block. When no occurrence is counted,
' it plots the drawing's extents instead. Drawings enter LstDrawings through the folder or file
' pickers, and SaveDrawingList copies the list, by index, into Config\SelectedDrawings.xml. Print
' checks the choices and calls RunBatchPlot, whose loop calls FillInNextDrawing, OpenADrawingFile,
' UnlockAlllayers and the BlockPlotUtilities routines for every row. Run state such as
' DrawingCounter, Crashed, CancelPrint and Count is kept in My.Settings, so a run that ends
' without clearing Crashed is resumed by the Shown handler through actOnCrash, one drawing at a
' time.
Imports System.IO
Imports System.Xml
Imports Autodesk.AutoCAD.ApplicationServices
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.PlottingServices
Imports BlockPlotting

Namespace BlockPlotter
    ''' <summary>
    ''' Fields hold only per-session data. The values a restart reads (the list position, the
    ''' current drawing, and the crash and cancel flags) are kept in My.Settings and saved right
    ''' after they are set, so an interrupted loop leaves its last recorded step on disk.
    ''' </summary>
    Public Class FrmBlockPlotter

        Public Sub New()
            ' This call is required by the Windows Form Designer.
            InitializeComponent()
            ' Load is attached here instead of through a Handles clause. It runs once for this
            ' form instance, before the Shown handler looks for an interrupted run.
            AddHandler Load, AddressOf FrmBlockPlotter_Load
        End Sub

        ''' <summary>
        ''' Lists the plot devices and style sheets, then selects the saved choices; selecting
        ''' raises the handlers that list the paper sizes and save the settings.
        ''' </summary>
        Private Sub FrmBlockPlotter_Load(sender As Object, e As EventArgs)
            ' The device list is filled before the saved choices are assigned below, so that
            ' assigning Text can match an entry and select it.
            For Each name As String In PlotSettingsValidator.Current.GetPlotDeviceList()
                CboPrinters.Items.Add(name)
            Next
            For Each name As String In PlotSettingsValidator.Current.GetPlotStyleSheetList()
                CboPlotStyles.Items.Add(name)
            Next
            ' Checking a box runs its handler, which saves both boxes, so PS is read first.
            Dim ps As Boolean = My.Settings.PS
            ChkMS.Checked = My.Settings.MS
            ChkPS.Checked = ps
            ' Assigning the plotter raises CboPrinters_SelectedIndexChanged, which rebuilds
            ' CboPaperSize for that device and restores the saved paper. The paper therefore
            ' cannot be restored before this line.
            CboPrinters.Text = My.Settings.PlotterName
            CboPlotStyles.Text = My.Settings.PlotStyle
        End Sub

        ''' <summary>
        ''' Takes the folder of the running assembly and then that folder's parent. For example,
        ''' C:\App\bin\Plot.dll gives C:\App. The Config folder, Erasers.txt and the helper
        ''' executable are all found relative to this path.
        ''' </summary>
        Public Function GetAppPath() As String
            Return IO.Path.GetDirectoryName(IO.Path.GetDirectoryName(System.Reflection.Assembly.GetExecutingAssembly().Location))
        End Function

        Private CurrentFileName As String
        ''' <summary>
        ''' Created anew for each batch or resume run. Its Elapsed event calls CancelPrinting once a
        ''' second while a drawing is being handled.
        ''' </summary>
        Private tmr As System.Timers.Timer
        Private r As New Random()
        Private MyCount As Integer = r.Next()
        ''' <summary>
        ''' Set by OpenADrawingFile. True means the drawing was already open before the call, so the
        ''' callers leave it open. False means it was opened for the run, so the callers close it
        ''' with CloseAndDiscard.
        ''' </summary>
        Private Shared IsActiveDocumentOpen As Boolean

        ''' <summary>
        ''' Asks for a folder and lists every .dwg file found beneath it. Files whose names carry
        ''' the title-block marker are reported instead of listed. It then saves the list and, if
        ''' the user agreed, starts printing.
        ''' </summary>
        Private Sub CmdBrowse_Click(sender As Object, e As EventArgs) Handles CmdBrowse.Click
            PbGetDrawings.Visible = True
            Dim stream As Stream = Nothing
            Dim MyFolderDialog As New FolderBrowserDialog()
            ' The dialog opens at the folder chosen last time, which is kept in TemplatePath.
            MyFolderDialog.SelectedPath = My.Settings.TemplatePath
            ' Collects the paths skipped because of the marker, so they can be reported once the
            ' scan ends.
            Dim dt As New ArrayList()
            Dim StartNow As Boolean = False

            If (MyFolderDialog.ShowDialog() = System.Windows.Forms.DialogResult.OK) Then
                Try
                    Dim strFolderPath As String
                    Dim ValStartCount As Integer

                    strFolderPath = MyFolderDialog.SelectedPath
                    ' The rows already listed before this scan. Progress is measured from the new
                    ' rows only: with 3 rows present, the first added row makes Count 4, and 4 - 3
                    ' - 1 sets the bar to 0.
                    ValStartCount = LstDrawings.Items.Count
                    My.Settings.TemplatePath = strFolderPath
                    My.Settings.Save()
                    TxtFolderPath.Text = strFolderPath

                    Try
                        Dim AllFiles() As String
                        ' AllDirectories includes every subfolder. On Windows the pattern matches
                        ' the extension in either case.
                        AllFiles = IO.Directory.GetFiles(MyFolderDialog.SelectedPath, "*.dwg", SearchOption.AllDirectories)
                        ' The figure counts the rows already listed as well as every file found,
                        ' marked ones included. For example, 10 files found and 4 rows present
                        ' reports 14.
                        Dim NonScannedFileCount As Integer = AllFiles.Count + LstDrawings.Items.Count
                        MsgBox(NonScannedFileCount & " Drawings in the selected folder.")

                        ' The answer is stored in CommencePrinting. Print reads it later to decide
                        ' whether to ask again before starting the helper executable.
                        If MessageBox.Show("Start Printing Now?", _
                        "Continue", MessageBoxButtons.YesNo, _
                        MessageBoxIcon.Exclamation, MessageBoxDefaultButton.Button1) = _
                            DialogResult.Yes Then
                            My.Settings.CommencePrinting = True
                            My.Settings.Save()
                            StartNow = True
                        Else
                            My.Settings.CommencePrinting = False
                            My.Settings.Save()
                        End If
                        For Each sFile In AllFiles
                            ' Drawings whose file names contain the marker are listed separately.
                            Dim sFolder As String = sFile.Substring(0, sFile.LastIndexOf(IO.Path.DirectorySeparatorChar))
                            ' The folder part and the extension are replaced, so the marker test
                            ' sees only the bare file name. For example, C:\A\DG_TITLE_BLOCK\x.dwg
                            ' becomes NoneNone\xNone... wait — it becomes None\xNone, which does
                            ' not match, so a marked folder name alone does not exclude a drawing.
                            Dim TestFile = sFile.Replace(sFolder, "None").Replace(".dwg", "None").Replace(".DWG", "None")
                            ' String.Contains compares by ordinal, so the marker must appear in
                            ' exactly this case to exclude a file.
                            If (TestFile.Contains("DG_TITLE_BLOCK")) Then
                                dt.Add(sFile)
                            Else
                                LstDrawings.Items.Add(sFile)
                                ' Maximum is the number of found files minus one, so a folder with
                                ' a single drawing gives a range of 0 to 0.
                                PbGetDrawings.Maximum = AllFiles.Count - 1
                                PbGetDrawings.Step = 1
                                PbGetDrawings.PerformStep()
                                PbGetDrawings.Update()
                                ' Value is set directly after PerformStep, so the bar shows the
                                ' count of new rows rather than the accumulated steps.
                                PbGetDrawings.Value = LstDrawings.Items.Count - ValStartCount - 1
                                Me.Refresh()
                            End If
                        Next
                        ' SaveDrawingList, which runs at the end of this handler, overwrites this
                        ' total with the final row count.
                        My.Settings.TotalDrawingCount = AllFiles.Count
                        My.Settings.Save()
                    Catch AcadEx As System.Exception When TypeOf AcadEx Is IOException OrElse TypeOf AcadEx Is UnauthorizedAccessException
                        MsgBox("Failed to find directory: " & AcadEx.Message)
                    End Try
                Catch AcadEx As Autodesk.AutoCAD.Runtime.Exception
                    MsgBox("Error: Cannote read file from disk. Original error/warning is: " & AcadEx.Message)
                Finally
                    If stream IsNot Nothing Then stream.Close()
                End Try
            End If

            ' Runs whether or not a folder was picked, so the caption and the saved list always
            ' reflect the current rows.
            FraDrawings.Text = LstDrawings.Items.Count & " Drawings"
            PbGetDrawings.Visible = False
            Me.Refresh()
            If dt.Count > 0 Then
                Dim ErrorString As String
                ErrorString = Nothing
                ' o is zero-based, so the first entry reads Drawing 0. vbCr separates the
                ' entries.
                For o = 0 To dt.Count - 1
                    ErrorString = ErrorString & "Drawing " & o & " - " & dt(o) & " is titleless." + vbCr
                Next
                MsgBox("You are attempting to aprint drawings that don't have title blocks. These are listed below " & vbCr & ErrorString, MsgBoxStyle.Information)
            End If
            ' Rewrites SelectedDrawings.xml from the list even after a cancelled pick, keeping the
            ' file's entry order equal to the row order.
            SaveDrawingList()

            ' The buttons are only switched on here. An empty list leaves them as they were.
            If LstDrawings.Items.Count > 0 Then
                CmdPlot.Enabled = True
                CmdDelet.Enabled = True
                CmdClearAll.Enabled = True
            End If

            ' Only a Yes given in this pick starts printing; a cancelled or failed pick does not.
            If StartNow = True Then
                Print()
            End If

        End Sub
        ''' <summary>
        ''' Writes each row's text as DocumentElement/SelectedDrawings/FileName, the same path that
        ''' FillInNextDrawing and the Shown handler read back by index. Entry n in the file is
        ''' therefore row n at the time of saving.
        ''' </summary>
        Public Sub SaveDrawingList()
            Dim FileName As String = "SelectedDrawings"
            ' The writer replaces any existing file. With Nothing as the encoding, XmlTextWriter
            ' writes UTF-8.
            Dim xmlWriter As XmlTextWriter = New XmlTextWriter(GetAppPath() & "\Config\" & FileName & ".xml", Nothing)
            xmlWriter.WriteStartDocument(True)
            xmlWriter.Formatting = Formatting.Indented
            xmlWriter.Indentation = 2
            ' Header
            xmlWriter.WriteComment("User Settings for " & FileName)
            xmlWriter.WriteStartElement("DocumentElement")

            ' One element per listed drawing.
            For Each item As ListViewItem In LstDrawings.Items
                xmlWriter.WriteStartElement(FileName)
                xmlWriter.WriteStartElement("FileName")
                xmlWriter.WriteString(item.Text)
                xmlWriter.WriteEndElement()
                xmlWriter.WriteEndElement()
            Next
            xmlWriter.WriteEndElement()

            xmlWriter.WriteEndDocument()
            xmlWriter.Close()

            ' LblTotal is later read back as the progress-bar maximum in actOnCrash.
            LblTotal.Text = LstDrawings.Items.Count
            FraDrawings.Text = LstDrawings.Items.Count & " Drawings"
            ' TotalDrawingCount is restored into LblTotal when an interrupted run is resumed.
            My.Settings.TotalDrawingCount = LstDrawings.Items.Count
            My.Settings.Save()
        End Sub

        ''' <summary>
        ''' Opens the active drawing's layer table inside a transaction and clears IsLocked on every
        ''' layer record, so that plotting steps can reach entities on locked layers. The document
        ''' lock is taken first and is released after the transaction by the nested Using blocks.
        ''' </summary>
        Public Sub UnlockAlllayers()
            Dim docLock As DocumentLock
            Dim doc As Autodesk.AutoCAD.ApplicationServices.Document
            Dim dbDoc As Autodesk.AutoCAD.DatabaseServices.Database
            doc = Autodesk.AutoCAD.ApplicationServices.Core.Application.DocumentManager.MdiActiveDocument
            dbDoc = doc.Database
            docLock = doc.LockDocument()
            Using docLock
                Dim trans As Autodesk.AutoCAD.DatabaseServices.Transaction = dbDoc.TransactionManager.StartTransaction()
                Using trans
                    Dim layerTable As Autodesk.AutoCAD.DatabaseServices.LayerTable
                    ' ObjectId.GetObject opens the object through the top transaction, which is
                    ' the one started just above.
                    layerTable = dbDoc.LayerTableId.GetObject(OpenMode.ForWrite)
                    Dim layerRecord As Autodesk.AutoCAD.DatabaseServices.LayerTableRecord
                    Dim st As SymbolTableEnumerator = layerTable.GetEnumerator()
                    While st.MoveNext = True
                        layerRecord = st.Current.GetObject(OpenMode.ForWrite)
                        ' The record is fetched again by name through the transaction, this time
                        ' opened for write, before its lock flag is changed.
                        layerRecord = trans.GetObject(layerTable.Item(layerRecord.Name), OpenMode.ForWrite)
                        layerTable.UpgradeOpen()
                        layerRecord.IsLocked = False
                    End While
                    ' Without Commit, disposing the transaction would abort it and every layer
                    ' would stay locked.
                    trans.Commit()
                End Using
            End Using
        End Sub
        ''' <summary>
        ''' This is the resume version of the batch loop, run by Shown for the single drawing it
        ''' places in LstDrawings. Unlike RunBatchPlot, it does not reset Erasers.txt, Questions.xml
        ''' or DrawingCounter, does not kill DWGEXPORT, and derives progress from DrawingCounter.
        ''' </summary>
        Public Sub actOnCrash()

            ' Crashed is saved as True before any plotting begins. If AutoCAD stops during a
            ' resumed drawing, the next Shown resumes again; outofhere clears the flag.
            My.Settings.Crashed = True
            My.Settings.CancelPrint = False
            My.Settings.Save()

            ' Ticks once a second into CancelPrinting. Count is zeroed before each drawing, so
            ' DelayTime is measured in seconds spent on the current drawing.
            tmr = New System.Timers.Timer()
            AddHandler tmr.Elapsed, AddressOf CancelPrinting
            tmr.Interval = 1000
            tmr.Enabled = True

            ' The form timer updates the countdown label through TmrCntDown_Tick.
            TmrCntDown.Enabled = True
            PbGetDrawings.Visible = False
            ' Regenerate each model layout to set its 
            ' viewports to prepare for plotting. 
            ' TILEMODE 0 switches to paper space. BACKGROUNDPLOT is set to 0 and then 1; 1 stays
            ' in force through the loop, and the end of the method sets it back to 0.
            Autodesk.AutoCAD.ApplicationServices.Core.Application.SetSystemVariable("TILEMODE", 0)
            Autodesk.AutoCAD.ApplicationServices.Core.Application.SetSystemVariable("BACKGROUNDPLOT", 0)
            Autodesk.AutoCAD.ApplicationServices.Core.Application.SetSystemVariable("BACKGROUNDPLOT", 1)

            'Create to drawing list (array)
            Dim Drawinglist As New ArrayList()

            Dim val As Integer
            Dim LastPlottedFileName As String
            ' With no checked blocks, the single name in TxtBlockName is plotted. Otherwise every
            ' checked block is plotted in turn.
            If ChkLiBlocks.CheckedItems.Count = 0 Then
                For val = 0 To LstDrawings.Items.Count - 1
                    Try

                        ' CancelPrint is set by the cancel button and is tested once per row,
                        ' before the drawing opens. A cancel given during plotting therefore takes
                        ' effect at the next row.
                        If My.Settings.CancelPrint = False Then
                            My.Settings.Count = 0
                            My.Settings.Save()
                            tmr.Start()
                            ' Copies the entry at position DrawingCounter of SelectedDrawings.xml
                            ' into NextFile.xml before the drawing is opened.
                            FillInNextDrawing(My.Settings.DrawingCounter)
                            OpenADrawingFile(LstDrawings.Items.Item(val).Text)
                            ' Zeroing Count again after the open gives the plotting steps a fresh
                            ' DelayTime window.
                            My.Settings.Count = 0
                            My.Settings.Save()
                        Else
                            MsgBox("You have cancelled the print process. Printing Stopped. ")
                            ' The jump skips the remaining rows but still restores the system
                            ' variables and clears Crashed at outofhere.
                            GoTo outofhere

                        End If

                        ' Acts on whichever document OpenADrawingFile left active.
                        UnlockAlllayers()

                        My.Settings.CurrentDrawing = LstDrawings.Items.Item(val).Text
                        ' Save it to the settings so that a re-start can find it.
                        My.Settings.Save()
                        ' Both counters are zeroed per drawing. TotalBlockOccurance is read right
                        ' after the plot call, and a zero there sends the drawing to the extents
                        ' fallback.
                        My.Settings.BockOccurance = 0
                        My.Settings.TotalBlockOccurance = 0
                        My.Settings.Save()
                        My.Settings.currentblockname = TxtBlockName.Text
                        My.Settings.Save()

                        BlockPlotUtilities.PlotBlockInAllSpaces(TxtBlockName.Text)

                        ' No occurrence was counted, so the whole drawing's extents are plotted in
                        ' model space, paper space, or both, as MS and PS dictate.
                        If My.Settings.TotalBlockOccurance = 0 Then
                            Dim minX As Double = 0
                            Dim minY As Double = 0
                            Dim minZ As Double = 0
                            Dim maxX As Double = 0
                            Dim maxY As Double = 0
                            Dim maxZ As Double = 0

                            ' Of the six values, only minX, minY, maxX and maxY are passed on to
                            ' PlotBlockSheet.
                            BlockPlotUtilities.GetDrawingExtents(minX, minY, minZ, maxX, maxY, maxZ)

                            Dim cBw As Double = My.Settings.BEWidth
                            Dim CBh As Double = My.Settings.BEHeight
                            Dim scalef As Double = cBw / 85

                            Dim wdth As Double = My.Settings.Ix
                            Dim hw As Double = My.Settings.Iy
                            Dim sz As Double = My.Settings.Iz

                            ' When both MS and PS are set, two sheets are produced: model first
                            ' with TILEMODE 1, then paper with TILEMODE 0. Space records which of
                            ' the two is being plotted.
                            If My.Settings.MS Then
                                Autodesk.AutoCAD.ApplicationServices.Core.Application.SetSystemVariable("TILEMODE", 1)
                                My.Settings.Space = "Model"
                                My.Settings.MS = True
                                My.Settings.Save()
                                BlockPlotUtilities.PlotBlockSheet(minX, minY, maxX, maxY, 0, 0, 0, "Extents")
                            End If

                            If My.Settings.PS Then
                                Autodesk.AutoCAD.ApplicationServices.Core.Application.SetSystemVariable("TILEMODE", 0)
                                My.Settings.Space = "Paper"
                                My.Settings.PS = True
                                My.Settings.Save()
                                BlockPlotUtilities.PlotBlockSheet(minX, minY, maxX, maxY, 0, 0, 0, "Extents")
                            End If
                            ' The fallback status takes the form drawing!block!countWarning, for
                            ' example C:\d\a.dwg!TITLE!0Warning with a zero count. Only this
                            ' branch assigns ErrorString in this method. After a found block, the
                            ' list, tooltip and log below use whatever value ErrorString already
                            ' holds.
                            My.Settings.ErrorString = My.Settings.CurrentDrawing & "!" & My.Settings.currentblockname & "!" & My.Settings.BockOccurance & "Warning"
                            My.Settings.Save()

                        End If

                        ' As in RunBatchPlot, only drawings this resume opened are discarded, which
                        ' also drops the layer unlocking.
                        If IsActiveDocumentOpen = False Then
                            Autodesk.AutoCAD.ApplicationServices.Core.Application.DocumentManager.MdiActiveDocument.CloseAndDiscard()
                        End If

                        ' The timer stops between drawings and restarts at the next tmr.Start.
                        tmr.Stop()

                        ' LemonChiffon is the mark that RemoveCompleted looks for when clearing
                        ' finished rows.
                        LstDrawings.Items.Item(val).BackColor = Color.LemonChiffon

                        Drawinglist.Add(My.Settings.ErrorString)

                        ' DrawingCounter is the persisted resume position. It counts drawings
                        ' finished or failed since Print reset it, and Shown adds one to it to find
                        ' where to restart.
                        My.Settings.DrawingCounter += 1
                        My.Settings.Save()

                        LblDrawingCounter.Text = My.Settings.DrawingCounter
                        ' The maximum is the saved total and the value is the resume position, so
                        ' the bar shows progress through the original run. For example, a total of
                        ' 8 with the counter at 6 shows 6 of 8.
                        PbPrintBlocks.Maximum = LblTotal.Text
                        PbPrintBlocks.Step = 1
                        PbPrintBlocks.PerformStep()
                        PbPrintBlocks.Update()
                        PbPrintBlocks.Value = LblDrawingCounter.Text

                        ' Columns(0).ListView is LstDrawings itself. The row keeps its path and shows
                        ' the status as its tooltip, so a later SaveDrawingList and run still find
                        ' the drawing.
                        LstDrawings.Columns(0).ListView.Items.Item(val).ToolTipText = My.Settings.ErrorString

                        Me.Refresh()

                    Catch AcadEx As Autodesk.AutoCAD.Runtime.Exception

                        ' On an AutoCAD error the row is not coloured, so RemoveCompleted keeps the
                        ' row; DrawingCounter still moves on to the next row. The Erasers.txt and
                        ' LastPlotted.xml writes below still run.
                        My.Settings.ErrorString = LstDrawings.Items.Item(val).Text & " cannot not be loaded. Original error/warning is: " & AcadEx.Message
                        My.Settings.Save()

                        LstDrawings.Columns(0).ListView.Items.Item(val).ToolTipText = My.Settings.ErrorString
                        My.Settings.DrawingCounter += 1
                        My.Settings.Save()

                    End Try
                    ' One line is written per row, whether the drawing plotted or failed, e.g.
                    ' MicroDrawing <status> is titleless. followed by a space. actOnCrash
                    ' appends to the file left by the interrupted run.
                    Dim objWriter As System.IO.StreamWriter = File.AppendText(GetAppPath() & "\Erasers.txt")
                    objWriter.Write("Micro")
                    objWriter.Write("Drawing " & My.Settings.ErrorString & " is titleless.")
                    objWriter.WriteLine(" ")
                    objWriter.Close()

                    LastPlottedFileName = "LastPlotted"
                    ' LastPlotted.xml is replaced on every row with path!counter, for example
                    ' C:\d\a.dwg!6, so it names the last drawing attempted. After a failed open,
                    ' CurrentDrawing still holds the previous row's path.
                    Dim xmlWriter As XmlTextWriter = New XmlTextWriter(GetAppPath() & "\Config\" & LastPlottedFileName & ".xml", Nothing)
                    xmlWriter.WriteStartDocument(True)
                    xmlWriter.Formatting = Formatting.Indented
                    xmlWriter.Indentation = 2
                    ' Header
                    xmlWriter.WriteComment("User Settings for " & LastPlottedFileName)
                    xmlWriter.WriteStartElement("DocumentElement")
                    xmlWriter.WriteStartElement("Blocks")
                    xmlWriter.WriteStartElement("FileName")
                    xmlWriter.WriteString(My.Settings.CurrentDrawing & "!" & My.Settings.DrawingCounter)
                    xmlWriter.WriteEndElement()
                    xmlWriter.WriteEndElement()
                    xmlWriter.WriteEndElement()
                    xmlWriter.WriteEndDocument()
                    xmlWriter.Close()
                Next

            Else
                ' This outer Try spans the whole loop. An AutoCAD error raised while plotting ends
                ' all remaining rows with one message and then continues at outofhere.
                Try

                    For val = 0 To LstDrawings.Items.Count - 1

                        ' This inner Try covers only opening and unlocking. A drawing that fails to
                        ' open is skipped: nothing is plotted or closed in its place, and its row
                        ' stays unmarked.
                        Try

                            If My.Settings.CancelPrint = False Then
                                My.Settings.Count = 0
                                My.Settings.Save()
                                tmr.Start()
                                FillInNextDrawing(My.Settings.DrawingCounter)
                                OpenADrawingFile(LstDrawings.Items.Item(val).Text)
                                My.Settings.Count = 0
                                My.Settings.Save()
                            Else
                                MsgBox("You have cancelled the print process. Printing Stopped. ")
                                GoTo outofhere

                            End If

                            UnlockAlllayers()

                            My.Settings.CurrentDrawing = LstDrawings.Items.Item(val).Text
                            My.Settings.Save()
                        Catch AcadEx As Autodesk.AutoCAD.Runtime.Exception

                            MsgBox(LstDrawings.Items.Item(val).Text & " cannot be loaded. Original error/warning is: " & AcadEx.Message)
                            tmr.Stop()
                            My.Settings.DrawingCounter += 1
                            My.Settings.Save()
                            ' Continue For also skips the Erasers.txt and LastPlotted.xml writes
                            ' for this row, because in this branch they sit after the Try.
                            Continue For

                        End Try

                        My.Settings.CurrentDrawing = LstDrawings.Items.Item(val).Text
                        My.Settings.Save()
                        My.Settings.BockOccurance = 0
                        My.Settings.TotalBlockOccurance = 0
                        My.Settings.Save()
                        ' TotalBlockOccurance takes the value of BockOccurance after each block.
                        ' BockOccurance is zeroed once per drawing, not once per block, so the
                        ' fallback below runs only if it is still zero after the last checked
                        ' block.
                        For blockIndex = 0 To ChkLiBlocks.CheckedItems.Count - 1
                            My.Settings.currentblockname = ChkLiBlocks.CheckedItems.Item(blockIndex).ToString
                            My.Settings.Save()
                            BlockPlotUtilities.PlotBlockInAllSpaces(ChkLiBlocks.CheckedItems.Item(blockIndex).ToString)

                            My.Settings.TotalBlockOccurance = My.Settings.BockOccurance
                            My.Settings.Save()
                        Next
                        If My.Settings.TotalBlockOccurance = 0 Then
                            Dim minX As Double = 0
                            Dim minY As Double = 0
                            Dim minZ As Double = 0
                            Dim maxX As Double = 0
                            Dim maxY As Double = 0
                            Dim maxZ As Double = 0

                            BlockPlotUtilities.GetDrawingExtents(minX, minY, minZ, maxX, maxY, maxZ)

                            Dim cBw As Double = My.Settings.BEWidth
                            Dim CBh As Double = My.Settings.BEHeight
                            Dim scalef As Double = cBw / 85

                            Dim wdth As Double = My.Settings.Ix
                            Dim hw As Double = My.Settings.Iy
                            Dim sz As Double = My.Settings.Iz

                            If My.Settings.MS Then
                                Autodesk.AutoCAD.ApplicationServices.Core.Application.SetSystemVariable("TILEMODE", 1)
                                My.Settings.Space = "Model"
                                My.Settings.MS = True
                                My.Settings.Save()
                                BlockPlotUtilities.PlotBlockSheet(minX, minY, maxX, maxY, 0, 0, 0, "Extents")
                            End If

                            If My.Settings.PS Then
                                Autodesk.AutoCAD.ApplicationServices.Core.Application.SetSystemVariable("TILEMODE", 0)
                                My.Settings.Space = "Paper"
                                My.Settings.PS = True
                                My.Settings.Save()
                                BlockPlotUtilities.PlotBlockSheet(minX, minY, maxX, maxY, 0, 0, 0, "Extents")
                            End If
                            ' Here currentblockname holds the last checked block, so the status
                            ' names that block.
                            My.Settings.ErrorString = My.Settings.CurrentDrawing & "!" & My.Settings.currentblockname & "!" & My.Settings.BockOccurance & "Warning"
                            My.Settings.Save()

                        End If

                        If IsActiveDocumentOpen = False Then
                            Autodesk.AutoCAD.ApplicationServices.Core.Application.DocumentManager.MdiActiveDocument.CloseAndDiscard()
                        End If

                        tmr.Stop()

                        LstDrawings.Items.Item(val).BackColor = Color.LemonChiffon

                        Drawinglist.Add(My.Settings.ErrorString)

                        My.Settings.DrawingCounter += 1
                        My.Settings.Save()

                        LblDrawingCounter.Text = My.Settings.DrawingCounter
                        PbPrintBlocks.Maximum = LblTotal.Text
                        PbPrintBlocks.Step = 1
                        PbPrintBlocks.PerformStep()
                        PbPrintBlocks.Update()
                        PbPrintBlocks.Value = LblDrawingCounter.Text

                        LstDrawings.Columns(0).ListView.Items.Item(val).ToolTipText = My.Settings.ErrorString

                        Me.Refresh()

                        Dim objWriter As System.IO.StreamWriter = File.AppendText(GetAppPath() & "\Erasers.txt")
                        objWriter.Write("Micro")
                        objWriter.Write("Drawing " & My.Settings.ErrorString & " is titleless.")
                        objWriter.WriteLine(" ")
                        objWriter.Close()

                        LastPlottedFileName = "LastPlotted"
                        Dim xmlWriter As XmlTextWriter = New XmlTextWriter(GetAppPath() & "\Config\" & LastPlottedFileName & ".xml", Nothing)
                        xmlWriter.WriteStartDocument(True)
                        xmlWriter.Formatting = Formatting.Indented
                        xmlWriter.Indentation = 2
                        ' Header
                        xmlWriter.WriteComment("User Settings for " & LastPlottedFileName)
                        xmlWriter.WriteStartElement("DocumentElement")
                        xmlWriter.WriteStartElement("Blocks")
                        xmlWriter.WriteStartElement("FileName")
                        xmlWriter.WriteString(My.Settings.CurrentDrawing & "!" & My.Settings.DrawingCounter)
                        xmlWriter.WriteEndElement()
                        xmlWriter.WriteEndElement()
                        xmlWriter.WriteEndElement()
                        xmlWriter.WriteEndDocument()
                        xmlWriter.Close()
                    Next
                Catch AcadEx As Autodesk.AutoCAD.Runtime.Exception
                    MsgBox("The printing processs has falied to the crashed current drawing " & My.Settings.CurrentDrawing & "!" & AcadEx.Message)
                End Try
            End If
' Reached by a normal finish, by a cancel, or by the outer Catch in the checked-blocks branch.
outofhere:

            ' Returns the editor to model space and turns background plotting off again.
            Autodesk.AutoCAD.ApplicationServices.Core.Application.SetSystemVariable("TILEMODE", 1)
            Autodesk.AutoCAD.ApplicationServices.Core.Application.SetSystemVariable("BACKGROUNDPLOT", 0)

            ' A resume that reaches this point clears Crashed. The Shown handler then finishes its
            ' remaining passes, each of which sets the flag again at entry.
            My.Settings.Crashed = False
            My.Settings.Save()

            Autodesk.AutoCAD.ApplicationServices.Core.Application.SetSystemVariable("PSTYLEPOLICY", 1)
        End Sub

        ''' <summary>
        ''' Removes the rows marked as finished so that only unplotted drawings remain, then resets
        ''' the countdown display. It is called when a RunBatchPlot run is cancelled.
        ''' </summary>
        Public Sub RemoveCompleted()
            ' Remove the drawings that have been completed (marked in yellow).
            For Each item As ListViewItem In LstDrawings.Items.Cast(Of ListViewItem).ToList()
                If item.BackColor = Color.LemonChiffon Then
                    item.Remove()
                End If
            Next
            CmdPlot.Enabled = True

            TmrCntDown.Stop()
            LblRestrt.Text = 0

        End Sub
        ''' <summary>
        ''' Makes the given drawing the active document, opening it only when no open document
        ''' matches. The shared IsActiveDocumentOpen field records which case applied.
        ''' </summary>
        Public Shared Sub OpenADrawingFile(filename As String)

            ' The path and the document names are lowercased, so the match ignores case.
            filename = filename.ToLower()
            Dim drawOpen As Boolean = False

            For Each d As Autodesk.AutoCAD.ApplicationServices.Document In Autodesk.AutoCAD.ApplicationServices.Core.Application.DocumentManager
                ' Check for a match with both the file names and tab titles.
                If (d.Database.Filename.ToLower() = filename) Then
                    drawOpen = True
                End If

                If (d.Name.ToLower() = filename) Then
                    ' Set the document as the active one in case it  
                    ' is open but not active. 
                    drawOpen = True
                    Autodesk.AutoCAD.ApplicationServices.Core.Application.DocumentManager.MdiActiveDocument = d
                End If
            Next
            If (Not drawOpen) Then
                ' The File is not already open.
                Autodesk.AutoCAD.ApplicationServices.Core.Application.DocumentManager.MdiActiveDocument = DocumentCollectionExtension.Open(Autodesk.AutoCAD.ApplicationServices.Core.Application.DocumentManager, filename, False)
            End If
            IsActiveDocumentOpen = drawOpen
        End Sub
        ''' <summary>
        ''' Runs a whole batch from the first row. It resets the log and Questions.xml, plots every
        ''' row as in actOnCrash, and then writes the end of the log and restores the system
        ''' variables. Finally it stops the helper processes and zeroes DrawingCounter, so a later
        ''' Shown finds nothing to resume.
        ''' </summary>
        Public Sub RunBatchPlot()
            ' Erasers.txt is restarted with a header, so the log covers only this run. actOnCrash
            ' appends to the same file on a resume.
            If File.Exists(GetAppPath() & "\Erasers.txt") Then
                File.Delete(GetAppPath() & "\Erasers.txt")
            End If
            Dim objWriter As System.IO.StreamWriter = File.AppendText(GetAppPath() & "\Erasers.txt")
            objWriter.Write("Marks File")
            objWriter.WriteLine()
            objWriter.Close()

            ' Starting is reset to 0 here. CancelPrinting sets it to 1 when a drawing overruns
            ' DelayTime, and Uncrash sets it back to 0.
            Dim FileName As String = "Questions"
            Dim xmlWriter As XmlTextWriter = New XmlTextWriter(GetAppPath() & "\Config\" & FileName & ".xml", Nothing)
            xmlWriter.WriteStartDocument(True)
            xmlWriter.Formatting = Formatting.Indented
            xmlWriter.Indentation = 2
            ' Header
            xmlWriter.WriteComment("User Settings for " & FileName)
            xmlWriter.WriteStartElement("DocumentElement")
            xmlWriter.WriteStartElement(FileName)
            xmlWriter.WriteStartElement("Starting")
            xmlWriter.WriteString(0)
            xmlWriter.WriteEndElement()
            xmlWriter.WriteEndElement()
            xmlWriter.WriteEndElement()
            xmlWriter.WriteEndDocument()
            xmlWriter.Close()
            ' From here until outofhere, a stopped AutoCAD leaves Crashed as True, which the Shown
            ' handler treats as a run to resume.
            My.Settings.Crashed = True
            My.Settings.CancelPrint = False
            My.Settings.Save()

            tmr = New System.Timers.Timer()
            AddHandler tmr.Elapsed, AddressOf CancelPrinting
            tmr.Interval = 1000
            tmr.Enabled = True
            TmrCntDown.Enabled = True
            PbGetDrawings.Visible = False
            ' Regenerate each model layout to set its 
            ' viewports to prepare for plotting. 
            Autodesk.AutoCAD.ApplicationServices.Core.Application.SetSystemVariable("TILEMODE", 0)
            Autodesk.AutoCAD.ApplicationServices.Core.Application.SetSystemVariable("BACKGROUNDPLOT", 0)
            Autodesk.AutoCAD.ApplicationServices.Core.Application.SetSystemVariable("BACKGROUNDPLOT", 1)

            'Create to drawing list (array)
            Dim Drawinglist As New ArrayList()

            Dim val As Integer
            Dim LastPlottedFileName As String
            If ChkLiBlocks.CheckedItems.Count = 0 Then
                For val = 0 To LstDrawings.Items.Count - 1
                    Try

                        If My.Settings.CancelPrint = False Then
                            My.Settings.Count = 0
                            My.Settings.Save()
                            tmr.Start()
                            FillInNextDrawing(My.Settings.DrawingCounter)
                            OpenADrawingFile(LstDrawings.Items.Item(val).Text)
                            My.Settings.Count = 0
                            My.Settings.Save()
                        Else
                            MsgBox("You have cancelled the print process. Printing Stopped. ")
                            ' Unlike actOnCrash, a cancel here also removes the rows already
                            ' marked, leaving only the drawings still to plot.
                            RemoveCompleted()
                            GoTo outofhere

                        End If

                        UnlockAlllayers()

                        My.Settings.CurrentDrawing = LstDrawings.Items.Item(val).Text
                        ' Save it to the settings so that a re-start can find it.
                        My.Settings.Save()
                        My.Settings.BockOccurance = 0
                        My.Settings.TotalBlockOccurance = 0
                        My.Settings.Save()
                        My.Settings.currentblockname = TxtBlockName.Text
                        My.Settings.Save()

                        BlockPlotUtilities.PlotBlockInAllSpaces(TxtBlockName.Text)

                        If My.Settings.TotalBlockOccurance = 0 Then
                            Dim minX As Double = 0
                            Dim minY As Double = 0
                            Dim minZ As Double = 0
                            Dim maxX As Double = 0
                            Dim maxY As Double = 0
                            Dim maxZ As Double = 0

                            BlockPlotUtilities.GetDrawingExtents(minX, minY, minZ, maxX, maxY, maxZ)

                            Dim cBw As Double = My.Settings.BEWidth
                            Dim CBh As Double = My.Settings.BEHeight
                            Dim scalef As Double = cBw / 85

                            Dim wdth As Double = My.Settings.Ix
                            Dim hw As Double = My.Settings.Iy
                            Dim sz As Double = My.Settings.Iz

                            If My.Settings.MS Then
                                Autodesk.AutoCAD.ApplicationServices.Core.Application.SetSystemVariable("TILEMODE", 1)
                                My.Settings.Space = "Model"
                                My.Settings.MS = True
                                My.Settings.Save()
                                BlockPlotUtilities.PlotBlockSheet(minX, minY, maxX, maxY, 0, 0, 0, "Extents")
                            End If

                            If My.Settings.PS Then
                                Autodesk.AutoCAD.ApplicationServices.Core.Application.SetSystemVariable("TILEMODE", 0)
                                My.Settings.Space = "Paper"
                                My.Settings.PS = True
                                My.Settings.Save()
                                BlockPlotUtilities.PlotBlockSheet(minX, minY, maxX, maxY, 0, 0, 0, "Extents")
                            End If
                            My.Settings.ErrorString = My.Settings.CurrentDrawing & "!" & My.Settings.currentblockname & "!" & My.Settings.BockOccurance & "Warning"
                            My.Settings.Save()

                        End If
                        If IsActiveDocumentOpen = False Then
                            Autodesk.AutoCAD.ApplicationServices.Core.Application.DocumentManager.MdiActiveDocument.CloseAndDiscard()
                        End If

                        tmr.Stop()
                        ' Save the last number called on the list
                        My.Settings.DrawingCounter += 1
                        My.Settings.Save()
                        LblDrawingCounter.Text = My.Settings.DrawingCounter

                        LstDrawings.Items.Item(val).BackColor = Color.LemonChiffon

                        Drawinglist.Add(My.Settings.ErrorString)

                        ' Update the progress bar
                        PbPrintBlocks.Maximum = LstDrawings.Items.Count
                        PbPrintBlocks.Step = 1
                        PbPrintBlocks.PerformStep()
                        PbPrintBlocks.Update()
                        PbPrintBlocks.Value = val + 1

                        ' Update the 'errors list'
                        LstDrawings.Columns(0).ListView.Items.Item(val).ToolTipText = My.Settings.ErrorString

                        ' Update the stats label...
                        FraDrawings.Text = "Remaining Drawings: " & LstDrawings.Items.Count - val - 1
                        Me.Refresh()

                    Catch AcadEx As Autodesk.AutoCAD.Runtime.Exception

                        ' In this branch a failed row gets no message box, but it still reaches
                        ' the Erasers.txt and LastPlotted.xml writes below.
                        My.Settings.ErrorString = LstDrawings.Items.Item(val).Text & " cannot not be loaded. Original error/ warning: " & AcadEx.Message
                        My.Settings.Save()

                        LstDrawings.Columns(0).ListView.Items.Item(val).ToolTipText = My.Settings.ErrorString
                        My.Settings.DrawingCounter += 1
                        My.Settings.Save()

                    End Try
                    ' The line names the status string (ErrorString), not the drawing path.
                    Dim errWriter As System.IO.StreamWriter = File.AppendText(GetAppPath() & "\Erasers.txt")
                    errWriter.Write("Micro")
                    errWriter.Write("Drawing " & My.Settings.ErrorString & " is titleless.")
                    errWriter.WriteLine(" ")
                    errWriter.Close()

                    LastPlottedFileName = "LastPlotted"
                    Dim xmlBlocksWriter As XmlTextWriter = New XmlTextWriter(GetAppPath() & "\Config\" & LastPlottedFileName & ".xml", Nothing)
                    xmlBlocksWriter.WriteStartDocument(True)
                    xmlBlocksWriter.Formatting = Formatting.Indented
                    xmlBlocksWriter.Indentation = 2
                    ' Header
                    xmlBlocksWriter.WriteComment("User Settings for " & LastPlottedFileName)
                    xmlBlocksWriter.WriteStartElement("DocumentElement")
                    xmlBlocksWriter.WriteStartElement("Blocks")
                    xmlBlocksWriter.WriteStartElement("FileName")
                    xmlBlocksWriter.WriteString(My.Settings.CurrentDrawing & "!" & My.Settings.DrawingCounter)
                    xmlBlocksWriter.WriteEndElement()
                    xmlBlocksWriter.WriteEndElement()
                    xmlBlocksWriter.WriteEndElement()
                    xmlBlocksWriter.WriteEndDocument()
                    xmlBlocksWriter.Close()
                Next

            Else
                Try

                    For val = 0 To LstDrawings.Items.Count - 1

                        Try

                            If My.Settings.CancelPrint = False Then
                                My.Settings.Count = 0
                                My.Settings.Save()
                                tmr.Start()
                                FillInNextDrawing(My.Settings.DrawingCounter)
                                OpenADrawingFile(LstDrawings.Items.Item(val).Text)
                                ' In this branch the timer stops as soon as the drawing opens, so
                                ' the DelayTime watch covers only the open, not the block
                                ' plotting.
                                tmr.Stop()
                                My.Settings.Count = 0
                                My.Settings.Save()
                            Else
                                MsgBox("You have cancelled the print process. Printing Stopped. ")
                                RemoveCompleted()
                                GoTo outofhere

                            End If

                            UnlockAlllayers()

                            My.Settings.CurrentDrawing = LstDrawings.Items.Item(val).Text
                            My.Settings.Save()


                        Catch AcadEx As Autodesk.AutoCAD.Runtime.Exception

                            ' The message box waits for the user before the loop moves to the next
                            ' row.
                            MsgBox(LstDrawings.Items.Item(val).Text & " cannot be loaded. Original error/warning is: " & AcadEx.Message)
                            tmr.Stop()
                            My.Settings.DrawingCounter += 1
                            My.Settings.Save()
                            Continue For

                        End Try
                        My.Settings.CurrentDrawing = LstDrawings.Items.Item(val).Text
                        My.Settings.Save()
                        My.Settings.BockOccurance = 0
                        My.Settings.TotalBlockOccurance = 0
                        My.Settings.Save()
                        For blockIndex = 0 To ChkLiBlocks.CheckedItems.Count - 1
                            My.Settings.currentblockname = ChkLiBlocks.CheckedItems.Item(blockIndex).ToString
                            My.Settings.Save()
                            BlockPlotUtilities.PlotBlockInAllSpaces(ChkLiBlocks.CheckedItems.Item(blockIndex).ToString)

                            My.Settings.TotalBlockOccurance = My.Settings.BockOccurance
                            My.Settings.Save()
                        Next
                        If My.Settings.TotalBlockOccurance = 0 Then
                            Dim minX As Double = 0
                            Dim minY As Double = 0
                            Dim minZ As Double = 0
                            Dim maxX As Double = 0
                            Dim maxY As Double = 0
                            Dim maxZ As Double = 0

                            BlockPlotUtilities.GetDrawingExtents(minX, minY, minZ, maxX, maxY, maxZ)

                            Dim cBw As Double = My.Settings.BEWidth
                            Dim CBh As Double = My.Settings.BEHeight
                            Dim scalef As Double = cBw / 85

                            Dim wdth As Double = My.Settings.Ix
                            Dim hw As Double = My.Settings.Iy
                            Dim sz As Double = My.Settings.Iz

                            If My.Settings.MS Then
                                Autodesk.AutoCAD.ApplicationServices.Core.Application.SetSystemVariable("TILEMODE", 1)
                                My.Settings.Space = "Model"
                                My.Settings.MS = True
                                My.Settings.Save()
                                BlockPlotUtilities.PlotBlockSheet(minX, minY, maxX, maxY, 0, 0, 0, "Extents")
                            End If

                            If My.Settings.PS Then
                                Autodesk.AutoCAD.ApplicationServices.Core.Application.SetSystemVariable("TILEMODE", 0)
                                My.Settings.Space = "Paper"
                                My.Settings.PS = True
                                My.Settings.Save()
                                BlockPlotUtilities.PlotBlockSheet(minX, minY, maxX, maxY, 0, 0, 0, "Extents")
                            End If
                            My.Settings.ErrorString = My.Settings.CurrentDrawing & "!" & My.Settings.currentblockname & "!" & My.Settings.BockOccurance & "Warning"
                            My.Settings.Save()

                        End If

                        If IsActiveDocumentOpen = False Then
                            Autodesk.AutoCAD.ApplicationServices.Core.Application.DocumentManager.MdiActiveDocument.CloseAndDiscard()
                        End If

                        tmr.Stop()
                        ' Save the last number called on the list

                        My.Settings.DrawingCounter += 1
                        My.Settings.Save()
                        LblDrawingCounter.Text = My.Settings.DrawingCounter

                        LstDrawings.Items.Item(val).BackColor = Color.LemonChiffon

                        Drawinglist.Add(My.Settings.ErrorString)

                        ' Update the progress bar
                        PbPrintBlocks.Maximum = LstDrawings.Items.Count
                        PbPrintBlocks.Step = 1
                        PbPrintBlocks.PerformStep()
                        PbPrintBlocks.Update()
                        PbPrintBlocks.Value = val + 1

                        ' Update the 'errors list'
                        LstDrawings.Columns(0).ListView.Items.Item(val).ToolTipText = My.Settings.ErrorString

                        ' Update the stats label...
                        FraDrawings.Text = "Remaining Drawings: " & LstDrawings.Items.Count - val - 1
                        Me.Refresh()

                        Dim errWriter As System.IO.StreamWriter = File.AppendText(GetAppPath() & "\Erasers.txt")
                        errWriter.Write("Micro")
                        errWriter.Write("Drawing " & My.Settings.ErrorString & " is titleless.")
                        errWriter.WriteLine(" ")
                        errWriter.Close()

                        LastPlottedFileName = "LastPlotted"
                        Dim xmlBlocksWriter As XmlTextWriter = New XmlTextWriter(GetAppPath() & "\Config\" & LastPlottedFileName & ".xml", Nothing)
                        xmlBlocksWriter.WriteStartDocument(True)
                        xmlBlocksWriter.Formatting = Formatting.Indented
                        xmlBlocksWriter.Indentation = 2
                        ' Header
                        xmlBlocksWriter.WriteComment("User Settings for " & LastPlottedFileName)
                        xmlBlocksWriter.WriteStartElement("DocumentElement")
                        xmlBlocksWriter.WriteStartElement("Blocks")
                        xmlBlocksWriter.WriteStartElement("FileName")
                        xmlBlocksWriter.WriteString(My.Settings.CurrentDrawing & "!" & My.Settings.DrawingCounter)
                        xmlBlocksWriter.WriteEndElement()
                        xmlBlocksWriter.WriteEndElement()
                        xmlBlocksWriter.WriteEndElement()
                        xmlBlocksWriter.WriteEndDocument()
                        xmlBlocksWriter.Close()

                    Next
                Catch AcadEx As Autodesk.AutoCAD.Runtime.Exception
                    MsgBox("The printing processs has falied to the crashed current drawing " & My.Settings.CurrentDrawing & "!" & AcadEx.Message)
                End Try
            End If
outofhere:

            ' Appended without a line break, so it closes the last log line written by the loop.
            Dim objWriterNoWS As System.IO.StreamWriter = File.AppendText(GetAppPath() & "\Erasers.txt")
            objWriterNoWS.Write("The end:")
            objWriterNoWS.Close()

            Autodesk.AutoCAD.ApplicationServices.Core.Application.SetSystemVariable("TILEMODE", 1)
            Autodesk.AutoCAD.ApplicationServices.Core.Application.SetSystemVariable("BACKGROUNDPLOT", 0)

            My.Settings.Crashed = False
            My.Settings.Save()

            ' ProcessName has no extension, so this stops every running instance of the helper
            ' that Print started.
            For Each p As Process In Process.GetProcesses()
                If p.ProcessName = "DWGEXPORT" Then

                    p.Kill()

                End If
            Next
            ' Zeroed after a completed or cancelled run, so the next Print and the saved resume
            ' position both start from entry 0.
            My.Settings.DrawingCounter = 0
            My.Settings.Save()
        End Sub
        ''' <summary>
        ''' Looks up the drawing at zero-based position p in SelectedDrawings.xml, keeps its path in
        ''' NextDrawingPlotted, and writes that path to Config\NextFile.xml. The callers pass
        ''' DrawingCounter, so NextFile.xml names the row about to open.
        ''' </summary>
        Public Sub FillInNextDrawing(p As Integer)

            Dim FileName As String = "SelectedDrawings"
            Dim FullFileName As String = GetAppPath() & "\Config\" & FileName & ".xml"
            Dim fXMLdoc As New XmlDocument()
            fXMLdoc.Load(FullFileName)
            ' The same path that SaveDrawingList writes, so entry p is row p of the list as it was
            ' last saved.
            Dim strfXMLtoSearch As String = "/DocumentElement/SelectedDrawings"
            Dim fnodes As XmlNodeList = fXMLdoc.SelectNodes(strfXMLtoSearch)
            Dim NextFileName As String
            Try
                Dim WFilename As String = fnodes.Item(p).SelectSingleNode("FileName").InnerText
                My.Settings.NextDrawingPlotted = WFilename
                My.Settings.Save()
            Catch AcadEx As Autodesk.AutoCAD.Runtime.Exception
                MsgBox("Cannot locate a (any) file name at " & FullFileName & ". The file seems to have become corrupted. Check this file, via notepad and make sure the data contains a list of files to be processed. Also check it is not more than 10Mb. Large files will take a long time to load and process. Original error/ warning: " & AcadEx.Message)
            End Try

            ' NextFile.xml is written even when the lookup fails, in which case it carries the
            ' previous NextDrawingPlotted value.
            NextFileName = "NextFile"
            Dim xmlWriter As XmlTextWriter = New XmlTextWriter(GetAppPath() & "\Config\" & NextFileName & ".xml", Nothing)
            xmlWriter.WriteStartDocument(True)
            xmlWriter.Formatting = Formatting.Indented
            xmlWriter.Indentation = 2
            ' Header
            xmlWriter.WriteComment("User Settings for " & NextFileName)
            xmlWriter.WriteStartElement("DocumentElement")
            xmlWriter.WriteStartElement("Blocks")
            xmlWriter.WriteStartElement("FileName")
            xmlWriter.WriteString(My.Settings.NextDrawingPlotted)
            xmlWriter.WriteEndElement()
            xmlWriter.WriteEndElement()
            xmlWriter.WriteEndElement()
            xmlWriter.WriteEndDocument()
            xmlWriter.Close()

        End Sub


        ''' <summary>
        ''' Runs only when the licence check returns the exact text success!. It saves the list,
        ''' checks that a paper, printer, plot style and space are chosen, starts the helper
        ''' executable, and backs up the checked block names. It then zeroes DrawingCounter and runs
        ''' the batch.
        ''' </summary>
        Public Sub Print()
            Dim appl As FENROTOR_World.License = BlockPlotting.LicenseManager.ActiveLicense
            Dim warnMsg As Boolean = False
            Dim p As Integer = 0
            If appl.CheckLicenseOrTrial(warnMsg, p, False) = "success!" Then

                ' Saving first keeps SelectedDrawings.xml in the same order as the rows that
                ' RunBatchPlot walks by index.
                SaveDrawingList()

                ' The button stays off after a failed check. The selection handlers and
                ' RemoveCompleted switch it back on.
                CmdPlot.Enabled = False

                ' The checks run in this order and report only the first missing choice.
                If CboPaperSize.Text = "None" Then
                    MsgBox("You haven't selected a Paper Size. Select one before you can Proceed.")
                ElseIf CboPrinters.Text = "None" Then
                    MsgBox("You haven't selected a Printer. Select one before you can Proceed.")
                ElseIf CboPlotStyles.Text = "None" Then
                    MsgBox("You haven't selected a Plot Style. Select one before you can Proceed.")
                ElseIf ChkPS.Checked = False And ChkMS.Checked = False Then

                    MsgBox("You haven't selected Model or Paper. Select one or the other before you can Proceed.")

                Else

                    Dim exprt As String = GetAppPath() & "\DWGEXPORT.exe"

                    ' CommencePrinting is True when the user already agreed in the folder pick, so
                    ' the helper starts without asking. Answering No here only skips the helper;
                    ' the backup and the batch still follow.
                    If My.Settings.CommencePrinting = False Then

                        If MessageBox.Show("Start Printing Now?", _
                            "Continue", MessageBoxButtons.YesNo, _
                            MessageBoxIcon.Exclamation, MessageBoxDefaultButton.Button1) = _
                                DialogResult.Yes Then
                            Dim proc1 As New Process()
                            proc1.StartInfo.FileName = exprt
                            proc1.Start()
                        End If
                    Else
                        Dim proc1 As New Process()
                        proc1.StartInfo.FileName = exprt
                        proc1.Start()
                    End If

                    ' Backup the block names selected for this run
                    Dim BackupFileName As String = "Backup"
                    Dim xmlWriter As XmlTextWriter = New XmlTextWriter(GetAppPath() & "\Config\" & BackupFileName & ".xml", Nothing)
                    xmlWriter.WriteStartDocument(True)
                    xmlWriter.Formatting = Formatting.Indented
                    xmlWriter.Indentation = 2
                    ' Header
                    xmlWriter.WriteComment("User Settings for " & BackupFileName)
                    xmlWriter.WriteStartElement("DocumentElement")

                    ' Each checked block name becomes one Backup/FileName entry, written in the
                    ' list order.
                    For Each item In ChkLiBlocks.CheckedItems
                        xmlWriter.WriteStartElement(BackupFileName)
                        xmlWriter.WriteStartElement("FileName")
                        xmlWriter.WriteString(item)
                        xmlWriter.WriteEndElement()
                        xmlWriter.WriteEndElement()
                    Next
                    xmlWriter.WriteEndElement()
                    xmlWriter.WriteEndDocument()
                    xmlWriter.Close()

                    ' Zeroing DrawingCounter makes FillInNextDrawing start at entry 0 of the list
                    ' just saved.
                    My.Settings.DrawingCounter = 0
                    My.Settings.Save()
                    RunBatchPlot()

                End If

                ' Runs after a failed choice check as well, as long as the licence passed.
                Autodesk.AutoCAD.ApplicationServices.Core.Application.SetSystemVariable("PSTYLEPOLICY", 1)

            End If

        End Sub
        Private Sub PrintNow_Click(sender As Object, e As EventArgs) Handles CmdPlot.Click

            ' PSTYLEPOLICY is set to 0 before Print. Print sets it back to 1 only when the licence
            ' check passes, so after a failed check it stays 0.
            Autodesk.AutoCAD.ApplicationServices.Core.Application.SetSystemVariable("PSTYLEPOLICY", 0)

            Print()

        End Sub
        ''' <summary>
        ''' Saves the active drawing under its own name with a backup of the old file. An untitled
        ''' drawing, where DWGTITLED reads 0, is saved instead to a fixed folder under today's date
        ''' in year-month-day form.
        ''' </summary>
        Public Sub SaveActiveDrawing()
            Dim doc As Autodesk.AutoCAD.ApplicationServices.Document
            doc = Autodesk.AutoCAD.ApplicationServices.Core.Application.DocumentManager.MdiActiveDocument
            Dim path As String = doc.Name
            If (Convert.ToInt16(Autodesk.AutoCAD.ApplicationServices.Core.Application.GetSystemVariable("DWGTITLED"))) = 0 Then
                path = "C:\TestData\" & Today().ToString("yyyy-MM-dd") & ".dwg"
            End If
            doc.Database.SaveAs(path, True, Autodesk.AutoCAD.DatabaseServices.DwgVersion.AC1027, doc.Database.SecurityParameters)

        End Sub
        ''' <summary>
        ''' Called on a pool thread on each one-second Elapsed event. It counts seconds in Count
        ''' and, once Count exceeds DelayTime, writes Starting 1 into Questions.xml and stops the
        ''' timer. With a DelayTime of 30, the 31st tick writes the file. TmrCntDown_Tick increments
        ''' the same Count, so while both timers run the threshold arrives sooner.
        ''' </summary>
        Private Sub CancelPrinting(sender As Object, Optional elapsedEventArguments As System.Timers.ElapsedEventArgs = Nothing)
            Dim ticks As Integer = My.Settings.Count
            ticks = ticks + 1
            My.Settings.Count = ticks
            If ticks > My.Settings.DelayTime Then
                Dim FileName As String = "Questions"
                Dim xmlWriter As XmlTextWriter = New XmlTextWriter(GetAppPath() & "\Config\" & FileName & ".xml", Nothing)
                xmlWriter.WriteStartDocument(True)
                xmlWriter.Formatting = Formatting.Indented
                xmlWriter.Indentation = 2
                ' Header
                xmlWriter.WriteComment("User Settings for " & FileName)
                xmlWriter.WriteStartElement("DocumentElement")
                xmlWriter.WriteStartElement(FileName)
                xmlWriter.WriteStartElement("Starting")
                xmlWriter.WriteString(1)
                xmlWriter.WriteEndElement()
                xmlWriter.WriteEndElement()
                xmlWriter.WriteEndElement()
                xmlWriter.WriteEndDocument()
                xmlWriter.Close()
                tmr.Stop()
            End If
        End Sub

        ' Timer stuff

        Private Sub TmrCntDown_Tick(sender As Object, e As EventArgs) Handles TmrCntDown.Tick
            ' Shares Count with CancelPrinting, so the countdown reflects ticks from both timers.
            Dim ticks As Integer = My.Settings.Count
            ticks = ticks + 1
            My.Settings.Count = ticks
            If ticks > My.Settings.DelayTime Then
                LblRestrt.Text = 0
                Return
            End If

            ' For example, a DelayTime of 30 with Count at 12 shows 18. Past the threshold, the
            ' label shows 0.
            LblRestrt.Text = My.Settings.DelayTime - ticks

        End Sub
        Private Sub FrmBlockPlotter_FormClosing(sender As Object, e As FormClosingEventArgs) Handles Me.FormClosing
            ' Keeps the delay choice for the next session, even if it was never changed through
            ' CboDelay.
            My.Settings.DelayTime = CboDelay.Text
            My.Settings.Save()
        End Sub
        ''' <summary>
        ''' Enables Plot only when none of the four choices reads None. It then lists the paper
        ''' sizes the chosen device offers for the current layout and restores the saved paper
        ''' before saving the printer and paper again.
        ''' </summary>
        Private Sub CboPrinters_SelectedIndexChanged(sender As System.Object, e As System.EventArgs) Handles CboPrinters.SelectedIndexChanged
            Dim doc As Autodesk.AutoCAD.ApplicationServices.Document
            Try

                If CboPrinters.Text = "None" Or CboPaperSize.Text = "None" Or CboPlotStyles.Text = "None" Or TxtBlockName.Text = "None" Then
                    CmdPlot.Enabled = False
                Else
                    CmdPlot.Enabled = True
                End If
                CboPaperSize.Items.Clear()
            Catch AcadEx As Autodesk.AutoCAD.Runtime.Exception

                MsgBox("Could not get the settings for any plotter Hardware. You may need to re-  you default plotter hardware. Original Error " & AcadEx.Message)

            End Try
            ' Load the media names of the selected plotter.
            doc = Autodesk.AutoCAD.ApplicationServices.Core.Application.DocumentManager.MdiActiveDocument

            Try

                Using myTrans As Autodesk.AutoCAD.DatabaseServices.Transaction = doc.Database.TransactionManager.StartTransaction
                    Dim BlTB As LayoutManager = LayoutManager.Current
                    ' The layout is only read. The transaction is committed once the media list is
                    ' built.
                    Dim CurntLy As Layout = myTrans.GetObject(BlTB.GetLayoutId(BlTB.CurrentLayout), OpenMode.ForRead)
                    '
                    '    List your paper, media name.
                    '
                    Dim PltInf As PlotInfo = New PlotInfo
                    PltInf.Layout = CurntLy.ObjectId
                    ' The validator changes a copy of the layout's plot settings, so selecting a
                    ' device here leaves the layout itself unchanged.
                    Dim PltSet As PlotSettings = New PlotSettings(CurntLy.ModelType)
                    PltSet.CopyFrom(CurntLy)

                    Dim PltSetVal As PlotSettingsValidator = PlotSettingsValidator.Current

                    ' Set the printer.
                    PltSetVal.SetPlotConfigurationName(PltSet, CboPrinters.Text, vbNullString)
                    PltSetVal.GetCanonicalMediaNameList(PltSet)

                    CboPaperSize.Items.Clear()

                    For Each name As String In PltSetVal.GetCanonicalMediaNameList(PltSet)
                        'here name is Canonical Media Name
                        If Not name.Contains("(") Then
                            CboPaperSize.Items.Add(name)
                        End If

                    Next
                    myTrans.Commit()
                    ' When the new device lists the saved paper, this selects it and raises
                    ' CboPaperSize_SelectedIndexChanged. The value read back on the next line is
                    ' whatever the box then shows.
                    CboPaperSize.Text = My.Settings.PaperType
                End Using
                My.Settings.PaperType = CboPaperSize.Text
                My.Settings.PlotterName = CboPrinters.Text
                My.Settings.Save()
            Catch AcadEx As Autodesk.AutoCAD.Runtime.Exception

                MsgBox("Could not get the settings for any plotter Hardware. You may need to re-  you default plotter hardware. Original Error " & AcadEx.Message)

            End Try

        End Sub
        ''' <summary>
        ''' Applies the same None check as the other selectors, then saves the paper and printer
        ''' together.
        ''' </summary>
        Private Sub CboPaperSize_SelectedIndexChanged(sender As Object, e As EventArgs) Handles CboPaperSize.SelectedIndexChanged

            Try

                If CboPrinters.Text = "None" Or CboPaperSize.Text = "None" Or CboPlotStyles.Text = "None" Or TxtBlockName.Text = "None" Then
                    CmdPlot.Enabled = False
                Else
                    CmdPlot.Enabled = True
                End If
                My.Settings.PaperType = CboPaperSize.Text
                My.Settings.PlotterName = CboPrinters.Text

                My.Settings.Save()
            Catch AcadEx As Autodesk.AutoCAD.Runtime.Exception

                MsgBox("Could not get the settings for any plotter Hardware. You may need to re-  you default plotter hardware. Original Error " & AcadEx.Message)

            End Try

        End Sub
        ''' <summary>
        ''' Only the flag is stored here. The checked box shows its message every time it is
        ''' selected.
        ''' </summary>
        Private Sub OptBlockScale_CheckedChanged(sender As Object, e As EventArgs) Handles OptBlockScale.CheckedChanged
            If OptBlockScale.Checked = True Then
                MsgBox("Im yet to wor out the formula for plottintg to origial blocck scale. All of the measurements of the block are available to me but I cant get the appropriate scale yet.")
                My.Settings.PrintBlockToScale = True
                My.Settings.Save()
            Else
                My.Settings.PrintBlockToScale = False
                My.Settings.Save()
            End If

        End Sub
        Private Sub OptScaledToFit_CheckedChanged(sender As Object, e As EventArgs) Handles OptScaledToFit.CheckedChanged
            If OptScaledToFit.Checked = True Then
                My.Settings.PrintBlockToFit = True
                My.Settings.Save()
            Else
                My.Settings.PrintBlockToFit = False
                My.Settings.Save()
            End If

        End Sub

        ''' <summary>
        ''' Removes the highlighted rows, switches the buttons to match whether any rows remain, and
        ''' resaves the list so file positions keep matching rows.
        ''' </summary>
        Private Sub CmdDelet_Click(sender As Object, e As EventArgs) Handles CmdDelet.Click
            ' Remove the highlighted items from the list.

            Dim selected As ListView.SelectedListViewItemCollection
            Try


                selected = LstDrawings.SelectedItems
                For Each item In selected
                    LstDrawings.Items.Remove(item)
                Next

                If LstDrawings.Items.Count = 0 Then
                    CmdPlot.Enabled = False
                    CmdClearAll.Enabled = False
                Else
                    CmdPlot.Enabled = True
                    CmdClearAll.Enabled = True
                End If
                SaveDrawingList()
            Catch AcadEx As Autodesk.AutoCAD.Runtime.Exception

                MsgBox("Error: The Selected items cannot be removed at this time. Original error" & AcadEx.Message)

            End Try

        End Sub
        ''' <summary>
        ''' Count is always 0 right after Clear, so the first branch is the one that runs. The saved
        ''' file is left with an empty DocumentElement.
        ''' </summary>
        Private Sub CmdClearAll_Click(sender As Object, e As EventArgs) Handles CmdClearAll.Click
            LstDrawings.Items.Clear()
            If LstDrawings.Items.Count = 0 Then
                CmdPlot.Enabled = False
                CmdDelet.Enabled = False
            Else
                CmdPlot.Enabled = True
                CmdDelet.Enabled = True
            End If
            SaveDrawingList()
        End Sub

        ''' <summary>
        ''' Finds the model space record and the current paper-space record in a read-only
        ''' transaction, then lists the blocks referenced in each. Layouts other than the current
        ''' paper space are not scanned.
        ''' </summary>
        Public Sub getBlock()
            Try
                Dim doc As Autodesk.AutoCAD.ApplicationServices.Document = Autodesk.AutoCAD.ApplicationServices.Core.Application.DocumentManager.MdiActiveDocument
                Dim db As Autodesk.AutoCAD.DatabaseServices.Database = doc.Database
                Dim msId As ObjectId
                Dim psId As ObjectId
                Dim tr As Autodesk.AutoCAD.DatabaseServices.Transaction = db.TransactionManager.StartTransaction()
                Using tr
                    Dim bt As BlockTable = tr.GetObject(db.BlockTableId, OpenMode.ForRead)
                    msId = bt(BlockTableRecord.ModelSpace)
                    psId = bt(BlockTableRecord.PaperSpace)
                    tr.Commit()
                End Using
                CollectBlockNames(msId)
                CollectBlockNames(psId)
            Catch AcadEx As Autodesk.AutoCAD.Runtime.Exception
                MsgBox("Error: Cannot collect the blocks from the current drawing. Original error " & AcadEx.Message)
            End Try
        End Sub

        ''' <summary>
        ''' Locks the active document and adds to ChkLiBlocks the definition name of every block
        ''' reference placed directly in the given space. Each name is added once, and nested
        ''' references are not followed. For a dynamic block, the reference points at its anonymous
        ''' definition, so that name is the one listed. Outer AutoCAD errors are ignored, the lock
        ''' is released afterwards, and the result is always 0.
        ''' </summary>
        Public Function CollectBlockNames(btrId As ObjectId) As Integer
            Dim docLock As DocumentLock = Autodesk.AutoCAD.ApplicationServices.Core.Application.DocumentManager.MdiActiveDocument.LockDocument()
            Dim doc As Autodesk.AutoCAD.ApplicationServices.Document = Autodesk.AutoCAD.ApplicationServices.Core.Application.DocumentManager.MdiActiveDocument
            Try
                Dim tr As Autodesk.AutoCAD.DatabaseServices.Transaction = doc.TransactionManager.StartTransaction()
                Using tr
                    Dim btr As BlockTableRecord = tr.GetObject(btrId, OpenMode.ForRead)
                    For Each entId As ObjectId In btr
                        Dim ent As Entity = TryCast(tr.GetObject(entId, OpenMode.ForRead), Entity)
                        If ent IsNot Nothing Then
                            Dim br As BlockReference = TryCast(ent, BlockReference)
                            If br IsNot Nothing Then
                                Dim bd As BlockTableRecord = tr.GetObject(br.BlockTableRecord, OpenMode.ForWrite)
                                Try
                                    ' The Contains test keeps a block that is placed many times,
                                    ' or in both spaces, to a single row.
                                    If Not ChkLiBlocks.Items.Contains(bd.Name) Then
                                        ChkLiBlocks.Items.Add(bd.Name)
                                    End If
                                Catch AcadEx As Autodesk.AutoCAD.Runtime.Exception
                                    MsgBox("Error: Cannot add the block name to the list. Original error " & AcadEx.Message)
                                End Try
                            End If
                        End If
                    Next
                    tr.Commit()
                End Using
            Catch AcadEx As Autodesk.AutoCAD.Runtime.Exception
            End Try
            docLock.Dispose()
            Return 0
        End Function

        ''' <summary>
        ''' Applies the same None check, then saves the chosen style sheet.
        ''' </summary>
        Private Sub PlotStyles_SelectedIndexChanged(sender As Object, e As EventArgs) Handles CboPlotStyles.SelectedIndexChanged
            Try

                If CboPrinters.Text = "None" Or CboPaperSize.Text = "None" Or CboPlotStyles.Text = "None" Or TxtBlockName.Text = "None" Then
                    CmdPlot.Enabled = False
                Else
                    CmdPlot.Enabled = True
                End If
                My.Settings.PlotStyle = CboPlotStyles.Text
                My.Settings.Save()
            Catch AcadEx As Autodesk.AutoCAD.Runtime.Exception
                MsgBox("Error: Cannote make a bookmark out of the current drawing. Original error " & AcadEx.Message)
            End Try
        End Sub

        ''' <summary>
        ''' Only disables Plot. Re-enabling is left to the three combo handlers.
        ''' </summary>
        Private Sub TxtBlockName_Changed(sender As Object, e As EventArgs) Handles TxtBlockName.TextChanged
            Try

                If CboPrinters.Text = "None" Or CboPaperSize.Text = "None" Or CboPlotStyles.Text = "None" Or TxtBlockName.Text = "None" Then
                    CmdPlot.Enabled = False
                End If
            Catch AcadEx As Autodesk.AutoCAD.Runtime.Exception
                MsgBox("Error: Cannote be sure that the block name has changed. Original error " & AcadEx.Message)
            End Try

        End Sub


        ''' <summary>
        ''' Toggles which frame can be used. The single-block option stores no setting of its own.
        ''' </summary>
        Private Sub OptSingleBlock_CheckedChanged(sender As Object, e As EventArgs) Handles OptSingleBlock.CheckedChanged
            If OptSingleBlock.Checked = True Then

                ' Grey out the multiple block stuff.

                FraSingleBlock.Enabled = True
                FraGetBlocks.Enabled = False
                ChkLiBlocks.BackColor = Color.LightGray
            Else
                FraSingleBlock.Enabled = False
                FraGetBlocks.Enabled = True
                ChkLiBlocks.BackColor = Color.White
            End If

        End Sub
        ''' <summary>
        ''' The mirror of OptSingleBlock_CheckedChanged, which also saves PrtintMultipleBlocks.
        ''' </summary>
        Private Sub OptPrtintMultipleBlocks_CheckedChanged(sender As Object, e As EventArgs) Handles OptPrtintMultipleBlocks.CheckedChanged
            If OptPrtintMultipleBlocks.Checked = True Then

                ' Grey out the single block stuff.
                FraSingleBlock.Enabled = False
                FraGetBlocks.Enabled = True
                ChkLiBlocks.BackColor = Color.White
                My.Settings.PrtintMultipleBlocks = True
                My.Settings.Save()

            Else
                FraSingleBlock.Enabled = True
                FraGetBlocks.Enabled = False
                ChkLiBlocks.BackColor = Color.LightGray
                My.Settings.PrtintMultipleBlocks = False
                My.Settings.Save()
            End If

        End Sub
        ''' <summary>
        ''' CancelPrint is read by the batch loops at the start of each row. Clearing Crashed means
        ''' an exit before the loop ends is not treated as a crash.
        ''' </summary>
        Private Sub CmdCancelProcess_Click(sender As Object, e As EventArgs) Handles CmdCancelPlot.Click
            ' Flag the running process to stop.
            My.Settings.CancelPrint = True
            My.Settings.Crashed = False
            My.Settings.Save()

        End Sub
        ''' <summary>
        ''' Writes Starting 0 into Questions.xml, the same content RunBatchPlot writes at the start
        ''' of a run.
        ''' </summary>
        Public Sub Uncrash()

            Try


                Dim FileName As String = "Questions"
                Dim xmlWriter As XmlTextWriter = New XmlTextWriter(GetAppPath() & "\Config\" & FileName & ".xml", Nothing)
                xmlWriter.WriteStartDocument(True)
                xmlWriter.Formatting = Formatting.Indented
                xmlWriter.Indentation = 2
                ' Header
                xmlWriter.WriteComment("User Settings for " & FileName)
                xmlWriter.WriteStartElement("DocumentElement")
                xmlWriter.WriteStartElement(FileName)
                xmlWriter.WriteStartElement("Starting")
                xmlWriter.WriteString(0)
                xmlWriter.WriteEndElement()
                xmlWriter.WriteEndElement()
                xmlWriter.WriteEndElement()
                xmlWriter.WriteEndDocument()
                xmlWriter.Close()

            Catch AcadEx As Autodesk.AutoCAD.Runtime.Exception

                MsgBox("Could not unlock the article. There may bee an unseen problem storin the quotes file." & AcadEx.Message)
            End Try

        End Sub
        ''' <summary>
        ''' Runs only when Crashed was left True. It makes sure the helper is running, resets
        ''' Questions.xml, and replays the saved list from one past DrawingCounter, calling
        ''' actOnCrash with one drawing in LstDrawings at a time. Afterwards it closes the log and
        ''' offers to stop each helper process.
        ''' </summary>
        Private Sub FrmBlockPlotter_Shown(sender As Object, e As EventArgs) Handles Me.Shown


            If My.Settings.Crashed = True Then
                CmdPlot.Enabled = False
                FraDrawings.Text = "Recaliberating the file for you. This may take a while... "

                ' Check whether the plotting service is running.
                Dim processes As Process() = Process.GetProcesses()
                ' When a helper process is found, the jump skips the prompt below.
                For Each p As Process In processes

                    If p.ProcessName = "DWGEXPORT" Then
                        GoTo foundme

                    End If

                Next
                ' The plotting service is not running.
                If MessageBox.Show("Kill the JTB Printing Services Now? It Needs to be open in order to print this PDF?", _
                "Continue", MessageBoxButtons.YesNo, _
                MessageBoxIcon.Exclamation, MessageBoxDefaultButton.Button1) = _
                    DialogResult.Yes Then
                    ' Answering Yes starts the helper from the application folder.
                    Dim exprt As String = GetAppPath() & "\DWGEXPORT.exe"
                    Dim proc1 As New Process()
                    proc1.StartInfo.FileName = exprt
                    proc1.Start()
                End If

foundme:
                Uncrash()

                ' start the restart process.
                LblTotal.Text = My.Settings.TotalDrawingCount

                ' DrawingCounter counts rows ended since Print zeroed it, so the row open at the
                ' crash has the same number. With 4 rows done, row 4 was in progress; adding one
                ' resumes at row 5, skipping the drawing that was open when the run stopped.
                My.Settings.DrawingCounter += 1
                My.Settings.Save()

                Dim FileName As String = "SelectedDrawings"
                Dim FullFileName As String = GetAppPath() & "\Config\" & FileName & ".xml"
                Dim fXMLdoc As New XmlDocument()
                ' The file last written by SaveDrawingList, read back with the same element path.
                fXMLdoc.Load(FullFileName)
                Dim fnodes As XmlNodeList
                Dim strfXMLtoSearch As String = "/DocumentElement/SelectedDrawings"
                fnodes = fXMLdoc.SelectNodes(strfXMLtoSearch)

                Dim y As Integer
                y = My.Settings.DrawingCounter
                Dim n As Integer = 0
                Dim nodeCount As Integer
                nodeCount = fnodes.Count
                Dim increment As Integer = 1
                Try
                    For n = 0 To nodeCount - 1


                        ' actOnCrash clears CancelPrint on entry. A cancel clicked during one pass
                        ' is seen here on the next pass, and every remaining pass then skips
                        ' actOnCrash.
                        If My.Settings.CancelPrint = False Then
                            ' Clearing the rows on each pass means actOnCrash's loop sees exactly
                            ' one row, at index 0.
                            LstDrawings.Items.Clear()

                            ' increment is 1, so each pass puts exactly one drawing, the one at
                            ' index y + n, into LstDrawings and hands it to actOnCrash. With y = 5
                            ' and 8 saved drawings, passes 0 to 2 run rows 5, 6 and 7, and pass 3
                            ' reaches i = 8 and leaves.
                            Dim i As Integer = y + (n * increment)
                            Do While i <> y + ((n + 1) * increment)

                                ' The stop test is equality, so it ends the loop only when y
                                ' starts at or below nodeCount. A larger y reaches Item past the end,
                                ' which returns Nothing, and SelectSingleNode then throws
                                ' NullReferenceException, which is not caught below.
                                If i = nodeCount Then
                                    GoTo finished
                                End If
                                Dim drawingFileName As String = fnodes.Item(i).SelectSingleNode("FileName").InnerText
                                LstDrawings.Items.Add(drawingFileName)
                                i = i + 1

                            Loop

                            ' Each call sets Crashed again and restores the system variables on
                            ' leaving, so a stop during any pass can be resumed once more.
                            actOnCrash()

                        End If
                    Next

finished:

                Catch AcadEx As Autodesk.AutoCAD.Runtime.Exception
                    MsgBox("Could not le=ocate the drawings i'm meant to fix. " & AcadEx.Message)
                End Try


                ' Appended without a line break, closing the last line that actOnCrash wrote.
                Dim objWriterNoWS As System.IO.StreamWriter = File.AppendText(GetAppPath() & "\Erasers.txt")
                objWriterNoWS.Write("The end:")
                objWriterNoWS.Close()

                MsgBox("We've uncrashed the files for you")

                TmrCntDown.Stop()
                LblRestrt.Text = 0

                For Each p As Process In Process.GetProcesses()
                    If p.ProcessName = "DWGEXPORT" Then
                        ' Button2 makes No the default. Answering No stops the asking for any
                        ' remaining helper processes.
                        Dim result As DialogResult = MessageBox.Show("are you sure?", "Continue", MessageBoxButtons.YesNo, MessageBoxIcon.Exclamation, MessageBoxDefaultButton.Button2)
                        If (result = DialogResult.Yes) Then
                            p.Kill()
                        Else
                            Exit For
                        End If

                    End If
                Next
            End If

        End Sub


        Private Sub CboDelay_SelectedIndexChanged(sender As Object, e As EventArgs) Handles CboDelay.SelectedIndexChanged
            ' The delay is saved at once, so a run started next uses it.
            My.Settings.DelayTime = CboDelay.Text
            My.Settings.Save()
        End Sub


        Private Sub CmdExit_Click(sender As Object, e As EventArgs)
            Me.Close()

        End Sub

        ''' <summary>
        ''' Keeps at least one space chosen. If both boxes are cleared, model is turned back on,
        ''' which raises this handler again, and the four tests then save MS and PS to match the
        ''' boxes. Setting PS to False when it is already False raises no event.
        ''' </summary>
        Private Sub chkMS_CheckedChanged(sender As Object, e As EventArgs) Handles ChkMS.CheckedChanged
            If ChkMS.Checked = False And ChkPS.Checked = False Then
                MsgBox("You must choose either Model Space or Paper Space.  " & vbCr & _
                    "Model Space will keep the model without requiring of a rotation.  " & vbCr & _
                    "Paper Space will keep the model at an angle, rotated to the extents.")
                ' One of them must be checked.
                ChkMS.Checked = True
                ChkPS.Checked = False
            End If

            If ChkMS.Checked = True Then
                My.Settings.MS = True
                My.Settings.Save()
            End If

            If ChkMS.Checked = False Then
                My.Settings.MS = False
                My.Settings.Save()
            End If

            If ChkPS.Checked = True Then
                My.Settings.PS = True
                My.Settings.Save()
            End If

            If ChkPS.Checked = False Then
                My.Settings.PS = False
                My.Settings.Save()
            End If

        End Sub

        ''' <summary>
        ''' The mirror of chkMS_CheckedChanged. When both are cleared here, paper space is the one
        ''' turned back on.
        ''' </summary>
        Private Sub chkPS_CheckedChanged(sender As Object, e As EventArgs) Handles ChkPS.CheckedChanged
            If ChkMS.Checked = False And ChkPS.Checked = False Then
                MsgBox("You must choose either Model Space or Paper Space.  " & vbCr & _
                    "Model Space will keep the model without requiring of a rotation.  " & vbCr & _
                    "Paper Space will keep the model at an angle, rotated to the extents.")
                ' One of them must be checked.
                ChkPS.Checked = True
                ChkMS.Checked = False
            End If

            If ChkMS.Checked = True Then
                My.Settings.MS = True
                My.Settings.Save()
            End If

            If ChkMS.Checked = False Then
                My.Settings.MS = False
                My.Settings.Save()
            End If

            If ChkPS.Checked = True Then
                My.Settings.PS = True
                My.Settings.Save()
            End If

            If ChkPS.Checked = False Then
                My.Settings.PS = False
                My.Settings.Save()
            End If

        End Sub

        ''' <summary>
        ''' Closing raises FrmBlockPlotter_FormClosing, which saves the delay choice.
        ''' </summary>
        Private Sub CmdCloseSetup_Click(sender As Object, e As EventArgs) Handles CmdClose.Click
            Me.Close()

        End Sub

        ''' <summary>
        ''' Picks one drawing, opening it as a stream only to confirm it can be read, and keeps its
        ''' path. It then opens the drawing in AutoCAD, fills ChkLiBlocks from its model and current
        ''' paper spaces, and discards the drawing if it was opened here.
        ''' </summary>
        Private Sub CmdDwgList_Click(sender As Object, e As EventArgs) Handles CmdBrowseToFile.Click
            Dim stream As Stream = Nothing
            Dim openFileDialog As New OpenFileDialog()

            openFileDialog.InitialDirectory = My.Settings.DrawiingPath
            openFileDialog.Filter = "dwg files (*.dwg)|*.dwg|All files (*.*)|*.*"
            ' Index 2 makes All files the first filter shown.
            openFileDialog.FilterIndex = 2
            openFileDialog.RestoreDirectory = True

            If openFileDialog.ShowDialog() = System.Windows.Forms.DialogResult.OK Then
                Try
                    stream = openFileDialog.OpenFile()
                    If (stream IsNot Nothing) Then
                        Dim strFileName As String = openFileDialog.FileName
                        My.Settings.DrawiingPath = strFileName
                        My.Settings.Save()
                        TxtDrawingPath.Text = strFileName
                    End If

                Catch AcadEx As Autodesk.AutoCAD.Runtime.Exception
                    MsgBox("Error: Cannot read file from disk. Original error: " & AcadEx.Message)
                Finally

                    If (stream IsNot Nothing) Then stream.Close()
                End Try

                ' The block list is cleared before collecting, so it holds only the blocks from
                ' this drawing.
                ChkLiBlocks.Items.Clear()
                TxtBlockName.Enabled = False
                Try
                    OpenADrawingFile(TxtDrawingPath.Text)
                    getBlock()

                    ' A drawing that was already open stays open, as it does in the batch loops.
                    If IsActiveDocumentOpen = False Then

                        Autodesk.AutoCAD.ApplicationServices.Core.Application.DocumentManager.MdiActiveDocument.CloseAndDiscard()

                    End If

                Catch AcadEx As Autodesk.AutoCAD.Runtime.Exception

                    ' On a failed load, the error is only stored in ErrorString; no message
                    ' reports it apart from the closing notice below.
                    My.Settings.ErrorString = TxtDrawingPath.Text & " cannot be loaded. Original error/warning: " & AcadEx.Message

                    My.Settings.Save()

                End Try

                MsgBox("We've now collected information on the layers the extents of block found within the file. " _
                & vbCr & "This file will be saved and used to fix in place the task to select all the layers (below)" _
                & " to move on to whether to lock all the layers.")
            End If

        End Sub
    End Class
End Namespace
