' Stand-in for the AutoCAD .NET API (Autodesk.AutoCAD.PlottingServices): only the members the
' add-in calls. Nothing is rendered: each sheet becomes one line stating the document, layout,
' device, media, plot type, window, rotation, scale and style sheet, written to the named file
' when plotting to a file, else to the command line (standard output).
Imports System.Globalization
Imports Autodesk.AutoCAD.DatabaseServices

Namespace Autodesk.AutoCAD.PlottingServices
    Public Enum MatchingPolicy
        MatchDisabled = 1
        MatchEnabled = 2
        MatchEnabledCustom = 3
    End Enum

    Public Enum ProcessPlotState
        NotPlotting = 0
        ForegroundPlotting = 1
    End Enum

    Public Enum PlotMessageIndex
        DialogTitle = 0
        CancelJobButtonMessage = 1
        CancelSheetButtonMessage = 2
        SheetSetProgressCaption = 3
        SheetProgressCaption = 4
        Status = 5
    End Enum

    Public Class PlotInfo
        Public Property Layout As ObjectId
        Public Property OverrideSettings As PlotSettings
    End Class

    Public Class PlotPageInfo
    End Class

    Public Class PlotInfoValidator
        Public Property MediaMatchingPolicy As MatchingPolicy

        ''' <summary>
        ''' The layout must exist; the settings were checked as they were set.
        ''' </summary>
        Public Sub Validate(ByVal info As PlotInfo)
            info.Layout.GetObject(OpenMode.ForRead)
        End Sub
    End Class

    Public Class PlotFactory
        Public Shared Property ProcessPlotState As ProcessPlotState

        Public Shared Function CreatePublishEngine() As PlotEngine
            Return New PlotEngine()
        End Function
    End Class

    ''' <summary>
    ''' A progress window that shows nothing: it keeps what it is told and, as AutoCAD's does,
    ''' keeps window messages flowing at each sheet.
    ''' </summary>
    Public Class PlotProgressDialog
        Implements IDisposable

        Private ReadOnly messages As New Dictionary(Of PlotMessageIndex, String)

        Public Sub New(ByVal isPreview As Boolean, ByVal sheetCount As Integer, ByVal showCancelSheetButton As Boolean)
        End Sub

        Public Property PlotMsgString(ByVal index As PlotMessageIndex) As String
            Get
                Dim text As String = Nothing
                messages.TryGetValue(index, text)
                Return text
            End Get
            Set(value As String)
                messages(index) = value
            End Set
        End Property

        Public Property LowerPlotProgressRange As Integer
        Public Property UpperPlotProgressRange As Integer
        Public Property PlotProgressPos As Integer
        Public Property LowerSheetProgressRange As Integer
        Public Property UpperSheetProgressRange As Integer
        Public Property SheetProgressPos As Integer
        Public Property IsVisible As Boolean

        Public Sub OnBeginPlot()
        End Sub

        Public Sub OnEndPlot()
        End Sub

        Public Sub OnBeginSheet()
            System.Windows.Forms.Application.DoEvents()
        End Sub

        Public Sub OnEndSheet()
            System.Windows.Forms.Application.DoEvents()
        End Sub

        Public Sub Dispose() Implements IDisposable.Dispose
        End Sub
    End Class

    Public Class PlotEngine
        Implements IDisposable

        Private info As PlotInfo
        Private documentName, outputFile As String

        Public Sub BeginPlot(ByVal progress As PlotProgressDialog, ByVal parameters As Object)
            PlotFactory.ProcessPlotState = ProcessPlotState.ForegroundPlotting
        End Sub

        Public Sub BeginDocument(ByVal plotInfo As PlotInfo, ByVal documentName As String, ByVal parameters As Object, ByVal copies As Integer, ByVal plotToFile As Boolean, ByVal fileName As String)
            info = plotInfo
            Me.documentName = documentName
            outputFile = If(plotToFile, fileName, Nothing)
        End Sub

        Public Sub BeginPage(ByVal pageInfo As PlotPageInfo, ByVal plotInfo As PlotInfo, ByVal lastPage As Boolean, ByVal parameters As Object)
        End Sub

        Public Sub BeginGenerateGraphics(ByVal parameters As Object)
        End Sub

        Public Sub EndGenerateGraphics(ByVal parameters As Object)
        End Sub

        ''' <summary>
        ''' Sends the sheet: one line, to the plot file or to the command line.
        ''' </summary>
        Public Sub EndPage(ByVal parameters As Object)
            Dim layout = CType(info.Layout.GetObject(OpenMode.ForRead), Layout)
            Dim s As PlotSettings = If(info.OverrideSettings, layout)
            Dim w = s.PlotWindowArea
            Dim scale = If(s.UseStandardScale, s.StdScaleType.ToString(), String.Format(CultureInfo.InvariantCulture, "{0}:{1}", s.CustomPrintScale.Numerator, s.CustomPrintScale.Denominator))
            Dim sheet = String.Format(CultureInfo.InvariantCulture,
                "PLOT document={0}; layout={1}; device={2}; media={3}; type={4}; window={5},{6},{7},{8}; rotation={9}; scale={10}; style={11}",
                documentName, layout.LayoutName, s.PlotConfigurationName, s.CanonicalMediaName, s.PlotType,
                w.MinPoint.X, w.MinPoint.Y, w.MaxPoint.X, w.MaxPoint.Y, s.PlotRotation, scale, s.CurrentStyleSheet)
            If outputFile Is Nothing Then
                Console.WriteLine(sheet)
            Else
                File.WriteAllText(outputFile, sheet & Environment.NewLine)
            End If
        End Sub

        Public Sub EndDocument(ByVal parameters As Object)
        End Sub

        Public Sub EndPlot(ByVal parameters As Object)
            PlotFactory.ProcessPlotState = ProcessPlotState.NotPlotting
        End Sub

        Public Sub Dispose() Implements IDisposable.Dispose
            PlotFactory.ProcessPlotState = ProcessPlotState.NotPlotting
        End Sub
    End Class
End Namespace
