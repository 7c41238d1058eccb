' Stand-in for the AutoCAD .NET API (Autodesk.AutoCAD.DatabaseServices): layouts and plot
' settings, only the members the add-in calls. Devices are the Plotters/*.pc3 files beside this
' assembly (plain text, one canonical media name a line), style sheets the Plot Styles/ files.
Imports System.Collections.Specialized

Namespace Autodesk.AutoCAD.DatabaseServices
    Public Enum PlotType
        Display = 0
        Extents = 1
        Limits = 2
        View = 3
        Window = 4
        Layout = 5
    End Enum

    ''' <summary>
    ''' Only ScaleToFit is defined here, whereas AutoCAD's StdScaleType also lists the fixed
    ''' standard scales such as 1:1.
    ''' </summary>
    Public Enum StdScaleType
        ScaleToFit = 0
    End Enum

    Public Enum PlotRotation
        Degrees000 = 0
        Degrees090 = 1
        Degrees180 = 2
        Degrees270 = 3
    End Enum

    Public Structure CustomScale
        Public ReadOnly Property Numerator As Double
        Public ReadOnly Property Denominator As Double

        Public Sub New(ByVal numerator As Double, ByVal denominator As Double)
            Me.Numerator = numerator
            Me.Denominator = denominator
        End Sub
    End Structure

    Public Class PlotSettings
        Inherits DBObject

        Public ReadOnly Property ModelType As Boolean
        ''' <summary>
        ''' These settings are Friend here, so code outside this assembly can neither read nor set
        ''' them, unlike AutoCAD, where PlotConfigurationName, CanonicalMediaName, PlotType and the
        ''' rest are public read-only properties changed through PlotSettingsValidator.
        ''' </summary>
        Friend Property PlotConfigurationName As String = "None"
        Friend Property CanonicalMediaName As String = ""
        Friend Property PlotType As PlotType = PlotType.Layout
        Friend Property PlotWindowArea As Extents2d
        Friend Property CurrentStyleSheet As String = ""
        Friend Property UseStandardScale As Boolean = True
        Friend Property StdScaleType As StdScaleType
        Friend Property CustomPrintScale As New CustomScale(1, 1)
        Friend Property PlotRotation As PlotRotation
        Friend Property PlotCentered As Boolean

        Public Sub New(ByVal modelType As Boolean)
            Me.ModelType = modelType
        End Sub

        Public Sub CopyFrom(ByVal other As DBObject)
            Dim source = CType(other, PlotSettings)
            PlotConfigurationName = source.PlotConfigurationName
            CanonicalMediaName = source.CanonicalMediaName
            PlotType = source.PlotType
            PlotWindowArea = source.PlotWindowArea
            CurrentStyleSheet = source.CurrentStyleSheet
            UseStandardScale = source.UseStandardScale
            StdScaleType = source.StdScaleType
            CustomPrintScale = source.CustomPrintScale
            PlotRotation = source.PlotRotation
            PlotCentered = source.PlotCentered
        End Sub
    End Class

    Public Class Layout
        Inherits PlotSettings

        Public ReadOnly Property LayoutName As String

        Friend Sub New(ByVal name As String, ByVal modelType As Boolean)
            MyBase.New(modelType)
            LayoutName = name
        End Sub
    End Class

    ''' <summary>
    ''' The layouts of the active drawing: its Model layout while TILEMODE is 1, else Layout1.
    ''' </summary>
    Public Class LayoutManager
        Public Shared ReadOnly Property Current As New LayoutManager()

        Private Shared ReadOnly Property ActiveDatabase As Database
            Get
                Return ApplicationServices.Core.Application.DocumentManager.MdiActiveDocument.Database
            End Get
        End Property

        Public ReadOnly Property CurrentLayout As String
            Get
                Return If(ActiveDatabase.TileMode, "Model", "Layout1")
            End Get
        End Property

        Public Function GetLayoutId(ByVal name As String) As ObjectId
            Dim found = ActiveDatabase.Layouts.FirstOrDefault(Function(l) String.Equals(l.LayoutName, name, StringComparison.OrdinalIgnoreCase))
            If found Is Nothing Then Throw New Runtime.Exception("eKeyNotFound: " & name)
            Return found.ObjectId
        End Function
    End Class

    Public Class PlotSettingsValidator
        Public Shared ReadOnly Property Current As New PlotSettingsValidator()

        Private Shared Function HostFolder(ByVal name As String) As String
            Return Path.Combine(Path.GetDirectoryName(GetType(PlotSettingsValidator).Assembly.Location), name)
        End Function

        Private Shared Function FilesIn(ByVal folder As String, ByVal pattern As String) As IEnumerable(Of String)
            If Not Directory.Exists(folder) Then Return New String() {}
            Return Directory.GetFiles(folder, pattern).Select(Function(f) Path.GetFileName(f)).OrderBy(Function(f) f, StringComparer.OrdinalIgnoreCase)
        End Function

        Private Shared Function ToCollection(ByVal names As IEnumerable(Of String)) As StringCollection
            Dim list As New StringCollection()
            list.AddRange(names.ToArray())
            Return list
        End Function

        ''' <summary>
        ''' "None" and the pc3 files of the Plotters folder.
        ''' </summary>
        Public Function GetPlotDeviceList() As StringCollection
            Return ToCollection({"None"}.Concat(FilesIn(HostFolder("Plotters"), "*.pc3")))
        End Function

        Public Function GetPlotStyleSheetList() As StringCollection
            Return ToCollection(FilesIn(HostFolder("Plot Styles"), "*.ctb"))
        End Function

        Private Shared Function MediaOf(ByVal device As String) As List(Of String)
            If device = "None" Then Return New List(Of String)()
            Return File.ReadAllLines(Path.Combine(HostFolder("Plotters"), device)).Select(Function(l) l.Trim()).Where(Function(l) l <> "" AndAlso Not l.StartsWith("#")).ToList()
        End Function

        ''' <summary>
        ''' The media of the device set on the settings.
        ''' </summary>
        Public Function GetCanonicalMediaNameList(ByVal settings As PlotSettings) As StringCollection
            Return ToCollection(MediaOf(settings.PlotConfigurationName))
        End Function

        ''' <summary>
        ''' An unknown device or media throws; a media of Nothing or "" takes the device's first.
        ''' </summary>
        Public Sub SetPlotConfigurationName(ByVal settings As PlotSettings, ByVal device As String, ByVal media As String)
            If Not GetPlotDeviceList().Contains(device) Then Throw New Runtime.Exception("eInvalidInput: no plot device " & device)
            Dim available = MediaOf(device)
            If String.IsNullOrEmpty(media) Then
                media = If(available.FirstOrDefault(), "")
            ElseIf Not available.Contains(media) Then
                Throw New Runtime.Exception("eInvalidInput: " & device & " has no media " & media)
            End If
            settings.PlotConfigurationName = device
            settings.CanonicalMediaName = media
        End Sub

        Public Sub SetPlotWindowArea(ByVal settings As PlotSettings, ByVal window As Extents2d)
            settings.PlotWindowArea = window
        End Sub

        Public Sub SetPlotType(ByVal settings As PlotSettings, ByVal type As PlotType)
            settings.PlotType = type
        End Sub

        Public Sub SetCurrentStyleSheet(ByVal settings As PlotSettings, ByVal styleSheet As String)
            settings.CurrentStyleSheet = styleSheet
        End Sub

        Public Sub SetUseStandardScale(ByVal settings As PlotSettings, ByVal useStandard As Boolean)
            settings.UseStandardScale = useStandard
        End Sub

        Public Sub SetStdScaleType(ByVal settings As PlotSettings, ByVal scaleType As StdScaleType)
            settings.StdScaleType = scaleType
            settings.UseStandardScale = True
        End Sub

        Public Sub SetCustomPrintScale(ByVal settings As PlotSettings, ByVal scale As CustomScale)
            settings.CustomPrintScale = scale
            settings.UseStandardScale = False
        End Sub

        Public Sub SetPlotRotation(ByVal settings As PlotSettings, ByVal rotation As PlotRotation)
            settings.PlotRotation = rotation
        End Sub

        Public Sub SetPlotCentered(ByVal settings As PlotSettings, ByVal centered As Boolean)
            settings.PlotCentered = centered
        End Sub
    End Class
End Namespace
