Imports System.Reflection
Imports System.Xml
Imports Autodesk.AutoCAD.ApplicationServices
Imports BlockPlotter

<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' What the tests share: a clean start, drawings written for a test, the add-in's files, and a
''' helper that answers the modal windows a job opens.
''' </summary>
Friend Module Session
    ''' <summary>
    ''' The add-in's folder as GetAppPath sees it: two folders above its DLL.
    ''' </summary>
    Friend ReadOnly AppPath As String = Path.GetDirectoryName(Path.GetDirectoryName(GetType(FrmBlockPlotter).Assembly.Location))

    ''' <summary>
    ''' Settings back to their defaults, only the start drawing open, no Config files, and a new
    ''' empty folder for the test's drawings, named with a capital as Windows folders often are
    ''' (the add-in lower-cases the paths it opens).
    ''' </summary>
    Friend Function Reset() As String
        For Each form In System.Windows.Forms.Application.OpenForms.Cast(Of Form).ToList()
            form.Dispose()
        Next
        For Each setting As Configuration.SettingsProperty In My.Settings.Properties
            My.Settings(setting.Name) = Convert.ChangeType(setting.DefaultValue, setting.PropertyType, Globalization.CultureInfo.InvariantCulture)
        Next
        Dim documents = Core.Application.DocumentManager
        For Each d As Document In documents
            If d.Name <> "Drawing1.dwg" Then d.CloseAndDiscard()
        Next
        For Each d As Document In documents
            documents.MdiActiveDocument = d
        Next
        Core.Application.SetSystemVariable("TILEMODE", 1)
        Core.Application.SetSystemVariable(Localization.StringTable.LoadString245(), Nothing)
        For Each f In Directory.GetFiles(Path.Combine(AppPath, "Config")).Concat(Directory.GetFiles(AppPath, "*.txt"))
            File.Delete(f)
        Next
        Dim folder = Path.Combine(Path.GetTempPath(), "Bplt-" & Guid.NewGuid().ToString("N"))
        Directory.CreateDirectory(folder)
        Return folder
    End Function

    Friend Function WriteDrawing(ByVal folder As String, ByVal name As String, ByVal ParamArray records As String()) As String
        Dim file = Path.Combine(folder, name)
        Directory.CreateDirectory(Path.GetDirectoryName(file))
        IO.File.WriteAllLines(file, records)
        Return file
    End Function

    ''' <summary>
    ''' The shown window, with a printer, paper and plot style chosen and model space checked.
    ''' </summary>
    Friend Function ReadyForm(ByVal ParamArray drawings As String()) As FrmBlockPlotter
        My.Settings.PlotterName = "PDF Writer.pc3"
        My.Settings.PaperType = "A3"
        My.Settings.PlotStyle = "monochrome.ctb"
        My.Settings.MS = True
        Dim form As New FrmBlockPlotter()
        form.Show()
        For Each dwg In drawings
            form.LstDrawings.Items.Add(dwg)
        Next
        form.SaveDrawingList()
        Return form
    End Function

    ''' <summary>
    ''' Runs action with standard output captured and returns the PLOT lines it printed.
    ''' </summary>
    Friend Function Plotted(ByVal action As Action) As List(Of String)
        Return CommandLine(action).Split({vbLf, vbCr}, StringSplitOptions.RemoveEmptyEntries).Where(Function(l) l.StartsWith("PLOT ")).ToList()
    End Function

    ''' <summary>
    ''' The value of one field of a PLOT line, e.g. Field(sheet, "window").
    ''' </summary>
    Friend Function Field(ByVal sheet As String, ByVal name As String) As String
        Return Text.RegularExpressions.Regex.Match(sheet, "[ ;]" & name & "=([^;]*)").Groups(1).Value
    End Function

    Friend Function CommandLine(ByVal action As Action) As String
        Dim original = Console.Out
        Dim captured As New StringWriter()
        Console.SetOut(captured)
        Try
            action()
        Finally
            Console.SetOut(original)
        End Try
        Return captured.ToString()
    End Function

    Friend Function ConfigValue(ByVal name As String, ByVal path As String) As String
        Dim doc As New XmlDocument()
        doc.Load(IO.Path.Combine(AppPath, "Config", name & ".xml"))
        Return String.Join("|", doc.SelectNodes(path).Cast(Of XmlNode).Select(Function(n) n.InnerText))
    End Function

    ''' <summary>
    ''' Runs action and answers each modal window it opens with the next answer: a DialogResult;
    ''' a file path, typed into a file dialog and opened; a number of milliseconds to leave the
    ''' window open before OK; or an Action run before OK. Returns each window's message.
    ''' </summary>
    Friend Function Answering(ByVal action As Action, ByVal ParamArray answers As Object()) As List(Of String)
        Dim said As New List(Of String)
        Dim answered As New HashSet(Of Form)
        Dim since As Date = Date.MaxValue
        Dim timer As New Timer With {.Interval = 50}
        AddHandler timer.Tick,
            Sub()
                Dim box = System.Windows.Forms.Application.OpenForms.Cast(Of Form).FirstOrDefault(Function(f) f.Modal AndAlso f.Visible AndAlso Not answered.Contains(f))
                If box Is Nothing Then Return
                Dim answer As Object = If(said.Count < answers.Length, answers(said.Count), DialogResult.OK)
                If TypeOf answer Is Integer Then
                    If since = Date.MaxValue Then since = Date.Now
                    If (Date.Now - since).TotalMilliseconds < CInt(answer) Then Return
                    since = Date.MaxValue
                    answer = DialogResult.OK
                End If
                answered.Add(box)
                Dim text = box.GetType().GetField("msgbox_text", BindingFlags.NonPublic Or BindingFlags.Instance)
                said.Add(If(text Is Nothing, box.Text, CStr(text.GetValue(box))))
                If TypeOf answer Is Action Then
                    CType(answer, Action)()
                    answer = DialogResult.OK
                End If
                If TypeOf answer Is String Then
                    Dim controls = Descendants(box)
                    controls.OfType(Of ComboBox).First(Function(c) c.DropDownStyle = ComboBoxStyle.DropDown).Text = CStr(answer)
                    controls.OfType(Of Button).First(Function(b) b.Text.Replace("&", "") = "Open").PerformClick()
                Else
                    box.DialogResult = CType(answer, DialogResult)
                End If
            End Sub
        timer.Start()
        Try
            action()
        Finally
            timer.Dispose()
        End Try
        Return said
    End Function

    Private Function Descendants(ByVal parent As Control) As List(Of Control)
        Dim all As New List(Of Control)
        For Each child As Control In parent.Controls
            all.Add(child)
            all.AddRange(Descendants(child))
        Next
        Return all
    End Function
End Module
