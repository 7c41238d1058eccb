' Activates the add-in's license when it loads and, if a document is open, writes the product
' name, version and company to the editor. Run is the entry point: ActivateLicense calls Activate,
' then builds a license from assembly metadata, the application directory and the AutoCAD COM
' application, and stores it in ActiveLicense.
Imports System.Reflection
Imports JTBW_AutoCAD.Commons1
Imports Localization.StringTable

Namespace BlockPlotting
Friend Class LicenseManager

    ''' <summary>
    ''' Assigned by ActivateLicense on each Run call.
    ''' </summary>
    Friend Shared ActiveLicense As FENROTOR_World.License
    Friend Const KeyMaterial As String = "YOUR_LICENSE_KEY"
    Friend Shared IsEnabled As Boolean = True

    Public Shared Sub Initialize()
    End Sub

    ''' <summary>
    ''' Activation runs first, so the license is created even when no document is open and the
    ''' product message is skipped.
    ''' </summary>
    Public Shared Sub Run()
        ActivateLicense()
        If ThisDocument() IsNot Nothing Then
            ShowProductInfo()
        End If
    End Sub

    Private Shared Sub ShowProductInfo()
        ' Each GetAssemblyInfo call builds a new AssemblyInfo, so the metadata is read three times
        ' here.
        ThisEditor().WriteMessage(LoadString238() + GetAssemblyInfo().ProductName + LoadString239() +
                                GetAssemblyInfo().Version.ToString() + LoadString240() + GetAssemblyInfo().CompanyName + LoadString241())
    End Sub

    Private Shared Sub ActivateLicense()
        Activate(LoadString242())
        ' Receives the same localized string that Activate received, and sets a trial limit of 30.
        ActiveLicense = FENROTOR_World.License.NewLicense(New FENROTOR_World.LicenseOptions With {.AppPath  _
                                                                    = My.Application.Info.DirectoryPath  _
                                                                    , .iCode  _
                                                                    = LoadString243(),
                                                                    .ProductName = GetAssemblyInfo().ProductName,
                                                                    .ProductVersion = GetAssemblyInfo().Version,
                                                                    .AcadAppCOM = Autodesk.AutoCAD.ApplicationServices.Application.AcadApplication,
                                                                    .SpecialKey = LoadString244(),
                                                                    .TrialMode = FENROTOR_World.License.TrialMode.Run,
                                                         .TrialLimit = 30}, LoadString242())
    End Sub

    ''' <summary>
    ''' GetExecutingAssembly returns the assembly containing this code, so the metadata describes
    ''' this add-in.
    ''' </summary>
    Friend Shared Function GetAssemblyInfo() As Microsoft.VisualBasic.ApplicationServices.AssemblyInfo
        Return New Microsoft.VisualBasic.ApplicationServices.AssemblyInfo(Assembly.GetExecutingAssembly)
    End Function

End Class
End Namespace
