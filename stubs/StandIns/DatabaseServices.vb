' Stand-in for the AutoCAD .NET API (Autodesk.AutoCAD.DatabaseServices): only the members the
' add-in calls. A drawing is a plain text file, one record a line, fields split by white space,
' "#" starting a comment:
'   LIMITS minX minY maxX maxY
'   LAYER name [LOCKED]
'   BLOCK name minX minY maxX maxY       (a definition and the extents of its geometry)
'   INSERT Model|Paper name x y z [sx sy sz [layer]]   (a reference, on layer 0 unless named)
Imports System.Globalization
Imports Autodesk.AutoCAD.Geometry

Namespace Autodesk.AutoCAD.DatabaseServices
    Public Enum OpenMode
        ForRead = 0
        ForWrite = 1
    End Enum

    Public Enum DuplicateRecordCloning
        Ignore = 1
        Replace = 2
    End Enum

    Public Enum DwgVersion
        AC1027 = 29
    End Enum

    Public Class SecurityParameters
    End Class

    Public Class IdMapping
    End Class

    Public Class ObjectIdCollection
        Inherits Collections.ObjectModel.Collection(Of ObjectId)
    End Class

    ''' <summary>
    ''' Reaches one object of a database; the null id reaches nothing.
    ''' </summary>
    Public Structure ObjectId
        Friend ReadOnly Target As DBObject

        Friend Sub New(ByVal target As DBObject)
            Me.Target = target
        End Sub

        ''' <summary>
        ''' This GetObject opens without any transaction, and neither ObjectId.GetObject nor
        ''' TransactionManager.GetObject here checks that one is active; in AutoCAD both work
        ''' through the top transaction and fail when none is running.
        ''' </summary>
        Public Function GetObject(ByVal mode As OpenMode) As DBObject
            Return Open(mode, False)
        End Function

        ''' <summary>
        ''' As in AutoCAD, an entity on a locked layer can't be opened for write unless the open is
        ''' forced: that throws eOnLockedLayer.
        ''' </summary>
        Friend Function Open(ByVal mode As OpenMode, ByVal forceOpenOnLockedLayer As Boolean) As DBObject
            If Target Is Nothing Then Throw New Runtime.Exception("eNullObjectId")
            Dim layer = If(TypeOf Target Is Entity, CType(Target, Entity).Layer, Nothing)
            If mode = OpenMode.ForWrite AndAlso Not forceOpenOnLockedLayer AndAlso layer IsNot Nothing AndAlso layer.IsLocked Then
                Throw New Runtime.Exception("eOnLockedLayer: " & layer.Name)
            End If
            Return Target
        End Function
    End Structure

    Public Class DBObject
        Implements IDisposable

        Public ReadOnly Property ObjectId As ObjectId
            Get
                Return New ObjectId(Me)
            End Get
        End Property

        Public Property IsErased As Boolean

        ''' <summary>
        ''' Marks the object erased; enumerations of its owner skip it from then on.
        ''' </summary>
        Public Sub [Erase]()
            ' Erase here works on an object opened for read too; AutoCAD throws eNotOpenForWrite
            ' unless the object is open for write.
            IsErased = True
        End Sub

        ''' <summary>
        ''' UpgradeOpen does nothing, since this stub does not track how an object was opened.
        ''' </summary>
        Public Sub UpgradeOpen()
        End Sub

        Public Sub Dispose() Implements IDisposable.Dispose
        End Sub
    End Class

    Public Class Entity
        Inherits DBObject

        ''' <summary>
        ''' The entity's layer; Nothing for a temporary entity that no drawing holds.
        ''' </summary>
        Friend Property Layer As LayerTableRecord

        Public Overridable ReadOnly Property GeometricExtents As Extents3d
            Get
                Return New Extents3d()
            End Get
        End Property

        Public ReadOnly Property Bounds As Extents3d?
            Get
                ' Bounds here always has a value; in AutoCAD it gives Nothing when the entity's
                ' extents can't be computed.
                Return GeometricExtents
            End Get
        End Property
    End Class

    Public Class Line
        Inherits Entity

        Private ReadOnly startPoint, endPoint As Point3d

        Public Sub New(ByVal startPoint As Point3d, ByVal endPoint As Point3d)
            Me.startPoint = startPoint
            Me.endPoint = endPoint
        End Sub

        Public Overrides ReadOnly Property GeometricExtents As Extents3d
            Get
                Return Extents3d.Around({startPoint, endPoint})
            End Get
        End Property
    End Class

    Public Class BlockReference
        Inherits Entity

        Public ReadOnly Property Position As Point3d
        Public ReadOnly Property ScaleFactors As Scale3d
        Public ReadOnly Property BlockTableRecord As ObjectId

        Friend Sub New(ByVal position As Point3d, ByVal scale As Scale3d, ByVal block As BlockTableRecord)
            Me.Position = position
            Me.ScaleFactors = scale
            Me.BlockTableRecord = block.ObjectId
        End Sub

        ''' <summary>
        ''' The position plus the scale times the extents of the block's definition.
        ''' </summary>
        Public Overrides ReadOnly Property GeometricExtents As Extents3d
            Get
                Dim ext As Extents3d = CType(BlockTableRecord.Target, BlockTableRecord).Extents
                Dim s = ScaleFactors
                Return Extents3d.Around({
                    New Point3d(Position.X + s.X * ext.MinPoint.X, Position.Y + s.Y * ext.MinPoint.Y, Position.Z + s.Z * ext.MinPoint.Z),
                    New Point3d(Position.X + s.X * ext.MaxPoint.X, Position.Y + s.Y * ext.MaxPoint.Y, Position.Z + s.Z * ext.MaxPoint.Z)})
            End Get
        End Property
    End Class

    Public Class SymbolTableRecord
        Inherits DBObject

        Public Property Name As String
    End Class

    Public Class LayerTableRecord
        Inherits SymbolTableRecord

        Public Property IsLocked As Boolean
    End Class

    Public Class BlockTableRecord
        Inherits SymbolTableRecord

        Public Shared ReadOnly ModelSpace As String = "*Model_Space"
        Public Shared ReadOnly PaperSpace As String = "*Paper_Space"

        Friend Property Extents As Extents3d
        Friend ReadOnly Entities As New List(Of Entity)

        Public ReadOnly Property IsAnonymous As Boolean
            Get
                Return Name.StartsWith("*")
            End Get
        End Property

        Public ReadOnly Property IsLayout As Boolean
            Get
                ' Only these two names count as layouts here; in AutoCAD the blocks of further
                ' paper-space layouts (*Paper_Space0 and on) are layouts too.
                Return String.Equals(Name, ModelSpace, StringComparison.OrdinalIgnoreCase) OrElse String.Equals(Name, PaperSpace, StringComparison.OrdinalIgnoreCase)
            End Get
        End Property

        ''' <summary>
        ''' Enumerates a snapshot of the entities not erased, so erasing inside the loop works.
        ''' </summary>
        Public Function GetEnumerator() As IEnumerator(Of ObjectId)
            Return Entities.Where(Function(e) Not e.IsErased).Select(Function(e) e.ObjectId).ToList().GetEnumerator()
        End Function
    End Class

    Public Class SymbolTableEnumerator
        Private ReadOnly ids As List(Of ObjectId)
        Private index As Integer = -1

        Friend Sub New(ByVal ids As List(Of ObjectId))
            Me.ids = ids
        End Sub

        Public ReadOnly Property Current As ObjectId
            Get
                Return ids(index)
            End Get
        End Property

        Public Function MoveNext() As Boolean
            index += 1
            Return index < ids.Count
        End Function
    End Class

    Public Class SymbolTable
        Inherits DBObject

        Friend ReadOnly Records As New List(Of SymbolTableRecord)

        Friend Function Find(ByVal name As String) As SymbolTableRecord
            Return Records.FirstOrDefault(Function(r) Not r.IsErased AndAlso String.Equals(r.Name, name, StringComparison.OrdinalIgnoreCase))
        End Function

        Default Public ReadOnly Property Item(ByVal name As String) As ObjectId
            Get
                Dim record = Find(name)
                If record Is Nothing Then Throw New Runtime.Exception("eKeyNotFound")
                Return record.ObjectId
            End Get
        End Property

        Public Function GetEnumerator() As SymbolTableEnumerator
            Return New SymbolTableEnumerator(Records.Where(Function(r) Not r.IsErased).Select(Function(r) r.ObjectId).ToList())
        End Function

        ''' <summary>
        ''' The record of that name, made new when the table lacks it.
        ''' </summary>
        Protected Function Record(Of T As {SymbolTableRecord, New})(ByVal name As String) As T
            Dim found = CType(Find(name), T)
            If found Is Nothing Then
                found = New T With {.Name = name}
                Records.Add(found)
            End If
            Return found
        End Function
    End Class

    Public Class BlockTable
        Inherits SymbolTable

        ''' <summary>
        ''' The record of that name, made with empty extents when the table lacks it.
        ''' </summary>
        Friend Function Block(ByVal name As String) As BlockTableRecord
            Return Record(Of BlockTableRecord)(name)
        End Function
    End Class

    Public Class LayerTable
        Inherits SymbolTable

        ''' <summary>
        ''' The record of that name, made unlocked when the table lacks it.
        ''' </summary>
        Friend Function Layer(ByVal name As String) As LayerTableRecord
            Return Record(Of LayerTableRecord)(name)
        End Function
    End Class

    Public Class Transaction
        Implements IDisposable

        ''' <summary>
        ''' openErased is ignored, so an erased object opens like any other; AutoCAD throws
        ''' eWasErased for it unless openErased is True.
        ''' </summary>
        Public Function GetObject(ByVal id As ObjectId, ByVal mode As OpenMode, Optional ByVal openErased As Boolean = False, Optional ByVal forceOpenOnLockedLayer As Boolean = False) As DBObject
            Return id.Open(mode, forceOpenOnLockedLayer)
        End Function

        ''' <summary>
        ''' Commit and Dispose do nothing, because changes take effect at once: a transaction
        ''' disposed without Commit keeps them, whereas AutoCAD aborts it and undoes them.
        ''' </summary>
        Public Sub Commit()
        End Sub

        Public Sub Dispose() Implements IDisposable.Dispose
        End Sub
    End Class

    Public Class TransactionManager
        Public Function StartTransaction() As Transaction
            Return New Transaction()
        End Function

        Public Function GetObject(ByVal id As ObjectId, ByVal mode As OpenMode, ByVal openErased As Boolean) As DBObject
            Return id.GetObject(mode)
        End Function
    End Class

    Public Structure Extents2d
        Public ReadOnly Property MinPoint As Point2d
        Public ReadOnly Property MaxPoint As Point2d

        Public Sub New(ByVal minX As Double, ByVal minY As Double, ByVal maxX As Double, ByVal maxY As Double)
            MinPoint = New Point2d(minX, minY)
            MaxPoint = New Point2d(maxX, maxY)
        End Sub
    End Structure

    Public Structure Extents3d
        Private minimum, maximum As Point3d

        Public Sub New(ByVal min As Point3d, ByVal max As Point3d)
            minimum = min
            maximum = max
        End Sub

        Public ReadOnly Property MinPoint As Point3d
            Get
                Return minimum
            End Get
        End Property

        Public ReadOnly Property MaxPoint As Point3d
            Get
                Return maximum
            End Get
        End Property

        Friend Shared Function Around(ByVal points As IEnumerable(Of Point3d)) As Extents3d
            Return New Extents3d(New Point3d(points.Min(Function(p) p.X), points.Min(Function(p) p.Y), points.Min(Function(p) p.Z)),
                                 New Point3d(points.Max(Function(p) p.X), points.Max(Function(p) p.Y), points.Max(Function(p) p.Z)))
        End Function

        ''' <summary>
        ''' Replaces these extents with the box around the eight transformed corners.
        ''' </summary>
        Public Sub TransformBy(ByVal m As Matrix3d)
            Dim corners As New List(Of Point3d)
            For Each x In {minimum.X, maximum.X}
                For Each y In {minimum.Y, maximum.Y}
                    For Each z In {minimum.Z, maximum.Z}
                        corners.Add(New Point3d(x, y, z).TransformBy(m))
                    Next
                Next
            Next
            Dim box = Around(corners)
            minimum = box.minimum
            maximum = box.maximum
        End Sub
    End Structure

    Public Class ViewTableRecord
        Inherits DBObject

        Public Property CenterPoint As Point2d
        Public Property Height As Double
        Public Property Width As Double
        Public Property ViewDirection As New Vector3d(0, 0, 1)
        Public Property Target As Point3d
        Public Property ViewTwist As Double

        Friend Function Copy() As ViewTableRecord
            Return CType(MemberwiseClone(), ViewTableRecord)
        End Function
    End Class

    Public Class Database
        Implements IDisposable

        Private ReadOnly blocks As New BlockTable()
        Private ReadOnly layers As New LayerTable()
        Friend ReadOnly Layouts As New List(Of Layout) From {New Layout("Model", True), New Layout("Layout1", False)}

        Public Property Filename As String = ""
        Public Property TileMode As Boolean = True
        Public Property Limmin As New Point2d(0, 0)
        Public Property Limmax As New Point2d(12, 9)
        Public ReadOnly Property TransactionManager As New TransactionManager()
        Public ReadOnly Property SecurityParameters As SecurityParameters

        ''' <summary>
        ''' Both arguments are ignored, and every database starts with model space, paper space and
        ''' layer 0; AutoCAD with buildDefaultDrawing False gives an empty database for ReadDwgFile
        ''' to fill.
        ''' </summary>
        Public Sub New(ByVal buildDefaultDrawing As Boolean, ByVal noDocument As Boolean)
            blocks.Block(BlockTableRecord.ModelSpace)
            blocks.Block(BlockTableRecord.PaperSpace)
            layers.Records.Add(New LayerTableRecord With {.Name = "0"})
        End Sub

        Public ReadOnly Property BlockTableId As ObjectId
            Get
                Return blocks.ObjectId
            End Get
        End Property

        Public ReadOnly Property LayerTableId As ObjectId
            Get
                Return layers.ObjectId
            End Get
        End Property

        Public ReadOnly Property Extmin As Point3d
            Get
                Return SpaceExtents(BlockTableRecord.ModelSpace).MinPoint
            End Get
        End Property

        Public ReadOnly Property Extmax As Point3d
            Get
                Return SpaceExtents(BlockTableRecord.ModelSpace).MaxPoint
            End Get
        End Property

        Public ReadOnly Property Pextmin As Point3d
            Get
                Return SpaceExtents(BlockTableRecord.PaperSpace).MinPoint
            End Get
        End Property

        Public ReadOnly Property Pextmax As Point3d
            Get
                Return SpaceExtents(BlockTableRecord.PaperSpace).MaxPoint
            End Get
        End Property

        ''' <summary>
        ''' The box around the references in one space; the origin when it holds none.
        ''' </summary>
        Private Function SpaceExtents(ByVal space As String) As Extents3d
            Dim found = blocks.Block(space).Entities.Where(Function(e) Not e.IsErased).ToList()
            ' An empty space gives the origin for both corners here; AutoCAD reports EXTMIN 1E+20
            ' and EXTMAX -1E+20 for an empty drawing.
            If found.Count = 0 Then Return New Extents3d()
            Return Extents3d.Around(found.SelectMany(Function(e) {e.GeometricExtents.MinPoint, e.GeometricExtents.MaxPoint}))
        End Function

        ''' <summary>
        ''' Reads a drawing file into this database, its path matched ignoring case as on Windows; a
        ''' missing or unreadable file throws.
        ''' </summary>
        Public Sub ReadDwgFile(ByVal fileName As String, ByVal share As FileShare, ByVal allowCPConversion As Boolean, ByVal password As String)
            Dim lines As String()
            Try
                lines = File.ReadAllLines(OnDisk(fileName))
            Catch ex As System.Exception When TypeOf ex Is IOException OrElse TypeOf ex Is UnauthorizedAccessException OrElse TypeOf ex Is ArgumentException
                Throw New Runtime.Exception("eFileNotFound: " & fileName)
            End Try
            For Each raw In lines
                Dim f = raw.Split("#"c)(0).Split({" "c, ControlChars.Tab}, StringSplitOptions.RemoveEmptyEntries)
                If f.Length = 0 Then Continue For
                Try
                    Select Case f(0).ToUpperInvariant()
                        Case "LIMITS"
                            Limmin = New Point2d(Num(f(1)), Num(f(2)))
                            Limmax = New Point2d(Num(f(3)), Num(f(4)))
                        Case "LAYER"
                            layers.Layer(f(1)).IsLocked = f.Length > 2 AndAlso f(2).ToUpperInvariant() = "LOCKED"
                        Case "BLOCK"
                            blocks.Block(f(1)).Extents = New Extents3d(New Point3d(Num(f(2)), Num(f(3)), 0), New Point3d(Num(f(4)), Num(f(5)), 0))
                        Case "INSERT"
                            Dim space = If(f(1).ToUpperInvariant() = "MODEL", BlockTableRecord.ModelSpace, If(f(1).ToUpperInvariant() = "PAPER", BlockTableRecord.PaperSpace, Nothing))
                            If space Is Nothing Then Throw New FormatException()
                            Dim scale = If(f.Length > 8, New Scale3d(Num(f(6)), Num(f(7)), Num(f(8))), New Scale3d(1, 1, 1))
                            blocks.Block(space).Entities.Add(New BlockReference(New Point3d(Num(f(3)), Num(f(4)), Num(f(5))), scale, blocks.Block(f(2))) With {.Layer = layers.Layer(If(f.Length > 9, f(9), "0"))})
                        Case Else
                            Throw New FormatException()
                    End Select
                Catch ex As System.Exception When TypeOf ex Is FormatException OrElse TypeOf ex Is IndexOutOfRangeException
                    Throw New Runtime.Exception("eBadDwgFile: " & fileName & ": " & raw)
                End Try
            Next
            Me.Filename = fileName
        End Sub

        Private Shared Function Num(ByVal text As String) As Double
            Return Double.Parse(text, CultureInfo.InvariantCulture)
        End Function

        Private Shared Function Text(ByVal ParamArray values As Double()) As String
            Return String.Join(" ", values.Select(Function(v) v.ToString("R", CultureInfo.InvariantCulture)))
        End Function

        ''' <summary>
        ''' Writes this database in the format ReadDwgFile reads, to the path matched as ReadDwgFile
        ''' matches it; the file becomes its Filename.
        ''' </summary>
        Public Sub SaveAs(ByVal fileName As String, ByVal bBakAndRename As Boolean, ByVal version As DwgVersion, ByVal security As SecurityParameters)
            ' version, security and bBakAndRename are ignored; AutoCAD with bBakAndRename True
            ' keeps the replaced file as a .bak.
            Dim output As New List(Of String) From {"LIMITS " & Text(Limmin.X, Limmin.Y, Limmax.X, Limmax.Y)}
            For Each layer As LayerTableRecord In layers.Records.Where(Function(r) Not r.IsErased)
                output.Add("LAYER " & layer.Name & If(layer.IsLocked, " LOCKED", ""))
            Next
            Dim live = blocks.Records.Cast(Of BlockTableRecord).Where(Function(r) Not r.IsErased).ToList()
            For Each block In live.Where(Function(b) Not b.IsLayout)
                output.Add("BLOCK " & block.Name & " " & Text(block.Extents.MinPoint.X, block.Extents.MinPoint.Y, block.Extents.MaxPoint.X, block.Extents.MaxPoint.Y))
            Next
            For Each layoutBlock In live.Where(Function(b) b.IsLayout)
                For Each ref As BlockReference In layoutBlock.Entities.Where(Function(e) Not e.IsErased)
                    Dim block = CType(ref.BlockTableRecord.Target, BlockTableRecord)
                    output.Add("INSERT " & If(layoutBlock.Name = BlockTableRecord.ModelSpace, "Model", "Paper") & " " & block.Name & " " &
                               Text(ref.Position.X, ref.Position.Y, ref.Position.Z, ref.ScaleFactors.X, ref.ScaleFactors.Y, ref.ScaleFactors.Z) & If(ref.Layer.Name = "0", "", " " & ref.Layer.Name))
                Next
            Next
            File.WriteAllLines(OnDisk(fileName), output)
            Me.Filename = fileName
        End Sub

        ''' <summary>
        ''' The path as a Windows file system finds it: each folder and file of it that exists on
        ''' disk is matched ignoring case; what matches nothing stays as given.
        ''' </summary>
        Private Shared Function OnDisk(ByVal fileName As String) As String
            Dim found = Path.GetPathRoot(fileName)
            For Each part In fileName.Substring(found.Length).Split(Path.DirectorySeparatorChar)
                Dim given = Path.Combine(found, part)
                Dim folder = If(found = "", ".", found)
                If File.Exists(given) OrElse Directory.Exists(given) OrElse Not Directory.Exists(folder) Then
                    found = given
                Else
                    Dim match = New DirectoryInfo(folder).EnumerateFileSystemInfos().FirstOrDefault(Function(i) String.Equals(i.Name, part, StringComparison.OrdinalIgnoreCase))
                    found = If(match Is Nothing, given, Path.Combine(found, match.Name))
                End If
            Next
            Return found
        End Function

        ''' <summary>
        ''' Copies the given block definitions into the table named by owner. A same-named
        ''' definition there is overwritten under Replace, so its references take the new extents,
        ''' and kept under Ignore.
        ''' </summary>
        Public Sub WblockCloneObjects(ByVal ids As ObjectIdCollection, ByVal owner As ObjectId, ByVal mapping As IdMapping, ByVal cloning As DuplicateRecordCloning, ByVal deferTranslation As Boolean)
            Dim destination = CType(owner.GetObject(OpenMode.ForWrite), BlockTable)
            For Each id In ids
                Dim source = CType(id.GetObject(OpenMode.ForRead), BlockTableRecord)
                Dim existing = destination.Find(source.Name)
                ' Only the extents are copied; AutoCAD also clones the definition's entities and
                ' records each source id against its clone in mapping, which stays empty here, as
                ' deferTranslation goes unused.
                If existing Is Nothing OrElse cloning = DuplicateRecordCloning.Replace Then
                    destination.Block(source.Name).Extents = source.Extents
                End If
            Next
        End Sub

        Public Sub Dispose() Implements IDisposable.Dispose
        End Sub
    End Class
End Namespace
