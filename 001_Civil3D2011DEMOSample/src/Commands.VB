' These lines bring in the base Civil .neT runtime
' functionality as well as the AutoCAD-specific
' extensions.
Imports Autodesk.Civil
Imports Autodesk.Civil.ApplicationServices
Imports Autodesk.Civil.DatabaseServices
Imports Autodesk.Civil.DatabaseServices.Styles
Imports Autodesk.Civil.Land.DatabaseServices
Imports Autodesk.Civil.Land.DatabaseServices.Styles
Imports Autodesk.AutoCAD.ApplicationServices
Imports Autodesk.AutoCAD.EditorInput
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.Runtime

' This line is not mandatory, but improves loading performance
<Assembly: CommandClass(GetType(Civil3D2011DEMOSample.Commands))> 


Public Class Commands


    <CommandMethod("Hello")> _
    Public Sub HelloWorld()
        '
        ' Description : Simple Hello World Example
        '

        Dim doc As CivilDocument
        Dim ed As Editor = Autodesk.AutoCAD.ApplicationServices.Application.DocumentManager.MdiActiveDocument.Editor
        doc = CivilApplication.ActiveDocument ' get and hold a reference to active Civil Document
        Try
            '-> example function of counting surfaces, alignments and sites in the civil 3d dwg
            Dim surfaceIdCol As ObjectIdCollection = doc.GetSurfaceIds() 'get surface ids
            Dim siteIdCol As ObjectIdCollection = doc.GetSiteIds() 'get site ids
            Dim alignmentsIdCol As ObjectIdCollection = doc.GetAlignmentIds() 'get alignments ids

            ed.WriteMessage(vbCrLf + "Hello World !")
            ed.WriteMessage(vbCrLf + "Product Type : " + CivilApplication.ActiveProduct.ToString())

            ed.WriteMessage(vbCrLf + "This Civil 3D DWG has " + surfaceIdCol.Count.ToString() + "  Surfaces")
            ed.WriteMessage(vbCrLf + "This Civil 3D DWG has " + siteIdCol.Count.ToString() + "  Sites")
            ed.WriteMessage(vbCrLf + "This Civil 3D DWG has " + alignmentsIdCol.Count.ToString() + "  Alignments")
        Catch Ex As Autodesk.AutoCAD.Runtime.Exception
            ed.WriteMessage("Exception Message is  : " + Ex.Message)
        End Try
    End Sub


    '---Access DWG Settings---'
    <CommandMethod("PSDSETTINGS")> _
    Public Sub AccessDWGSettings()
        '
        ' Description : Access and change DWG Settings
        '
        Dim ocmTransaction As Transaction = HostApplicationServices.WorkingDatabase.TransactionManager.StartTransaction()
        Dim doc As CivilDocument = CivilApplication.ActiveDocument
        Dim ed As Editor = Autodesk.AutoCAD.ApplicationServices.Application.DocumentManager.MdiActiveDocument.Editor
        Try 'Read Dwg Settings
            '->Check if Default Driving Direction is not Left To Right
            ed.WriteMessage(vbCrLf + "Default Driving Direction Settings :  " + _
            doc.Settings.DrawingSettings.AmbientSettings.General.DrivingDirection.Value.ToString())
            If doc.Settings.DrawingSettings.AmbientSettings.General.DrivingDirection.Value <> DrivingDirectionType.LeftToRight _
            Then
                doc.Settings.DrawingSettings.AmbientSettings.General.DrivingDirection.Value = _
                DrivingDirectionType.LeftToRight
                '->Print Changed Value
                ed.WriteMessage(vbCrLf + "Driving Direction Settings Is Now Set To:  " + _
                doc.Settings.DrawingSettings.AmbientSettings.General.DrivingDirection.Value.ToString())
            Else
                ed.WriteMessage(vbCrLf + "Driving Direction Settings Is Already Set To:  " + _
                doc.Settings.DrawingSettings.AmbientSettings.General.DrivingDirection.Value.ToString())
            End If
            ocmTransaction.Commit()
        Catch Ex As Autodesk.AutoCAD.Runtime.Exception
            ed.WriteMessage("Exception Message is  : " + Ex.Message)
        Finally
            ocmTransaction.Dispose()
        End Try
    End Sub


    '---Access Feature Settings - Alignment Settings---'
    <CommandMethod("PSFSETTINGS")> _
    Public Sub AccessFeatureSettings()
        '
        ' Description : Access and change Feature Settings
        '
        Dim ocmTransaction As Transaction = HostApplicationServices.WorkingDatabase.TransactionManager.StartTransaction()
        Dim doc As CivilDocument = CivilApplication.ActiveDocument
        Dim ed As Editor = Autodesk.AutoCAD.ApplicationServices.Application.DocumentManager.MdiActiveDocument.Editor
        Try
            Dim FeatureAlignmentSettings As Autodesk.Civil.Land.Settings.SettingsAlignment = doc.Settings.GetSettings(Of Autodesk.Civil.Land.Settings.SettingsAlignment)()
            ed.WriteMessage(vbCrLf + "Current Design Speed Value is  :  " + _
            FeatureAlignmentSettings.CriteriaBasedDesignOptions.DesignSpeed.Value.ToString())
            FeatureAlignmentSettings.CriteriaBasedDesignOptions.DesignSpeed.Value = 200
            ed.WriteMessage(vbCrLf + "After Change Design Speed Value is  :  " + _
            FeatureAlignmentSettings.CriteriaBasedDesignOptions.DesignSpeed.Value.ToString())
            ocmTransaction.Commit()
        Catch Ex As Autodesk.AutoCAD.Runtime.Exception
            ed.WriteMessage("Exception Message is  : " + Ex.Message)
        Finally
            ocmTransaction.Dispose()
        End Try
    End Sub


    '---Create AlignmentStyle---'
    <CommandMethod("PSCRALST")> _
    Public Sub CreateAlignmentStyle()
        '
        ' Description : Create a new Style in the dwg
        '
        Dim ocmTransaction As Transaction = HostApplicationServices.WorkingDatabase.TransactionManager.StartTransaction()
        Dim doc As CivilDocument = CivilApplication.ActiveDocument
        Dim ed As Editor = Autodesk.AutoCAD.ApplicationServices.Application.DocumentManager.MdiActiveDocument.Editor
        Try
            Dim defaultStName As String = "Demo_Alignment_Style"
            Dim templateStyle As AlignmentStyle = Nothing
            Dim templateStyleId As ObjectId
            Try
                '-> Check if Style Already Exists in the DWG :
                templateStyleId = doc.Styles.AlignmentStyles(defaultStName)
                If templateStyleId.IsValid Then
                    MsgBox("Style : " & defaultStName & " Already exists in thsi Dwg !")
                    Exit Sub
                End If
            Catch
                templateStyleId = ObjectId.Null
            End Try
            '-> not found so create style in the dwg :
            If (templateStyleId.IsNull) Then
                templateStyleId = doc.Styles.AlignmentStyles.Add(defaultStName)
                '-> Check if Style is created correctly
                If templateStyleId = Nothing Then
                    MsgBox("Error setting an Alignment Style: " & Err.Description)
                End If
            End If

            '-> Set New Style and Give Intial Values
            templateStyle = CType(ocmTransaction.GetObject(templateStyleId, OpenMode.ForWrite), AlignmentStyle)
            '-->Set Alignment Bottom Curve Layer Invisible
            templateStyle.GetDisplayStyleModel(AlignmentDisplayStyleType.AlignmentBottomCurve).Visible = False
            templateStyle.GetDisplayStylePlan(AlignmentDisplayStyleType.AlignmentBottomCurve).Visible = False
            '-->Set Alignment Curve Color to be Green and Visible
            templateStyle.GetDisplayStyleModel(AlignmentDisplayStyleType.AlignmentCurve).Color = Autodesk.AutoCAD.Colors.Color.FromRgb(58, 191, 13)
            templateStyle.GetDisplayStylePlan(AlignmentDisplayStyleType.AlignmentCurve).Color = Autodesk.AutoCAD.Colors.Color.FromRgb(58, 191, 13)
            templateStyle.GetDisplayStyleModel(AlignmentDisplayStyleType.AlignmentCurve).Visible = True
            templateStyle.GetDisplayStylePlan(AlignmentDisplayStyleType.AlignmentCurve).Visible = True
            '-->Set Centerline Layer color to be Blue & Visible
            templateStyle.GetDisplayStyleModel(AlignmentDisplayStyleType.Centerline).Color = Autodesk.AutoCAD.Colors.Color.FromRgb(0, 0, 255)
            templateStyle.GetDisplayStylePlan(AlignmentDisplayStyleType.Centerline).Color = Autodesk.AutoCAD.Colors.Color.FromRgb(0, 0, 255)
            templateStyle.GetDisplayStyleModel(AlignmentDisplayStyleType.Centerline).Visible = True
            templateStyle.GetDisplayStylePlan(AlignmentDisplayStyleType.Centerline).Visible = True
            '-> Set Radius snap to be .05
            templateStyle.EnableRadiusSnap = True
            templateStyle.RadiusSnapValue = 0.05
            '-->commit changes
            ocmTransaction.Commit()
        Catch Ex As Autodesk.AutoCAD.Runtime.Exception
            ed.WriteMessage("Exception Message is  : " + Ex.Message)
        Finally
            ocmTransaction.Dispose()
        End Try
    End Sub

    '---Create Alignment From Polyline---'
    <CommandMethod("PSCRALIGN")> _
    Public Sub CreateAlignmentFromPLine()
        '
        ' Description : Creates an Alignment ontop of Polyline Selected in the Dwg
        '
        Dim doc As CivilDocument
        Dim ed As Editor = Autodesk.AutoCAD.ApplicationServices.Application.DocumentManager.MdiActiveDocument.Editor
        Dim plineId As ObjectId
        '-Prompt User to Select a Polyline
        Dim entOpts As New PromptEntityOptions(vbCrLf & "Select a Polyline : ")
        Dim entR As PromptEntityResult = ed.GetEntity(entOpts)
        If entR.Status <> PromptStatus.OK Then
            ed.WriteMessage("Exiting! Try Again !")
            Exit Sub
        End If
        plineId = entR.ObjectId
        '-> Create Alignment From Polyline
        Dim ocmTransaction As Transaction = HostApplicationServices.WorkingDatabase.TransactionManager.StartTransaction()
        doc = CivilApplication.ActiveDocument
        Try
            Dim objId As ObjectId = Nothing
            Dim polylineoption As PolylineOptions
            polylineoption.AddCurvesBetweenTangents = True
            polylineoption.EraseExistingEntities = True
            polylineoption.PlineId = plineId
            objId = Alignment.Create(doc, polylineoption, "Test_Alignment", "Site 1", "0", _
            "Design Style", "All Labels")
            ocmTransaction.Commit()
        Catch Ex As Autodesk.AutoCAD.Runtime.Exception
            ed.WriteMessage("Exception Message is  : " + Ex.Message)
        Finally
            ocmTransaction.Dispose()
        End Try
    End Sub

End Class
