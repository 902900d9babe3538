Imports Autodesk.AutoCAD.ApplicationServices.Core
Imports Autodesk.AutoCAD.ApplicationServices
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.Geometry
Imports Autodesk.AutoCAD.EditorInput

Class MarcoLIDAR

    ''' <summary>
    ''' Draws the rectangle as temporary vectors in color 50. They are never added to the database,
    ''' so a redraw or regen clears them.
    ''' </summary>
    Friend Shared Sub DrawGuideLines(XMin As Double, YMin As Double, XMax As Double, YMax As Double)
        ' Primero, el documento
        Dim doc As Document = Core.Application.DocumentManager.MdiActiveDocument

        Dim ed As Editor = doc.Editor
        Dim tm As Autodesk.AutoCAD.ApplicationServices.TransactionManager = doc.TransactionManager
        'Gestor de Transacciones de la base de datos
        ' Empezamos la transacción
        Using ts As Transaction = tm.StartTransaction()

            ' El bloqueo del documento se puede utilizar
            ' para evitar la modificación del documento por parte del usuario
            Using dl As DocumentLock = Core.Application.DocumentManager.MdiActiveDocument.LockDocument
                Try


                    ' The edges run left, top, right, bottom, starting at the lower-left corner.
                    ed.DrawVector(New Point3d(XMin, YMin, 0), New Point3d(XMin, YMax, 0), 50, False)
                    ed.DrawVector(New Point3d(XMin, YMax, 0), New Point3d(XMax, YMax, 0), 50, False)
                    ed.DrawVector(New Point3d(XMax, YMax, 0), New Point3d(XMax, YMin, 0), 50, False)
                    ed.DrawVector(New Point3d(XMax, YMin, 0), New Point3d(XMin, YMin, 0), 50, False)

                    ts.Commit()

                Catch ex As System.Exception
                    MsgBox(ex.Message)
                    Exit Sub
                End Try
            End Using 'bloqueo
        End Using 'transacion

    End Sub

End Class
