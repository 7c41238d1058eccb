' Stand-in for the licence library FENROTOR_World. It always refuses: CheckLicenseOrTrial never
' returns "success!", whatever the options, key, date or settings.
Namespace FENROTOR_World
    Public Class LicenseOptions
        Public Property AppPath As String
        Public Property iCode As String
        Public Property ProductName As String
        Public Property ProductVersion As Version
        Public Property AcadAppCOM As Object
        Public Property SpecialKey As String
        Public Property TrialMode As License.TrialMode
        Public Property TrialLimit As Integer
    End Class

    Public Class License
        Public Enum TrialMode
            Run
        End Enum

        Public Shared Function NewLicense(ByVal options As LicenseOptions, ByVal key As String) As License
            Return New License()
        End Function

        Public Function CheckLicenseOrTrial(ByRef warnMsg As Boolean, ByRef daysLeft As Integer, ByVal showDialog As Boolean) As String
            warnMsg = True
            daysLeft = 0
            Return "refused: no licence server is available to this stand-in"
        End Function
    End Class
End Namespace
