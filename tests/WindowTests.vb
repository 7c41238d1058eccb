Imports BlockPlotter

''' <summary>
''' J3-J8, J13: the window's settings, options, drawing list and block list.
''' </summary>
Public Class WindowTests
    <Fact>
    Public Sub LoadListsPrintersAndStylesAndRestoresTheSavedChoices()
        Reset()
        My.Settings.PlotterName = "PDF Writer.pc3"
        My.Settings.PaperType = "A3"
        My.Settings.PlotStyle = "grayscale.ctb"
        My.Settings.PS = True
        Dim form As New FrmBlockPlotter()
        form.Show()
        Assert.Equal({"None", "Large Format.pc3", "PDF Writer.pc3"}, form.CboPrinters.Items.Cast(Of String))
        Assert.Equal({"grayscale.ctb", "monochrome.ctb"}, form.CboPlotStyles.Items.Cast(Of String))
        Assert.Equal("PDF Writer.pc3", form.CboPrinters.Text)
        Assert.Equal("A3", form.CboPaperSize.Text)
        Assert.Equal("grayscale.ctb", form.CboPlotStyles.Text)
        Assert.False(form.ChkMS.Checked)
        Assert.True(form.ChkPS.Checked)
    End Sub
End Class
