' Stand-in for JTBW_AutoCAD.Commons1: the active document and editor, and the licence
' activation, which activates nothing here.
Imports Autodesk.AutoCAD.ApplicationServices
Imports Autodesk.AutoCAD.EditorInput

Namespace JTBW_AutoCAD
    Public Module Commons1
        Public Function ThisDocument() As Document
            Return Core.Application.DocumentManager.MdiActiveDocument
        End Function

        Public Function ThisEditor() As Editor
            Return ThisDocument().Editor
        End Function

        Public Sub Activate(ByVal key As String)
        End Sub
    End Module
End Namespace
