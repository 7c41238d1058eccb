Namespace BlockPlotter
    <Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
    Partial Class FrmBlockPlotter
        Inherits System.Windows.Forms.Form

        'Form overrides dispose to clean up the component list.
        <System.Diagnostics.DebuggerNonUserCode()> _
        Protected Overrides Sub Dispose(ByVal disposing As Boolean)
            Try
                If disposing AndAlso components IsNot Nothing Then
                    components.Dispose()
                End If
            Finally
                MyBase.Dispose(disposing)
            End Try
        End Sub

        'Required by the Windows Form Designer
        Private components As System.ComponentModel.IContainer

        'NOTE: The following procedure is required by the Windows Form Designer
        'It can be modified using the Windows Form Designer.  
        'Do not modify it using the code editor.
        <System.Diagnostics.DebuggerStepThrough()> _
        Private Sub InitializeComponent()
            Me.components = New System.ComponentModel.Container()
            Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(FrmBlockPlotter))
            Me.Label1 = New System.Windows.Forms.Label()
            Me.TxtFolderPath = New System.Windows.Forms.TextBox()
            Me.CmdPlot = New System.Windows.Forms.Button()
            Me.CmdBrowse = New System.Windows.Forms.Button()
            Me.FolderBrowserDialog1 = New System.Windows.Forms.FolderBrowserDialog()
            Me.CboPrinters = New System.Windows.Forms.ComboBox()
            Me.CboPaperSize = New System.Windows.Forms.ComboBox()
            Me.GroupBox2 = New System.Windows.Forms.GroupBox()
            Me.OptScaledToFit = New System.Windows.Forms.RadioButton()
            Me.OptBlockScale = New System.Windows.Forms.RadioButton()
            Me.ChkPS = New System.Windows.Forms.CheckBox()
            Me.ChkMS = New System.Windows.Forms.CheckBox()
            Me.GroupBox3 = New System.Windows.Forms.GroupBox()
            Me.Label2 = New System.Windows.Forms.Label()
            Me.CboPlotStyles = New System.Windows.Forms.ComboBox()
            Me.Label4 = New System.Windows.Forms.Label()
            Me.Label3 = New System.Windows.Forms.Label()
            Me.TxtBlockName = New System.Windows.Forms.TextBox()
            Me.CmdDelet = New System.Windows.Forms.Button()
            Me.CmdClearAll = New System.Windows.Forms.Button()
            Me.ChkLiBlocks = New System.Windows.Forms.CheckedListBox()
            Me.FraGetBlocks = New System.Windows.Forms.GroupBox()
            Me.GroupBox7 = New System.Windows.Forms.GroupBox()
            Me.Label8 = New System.Windows.Forms.Label()
            Me.CmdBrowseToFile = New System.Windows.Forms.Button()
            Me.TxtDrawingPath = New System.Windows.Forms.TextBox()
            Me.FraDrawings = New System.Windows.Forms.GroupBox()
            Me.LstDrawings = New System.Windows.Forms.ListView()
            Me.ClmDWG = New System.Windows.Forms.ColumnHeader()
            Me.LblTotal = New System.Windows.Forms.Label()
            Me.Label7 = New System.Windows.Forms.Label()
            Me.Label6 = New System.Windows.Forms.Label()
            Me.LblDrawingCounter = New System.Windows.Forms.Label()
            Me.PbPrintBlocks = New System.Windows.Forms.ProgressBar()
            Me.PbGetDrawings = New System.Windows.Forms.ProgressBar()
            Me.FraSingleBlock = New System.Windows.Forms.GroupBox()
            Me.Label5 = New System.Windows.Forms.Label()
            Me.OptSingleBlock = New System.Windows.Forms.RadioButton()
            Me.OptPrtintMultipleBlocks = New System.Windows.Forms.RadioButton()
            Me.GroupBox4 = New System.Windows.Forms.GroupBox()
            Me.FolderBrowserDialog2 = New System.Windows.Forms.FolderBrowserDialog()
            Me.CmdCancelPlot = New System.Windows.Forms.Button()
            Me.CboDelay = New System.Windows.Forms.ComboBox()
            Me.FraPlotSettings = New System.Windows.Forms.GroupBox()
            Me.GroupBox1 = New System.Windows.Forms.GroupBox()
            Me.TabControl1 = New System.Windows.Forms.TabControl()
            Me.TabPrint = New System.Windows.Forms.TabPage()
            Me.GroupBox5 = New System.Windows.Forms.GroupBox()
            Me.TabPrintSettings = New System.Windows.Forms.TabPage()
            Me.CmdClose = New System.Windows.Forms.Button()
            Me.OpenFileDialog1 = New System.Windows.Forms.OpenFileDialog()
            Me.LblRestrt = New System.Windows.Forms.Label()
            Me.TmrCntDown = New System.Windows.Forms.Timer(Me.components)
            Me.Label9 = New System.Windows.Forms.Label()
            Me.Label10 = New System.Windows.Forms.Label()
            Me.GroupBox2.SuspendLayout()
            Me.GroupBox3.SuspendLayout()
            Me.FraGetBlocks.SuspendLayout()
            Me.GroupBox7.SuspendLayout()
            Me.FraDrawings.SuspendLayout()
            Me.FraSingleBlock.SuspendLayout()
            Me.GroupBox4.SuspendLayout()
            Me.FraPlotSettings.SuspendLayout()
            Me.GroupBox1.SuspendLayout()
            Me.TabControl1.SuspendLayout()
            Me.TabPrint.SuspendLayout()
            Me.GroupBox5.SuspendLayout()
            Me.TabPrintSettings.SuspendLayout()
            Me.SuspendLayout()
            '
            'Label1
            '
            Me.Label1.AutoSize = True
            Me.Label1.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
            Me.Label1.Location = New System.Drawing.Point(6, 16)
            Me.Label1.Name = "Label1"
            Me.Label1.Size = New System.Drawing.Size(86, 13)
            Me.Label1.TabIndex = 9
            Me.Label1.Text = "Template Folder"
            '
            'TxtFolderPath
            '
            Me.TxtFolderPath.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
            Me.TxtFolderPath.Enabled = False
            Me.TxtFolderPath.Location = New System.Drawing.Point(118, 14)
            Me.TxtFolderPath.Name = "txtFolderPath"
            Me.TxtFolderPath.Size = New System.Drawing.Size(335, 20)
            Me.TxtFolderPath.TabIndex = 8
            '
            'CmdPlot
            '
            Me.CmdPlot.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
            Me.CmdPlot.Enabled = False
            Me.CmdPlot.Location = New System.Drawing.Point(442, 605)
            Me.CmdPlot.Name = "CmdPlot"
            Me.CmdPlot.Size = New System.Drawing.Size(88, 21)
            Me.CmdPlot.TabIndex = 7
            Me.CmdPlot.Text = "Plot Now"
            Me.CmdPlot.UseVisualStyleBackColor = True
            '
            'CmdBrowse
            '
            Me.CmdBrowse.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
            Me.CmdBrowse.Location = New System.Drawing.Point(459, 13)
            Me.CmdBrowse.Name = "CmdBrowse"
            Me.CmdBrowse.Size = New System.Drawing.Size(37, 22)
            Me.CmdBrowse.TabIndex = 11
            Me.CmdBrowse.Text = "..."
            Me.CmdBrowse.UseVisualStyleBackColor = True
            '
            'CboPrinters
            '
            Me.CboPrinters.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
            Me.CboPrinters.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
            Me.CboPrinters.FormattingEnabled = True
            Me.CboPrinters.Location = New System.Drawing.Point(113, 19)
            Me.CboPrinters.Name = "CboPrinters"
            Me.CboPrinters.Size = New System.Drawing.Size(362, 21)
            Me.CboPrinters.TabIndex = 12
            '
            'CboPaperSize
            '
            Me.CboPaperSize.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
            Me.CboPaperSize.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
            Me.CboPaperSize.FormattingEnabled = True
            Me.CboPaperSize.Location = New System.Drawing.Point(113, 42)
            Me.CboPaperSize.Name = "CboPaperSize"
            Me.CboPaperSize.Size = New System.Drawing.Size(362, 21)
            Me.CboPaperSize.TabIndex = 13
            '
            'GroupBox2
            '
            Me.GroupBox2.Controls.Add(Me.OptScaledToFit)
            Me.GroupBox2.Controls.Add(Me.OptBlockScale)
            Me.GroupBox2.Location = New System.Drawing.Point(191, 19)
            Me.GroupBox2.Name = "GroupBox2"
            Me.GroupBox2.Size = New System.Drawing.Size(313, 74)
            Me.GroupBox2.TabIndex = 15
            Me.GroupBox2.TabStop = False
            Me.GroupBox2.Text = "Print Block to Scale"
            '
            'OptScaledToFit
            '
            Me.OptScaledToFit.AutoSize = True
            Me.OptScaledToFit.Checked = True
            Me.OptScaledToFit.Location = New System.Drawing.Point(14, 20)
            Me.OptScaledToFit.Name = "OptScaledToFit"
            Me.OptScaledToFit.Size = New System.Drawing.Size(130, 17)
            Me.OptScaledToFit.TabIndex = 3
            Me.OptScaledToFit.TabStop = True
            Me.OptScaledToFit.Text = "Scaled to fit into Paper"
            Me.OptScaledToFit.UseVisualStyleBackColor = True
            '
            'OptBlockScale
            '
            Me.OptBlockScale.AutoSize = True
            Me.OptBlockScale.Location = New System.Drawing.Point(14, 41)
            Me.OptBlockScale.Name = "OptBlockScale"
            Me.OptBlockScale.Size = New System.Drawing.Size(158, 17)
            Me.OptBlockScale.TabIndex = 2
            Me.OptBlockScale.Text = "To Block Original Scale"
            Me.OptBlockScale.UseVisualStyleBackColor = True
            '
            'ChkPS
            '
            Me.ChkPS.AutoSize = True
            Me.ChkPS.Location = New System.Drawing.Point(14, 43)
            Me.ChkPS.Name = "CHKPS"
            Me.ChkPS.Size = New System.Drawing.Size(107, 17)
            Me.ChkPS.TabIndex = 5
            Me.ChkPS.Text = "Paper Space"
            Me.ChkPS.UseVisualStyleBackColor = True
            '
            'ChkMS
            '
            Me.ChkMS.AutoSize = True
            Me.ChkMS.Location = New System.Drawing.Point(14, 20)
            Me.ChkMS.Name = "ChkMS"
            Me.ChkMS.Size = New System.Drawing.Size(108, 17)
            Me.ChkMS.TabIndex = 4
            Me.ChkMS.Text = "Model Space"
            Me.ChkMS.UseVisualStyleBackColor = True
            '
            'GroupBox3
            '
            Me.GroupBox3.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
            Me.GroupBox3.Controls.Add(Me.Label2)
            Me.GroupBox3.Controls.Add(Me.CboPlotStyles)
            Me.GroupBox3.Controls.Add(Me.Label4)
            Me.GroupBox3.Controls.Add(Me.Label3)
            Me.GroupBox3.Controls.Add(Me.CboPaperSize)
            Me.GroupBox3.Controls.Add(Me.CboPrinters)
            Me.GroupBox3.Location = New System.Drawing.Point(6, 44)
            Me.GroupBox3.Name = "GroupBox3"
            Me.GroupBox3.Size = New System.Drawing.Size(490, 104)
            Me.GroupBox3.TabIndex = 16
            Me.GroupBox3.TabStop = False
            Me.GroupBox3.Text = "Printer Settings"
            '
            'Label2
            '
            Me.Label2.AutoSize = True
            Me.Label2.Location = New System.Drawing.Point(5, 69)
            Me.Label2.Name = "Label2"
            Me.Label2.Size = New System.Drawing.Size(51, 13)
            Me.Label2.TabIndex = 17
            Me.Label2.Text = "Plot Style"
            '
            'CboPlotStyles
            '
            Me.CboPlotStyles.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
            Me.CboPlotStyles.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
            Me.CboPlotStyles.FormattingEnabled = True
            Me.CboPlotStyles.Location = New System.Drawing.Point(113, 65)
            Me.CboPlotStyles.Name = "CboPlotStyles"
            Me.CboPlotStyles.Size = New System.Drawing.Size(362, 21)
            Me.CboPlotStyles.TabIndex = 16
            '
            'Label4
            '
            Me.Label4.AutoSize = True
            Me.Label4.Location = New System.Drawing.Point(5, 45)
            Me.Label4.Name = "Label4"
            Me.Label4.Size = New System.Drawing.Size(58, 13)
            Me.Label4.TabIndex = 15
            Me.Label4.Text = "Paper Size"
            '
            'Label3
            '
            Me.Label3.AutoSize = True
            Me.Label3.Location = New System.Drawing.Point(5, 22)
            Me.Label3.Name = "Label3"
            Me.Label3.Size = New System.Drawing.Size(37, 13)
            Me.Label3.TabIndex = 14
            Me.Label3.Text = "Layer:"
            '
            'TxtBlockName
            '
            Me.TxtBlockName.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
            Me.TxtBlockName.Location = New System.Drawing.Point(85, 18)
            Me.TxtBlockName.Name = "TxtBlockName"
            Me.TxtBlockName.Size = New System.Drawing.Size(382, 20)
            Me.TxtBlockName.TabIndex = 50
            Me.TxtBlockName.Text = "DG_TITLE_BLOCK"
            '
            'CmdDelet
            '
            Me.CmdDelet.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
            Me.CmdDelet.Enabled = False
            Me.CmdDelet.Location = New System.Drawing.Point(6, 508)
            Me.CmdDelet.Name = "CmdDelet"
            Me.CmdDelet.Size = New System.Drawing.Size(71, 21)
            Me.CmdDelet.TabIndex = 47
            Me.CmdDelet.Text = "Remove"
            Me.CmdDelet.UseVisualStyleBackColor = True
            '
            'CmdClearAll
            '
            Me.CmdClearAll.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
            Me.CmdClearAll.Enabled = False
            Me.CmdClearAll.Location = New System.Drawing.Point(83, 508)
            Me.CmdClearAll.Name = "CmdClearAll"
            Me.CmdClearAll.Size = New System.Drawing.Size(97, 21)
            Me.CmdClearAll.TabIndex = 48
            Me.CmdClearAll.Text = "Clear List"
            Me.CmdClearAll.UseVisualStyleBackColor = True
            '
            'ChkLiBlocks
            '
            Me.ChkLiBlocks.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                Or System.Windows.Forms.AnchorStyles.Left) _
                Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
            Me.ChkLiBlocks.CheckOnClick = True
            Me.ChkLiBlocks.FormattingEnabled = True
            Me.ChkLiBlocks.Location = New System.Drawing.Point(6, 74)
            Me.ChkLiBlocks.Name = "ChkLiBlocks"
            Me.ChkLiBlocks.Size = New System.Drawing.Size(471, 214)
            Me.ChkLiBlocks.TabIndex = 49
            '
            'FraGetBlocks
            '
            Me.FraGetBlocks.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                Or System.Windows.Forms.AnchorStyles.Left) _
                Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
            Me.FraGetBlocks.Controls.Add(Me.GroupBox7)
            Me.FraGetBlocks.Controls.Add(Me.ChkLiBlocks)
            Me.FraGetBlocks.Location = New System.Drawing.Point(9, 105)
            Me.FraGetBlocks.Name = "FraGetBlocks"
            Me.FraGetBlocks.Size = New System.Drawing.Size(483, 303)
            Me.FraGetBlocks.TabIndex = 50
            Me.FraGetBlocks.TabStop = False
            '
            'GroupBox7
            '
            Me.GroupBox7.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
            Me.GroupBox7.Controls.Add(Me.Label8)
            Me.GroupBox7.Controls.Add(Me.CmdBrowseToFile)
            Me.GroupBox7.Controls.Add(Me.TxtDrawingPath)
            Me.GroupBox7.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
            Me.GroupBox7.Location = New System.Drawing.Point(7, 16)
            Me.GroupBox7.Name = "GroupBox7"
            Me.GroupBox7.Size = New System.Drawing.Size(470, 52)
            Me.GroupBox7.TabIndex = 50
            Me.GroupBox7.TabStop = False
            Me.GroupBox7.Text = "Blocks in Drawing"
            '
            'Label8
            '
            Me.Label8.AutoSize = True
            Me.Label8.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
            Me.Label8.Location = New System.Drawing.Point(12, 22)
            Me.Label8.Name = "Label8"
            Me.Label8.Size = New System.Drawing.Size(56, 13)
            Me.Label8.TabIndex = 5
            Me.Label8.Text = "Select File"
            '
            'CmdBrowseToFile
            '
            Me.CmdBrowseToFile.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
            Me.CmdBrowseToFile.Location = New System.Drawing.Point(426, 17)
            Me.CmdBrowseToFile.Name = "CmdBrowseToFile"
            Me.CmdBrowseToFile.Size = New System.Drawing.Size(35, 20)
            Me.CmdBrowseToFile.TabIndex = 4
            Me.CmdBrowseToFile.Text = "..."
            Me.CmdBrowseToFile.UseVisualStyleBackColor = True
            '
            'TxtDrawingPath
            '
            Me.TxtDrawingPath.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
            Me.TxtDrawingPath.Enabled = False
            Me.TxtDrawingPath.Location = New System.Drawing.Point(79, 17)
            Me.TxtDrawingPath.Name = "txtDrawingPath"
            Me.TxtDrawingPath.Size = New System.Drawing.Size(345, 20)
            Me.TxtDrawingPath.TabIndex = 3
            '
            'FraDrawings
            '
            Me.FraDrawings.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                Or System.Windows.Forms.AnchorStyles.Left) _
                Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
            Me.FraDrawings.Controls.Add(Me.LstDrawings)
            Me.FraDrawings.Controls.Add(Me.LblTotal)
            Me.FraDrawings.Controls.Add(Me.Label7)
            Me.FraDrawings.Controls.Add(Me.Label6)
            Me.FraDrawings.Controls.Add(Me.LblDrawingCounter)
            Me.FraDrawings.Location = New System.Drawing.Point(6, 154)
            Me.FraDrawings.Name = "FraDrawings"
            Me.FraDrawings.Size = New System.Drawing.Size(490, 348)
            Me.FraDrawings.TabIndex = 52
            Me.FraDrawings.TabStop = False
            Me.FraDrawings.Text = "Drawings"
            '
            'LstDrawings
            '
            Me.LstDrawings.AllowColumnReorder = True
            Me.LstDrawings.Columns.AddRange(New System.Windows.Forms.ColumnHeader() {Me.ClmDWG})
            Me.LstDrawings.Dock = System.Windows.Forms.DockStyle.Fill
            Me.LstDrawings.FullRowSelect = True
            Me.LstDrawings.GridLines = True
            Me.LstDrawings.HideSelection = False
            Me.LstDrawings.Location = New System.Drawing.Point(3, 16)
            Me.LstDrawings.Name = "LstDrawings"
            Me.LstDrawings.ShowItemToolTips = True
            Me.LstDrawings.Size = New System.Drawing.Size(484, 329)
            Me.LstDrawings.Sorting = System.Windows.Forms.SortOrder.Ascending
            Me.LstDrawings.TabIndex = 45
            Me.LstDrawings.UseCompatibleStateImageBehavior = False
            Me.LstDrawings.View = System.Windows.Forms.View.Details
            '
            'ClmDWG
            '
            Me.ClmDWG.Text = "Drawings"
            Me.ClmDWG.Width = 1000
            '
            'LblTotal
            '
            Me.LblTotal.AutoSize = True
            Me.LblTotal.Location = New System.Drawing.Point(434, 0)
            Me.LblTotal.Name = "LblTotal"
            Me.LblTotal.Size = New System.Drawing.Size(13, 13)
            Me.LblTotal.TabIndex = 69
            Me.LblTotal.Text = "00"
            '
            'Label7
            '
            Me.Label7.AutoSize = True
            Me.Label7.Location = New System.Drawing.Point(394, 0)
            Me.Label7.Name = "Label7"
            Me.Label7.Size = New System.Drawing.Size(34, 13)
            Me.Label7.TabIndex = 68
            Me.Label7.Text = "Total "
            '
            'Label6
            '
            Me.Label6.AutoSize = True
            Me.Label6.Location = New System.Drawing.Point(198, 0)
            Me.Label6.Name = "Label6"
            Me.Label6.Size = New System.Drawing.Size(90, 13)
            Me.Label6.TabIndex = 67
            Me.Label6.Text = "Plotting Now as:"
            '
            'LblDrawingCounter
            '
            Me.LblDrawingCounter.AutoSize = True
            Me.LblDrawingCounter.Location = New System.Drawing.Point(294, 0)
            Me.LblDrawingCounter.Name = "LblDrawingCounter"
            Me.LblDrawingCounter.Size = New System.Drawing.Size(0, 13)
            Me.LblDrawingCounter.TabIndex = 66
            '
            'PbPrintBlocks
            '
            Me.PbPrintBlocks.Anchor = CType(((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left) _
                Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
            Me.PbPrintBlocks.Location = New System.Drawing.Point(6, 584)
            Me.PbPrintBlocks.Name = "PbPrintBlocks"
            Me.PbPrintBlocks.Size = New System.Drawing.Size(524, 15)
            Me.PbPrintBlocks.TabIndex = 54
            '
            'PbGetDrawings
            '
            Me.PbGetDrawings.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
            Me.PbGetDrawings.Location = New System.Drawing.Point(118, 13)
            Me.PbGetDrawings.Name = "PbGetDrawings"
            Me.PbGetDrawings.Size = New System.Drawing.Size(335, 20)
            Me.PbGetDrawings.TabIndex = 55
            Me.PbGetDrawings.Visible = False
            '
            'FraSingleBlock
            '
            Me.FraSingleBlock.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
            Me.FraSingleBlock.Controls.Add(Me.Label5)
            Me.FraSingleBlock.Controls.Add(Me.TxtBlockName)
            Me.FraSingleBlock.Location = New System.Drawing.Point(10, 34)
            Me.FraSingleBlock.Name = "FraSingleBlock"
            Me.FraSingleBlock.Size = New System.Drawing.Size(482, 51)
            Me.FraSingleBlock.TabIndex = 56
            Me.FraSingleBlock.TabStop = False
            '
            'Label5
            '
            Me.Label5.AutoSize = True
            Me.Label5.Location = New System.Drawing.Point(11, 21)
            Me.Label5.Name = "Label5"
            Me.Label5.Size = New System.Drawing.Size(68, 13)
            Me.Label5.TabIndex = 58
            Me.Label5.Text = "Block Name:"
            '
            'OptSingleBlock
            '
            Me.OptSingleBlock.AutoSize = True
            Me.OptSingleBlock.Checked = True
            Me.OptSingleBlock.Location = New System.Drawing.Point(15, 19)
            Me.OptSingleBlock.Name = "OptSingleBlock"
            Me.OptSingleBlock.Size = New System.Drawing.Size(117, 17)
            Me.OptSingleBlock.TabIndex = 57
            Me.OptSingleBlock.TabStop = True
            Me.OptSingleBlock.Text = "Print Single Block"
            Me.OptSingleBlock.UseVisualStyleBackColor = True
            '
            'OptPrtintMultipleBlocks
            '
            Me.OptPrtintMultipleBlocks.AutoSize = True
            Me.OptPrtintMultipleBlocks.Location = New System.Drawing.Point(15, 89)
            Me.OptPrtintMultipleBlocks.Name = "OptPrtintMultipleBlocks"
            Me.OptPrtintMultipleBlocks.Size = New System.Drawing.Size(120, 17)
            Me.OptPrtintMultipleBlocks.TabIndex = 58
            Me.OptPrtintMultipleBlocks.TabStop = True
            Me.OptPrtintMultipleBlocks.Text = "Print Multiple Blocks"
            Me.OptPrtintMultipleBlocks.UseVisualStyleBackColor = True
            '
            'GroupBox4
            '
            Me.GroupBox4.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                Or System.Windows.Forms.AnchorStyles.Left) _
                Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
            Me.GroupBox4.Controls.Add(Me.OptSingleBlock)
            Me.GroupBox4.Controls.Add(Me.FraSingleBlock)
            Me.GroupBox4.Controls.Add(Me.OptPrtintMultipleBlocks)
            Me.GroupBox4.Controls.Add(Me.FraGetBlocks)
            Me.GroupBox4.Location = New System.Drawing.Point(6, 99)
            Me.GroupBox4.Name = "GroupBox4"
            Me.GroupBox4.Size = New System.Drawing.Size(498, 424)
            Me.GroupBox4.TabIndex = 57
            Me.GroupBox4.TabStop = False
            Me.GroupBox4.Text = "Plot Settings"
            '
            'CmdCancelPlot
            '
            Me.CmdCancelPlot.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
            Me.CmdCancelPlot.Location = New System.Drawing.Point(6, 605)
            Me.CmdCancelPlot.Name = "CmdCancelPlot"
            Me.CmdCancelPlot.Size = New System.Drawing.Size(150, 21)
            Me.CmdCancelPlot.TabIndex = 61
            Me.CmdCancelPlot.Text = "Cancel Plotting"
            Me.CmdCancelPlot.UseVisualStyleBackColor = True
            '
            'CboDelay
            '
            Me.CboDelay.FormattingEnabled = True
            Me.CboDelay.Items.AddRange(New Object() {"5", "10", "15", "20", "25", "30", "35", "40", "45", "50", "55", "60", "65", "70", "75", "80"})
            Me.CboDelay.Location = New System.Drawing.Point(556, 560)
            Me.CboDelay.Name = "CboDelay"
            Me.CboDelay.Size = New System.Drawing.Size(35, 21)
            Me.CboDelay.TabIndex = 62
            Me.CboDelay.Text = "55"
            Me.CboDelay.Visible = False
            '
            'FraPlotSettings
            '
            Me.FraPlotSettings.Controls.Add(Me.GroupBox1)
            Me.FraPlotSettings.Controls.Add(Me.GroupBox2)
            Me.FraPlotSettings.Controls.Add(Me.GroupBox4)
            Me.FraPlotSettings.Dock = System.Windows.Forms.DockStyle.Fill
            Me.FraPlotSettings.Location = New System.Drawing.Point(3, 3)
            Me.FraPlotSettings.Name = "FraPlotSettings"
            Me.FraPlotSettings.Size = New System.Drawing.Size(510, 539)
            Me.FraPlotSettings.TabIndex = 67
            Me.FraPlotSettings.TabStop = False
            '
            'GroupBox1
            '
            Me.GroupBox1.Controls.Add(Me.ChkPS)
            Me.GroupBox1.Controls.Add(Me.ChkMS)
            Me.GroupBox1.Location = New System.Drawing.Point(6, 19)
            Me.GroupBox1.Name = "GroupBox1"
            Me.GroupBox1.Size = New System.Drawing.Size(179, 74)
            Me.GroupBox1.TabIndex = 68
            Me.GroupBox1.TabStop = False
            Me.GroupBox1.Text = "Plot Space"
            '
            'TabControl1
            '
            Me.TabControl1.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                Or System.Windows.Forms.AnchorStyles.Left) _
                Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
            Me.TabControl1.Controls.Add(Me.TabPrint)
            Me.TabControl1.Controls.Add(Me.TabPrintSettings)
            Me.TabControl1.Location = New System.Drawing.Point(6, 7)
            Me.TabControl1.Name = "TabControl1"
            Me.TabControl1.SelectedIndex = 0
            Me.TabControl1.Size = New System.Drawing.Size(524, 571)
            Me.TabControl1.TabIndex = 70
            '
            'TabPrint
            '
            Me.TabPrint.Controls.Add(Me.GroupBox5)
            Me.TabPrint.Location = New System.Drawing.Point(4, 22)
            Me.TabPrint.Name = "TabPrint"
            Me.TabPrint.Padding = New System.Windows.Forms.Padding(3)
            Me.TabPrint.Size = New System.Drawing.Size(516, 545)
            Me.TabPrint.TabIndex = 0
            Me.TabPrint.Text = "Plot Now"
            Me.TabPrint.UseVisualStyleBackColor = True
            '
            'GroupBox5
            '
            Me.GroupBox5.Controls.Add(Me.Label1)
            Me.GroupBox5.Controls.Add(Me.CmdClearAll)
            Me.GroupBox5.Controls.Add(Me.CmdDelet)
            Me.GroupBox5.Controls.Add(Me.GroupBox3)
            Me.GroupBox5.Controls.Add(Me.CmdBrowse)
            Me.GroupBox5.Controls.Add(Me.PbGetDrawings)
            Me.GroupBox5.Controls.Add(Me.FraDrawings)
            Me.GroupBox5.Controls.Add(Me.TxtFolderPath)
            Me.GroupBox5.Dock = System.Windows.Forms.DockStyle.Fill
            Me.GroupBox5.Location = New System.Drawing.Point(3, 3)
            Me.GroupBox5.Name = "GroupBox5"
            Me.GroupBox5.Size = New System.Drawing.Size(510, 539)
            Me.GroupBox5.TabIndex = 63
            Me.GroupBox5.TabStop = False
            '
            'TabPrintSettings
            '
            Me.TabPrintSettings.Controls.Add(Me.FraPlotSettings)
            Me.TabPrintSettings.Location = New System.Drawing.Point(4, 22)
            Me.TabPrintSettings.Name = "TabPrintSettings"
            Me.TabPrintSettings.Padding = New System.Windows.Forms.Padding(3)
            Me.TabPrintSettings.Size = New System.Drawing.Size(516, 545)
            Me.TabPrintSettings.TabIndex = 1
            Me.TabPrintSettings.Text = "Plot to File Settings"
            Me.TabPrintSettings.UseVisualStyleBackColor = True
            '
            'CmdClose
            '
            Me.CmdClose.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
            Me.CmdClose.Location = New System.Drawing.Point(361, 605)
            Me.CmdClose.Name = "CmdClose"
            Me.CmdClose.Size = New System.Drawing.Size(75, 21)
            Me.CmdClose.TabIndex = 71
            Me.CmdClose.Text = "Close"
            Me.CmdClose.UseVisualStyleBackColor = True
            '
            'OpenFileDialog1
            '
            Me.OpenFileDialog1.FileName = "OpenFileDialog1"
            '
            'LblRestrt
            '
            Me.LblRestrt.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
            Me.LblRestrt.AutoSize = True
            Me.LblRestrt.Location = New System.Drawing.Point(78, 640)
            Me.LblRestrt.Name = "lblRestrt"
            Me.LblRestrt.Size = New System.Drawing.Size(13, 13)
            Me.LblRestrt.TabIndex = 72
            Me.LblRestrt.Text = "00"
            '
            'TmrCntDown
            '
            Me.TmrCntDown.Interval = 1000
            '
            'Label9
            '
            Me.Label9.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
            Me.Label9.AutoSize = True
            Me.Label9.Location = New System.Drawing.Point(3, 640)
            Me.Label9.Name = "Label9"
            Me.Label9.Size = New System.Drawing.Size(72, 13)
            Me.Label9.TabIndex = 73
            Me.Label9.Text = "Auppliying in :"
            '
            'Label10
            '
            Me.Label10.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
            Me.Label10.AutoSize = True
            Me.Label10.Location = New System.Drawing.Point(93, 640)
            Me.Label10.Name = "Label10"
            Me.Label10.Size = New System.Drawing.Size(49, 13)
            Me.Label10.TabIndex = 74
            Me.Label10.Text = "Seconds"
            '
            'FrmBlockPlotter
            '
            Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
            Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
            Me.ClientSize = New System.Drawing.Size(534, 662)
            Me.Controls.Add(Me.Label10)
            Me.Controls.Add(Me.Label9)
            Me.Controls.Add(Me.LblRestrt)
            Me.Controls.Add(Me.CmdClose)
            Me.Controls.Add(Me.TabControl1)
            Me.Controls.Add(Me.CboDelay)
            Me.Controls.Add(Me.CmdPlot)
            Me.Controls.Add(Me.CmdCancelPlot)
            Me.Controls.Add(Me.PbPrintBlocks)
            Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
            Me.MinimumSize = New System.Drawing.Size(542, 689)
            Me.Name = "FrmBlockPlotter"
            Me.Text = "Vertex Tools Block Plotter (v2.0)"
            Me.GroupBox2.ResumeLayout(False)
            Me.GroupBox2.PerformLayout()
            Me.GroupBox3.ResumeLayout(False)
            Me.GroupBox3.PerformLayout()
            Me.FraGetBlocks.ResumeLayout(False)
            Me.GroupBox7.ResumeLayout(False)
            Me.GroupBox7.PerformLayout()
            Me.FraDrawings.ResumeLayout(False)
            Me.FraDrawings.PerformLayout()
            Me.FraSingleBlock.ResumeLayout(False)
            Me.FraSingleBlock.PerformLayout()
            Me.GroupBox4.ResumeLayout(False)
            Me.GroupBox4.PerformLayout()
            Me.FraPlotSettings.ResumeLayout(False)
            Me.GroupBox1.ResumeLayout(False)
            Me.GroupBox1.PerformLayout()
            Me.TabControl1.ResumeLayout(False)
            Me.TabPrint.ResumeLayout(False)
            Me.GroupBox5.ResumeLayout(False)
            Me.GroupBox5.PerformLayout()
            Me.TabPrintSettings.ResumeLayout(False)
            Me.ResumeLayout(False)
            Me.PerformLayout()

        End Sub
        Friend WithEvents Label1 As System.Windows.Forms.Label
        Friend WithEvents TxtFolderPath As System.Windows.Forms.TextBox
        Friend WithEvents CmdPlot As System.Windows.Forms.Button
        Friend WithEvents CmdBrowse As System.Windows.Forms.Button
        Friend WithEvents FolderBrowserDialog1 As System.Windows.Forms.FolderBrowserDialog
        Friend WithEvents CboPrinters As System.Windows.Forms.ComboBox
        Friend WithEvents CboPaperSize As System.Windows.Forms.ComboBox
        Friend WithEvents GroupBox2 As System.Windows.Forms.GroupBox
        Friend WithEvents OptScaledToFit As System.Windows.Forms.RadioButton
        Friend WithEvents OptBlockScale As System.Windows.Forms.RadioButton
        Friend WithEvents GroupBox3 As System.Windows.Forms.GroupBox
        Friend WithEvents Label4 As System.Windows.Forms.Label
        Friend WithEvents Label3 As System.Windows.Forms.Label
        Friend WithEvents CmdDelet As System.Windows.Forms.Button
        Friend WithEvents CmdClearAll As System.Windows.Forms.Button
        Friend WithEvents ChkLiBlocks As System.Windows.Forms.CheckedListBox
        Friend WithEvents FraGetBlocks As System.Windows.Forms.GroupBox
        Friend WithEvents Label2 As System.Windows.Forms.Label
        Friend WithEvents CboPlotStyles As System.Windows.Forms.ComboBox
        Friend WithEvents FraDrawings As System.Windows.Forms.GroupBox
        Friend WithEvents LstDrawings As System.Windows.Forms.ListView
        Friend WithEvents ClmDWG As System.Windows.Forms.ColumnHeader
        Friend WithEvents PbPrintBlocks As System.Windows.Forms.ProgressBar
        Friend WithEvents PbGetDrawings As System.Windows.Forms.ProgressBar
        Friend WithEvents TxtBlockName As System.Windows.Forms.TextBox
        Friend WithEvents OptPrtintMultipleBlocks As System.Windows.Forms.RadioButton
        Friend WithEvents FraSingleBlock As System.Windows.Forms.GroupBox
        Friend WithEvents Label5 As System.Windows.Forms.Label
        Friend WithEvents OptSingleBlock As System.Windows.Forms.RadioButton
        Friend WithEvents GroupBox4 As System.Windows.Forms.GroupBox
        Friend WithEvents FolderBrowserDialog2 As System.Windows.Forms.FolderBrowserDialog
        Friend WithEvents CmdCancelPlot As System.Windows.Forms.Button
        Friend WithEvents CboDelay As System.Windows.Forms.ComboBox
        Friend WithEvents LblDrawingCounter As System.Windows.Forms.Label
        Friend WithEvents Label6 As System.Windows.Forms.Label
        Friend WithEvents LblTotal As System.Windows.Forms.Label
        Friend WithEvents Label7 As System.Windows.Forms.Label
        Friend WithEvents ChkPS As System.Windows.Forms.CheckBox
        Friend WithEvents ChkMS As System.Windows.Forms.CheckBox
        Friend WithEvents FraPlotSettings As System.Windows.Forms.GroupBox
        Friend WithEvents GroupBox1 As System.Windows.Forms.GroupBox
        Friend WithEvents TabControl1 As System.Windows.Forms.TabControl
        Friend WithEvents TabPrint As System.Windows.Forms.TabPage
        Friend WithEvents TabPrintSettings As System.Windows.Forms.TabPage
        Friend WithEvents GroupBox5 As System.Windows.Forms.GroupBox
        Friend WithEvents CmdClose As System.Windows.Forms.Button
        Friend WithEvents GroupBox7 As System.Windows.Forms.GroupBox
        Friend WithEvents Label8 As System.Windows.Forms.Label
        Friend WithEvents CmdBrowseToFile As System.Windows.Forms.Button
        Friend WithEvents TxtDrawingPath As System.Windows.Forms.TextBox
        Friend WithEvents OpenFileDialog1 As System.Windows.Forms.OpenFileDialog
        Friend WithEvents LblRestrt As System.Windows.Forms.Label
        Friend WithEvents TmrCntDown As System.Windows.Forms.Timer
        Friend WithEvents Label9 As System.Windows.Forms.Label
        Friend WithEvents Label10 As System.Windows.Forms.Label
    End Class
End Namespace
