' Stand-in for the AutoCAD .NET API (Autodesk.AutoCAD.ApplicationServices, .Core and
' EditorInput): documents, system variables and the editor, only the members the add-in calls.
' The session starts with one new untitled drawing, Drawing1.dwg.
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.EditorInput
Imports Autodesk.AutoCAD.Geometry

Namespace Autodesk.AutoCAD.ApplicationServices
    Public Class Application
        ''' <summary>
        ''' There is no COM here.
        ''' </summary>
        Public Shared ReadOnly Property AcadApplication As Object

        Public Shared Sub ShowModelessDialog(ByVal form As System.Windows.Forms.Form)
            form.Show()
        End Sub
    End Class

    Public Class DocumentLock
        Implements IDisposable

        Private document As Document

        Friend Sub New(ByVal document As Document)
            Me.document = document
            document.Locks += 1
        End Sub

        Public Sub Dispose() Implements IDisposable.Dispose
            If document Is Nothing Then Return
            document.Locks -= 1
            document = Nothing
        End Sub
    End Class

    Public Class Document
        Public ReadOnly Property Name As String
        Public ReadOnly Property Database As Database
        Public ReadOnly Property Editor As Editor

        Friend Sub New(ByVal name As String, ByVal database As Database)
            Me.Name = name
            Me.Database = database
            Editor = New Editor(database)
        End Sub

        Public ReadOnly Property TransactionManager As TransactionManager
            Get
                Return Database.TransactionManager
            End Get
        End Property

        ''' <summary>
        ''' The locks taken on this document and not yet disposed.
        ''' </summary>
        Friend Locks As Integer

        Public Function LockDocument() As DocumentLock
            Return New DocumentLock(Me)
        End Function

        ''' <summary>
        ''' Drops the document without saving; the last other open document becomes active. As in
        ''' AutoCAD, a document can't be closed while a lock on it is held: that throws.
        ''' </summary>
        Public Sub CloseAndDiscard()
            If Locks > 0 Then Throw New Runtime.Exception("eLockViolation: the document is locked")
            Dim documents = Core.Application.DocumentManager
            documents.Documents.Remove(Me)
            If documents.MdiActiveDocument Is Me Then documents.MdiActiveDocument = documents.Documents.LastOrDefault()
        End Sub
    End Class

    Public Class DocumentCollection
        Friend ReadOnly Documents As New List(Of Document)
        Private active As Document

        Public Property MdiActiveDocument As Document
            Get
                Return active
            End Get
            Set(value As Document)
                If value IsNot Nothing AndAlso Not Documents.Contains(value) Then Documents.Add(value)
                active = value
            End Set
        End Property

        Public Function GetEnumerator() As IEnumerator(Of Document)
            Return Documents.ToList().GetEnumerator()
        End Function
    End Class

    Public Module DocumentCollectionExtension
        ''' <summary>
        ''' Reads the drawing into a new document and makes it active; a missing or unreadable
        ''' file throws.
        ''' </summary>
        Public Function Open(ByVal documents As DocumentCollection, ByVal fileName As String, ByVal forReadOnly As Boolean) As Document
            Dim db As New Database(False, True)
            db.ReadDwgFile(fileName, FileShare.Read, True, "")
            Dim doc As New Document(fileName, db)
            documents.MdiActiveDocument = doc
            Return doc
        End Function
    End Module
End Namespace

Namespace Autodesk.AutoCAD.ApplicationServices.Core
    Public Class Application
        Private Shared documents As DocumentCollection
        Private Shared ReadOnly variables As New Dictionary(Of String, Object)(StringComparer.OrdinalIgnoreCase) From {{"BACKGROUNDPLOT", 2S}, {"PSTYLEPOLICY", 1S}}

        Public Shared ReadOnly Property DocumentManager As DocumentCollection
            Get
                If documents Is Nothing Then
                    documents = New DocumentCollection()
                    documents.MdiActiveDocument = New Document("Drawing1.dwg", New Database(True, False))
                End If
                Return documents
            End Get
        End Property

        ''' <summary>
        ''' TILEMODE and DWGTITLED belong to the active drawing; any other name reads what was last
        ''' set under it, or Nothing.
        ''' </summary>
        Public Shared Function GetSystemVariable(ByVal name As String) As Object
            Dim db = DocumentManager.MdiActiveDocument.Database
            Select Case name.ToUpperInvariant()
                Case "TILEMODE"
                    Return If(db.TileMode, 1S, 0S)
                Case "DWGTITLED"
                    Return If(db.Filename = "", 0S, 1S)
            End Select
            Dim value As Object = Nothing
            variables.TryGetValue(name, value)
            Return value
        End Function

        ''' <summary>
        ''' TILEMODE 0 makes Layout1 the current layout, 1 the Model layout. As in AutoCAD, TILEMODE
        ''' and PSTYLEPOLICY take only 0 or 1; any other value throws eInvalidInput.
        ''' </summary>
        Public Shared Sub SetSystemVariable(ByVal name As String, ByVal value As Object)
            If {"TILEMODE", "PSTYLEPOLICY"}.Contains(name.ToUpperInvariant()) AndAlso Not {0, 1}.Contains(Convert.ToInt32(value)) Then
                Throw New Runtime.Exception("eInvalidInput: " & name & " takes 0 or 1")
            End If
            If name.ToUpperInvariant() = "TILEMODE" Then
                DocumentManager.MdiActiveDocument.Database.TileMode = Convert.ToInt32(value) <> 0
            Else
                variables(name) = value
            End If
        End Sub
    End Class
End Namespace

Namespace Autodesk.AutoCAD.EditorInput
    Public Class Editor
        Private view As ViewTableRecord

        ''' <summary>
        ''' The first view shows the drawing's limits.
        ''' </summary>
        Friend Sub New(ByVal db As Database)
            view = New ViewTableRecord With {
                .CenterPoint = New Point2d((db.Limmin.X + db.Limmax.X) / 2, (db.Limmin.Y + db.Limmax.Y) / 2),
                .Width = db.Limmax.X - db.Limmin.X,
                .Height = db.Limmax.Y - db.Limmin.Y}
        End Sub

        ''' <summary>
        ''' The command line is standard output.
        ''' </summary>
        Public Sub WriteMessage(ByVal message As String)
            Console.Write(message)
        End Sub

        Public Function GetCurrentView() As ViewTableRecord
            Return view.Copy()
        End Function

        Public Sub SetCurrentView(ByVal value As ViewTableRecord)
            view = value.Copy()
        End Sub
    End Class
End Namespace
