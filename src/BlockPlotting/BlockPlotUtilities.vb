' Finds block references in the active AutoCAD drawing by the name of their block definition, and
' either erases them or zooms to each one and plots it as a sheet. It also copies named block
' definitions in from another drawing file and provides view zoom helpers. Model-space and
' paper-space record ids are read from the block table first, and then the entities stored
' directly in those records are walked and matched by definition name. Plotting passes state
' through My.Settings: PlotBlockInAllSpaces saves the space label, PlotBlockOccurrences saves the
' block name, occurrence counter and extent size, and PlotBlockSheet reads them to choose the plot
' type, scale, rotation and output file name. ZoomViewToPoints writes the same extent-size
' settings, so whichever of the two ran last decides the plot rotation.
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.Runtime
Imports Autodesk.AutoCAD.EditorInput
Imports Autodesk.AutoCAD.ApplicationServices.Core.Application
Imports System.IO
Imports Autodesk.AutoCAD.ApplicationServices
Imports Autodesk.AutoCAD.PlottingServices
Imports Autodesk.AutoCAD.Geometry
Imports Localization

Namespace BlockPlotting
Module BlockPlotUtilities


    ''' <summary>
    ''' Despite its name, this clears matching references from both model space and paper space of
    ''' the active document's database.
    ''' </summary>
    Public Sub EraseBlocksInActiveModel(ByVal BlockName As String)

        EraseBlocksInDatabase(DocumentManager.MdiActiveDocument.Database, BlockName)
    End Sub


    ''' <summary>
    ''' The lock is taken on the active document, and EraseBlockReferences opens the ids through the
    ''' active document's transaction manager, so db is expected to be that document's database.
    ''' </summary>
    Public Sub EraseBlocksInDatabase(db As Database, BlockName As String)

        ' The lock is held across both erase passes and released when the Using block ends, also
        ' when a pass throws.
        Using docLock As DocumentLock = DocumentManager.MdiActiveDocument.LockDocument
            Dim btrPaperSpace, btrModelSpace As ObjectId
            ' This transaction only looks up the two record ids. It is committed and closed before
            ' the erase passes, which open their own transactions.
            Using tr As Transaction = db.TransactionManager.StartTransaction()  'open transaction on the database.
                Dim table As BlockTable = tr.GetObject(db.BlockTableId, OpenMode.ForRead)
                btrModelSpace = table.Item(BlockTableRecord.ModelSpace)
                ' The PaperSpace entry is a single layout record, so references placed on other
                ' layouts are not visited.
                btrPaperSpace = table.Item(BlockTableRecord.PaperSpace)
                tr.Commit()
            End Using
            ' Model space is cleared first and committed separately, so a failure in the
            ' paper-space pass leaves the model-space erasures in place.
            EraseBlockReferences(btrModelSpace, BlockName)
            EraseBlockReferences(btrPaperSpace, BlockName)

        End Using

    End Sub

    ''' <summary>
    ''' Only references placed directly in the given block table record are checked; references
    ''' nested inside other blocks are left alone. References on locked layers are erased too.
    ''' </summary>
    Public Function EraseBlockReferences(ByVal blockId As ObjectId, ByVal blockName As String)


        With DocumentManager.MdiActiveDocument
            ' The transaction comes from the active document rather than from a database argument,
            ' so blockId must belong to the active drawing.
            Using tr As Transaction = .TransactionManager.StartTransaction()
                Dim acBlkTblRec As BlockTableRecord
                acBlkTblRec = tr.GetObject(blockId, OpenMode.ForWrite)
                For Each objId In acBlkTblRec
                    ' The last argument opens entities even on locked layers. Objects that are not
                    ' entities give Nothing from TryCast and are skipped.
                    Dim ent As Entity = TryCast(tr.GetObject(objId, OpenMode.ForWrite, False, True), Entity)
                    If Not ent Is Nothing Then
                        Dim blkO As BlockReference = TryCast(ent, BlockReference)
                        If Not blkO Is Nothing Then
                            Dim thisBtr As BlockTableRecord
                            thisBtr = tr.GetObject(blkO.BlockTableRecord, OpenMode.ForWrite)
                            Dim btrName As String
                            ' Only the definition name is upper-cased, so blockName must already
                            ' be in upper case: a definition named Frame becomes FRAME, which
                            ' matches "FRAME" but never "Frame".
                            btrName = thisBtr.Name.ToUpper
                            If (btrName = blockName) Then
                                blkO.Erase()
                            End If
                        End If
                    End If
                Next

                ' Without this commit, disposing the transaction aborts it and every erasure is
                ' rolled back.
                tr.Commit()

            End Using

        End With

        ' The result is always 0 and carries no count of erased references.
        Return 0
    End Function


    ''' <summary>
    ''' Only spaces whose MS or PS flag is set are plotted, and model space comes before paper
    ''' space.
    ''' </summary>
    Public Sub PlotBlockInAllSpaces(ByVal BlockName As String)

        With DocumentManager.MdiActiveDocument
            Dim db As Database = .Database

            Dim btrPaperSpace, btrModelSpace As ObjectId

            Using tr As Transaction = db.TransactionManager.StartTransaction() 'open transaction on the database.

                Dim table As BlockTable = tr.GetObject(db.BlockTableId, OpenMode.ForRead)
                btrModelSpace = table.Item(BlockTableRecord.ModelSpace)
                btrPaperSpace = table.Item(BlockTableRecord.PaperSpace)
                tr.Commit()
            End Using
            ' Before each pass, a system variable named in the string table is set (1 for model
            ' space, 0 for paper space) and the space label is saved, because PlotBlockSheet reads
            ' My.Settings.Space when it builds the output file name.
            If (My.Settings.MS) Then

                SetSystemVariable(StringTable.LoadString37(), 1)
                My.Settings.Space = StringTable.LoadString38()
                My.Settings.Save()
                PlotBlockOccurrences(btrModelSpace, BlockName)
            End If
            If (My.Settings.PS) Then
                SetSystemVariable(StringTable.LoadString37(), 0)
                My.Settings.Space = StringTable.LoadString40()
                My.Settings.Save()
                PlotBlockOccurrences(btrPaperSpace, BlockName)
            End If
        End With

    End Sub

    ''' <summary>
    ''' Walks the entities stored directly in the record and plots one sheet for each reference
    ''' whose definition name equals blockname. It returns 0 when it completes.
    ''' </summary>
    Public Function PlotBlockOccurrences(ByVal blockId As ObjectId, ByVal blockname As String) As Integer

        ' The lock is released only after the Try block, so it spans all plots of this pass.
        Dim docLock As DocumentLock = DocumentManager.MdiActiveDocument.LockDocument()
        With DocumentManager.MdiActiveDocument
            Dim ed As Editor = .Editor
            Dim acExt As Extents3d
            Dim ScaleX As Double
            Dim ScaleY As Double
            Dim ScaleZ As Double

            Try

                Using tr As Transaction = .TransactionManager.StartTransaction()

                    Dim acBlkTblRec As BlockTableRecord
                    acBlkTblRec = tr.GetObject(blockId, OpenMode.ForRead)

                    For Each objId In acBlkTblRec

                        Dim ent As Entity = TryCast(tr.GetObject(objId, OpenMode.ForRead), Entity)
                        If Not ent Is Nothing Then
                            Dim blkO As BlockReference = TryCast(ent, BlockReference)

                            If Not blkO Is Nothing Then

                                Dim thisBtr As BlockTableRecord
                                ' Unlike in EraseBlockReferences, this comparison is exact and
                                ' case-sensitive: a definition named Frame matches blockname
                                ' "Frame" only.
                                thisBtr = tr.GetObject(blkO.BlockTableRecord, OpenMode.ForWrite)

                                If (thisBtr.Name = blockname) Then
                                    ' GeometricExtents is the world-space bounding box of the
                                    ' reference as inserted, so it already reflects the
                                    ' reference's scale and rotation.
                                    acExt = ent.GeometricExtents

                                    ' PlotBlockSheet takes the X factor as the denominator of its
                                    ' custom print scale.
                                    ScaleX = blkO.ScaleFactors.X
                                    ScaleY = blkO.ScaleFactors.Y
                                    ScaleZ = blkO.ScaleFactors.Z

                                    My.Settings.currentblockname = blockname
                                    My.Settings.Save()

                                    ' The counter lives in settings and is not reset in this
                                    ' method, so numbering carries on across spaces and calls.
                                    ' Starting from 0, two matches in model space and then one in
                                    ' paper space are numbered 1, 2 and 3. TotalBlockOccurance is
                                    ' copied from it and read by PlotBlockSheet to choose the plot
                                    ' type.
                                    My.Settings.BockOccurance = My.Settings.BockOccurance + 1
                                    My.Settings.TotalBlockOccurance = My.Settings.BockOccurance
                                    My.Settings.Save()

                                    ' Width and height are the absolute X and Y spans. Extents
                                    ' (10,5)-(70,45) give 60 by 40, and PlotBlockSheet rotates
                                    ' such a wider-than-tall block by 270 degrees.
                                    Dim bwidth As Double = Math.Abs(acExt.MinPoint.X - acExt.MaxPoint.X)
                                    Dim bheight As Double = Math.Abs(acExt.MinPoint.Y - acExt.MaxPoint.Y)

                                    My.Settings.BEWidth = bwidth
                                    My.Settings.BEHeight = bheight
                                    My.Settings.Save()


                                    ' The view is moved to the block first. SetViewToRectangle
                                    ' ignores a failure, so plotting still proceeds.
                                    SetViewToRectangle(ed, acExt.MinPoint, acExt.MaxPoint)
                                    ' The extents corners become the plot window, and the
                                    ' occurrence number goes into the output file name.
                                    PlotBlockSheet(acExt.MinPoint.X, acExt.MinPoint.Y, acExt.MaxPoint.X, acExt.MaxPoint.Y, ScaleX, ScaleY, ScaleZ, My.Settings.BockOccurance)
                                    ' ErrorString is rewritten after each matching reference, so
                                    ' after the loop it names the last one. The Catch below
                                    ' replaces it with the failure text plus the exception
                                    ' message.
                                    My.Settings.ErrorString = StringTable.LoadString206() & My.Settings.CurrentDrawing & StringTable.LoadString207() & My.Settings.currentblockname & StringTable.LoadString207() & My.Settings.BockOccurance
                                    My.Settings.Save()

                                End If
                            End If
                        End If
                    Next

                    ' An AutoCAD exception inside the loop skips this commit, and the transaction
                    ' is aborted on disposal. Sheets plotted before the failure are already sent.
                    tr.Commit()
                End Using
            Catch ex As Autodesk.AutoCAD.Runtime.Exception
                My.Settings.ErrorString = StringTable.LoadString208() & My.Settings.CurrentDrawing & StringTable.LoadString207() & My.Settings.currentblockname & StringTable.LoadString207() & My.Settings.BockOccurance & StringTable.LoadString209() & ex.Message
                My.Settings.Save()
            End Try
        End With
        docLock.Dispose()
        Return 0
    End Function

    ''' <summary>
    ''' Reads the drawing into a separate database without opening it as a document, then copies its
    ''' named block definitions into the active drawing.
    ''' </summary>
    Public Sub ImportBlocksFromDrawing(ByRef sourceFileName As String)
        Dim dm As DocumentCollection = DocumentManager
        Dim ed As Editor = dm.MdiActiveDocument.Editor
        Dim destDb As Database = dm.MdiActiveDocument.Database
        ' The database is built empty and without a document so that ReadDwgFile can fill it.
        Dim sourceDb As Database = New Database(False, True)
        Dim docLock As DocumentLock = DocumentManager.MdiActiveDocument.LockDocument()
        Try
            ' The file is opened with read sharing and with code-page conversion allowed. The
            ' password comes from the string table.
            sourceDb.ReadDwgFile(sourceFileName, FileShare.Read, True, StringTable.LoadString17())
            Dim blockIds As ObjectIdCollection = New ObjectIdCollection()
            Dim tm As Autodesk.AutoCAD.DatabaseServices.TransactionManager = sourceDb.TransactionManager
            Using tm.StartTransaction()
                Dim bt As BlockTable = tm.GetObject(sourceDb.BlockTableId, OpenMode.ForRead, False)
                For Each btrId As ObjectId In bt
                    Dim btr As BlockTableRecord = tm.GetObject(btrId, OpenMode.ForRead, False)
                    ' Anonymous definitions and layout records, such as model space and paper
                    ' space, are left out, so only named definitions that are not layouts are
                    ' copied.
                    If Not btr.IsAnonymous AndAlso Not btr.IsLayout Then
                        blockIds.Add(btrId)
                    End If
                    btr.Dispose()
                Next
            End Using
            Dim mapping As IdMapping = New IdMapping()
            ' DuplicateRecordCloning.Replace overwrites any destination definition that shares a
            ' name with a source one. Only definitions arrive; no references are inserted.
            sourceDb.WblockCloneObjects(blockIds, destDb.BlockTableId, mapping, DuplicateRecordCloning.Replace, False)
        Catch ex As Autodesk.AutoCAD.Runtime.Exception
            ' Only AutoCAD exceptions are caught, and they are reported on the command line.
            ed.WriteMessage(StringTable.LoadString210() & ex.Message)
        End Try
        sourceDb.Dispose()
        docLock.Dispose()
    End Sub

    ''' <summary>
    ''' All-zero points make ZoomViewToPoints fall back to the drawing extents, which it hands back
    ''' here. The factor 1.01075 zooms out the view about 1.1% beyond them.
    ''' </summary>
    Public Sub GetDrawingExtents(ByRef minX As Object, ByRef minY As Object, ByRef minZ As Object, ByRef maxX As Object, ByRef maxY As Object, ByRef maxZ As Object)
        Dim pMin As Point3d = New Point3d()
        Dim pMax As Point3d = New Point3d()
        ZoomViewToPoints(pMin, pMax, New Point3d(), 1.01075)
        ' The outputs are boxed Double values. Calling this also changes the current view and
        ' overwrites the BEWidth, BEHeight, Ix, Iy and Iz settings, and PlotBlockSheet later reads
        ' BEWidth and BEHeight to choose the rotation.
        minX = pMin.X
        minY = pMin.Y
        minZ = pMin.Z
        maxX = pMax.X
        maxY = pMax.Y
        maxZ = pMax.Z
    End Sub

    Public Sub ZoomToDrawingLimits()
        Dim acCurDb As Database = DocumentManager.MdiActiveDocument.Database
        ' The limits are flattened to Z 0 and fitted with factor 1. If both limit corners are at
        ' the origin, ZoomViewToPoints treats them as absent and zooms to the extents instead.
        ZoomViewToPoints(New Point3d(acCurDb.Limmin.X, acCurDb.Limmin.Y, 0), New Point3d(acCurDb.Limmax.X, acCurDb.Limmax.Y, 0), New Point3d(), 1)
    End Sub

    ''' <summary>
    ''' pMin and pMax both at the origin mean "use the extents". A pCenter away from the origin
    ''' keeps the current view size and recentres it. dFactor scales the final size, and 0 leaves
    ''' the size unchanged. The corners used are handed back through pMin and pMax.
    ''' </summary>
    Public Sub ZoomViewToPoints(ByRef pMin As Point3d, ByRef pMax As Point3d, ByVal pCenter As Point3d, ByVal dFactor As Double)
        Dim acDoc As Document = DocumentManager.MdiActiveDocument
        Dim acCurDb As Database = acDoc.Database
        ' The viewport number is read as an integer from a system variable named in the string
        ' table. It only matters on a layout tab.
        Dim nCurVport As Integer = Convert.ToInt32(GetSystemVariable(StringTable.LoadString211()))

        ' In model space (TileMode), and on a layout whose viewport number is not 1, the model
        ' extents are used. On a layout with number 1, the paper-space extents Pextmin and Pextmax
        ' are used. Supplied corners that are not both at the origin are kept in all three cases.
        If acCurDb.TileMode Then
            If pMin.Equals(New Point3d()) And pMax.Equals(New Point3d()) Then
                pMin = acCurDb.Extmin
                pMax = acCurDb.Extmax
            End If
        ElseIf nCurVport = 1 Then
            If pMin.Equals(New Point3d()) And pMax.Equals(New Point3d()) Then
                pMin = acCurDb.Pextmin
                pMax = acCurDb.Pextmax
            End If
        Else
            If pMin.Equals(New Point3d()) And pMax.Equals(New Point3d()) Then
                pMin = acCurDb.Extmin
                pMax = acCurDb.Extmax
            End If
        End If

        Using acTrans As Transaction = acCurDb.TransactionManager.StartTransaction()
            Using acView As ViewTableRecord = acDoc.Editor.GetCurrentView()
                Dim eExtents As Extents3d
                Dim matWCS2DCS As Matrix3d
                ' Until the Inverse call below, this matrix maps display coordinates to world
                ' coordinates: the plane of the view direction, moved to the target, then turned
                ' by minus the twist about the view direction.
                matWCS2DCS = Matrix3d.PlaneToWorld(acView.ViewDirection)
                matWCS2DCS = Matrix3d.Displacement(acView.Target - Point3d.Origin) * matWCS2DCS
                matWCS2DCS = Matrix3d.Rotation(-acView.ViewTwist, acView.ViewDirection, acView.Target) * matWCS2DCS

                ' A centre away from the origin replaces both corners with a box of the current
                ' view size around it: centre (100,50) with a 40 by 20 view gives
                ' (80,40)-(120,60). A centre exactly at the origin cannot be requested this way.
                If pCenter.DistanceTo(Point3d.Origin) <> 0 Then
                    pMin = New Point3d(pCenter.X - (acView.Width / 2), pCenter.Y - (acView.Height / 2), 0)
                    pMax = New Point3d((acView.Width / 2) + pCenter.X, (acView.Height / 2) + pCenter.Y, 0)
                End If

                Dim dViewRatio As Double
                Dim dWidth As Double
                Dim dHeight As Double
                Dim pNewCentPt As Point2d

                ' A throwaway Line, never added to the database, turns the two corners into an
                ' ordered box whatever their order: corners (10,20) and (0,5) give (0,5)-(10,20).
                Using acLine As Line = New Line(pMin, pMax)
                    eExtents = New Extents3d(acLine.Bounds.Value.MinPoint, acLine.Bounds.Value.MaxPoint)
                End Using

                dViewRatio = acView.Width / acView.Height
                matWCS2DCS = matWCS2DCS.Inverse()
                ' After the inversion, the box is mapped into display coordinates, so its width
                ' and height are measured along the screen axes of the current view.
                eExtents.TransformBy(matWCS2DCS)

                If pCenter.DistanceTo(Point3d.Origin) <> 0 Then
                    dWidth = acView.Width
                    dHeight = acView.Height
                    ' pCenter is converted to display coordinates only when dFactor is 0. With any
                    ' other factor, its world X and Y serve directly as the new centre.
                    If dFactor = 0 Then
                        pCenter = pCenter.TransformBy(matWCS2DCS)
                    End If
                    pNewCentPt = New Point2d(pCenter.X, pCenter.Y)
                Else
                    ' These display-space sizes overwrite the BEWidth and BEHeight that
                    ' PlotBlockOccurrences stored, and PlotBlockSheet reads whichever values were
                    ' written last. Iz is kept as text.
                    dWidth = eExtents.MaxPoint.X - eExtents.MinPoint.X
                    My.Settings.BEWidth = dWidth
                    My.Settings.Save()
                    dHeight = eExtents.MaxPoint.Y - eExtents.MinPoint.Y
                    My.Settings.BEHeight = dHeight
                    My.Settings.Save()
                    My.Settings.Ix = eExtents.MinPoint.X
                    My.Settings.Iy = eExtents.MinPoint.Y
                    My.Settings.Iz = CStr(eExtents.MinPoint.Z)
                    My.Settings.Save()
                    ' The new centre is the midpoint of the display-space box.
                    pNewCentPt = New Point2d((eExtents.MaxPoint.X + eExtents.MinPoint.X) * 0.5, (eExtents.MaxPoint.Y + eExtents.MinPoint.Y) * 0.5)
                End If

                ' The height is raised to keep the view's aspect ratio. With extents of 200 by 50
                ' and a ratio of 2, 200 exceeds 100, so the height becomes 100. A tall box keeps
                ' its own height.
                If dWidth > dHeight * dViewRatio Then
                    dHeight = dWidth / dViewRatio
                End If

                ' The factor scales both sizes, so 1.01075 turns a width of 100 into 101.075. A
                ' factor of 0 leaves the view size as it was and only moves the centre.
                If dFactor <> 0 Then
                    acView.Height = dHeight * dFactor
                    acView.Width = dWidth * dFactor
                End If

                acView.CenterPoint = pNewCentPt
                acDoc.Editor.SetCurrentView(acView)
            End Using
            ' Nothing is written to the database here; the commit just closes the transaction.
            acTrans.Commit()
        End Using
    End Sub

    ''' <summary>
    ''' Sets the view straight to a rectangle in X and Y, dropping Z. The new record keeps its
    ''' default direction, target and twist.
    ''' </summary>
    Public Sub SetViewToRectangle(ByVal ed As Editor, ByVal minPoint As Point3d, ByVal maxPoint As Point3d)
        Dim min2d As Point2d = New Point2d(minPoint.X, minPoint.Y)
        Dim max2d As Point2d = New Point2d(maxPoint.X, maxPoint.Y)
        Dim view As ViewTableRecord = New ViewTableRecord()
        ' The centre is the rectangle's midpoint: (10,5)-(70,45) gives centre (40,25), height 40
        ' and width 60.
        view.CenterPoint = min2d + (max2d - min2d) / 2.0
        view.Height = max2d.Y - min2d.Y
        view.Width = max2d.X - min2d.X
        Try
            ed.SetCurrentView(view)
        Catch ex As Autodesk.AutoCAD.Runtime.Exception
        End Try
    End Sub

    ''' <summary>
    ''' Plots one sheet of the current layout, windowed to the given corners, either to a device or
    ''' to a file. The plot type, scale, rotation, device and file name come from My.Settings values
    ''' that the plotting pass stores beforehand.
    ''' </summary>
    Public Sub PlotBlockSheet(ByVal minX As Object, ByVal minY As Object, ByVal maxX As Object, ByVal maxY As Object, ByVal scaleX As Object, ByVal scaleY As Object, ByVal scaleZ As Object, ByVal occurrence As Object)
        Dim acDoc As Document = DocumentManager.MdiActiveDocument
        Dim docLock As DocumentLock = acDoc.LockDocument()
        Dim acCurDb As Database = acDoc.Database
        Try
            Using acTrans As Transaction = acCurDb.TransactionManager.StartTransaction()
                Dim acLayoutMgr As LayoutManager = LayoutManager.Current
                Dim acLayout As Layout = acTrans.GetObject(acLayoutMgr.GetLayoutId(acLayoutMgr.CurrentLayout), OpenMode.ForRead)
                Dim acPlInfo As PlotInfo = New PlotInfo()
                acPlInfo.Layout = acLayout.ObjectId
                ' The layout's settings are copied into a new PlotSettings and changed there. They
                ' reach the plot only as an override, so the layout itself is not modified.
                Dim acPlSet As PlotSettings = New PlotSettings(acLayout.ModelType)
                acPlSet.CopyFrom(acLayout)
                Dim acPlSetVdr As PlotSettingsValidator = PlotSettingsValidator.Current
                Dim plotWindow As Extents2d = New Extents2d(CDbl(minX), CDbl(minY), CDbl(maxX), CDbl(maxY))

                ' TotalBlockOccurance is 0 only when no reference has been counted. Coming from
                ' PlotBlockOccurrences it is at least 1, so the window branches below decide the
                ' plot type.
                If My.Settings.TotalBlockOccurance = 0 Then
                    acPlSetVdr.SetPlotWindowArea(acPlSet, plotWindow)
                    acPlSetVdr.SetPlotType(acPlSet, PlotType.Extents)
                End If
                If My.Settings.TotalBlockOccurance = 0 Then
                    acPlSetVdr.SetPlotWindowArea(acPlSet, plotWindow)
                    acPlSetVdr.SetPlotType(acPlSet, PlotType.Extents)
                End If
                ' With a nonzero count, both fit mode and to-scale mode plot the window. With
                ' neither flag set, the plot type stays as copied from the layout.
                If My.Settings.PrintBlockToFit And My.Settings.TotalBlockOccurance > 0 Then
                    acPlSetVdr.SetPlotWindowArea(acPlSet, plotWindow)
                    acPlSetVdr.SetPlotType(acPlSet, PlotType.Window)
                End If
                If My.Settings.PrintBlockToScale And My.Settings.TotalBlockOccurance > 0 Then
                    acPlSetVdr.SetPlotWindowArea(acPlSet, plotWindow)
                    acPlSetVdr.SetPlotType(acPlSet, PlotType.Window)
                End If

                acPlSetVdr.SetCurrentStyleSheet(acPlSet, My.Settings.PlotStyle)

                ' The block's X scale becomes the denominator, so an X scale of 50 gives 1 paper
                ' unit to 50 drawing units. An X scale of 0 falls back to scale-to-fit.
                Dim blockScale As CustomScale = New CustomScale(1, CDbl(scaleX))
                If My.Settings.PrintBlockToScale Then
                    If blockScale.Denominator = 0 Then
                        acPlSetVdr.SetUseStandardScale(acPlSet, True)
                        acPlSetVdr.SetStdScaleType(acPlSet, StdScaleType.ScaleToFit)
                    Else
                        acPlSetVdr.SetUseStandardScale(acPlSet, True)
                        acPlSetVdr.SetCustomPrintScale(acPlSet, blockScale)
                    End If
                End If
                ' Fit is applied after the scale choice, so when both flags are set, scale-to-fit
                ' wins.
                If My.Settings.PrintBlockToFit Then
                    acPlSetVdr.SetUseStandardScale(acPlSet, True)
                    acPlSetVdr.SetStdScaleType(acPlSet, StdScaleType.ScaleToFit)
                End If

                ' A block wider than tall is rotated 270 degrees; a square or taller block is not
                ' rotated. The device and paper size are the same in both branches.
                If My.Settings.BEWidth > My.Settings.BEHeight Then
                    acPlSetVdr.SetPlotRotation(acPlSet, PlotRotation.Degrees270)
                    acPlSetVdr.SetPlotConfigurationName(acPlSet, My.Settings.PlotterName, My.Settings.PaperType)
                Else
                    acPlSetVdr.SetPlotRotation(acPlSet, PlotRotation.Degrees000)
                    acPlSetVdr.SetPlotConfigurationName(acPlSet, My.Settings.PlotterName, My.Settings.PaperType)
                End If

                acPlSetVdr.SetPlotCentered(acPlSet, True)
                ' The changed settings reach the plot only through OverrideSettings, and Validate
                ' runs on the PlotInfo before the engine uses it.
                acPlInfo.OverrideSettings = acPlSet

                Dim acPlInfoVdr As PlotInfoValidator = New PlotInfoValidator()
                acPlInfoVdr.MediaMatchingPolicy = MatchingPolicy.MatchEnabledCustom
                acPlInfoVdr.Validate(acPlInfo)

                ' Spins until no plot is in progress before a new publish engine is created.
                Do
                Loop While PlotFactory.ProcessPlotState <> ProcessPlotState.NotPlotting

                Using acPlEng As PlotEngine = PlotFactory.CreatePublishEngine()
                    ' The dialog is set up for a single sheet, not a preview.
                    Using acPlProgDlg As PlotProgressDialog = New PlotProgressDialog(False, 1, True)
                        acPlProgDlg.PlotMsgString(PlotMessageIndex.DialogTitle) = StringTable.LoadString212()
                        acPlProgDlg.PlotMsgString(PlotMessageIndex.CancelJobButtonMessage) = StringTable.LoadString213()
                        acPlProgDlg.PlotMsgString(PlotMessageIndex.CancelSheetButtonMessage) = StringTable.LoadString214()
                        acPlProgDlg.PlotMsgString(PlotMessageIndex.SheetSetProgressCaption) = StringTable.LoadString215()
                        acPlProgDlg.PlotMsgString(PlotMessageIndex.SheetProgressCaption) = StringTable.LoadString216()
                        acPlProgDlg.LowerPlotProgressRange = 0
                        acPlProgDlg.UpperPlotProgressRange = 100
                        acPlProgDlg.PlotProgressPos = 0
                        acPlProgDlg.OnBeginPlot()
                        acPlProgDlg.IsVisible = True
                        acPlEng.BeginPlot(acPlProgDlg, Nothing)

                        ' The output file name starts from the drawing's full name, with one
                        ' string-table substring swapped for another.
                        Dim fileName As String = acDoc.Name
                        If fileName.Contains(StringTable.LoadString18()) Then
                            fileName = fileName.Replace(StringTable.LoadString18(), StringTable.LoadString19())
                        End If

                        ' These checks pair plotter-name substrings with file suffixes. If an
                        ' output file for this block, occurrence and space already exists, only a
                        ' message box is shown, and no document or page is plotted for this
                        ' occurrence. The base name is the drawing name with the swapped part
                        ' replaced by a separator, the block name, a separator, the occurrence, a
                        ' separator and the space label.
                        If My.Settings.PlotterName.Contains(StringTable.LoadString217()) AndAlso File.Exists(fileName.Replace(StringTable.LoadString19(), StringTable.LoadString41() + My.Settings.currentblockname + StringTable.LoadString41() & occurrence & StringTable.LoadString41() & My.Settings.Space & StringTable.LoadString218())) Then
                            MsgBox(fileName.Replace(StringTable.LoadString19(), StringTable.LoadString41() + My.Settings.currentblockname + StringTable.LoadString41() & occurrence & StringTable.LoadString41() & My.Settings.Space) & StringTable.LoadString219())
                        ElseIf My.Settings.PlotterName.Contains(StringTable.LoadString217()) AndAlso File.Exists(fileName.Replace(StringTable.LoadString19(), StringTable.LoadString41() + My.Settings.currentblockname + StringTable.LoadString41() & occurrence & StringTable.LoadString41() & My.Settings.Space & StringTable.LoadString220())) Then
                            MsgBox(fileName.Replace(StringTable.LoadString19(), StringTable.LoadString41() + My.Settings.currentblockname + StringTable.LoadString41() & occurrence & StringTable.LoadString41() & My.Settings.Space) & StringTable.LoadString221())
                        ElseIf My.Settings.PlotterName.Contains(StringTable.LoadString222()) AndAlso File.Exists(fileName.Replace(StringTable.LoadString19(), StringTable.LoadString41() + My.Settings.currentblockname + StringTable.LoadString41() & occurrence & StringTable.LoadString41() & My.Settings.Space & StringTable.LoadString223())) Then
                            MsgBox(fileName.Replace(StringTable.LoadString19(), StringTable.LoadString41() + My.Settings.currentblockname + StringTable.LoadString41() & occurrence & StringTable.LoadString41() & My.Settings.Space) & StringTable.LoadString224())
                        ElseIf My.Settings.PlotterName.Contains(StringTable.LoadString225()) AndAlso File.Exists(fileName.Replace(StringTable.LoadString19(), StringTable.LoadString41() + My.Settings.currentblockname + StringTable.LoadString41() & occurrence & StringTable.LoadString41() & My.Settings.Space & StringTable.LoadString226())) Then
                            MsgBox(fileName.Replace(StringTable.LoadString19(), StringTable.LoadString41() + My.Settings.currentblockname + StringTable.LoadString41() & occurrence & StringTable.LoadString41() & My.Settings.Space) & StringTable.LoadString227())
                        ElseIf My.Settings.PlotterName.Contains(StringTable.LoadString228()) AndAlso File.Exists(fileName.Replace(StringTable.LoadString19(), StringTable.LoadString41() + My.Settings.currentblockname + StringTable.LoadString41() & occurrence & StringTable.LoadString41() & My.Settings.Space & StringTable.LoadString229())) Then
                            MsgBox(fileName.Replace(StringTable.LoadString19(), StringTable.LoadString41() + My.Settings.currentblockname + StringTable.LoadString41() & occurrence & StringTable.LoadString41() & My.Settings.Space) & StringTable.LoadString230())
                        ElseIf My.Settings.PlotterName.Contains(StringTable.LoadString231()) AndAlso File.Exists(fileName.Replace(StringTable.LoadString19(), StringTable.LoadString41() + My.Settings.currentblockname + StringTable.LoadString41() & occurrence & StringTable.LoadString41() & My.Settings.Space & StringTable.LoadString232())) Then
                            MsgBox(fileName.Replace(StringTable.LoadString19(), StringTable.LoadString41() + My.Settings.currentblockname + StringTable.LoadString41() & occurrence & StringTable.LoadString41() & My.Settings.Space) & StringTable.LoadString233())
                        Else
                            If My.Settings.PlotterName.Contains(StringTable.LoadString234()) Then
                                acPlEng.BeginDocument(acPlInfo, acDoc.Name, Nothing, 1, True, fileName.Replace(StringTable.LoadString19(), StringTable.LoadString41() + My.Settings.currentblockname + StringTable.LoadString41() & occurrence & StringTable.LoadString41() & My.Settings.Space))
                            ElseIf My.Settings.PlotterName.Contains(StringTable.LoadString231()) Then
                                acPlEng.BeginDocument(acPlInfo, acDoc.Name, Nothing, 1, True, fileName.Replace(StringTable.LoadString19(), StringTable.LoadString41() + My.Settings.currentblockname + StringTable.LoadString41() & occurrence & StringTable.LoadString41() & My.Settings.Space & StringTable.LoadString232()))
                            ElseIf My.Settings.PlotterName.Contains(StringTable.LoadString228()) Then
                                acPlEng.BeginDocument(acPlInfo, acDoc.Name, Nothing, 1, True, fileName.Replace(StringTable.LoadString19(), StringTable.LoadString41() + My.Settings.currentblockname + StringTable.LoadString41() & occurrence & StringTable.LoadString41() & My.Settings.Space & StringTable.LoadString229()))
                            Else
                                acPlEng.BeginDocument(acPlInfo, acDoc.Name, Nothing, 1, False, fileName.Replace(StringTable.LoadString19(), StringTable.LoadString17()))
                            End If

                            acPlProgDlg.PlotMsgString(PlotMessageIndex.Status) = StringTable.LoadString235() & acDoc.Name & StringTable.LoadString236() & acLayout.LayoutName
                            acPlProgDlg.OnBeginSheet()
                            acPlProgDlg.LowerSheetProgressRange = 0
                            acPlProgDlg.UpperSheetProgressRange = 100
                            acPlProgDlg.SheetProgressPos = 0

                            ' The engine calls run in this order: page, graphics generation, page
                            ' end, document end and plot end. The progress dialog is advanced
                            ' alongside them.
                            Dim acPlPageInfo As PlotPageInfo = New PlotPageInfo()
                            acPlEng.BeginPage(acPlPageInfo, acPlInfo, True, Nothing)
                            acPlEng.BeginGenerateGraphics(Nothing)
                            acPlEng.EndGenerateGraphics(Nothing)
                            acPlEng.EndPage(Nothing)
                            acPlProgDlg.SheetProgressPos = 100
                            acPlProgDlg.OnEndSheet()
                            acPlEng.EndDocument(Nothing)
                            acPlProgDlg.PlotProgressPos = 100
                            acPlProgDlg.OnEndPlot()
                            acPlEng.EndPlot(Nothing)
                        End If
                    End Using
                End Using
            End Using
        Catch ex As Autodesk.AutoCAD.Runtime.Exception
            ' Only AutoCAD exceptions are caught and shown; the lock is released below afterwards.
            MsgBox(StringTable.LoadString237() & ex.Message)
        End Try
        docLock.Dispose()
    End Sub
End Module
End Namespace
