Imports BlockPlotting
Imports Localization

''' <summary>
''' The host loads the add-in and runs BPLT.
''' </summary>
Public Class StartTests
    ''' <summary>
    ''' The add-in's DLL is handed to Host.Main, which loads the add-in from it.
    ''' </summary>
    Private ReadOnly addIn As String = GetType(BlockPlotter.StartAcad).Assembly.Location

    <Fact>
    Public Sub LoadingActivatesTheRefusingLicenceAndWritesTheProductLine()
        Reset()
        Dim output = CommandLine(Sub() Host.Main({addIn}))
        Assert.Contains("Block Plotter" & StringTable.LoadString239() & "2.0.0.0", output)
        Assert.NotEqual("success!", LicenseManager.ActiveLicense.CheckLicenseOrTrial(False, 0, False))
    End Sub

    <Fact>
    Public Sub BpltOpensTheWindowModelessOnceSetvarGivesTheVersion()
        Reset()
        Dim seen As BlockPlotter.FrmBlockPlotter = Nothing
        Dim modal As Boolean = True
        Dim timer As New Timer With {.Interval = 50}
        ' The timer catches the window once it is visible, records whether it is modal and closes
        ' it through CmdClose.
        AddHandler timer.Tick,
            Sub()
                seen = System.Windows.Forms.Application.OpenForms.OfType(Of BlockPlotter.FrmBlockPlotter).FirstOrDefault(Function(f) f.Visible)
                If seen Is Nothing Then Return
                timer.Stop()
                modal = seen.Modal
                seen.CmdClose.PerformClick()
            End Sub
        timer.Start()
        ' SETVAR gives the version variable 24.1 before BPLT, so no message box opens.
        Dim said = Answering(Sub() Host.Main({addIn, "SETVAR", StringTable.LoadString245(), "24.1", "BPLT"}))
        timer.Dispose()
        Assert.Empty(said)
        Assert.NotNull(seen)
        Assert.False(modal)
    End Sub

    <Fact>
    Public Sub BpltShowsTheVersionMessageWhenTheVersionVariableIsUnknown()
        Reset()
        ' After Reset the version variable is Nothing, so BPLT shows one message and opens no
        ' window.
        Dim said = Answering(Sub() Host.Main({addIn, "BPLT"}), DialogResult.OK)
        Assert.Equal({StringTable.LoadString246()}, said)
        Assert.Empty(System.Windows.Forms.Application.OpenForms.OfType(Of BlockPlotter.FrmBlockPlotter))
    End Sub
End Class
