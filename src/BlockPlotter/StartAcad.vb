Imports System.Globalization
Imports System.Windows.Forms
Imports Autodesk.AutoCAD.Runtime
Imports Localization

Namespace BlockPlotter
Public Class StartAcad
    Implements IExtensionApplication

    ''' <summary>
    ''' AutoCAD calls this when it loads the add-in.
    ''' </summary>
    Public Sub Initialize() Implements IExtensionApplication.Initialize
        BlockPlotting.LicenseManager.Run()
    End Sub

    Public Sub Terminate() Implements IExtensionApplication.Terminate
    End Sub

    ''' <summary>
    ''' Check current CAD Version compared to value given maxversion
    ''' </summary>
    ''' <returns>If Parse of current version &lt;= maxversion then valid</returns>
    Public Shared Function ValidCadVersion(ByVal maxversion As Double) As Boolean
        ' False unless the version variable exists, its first four characters parse as a number,
        ' and that number is at most maxversion.
        Dim validver As Boolean = False
        Dim acadver As Object = Autodesk.AutoCAD.ApplicationServices.Core.Application.GetSystemVariable(StringTable.LoadString245())
        Dim nver As Double
        ' Invariant culture keeps "." as the decimal separator on any locale, so a value starting
        ' "24.1" parses to 24.1 and passes for 25.
        If acadver IsNot Nothing AndAlso Double.TryParse(acadver.ToString.Substring(0, 4), NumberStyles.Float, CultureInfo.InvariantCulture, nver) AndAlso nver <= maxversion Then validver = True
        Return validver
    End Function

    <CommandMethod("JTBWPLUGINS", "BPLT", CommandFlags.Modal)>
    Public Sub BPLT()
        ' Only an upper bound is enforced; every lower parsed version also passes.
        If Not ValidCadVersion(25) Then
            MessageBox.Show(StringTable.LoadString246(), StringTable.LoadString247(), MessageBoxButtons.OK, MessageBoxIcon.Information)
            Return
        End If
        ' Modeless, so the drawing stays usable while the window is open.
        Autodesk.AutoCAD.ApplicationServices.Application.ShowModelessDialog(New FrmBlockPlotter())
    End Sub

End Class
End Namespace
