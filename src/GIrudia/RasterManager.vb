' Adds, checks for and removes raster images in an AutoCAD drawing, working through the drawing's
' image dictionary, which holds one RasterImageDef per key. Each public method first waits on the
' shared Locked flag, pumping Windows messages until it clears, and then sets it. It then locks
' the given document, or the active one when none is passed, does its work in transactions and
' clears the flag when it finishes. InsertRaster relies on AddImageDef to load the file and store
' its definition under a key that starts with the configured app name and an underscore.
' EraseRaster later finds its own definitions by that same prefix, so the two depend on that key
' format.
Imports System.IO
Imports System.Runtime.InteropServices
Imports System.Windows.Forms.VisualStyles.VisualStyleElement
Imports Autodesk.AutoCAD.ApplicationServices
Imports Autodesk.AutoCAD.ApplicationServices.Core
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.DatabaseServices.DbDictionary

Imports Autodesk.AutoCAD.EditorInput
Imports Autodesk.AutoCAD.Geometry
Imports Autodesk.AutoCAD.Runtime
Public Class RasterManager

    ''' <summary>
    ''' Shared by every method here as a reentrancy guard: while one call holds it, the others loop
    ''' on DoEvents, so UI events still run but only one call works on a drawing at a time.
    ''' </summary>
    Public Shared Locked As Boolean = False


    ''' <summary>
    ''' Erases every image definition whose dictionary key contains the app prefix and removes those
    ''' keys, leaving other applications' images alone; a drawing with no image dictionary is left
    ''' unchanged.
    ''' </summary>
    Public Shared Sub EraseRaster(Optional oDoc As Document = Nothing)

        Do While Locked
            System.Windows.Forms.Application.DoEvents()
        Loop
        Locked = True


        Dim Doc As Document
        Dim docLock As DocumentLock = Nothing
        Try
            If IsNothing(oDoc) Then
                Doc = Core.Application.DocumentManager.MdiActiveDocument
            Else
                Doc = oDoc
            End If

            ' Changing the database from outside a command context, such as from a form, needs the
            ' document lock; it is released in the Finally block.
            docLock = Doc.LockDocument()
            Dim Db As Database = Doc.Database
            Dim ts As Transaction = Db.TransactionManager.StartTransaction
            Using ts
                Dim acBlkTbl As BlockTable
                Dim acBlkTblRec As BlockTableRecord
                acBlkTbl = ts.GetObject(Db.BlockTableId, OpenMode.ForRead)
                acBlkTblRec = ts.GetObject(acBlkTbl(BlockTableRecord.ModelSpace), OpenMode.ForWrite)

                Dim imageDictId As ObjectId = RasterImageDef.GetImageDictionary(Db)
                If Not imageDictId.IsNull Then

                    Dim imageDict As DBDictionary = TryCast(ts.GetObject(imageDictId, OpenMode.ForWrite), DBDictionary)
                    Dim table As New List(Of Object)()
                    Dim entry As System.Collections.DictionaryEntry
                    For Each entry In imageDict
                        ' The two leading commas make a match at the very start of the key return
                        ' index 2 rather than 0, so the test is true wherever the prefix occurs.
                        ' For example, a key "X_map.png" with app name "X" becomes ",,X_map.png",
                        ' where the prefix is found at index 2; a key without the prefix gives -1.
                        If (",," & entry.Key).IndexOf(ConfigLoader.Config.AppName & "_") > 0 Then
                            Dim imageDef As RasterImageDef = TryCast(ts.GetObject(entry.Value, OpenMode.ForWrite), RasterImageDef)
                            imageDef.Erase()
                            table.Add(entry.Value)
                        End If
                    Next


                    ' Keys are removed only after the For Each loop has ended, so the dictionary
                    ' is not changed while it is being enumerated.
                    While table.Count > 0
                        imageDict.Remove(table(0))
                        table.Remove(table(0))
                    End While
                End If

                ts.Commit()
            End Using
            ts.Dispose()
        Finally
            ' A failure still frees the document and the flag, so later calls don't wait forever.
            If Not IsNothing(docLock) Then docLock.Dispose()
            Locked = False
        End Try

        ' Reached only when no exception escaped, and only after the document lock and the flag
        ' have been released.
        Doc.Editor.UpdateScreen()
    End Sub

    ''' <summary>
    ''' Looks for an exact key, with no prefix added, so the caller must pass the name as it is
    ''' stored, including any app prefix. A drawing without an image dictionary returns False.
    ''' </summary>
    Public Shared Function RasterExists(RasterName As String, Optional oDoc As Document = Nothing) As Boolean
        Dim Result As Boolean = False

        Do While Locked
            System.Windows.Forms.Application.DoEvents()
        Loop
        Locked = True

        Dim docLock As DocumentLock = Nothing
        Try

            Dim Doc As Document
            If IsNothing(oDoc) Then
                Doc = Core.Application.DocumentManager.MdiActiveDocument
            Else
                Doc = oDoc
            End If

            docLock = Doc.LockDocument()
            Dim Db As Database = Doc.Database
            Dim ts As Transaction = Db.TransactionManager.StartTransaction
            Using ts
                Dim acBlkTbl As BlockTable
                Dim acBlkTblRec As BlockTableRecord
                acBlkTbl = ts.GetObject(Db.BlockTableId, OpenMode.ForRead)
                acBlkTblRec = ts.GetObject(acBlkTbl(BlockTableRecord.ModelSpace), OpenMode.ForRead)
                Dim imageDictId As ObjectId = RasterImageDef.GetImageDictionary(Db)

                If Not imageDictId.IsNull Then
                    Dim imageDict As DBDictionary = TryCast(ts.GetObject(imageDictId, OpenMode.ForRead), DBDictionary)

                    If imageDict.Contains(RasterName) Then Result = True
                End If

                ts.Commit()

            End Using

            ts.Dispose()

        Catch ex As System.Exception
            System.Diagnostics.Debug.Print(ex.Message)
            ' A failed read is not an absent raster, so the error goes on to the caller.
            Throw
        Finally
            If Not IsNothing(docLock) Then docLock.Dispose()
            Locked = False
        End Try

        Return Result

    End Function

    ''' <summary>
    ''' Creates one image of the file in model space, spanning the rectangle from DownLeft to
    ''' UpRight on layer 0, and places it under the other entities in the draw order.
    ''' </summary>
    Public Shared Sub InsertRaster(FileName As String, Transparent As Boolean, DownLeft As Point3d, UpRight As Point3d, Optional oDoc As Document = Nothing)

        Do While Locked
            System.Windows.Forms.Application.DoEvents()
        Loop
        Locked = True

        Try

            Dim Doc As Document
            If IsNothing(oDoc) Then
                Doc = Core.Application.DocumentManager.MdiActiveDocument
            Else
                Doc = oDoc
            End If

            Using docLock As DocumentLock = Doc.LockDocument()

                Dim db As Database = doc.Database
                Dim btrId As ObjectId = SymbolUtilityServices.GetBlockModelSpaceId(db)
                Dim rIdc As New ObjectIdCollection

                Using trans As Transaction = doc.TransactionManager.StartTransaction
                    Dim btr As BlockTableRecord = TryCast(trans.GetObject(btrId, OpenMode.ForWrite), BlockTableRecord)

                    'need to add an image definition to the drawing first
                    '(this is a non-nested dictionary in the NOD)
                    Dim rDef As RasterImageDef = AddImageDef(doc.Database, trans, FileName)
                    If rDef IsNot Nothing Then

                        'then create an image for the definition
                        Dim rImg As New RasterImage(), oId As ObjectId
                        rImg.ImageDefId = rDef.ObjectId
                        oId = btr.AppendEntity(rImg)
                        If oId.IsNull Then
                            Throw New Autodesk.AutoCAD.Runtime.Exception(ErrorStatus.NullObjectId)
                        Else
                            ' The id is collected so the second transaction can reorder the image
                            ' after this one has committed it.
                            rIdc.Add(rImg.ObjectId)
                            ' The origin is the lower-left corner, and the U and V vectors carry
                            ' the width and height. For example, DownLeft (10,5) and UpRight
                            ' (210,105) give U = (200,0,0) and V = (0,100,0), an image 200 by 100
                            ' units. Z values are ignored in both vectors.
                            rImg.Orientation = New CoordinateSystem3d(DownLeft,
                        New Vector3d(UpRight.X - DownLeft.X, 0.0, 0.0),
                        New Vector3d(0.0, UpRight.Y - DownLeft.Y, 0.0))
                            rImg.AssociateRasterDef(rDef)
                            rImg.Layer = "0"
                            If Transparent Then
                                rImg.DisplayOptions = ImageDisplayOptions.Transparent
                            End If

                            ' Set the ShowImage property to True
                            Try
                                Dim rImgtype As Type = rImg.GetType()
                                Dim showImageProperty As System.Reflection.PropertyInfo = rImgtype.GetProperty("ShowImage")

                                If showImageProperty IsNot Nothing Then
                                    showImageProperty.SetValue(rImg, True, Nothing)
                                End If
                            Catch iex As System.Exception
                                ' The property doesn't exist in this version of AutoCAD, so ignore the error
                            End Try

                            trans.AddNewlyCreatedDBObject(rImg, True)
                            trans.Commit()
                        End If
                    End If
                    rDef.Dispose()
                End Using
                ' Runs only after the first transaction has committed the image. When no image was
                ' added, rIdc is empty and this transaction ends without a commit.
                Using trans As Transaction = doc.TransactionManager.StartTransaction
                    If rIdc.Count > 0 Then
                        Dim btr As BlockTableRecord = TryCast(trans.GetObject(btrId, OpenMode.ForWrite), BlockTableRecord)
                        Dim dot As DrawOrderTable = DirectCast(trans.GetObject(btr.DrawOrderTableId, OpenMode.ForWrite), DrawOrderTable)
                        ' Sending the image to the bottom lets lines and text already in model
                        ' space draw over it.
                        dot.MoveToBottom(rIdc)
                        trans.Commit()
                    End If
                End Using
                doc.Editor.UpdateScreen()
            End Using
        Catch ex As System.Exception
            System.Diagnostics.Debug.Print(ex.Message)
        End Try
        Locked = False
    End Sub

    ''' <summary>
    ''' Throws instead of returning Nothing when the file is missing, the dictionary can't be
    ''' obtained or the definition can't be added. The returned definition is registered with the
    ''' caller's transaction, so it is saved only if that transaction commits.
    ''' </summary>
    Private Shared Function AddImageDef(db As Database, trans As Transaction, imageFilespec As String)
        If Not File.Exists(imageFilespec) Then
            Throw New FileNotFoundException(imageFilespec)
        End If

        ' Get the image dictionary
        ' If it does not exist, then create it.
        Dim imageDictID As ObjectId = RasterImageDef.GetImageDictionary(db)
        If imageDictID.IsNull Then
            imageDictID = RasterImageDef.CreateImageDictionary(db)
        End If

        ' Check to see that the image dictionary was created.
        If imageDictID.IsNull Then
            Throw New InvalidOperationException("failed to get or create image dictionary")
        End If

        ' Open the image dictionary.
        Dim imageDict As DBDictionary = TryCast(trans.GetObject(imageDictID, OpenMode.ForRead), DBDictionary)
        If imageDict Is Nothing Then
            Throw New InvalidOperationException("Failed to open image dictionary")
        End If

        'now create image definition
        Dim rDef As New RasterImageDef()
        rDef.SourceFileName = imageFilespec
        rDef.ResolutionUnits = Unit.Meter
        ' Reads the image from SourceFileName, so a file that can't be loaded fails here, before
        ' anything is added to the dictionary.
        rDef.Load()

        ' Add the image to the raster image dictionary.
        ' The name is suggested with the prefix, so it is unique among the prefixed keys.
        Dim dictName As String = RasterImageDef.SuggestName(imageDict, ConfigLoader.Config.AppName & "_" & Path.GetFileName(imageFilespec))

        ' Fallback key made from the name without its extension. For example, "C:\maps\site.png"
        ' gives the app name followed by "_site".
        If String.IsNullOrEmpty(dictName) Then
            dictName = ConfigLoader.Config.AppName & "_" & Path.GetFileNameWithoutExtension(imageFilespec)
        End If



        Dim defId As ObjectId = Nothing
        ' The dictionary was opened for read above, so it must be upgraded to write for SetAt and
        ' is downgraded again afterwards.
        imageDict.UpgradeOpen()
        defId = imageDict.SetAt(dictName, rDef)
        imageDict.DowngradeOpen()

        ' Was the image added to the dictionary?
        If defId.IsNull Then
            ' No, so cleanup and throw an exception.
            rDef.Dispose()
            rDef = Nothing
            Throw New InvalidOperationException("Failed to add image definition to image dictionary")
        End If

        ' Made it here, return the raster image definition.
        trans.AddNewlyCreatedDBObject(rDef, True)
        Return rDef
    End Function


End Class
