' Defines two AutoCAD commands that reach the AECC land COM object model through the running
' AutoCAD COM application and add objects to the active drawing. Each command starts a transaction
' on the working database, gets the AutoCAD application with GetObject, and then asks it for the
' AECC application, document and database. PSCRCG asks for a point and adds a COGO point with a
' fixed description, name and number. PSCRAL asks for a polyline and builds a siteless alignment
' from it through COM. It then opens that alignment as a managed object in the same transaction to
' add design speeds. Each command commits only at the end of its main Try and disposes the
' transaction in Finally.
Imports Autodesk.AutoCAD.Runtime
Imports Autodesk.AutoCAD.EditorInput
Imports AutoCAD = Autodesk.AutoCAD.Interop
Imports AECC = Autodesk.AECC.Interop
Public Class Commands

    ''' <summary>
    ''' The CommandMethod attribute registers PSCRCG as a command name, so AutoCAD calls this method
    ''' when the user enters it.
    ''' </summary>
    <CommandMethod("PSCRCG")> _
    Public Sub CreateCOGOPoint()
        Dim ed As Editor = Autodesk.AutoCAD.ApplicationServices.Application.DocumentManager.MdiActiveDocument.Editor
        Dim acadApp As AutoCAD.AcadApplication = Nothing
        Dim aeccApp As AECC.UiLand.AeccApplication = Nothing
        Dim aeccDb As AECC.Land.AeccDatabase
        Dim aeccDoc As AECC.UiLand.AeccDocument = Nothing

        aeccDb = Nothing
        ' The transaction is started before any COM work. It is committed only after the point is
        ' set up, and Finally disposes it, so an early exit leaves it uncommitted.
        Dim adbTrans As Autodesk.AutoCAD.DatabaseServices.Transaction = _
            Autodesk.AutoCAD.DatabaseServices.HostApplicationServices.WorkingDatabase _
            .TransactionManager.StartTransaction()
        Try

            If acadApp Is Nothing Then
                ' GetObject with an empty path and a ProgID attaches to the AutoCAD instance that
                ' is already running instead of starting a new one.
                acadApp = CType(GetObject(vbNullString, "AutoCAD.Application"), AutoCAD.AcadApplication)
            End If
        Catch ax As Autodesk.AutoCAD.Runtime.Exception
            ed.WriteMessage(ax.Message)
        End Try
        Try
            ' GetInterfaceObject loads the AECC application by its ProgID. Its ActiveDocument
            ' gives both the document used to add points and the database.
            aeccApp = CType(acadApp.GetInterfaceObject("AeccXUiLand.AeccApplication.8.0"), AECC.UiLand.AeccApplication)
            aeccDoc = CType(aeccApp.ActiveDocument, AECC.UiLand.AeccDocument)
            aeccDb = CType(aeccApp.ActiveDocument.Database, AECC.Land.AeccDatabase)

            Dim pt As AECC.Land.AeccPoint = Nothing
            Dim pos As Autodesk.AutoCAD.Geometry.Point3d = New Autodesk.AutoCAD.Geometry.Point3d()
            Dim ptOpts As PromptPointOptions = _
                                       New PromptPointOptions(vbNewLine + "Select the Location to create the COGO Point : ")

            ' LimitsChecked makes the prompt honour drawing limits when limits checking is on.
            ' AllowNone False stops a bare Enter from being taken as an answer.
            ptOpts.LimitsChecked = True
            ptOpts.AllowNone = False

            Dim res As PromptPointResult = ed.GetPoint(ptOpts)
            ' Any status other than OK, such as a cancel, ends the command. Exit Sub still runs
            ' Finally, which disposes the uncommitted transaction.
            If Not res.Status = PromptStatus.OK Then
                ed.WriteMessage("Exiting! Try Again !")
                Exit Sub
            End If
            pos = res.Value
            ' coords(2) has indices 0 to 2, giving the three-element X, Y, Z array that Points.Add
            ' takes.
            Dim coords(2) As Double

            coords(0) = pos.X
            coords(1) = pos.Y
            coords(2) = pos.Z

            'Create a new point


            pt = aeccDoc.Points.Add(coords)
            ' These values are the same on every run, so each new point gets number 10 and the
            ' name "Base Point".
            pt.RawDescription = "DevCamp DEMO "
            pt.Name = "Base Point"
            pt.Number = 10
            adbTrans.Commit()

        Catch ax As Autodesk.AutoCAD.Runtime.Exception
            ed.WriteMessage("Error : {0}", ax.Message + vbNewLine)
        Finally
            If adbTrans IsNot Nothing Then
                adbTrans.Dispose()
            End If
        End Try

    End Sub
    <CommandMethod("PSCRAL")> _
        Public Sub CreateAlignment()
        Dim ed As Editor = Autodesk.AutoCAD.ApplicationServices.Application.DocumentManager.MdiActiveDocument.Editor
        Dim acadApp As AutoCAD.AcadApplication = Nothing
        Dim aeccApp As AECC.UiLand.AeccApplication = Nothing
        Dim aeccDb As AECC.Land.AeccDatabase
        Dim aeccDoc As AECC.UiLand.AeccDocument = Nothing

        aeccDb = Nothing
        Dim adbTrans As Autodesk.AutoCAD.DatabaseServices.Transaction = _
            Autodesk.AutoCAD.DatabaseServices.HostApplicationServices.WorkingDatabase _
            .TransactionManager.StartTransaction()
        Try

            If acadApp Is Nothing Then
                acadApp = CType(GetObject(vbNullString, "AutoCAD.Application"), AutoCAD.AcadApplication)
            End If
        Catch ax As Autodesk.AutoCAD.Runtime.Exception
            ed.WriteMessage(ax.Message)
        End Try
        Try
            aeccApp = CType(acadApp.GetInterfaceObject("AeccXUiLand.AeccApplication.8.0"), AECC.UiLand.AeccApplication)
            aeccDoc = CType(aeccApp.ActiveDocument, AECC.UiLand.AeccDocument)
            aeccDb = CType(aeccApp.ActiveDocument.Database, AECC.Land.AeccDatabase)

            Dim aln As AECC.Land.AeccAlignment = Nothing

            Dim entOpts As PromptEntityOptions = _
                                       New PromptEntityOptions(vbNewLine + "Select a Polyline : ")
            Dim res As PromptEntityResult = ed.GetEntity(entOpts)
            If Not res.Status = PromptStatus.OK Then
                ed.WriteMessage("Exiting! Try Again !")
                Exit Sub
            End If
            Dim plinId As Autodesk.AutoCAD.DatabaseServices.ObjectId
            plinId = res.ObjectId
            ' OldIdPtr is the native object pointer. It is cast to Integer because the COM
            ' AddFromPolyline call takes the polyline's object ID in that form.
            Dim plObjId As Integer = CType(plinId.OldIdPtr, Integer)
            ' The new alignment uses a fixed name, the first alignment style and the first label
            ' style set (index 0).
            aln = aeccDoc.AlignmentsSiteless.AddFromPolyline("CL State Highway", "0", plObjId, _
                                                            aeccDoc.AlignmentStyles.Item(0), _
                                                            aeccDoc.AlignmentLabelStyleSets.Item(0), True, True)


            Dim clnh As Autodesk.Civil.Land.DatabaseServices.Alignment = Nothing

            ' The COM ObjectID is wrapped in an IntPtr to rebuild a managed ObjectId and is opened
            ' ForWrite in the same transaction. TryCast gives Nothing if the object is not an
            ' Alignment, and then the design speeds are skipped.
            clnh = TryCast(adbTrans.GetObject(New Autodesk.AutoCAD.DatabaseServices.ObjectId( _
                                              New IntPtr(aln.ObjectID)), _
                                                Autodesk.AutoCAD.DatabaseServices.OpenMode.ForWrite), _
                  Autodesk.Civil.Land.DatabaseServices.Alignment)

            If Not clnh Is Nothing Then
                Dim DS As Autodesk.Civil.Land.DatabaseServices.DesignSpeed = Nothing
                ' Each Add takes a station and a speed. Here speed 60 starts at station 0, 40 at
                ' station 200, and 70 at station 301.
                DS = clnh.DesignSpeeds.Add(0, 60)
                DS.Comment = "This is a Straightway"

                DS = clnh.DesignSpeeds.Add(200, 40)
                DS.Comment = "Start of curve"

                DS = clnh.DesignSpeeds.Add(301, 70)
                DS.Comment = "End of Curve and Starting of Straightway"
                ' This turns on the design speeds just added for the alignment.
                clnh.UseDesignSpeed = True
            End If


            ' Committing keeps the managed design-speed edits. Without it, disposing the
            ' transaction in Finally would abort them.
            adbTrans.Commit()

        Catch ax As Autodesk.AutoCAD.Runtime.Exception
            ed.WriteMessage("Error : {0}", ax.Message + vbNewLine)
        Finally
            If adbTrans IsNot Nothing Then
                adbTrans.Dispose()
            End If


        End Try

    End Sub
End Class
