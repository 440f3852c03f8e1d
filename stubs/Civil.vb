' Stand-in for AutoCAD Civil 3D 2011: the Civil 3D .NET types that the plug-ins call, written from
' their callers, over the drawing of the AutoCAD stand-in (AutoCAD.vb).
Imports System.Xml.Serialization
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.Geometry
Imports Autodesk.Civil.ApplicationServices
Imports Autodesk.Civil.DatabaseServices.Styles
Imports Autodesk.Civil.Land.DatabaseServices
Imports Autodesk.Civil.Land.DatabaseServices.Styles
Imports Autodesk.Civil.Land.Settings
Imports Autodesk.Civil.Settings

Namespace Autodesk.Civil
    Public Enum DrivingDirectionType
        RightToLeft
        LeftToRight
    End Enum
End Namespace

Namespace Autodesk.Civil.ApplicationServices
    Public Enum CivilProduct
        Civil3D
    End Enum

    Public Class CivilApplication
        Public Shared ReadOnly Property ActiveProduct As CivilProduct = CivilProduct.Civil3D

        Public Shared ReadOnly Property ActiveDocument As CivilDocument
            Get
                Return New CivilDocument With {.Database = HostApplicationServices.WorkingDatabase}
            End Get
        End Property
    End Class

    Public Class CivilDocument
        Friend Database As Database

        Public Function GetSurfaceIds() As ObjectIdCollection
            Return Database.IdsOf(Of Surface)()
        End Function

        Public Function GetSiteIds() As ObjectIdCollection
            Return Database.IdsOf(Of Site)()
        End Function

        Public Function GetAlignmentIds() As ObjectIdCollection
            Return Database.IdsOf(Of Alignment)()
        End Function

        Public ReadOnly Property Settings As SettingsRoot
            Get
                Return Database.Settings
            End Get
        End Property

        Public ReadOnly Property Styles As StylesRoot
            Get
                ' Only alignment styles can be reached here, since this StylesRoot has no other
                ' style collection, unlike the one in Civil 3D, which holds many kinds of styles.
                Return New StylesRoot With {.AlignmentStyles = New AlignmentStyleCollection With {.Database = Database}}
            End Get
        End Property
    End Class
End Namespace

Namespace Autodesk.Civil.Settings
    ' The drawing's settings, saved with it.
    Public Class SettingsRoot
        Public DrawingSettings As New SettingsDrawing
        Public AlignmentSettings As New SettingsAlignment

        ''' <summary>
        ''' Any T but SettingsAlignment fails the cast in this stub, since only the alignment
        ''' settings are ever returned; Civil 3D's GetSettings returns the settings object of
        ''' whichever settings type is asked for.
        ''' </summary>
        Public Function GetSettings(Of T)() As T
            Return CType(CObj(AlignmentSettings), T)
        End Function
    End Class

    Public Class SettingsDrawing
        Public AmbientSettings As New SettingsAmbient
    End Class

    Public Class SettingsAmbient
        Public General As New SettingsGeneral
    End Class

    Public Class SettingsGeneral
        Public DrivingDirection As New SettingsProperty(Of DrivingDirectionType)
    End Class

    Public Class SettingsProperty(Of T)
        <XmlAttribute> Public Value As T
    End Class
End Namespace

Namespace Autodesk.Civil.Land.Settings
    Public Class SettingsAlignment
        Public CriteriaBasedDesignOptions As New SettingsCriteriaBasedDesign
    End Class

    Public Class SettingsCriteriaBasedDesign
        Public DesignSpeed As New SettingsProperty(Of Double)
    End Class
End Namespace

Namespace Autodesk.Civil.DatabaseServices.Styles
    Public Class StylesRoot
        Public Property AlignmentStyles As AlignmentStyleCollection
    End Class

    Public Class AlignmentStyleCollection
        Friend Database As Database

        ' The style with that name; throws where the drawing has none.
        Default Public ReadOnly Property Item(name As String) As ObjectId
            Get
                Return Database.Named(Of AlignmentStyle)(name, "alignment style").ObjectId
            End Get
        End Property

        Public Function Add(name As String) As ObjectId
            Return Database.Add(New AlignmentStyle With {.Name = name})
        End Function
    End Class

    Public Class DisplayStyle
        <XmlAttribute> Public Type As AlignmentDisplayStyleType
        <XmlAttribute> Public View As String
        <XmlAttribute> Public Visible As Boolean = True
        Public Color As AutoCAD.Colors.Color
    End Class
End Namespace

Namespace Autodesk.Civil.Land.DatabaseServices
    Public Class Surface
        Inherits DBObject
    End Class

    Public Class Site
        Inherits DBObject
    End Class

    Public Structure PolylineOptions
        Public AddCurvesBetweenTangents As Boolean
        Public EraseExistingEntities As Boolean
        Public PlineId As ObjectId
    End Structure

    Public Class DesignSpeed
        <XmlAttribute> Public Station, Value As Double
        <XmlAttribute> Public Comment As String
    End Class

    Public Class DesignSpeedCollection
        Inherits List(Of DesignSpeed)

        Public Overloads Function Add(station As Double, speed As Double) As DesignSpeed
            Dim speedAtStation As New DesignSpeed With {.Station = station, .Value = speed}
            Add(speedAtStation)
            Return speedAtStation
        End Function
    End Class

    Public Class Alignment
        Inherits DBObject
        <XmlAttribute> Public Site, Layer, Style, LabelSet As String
        <XmlAttribute> Public AddCurvesBetweenTangents, UseDesignSpeed As Boolean
        <XmlElement("Vertex")> Public Vertices As New List(Of Point3d)
        <XmlElement("DesignSpeed")> Public DesignSpeeds As New DesignSpeedCollection

        ' Builds an alignment from the polyline of the options; an empty site name leaves it siteless.
        Public Shared Function Create(doc As CivilDocument, options As PolylineOptions, alignmentName As String,
                                      siteName As String, layerName As String, styleName As String,
                                      labelSetName As String) As ObjectId
            Dim db As Database = doc.Database
            Dim pline As Polyline = TryCast(db.GetObject(options.PlineId), Polyline)
            If pline Is Nothing Then Throw New AutoCAD.Runtime.Exception("The object picked is not a polyline")
            If siteName <> "" Then db.Named(Of Site)(siteName, "site")
            db.Named(Of AlignmentStyle)(styleName, "alignment style")
            db.Named(Of AlignmentLabelStyleSet)(labelSetName, "alignment label style set")
            If options.EraseExistingEntities Then db.Objects.Remove(pline)
            Return db.Add(New Alignment With {.Name = alignmentName, .Site = siteName, .Layer = layerName,
                .Style = styleName, .LabelSet = labelSetName, .Vertices = pline.Vertices,
                .AddCurvesBetweenTangents = options.AddCurvesBetweenTangents})
        End Function
    End Class
End Namespace

Namespace Autodesk.Civil.Land.DatabaseServices.Styles
    Public Enum AlignmentDisplayStyleType
        AlignmentCurve
        AlignmentBottomCurve
        Centerline
    End Enum

    Public Class AlignmentStyle
        Inherits DBObject
        <XmlAttribute> Public EnableRadiusSnap As Boolean
        <XmlAttribute> Public RadiusSnapValue As Double
        <XmlElement("DisplayStyle")> Public DisplayStyles As New List(Of DisplayStyle)

        Public Function GetDisplayStyleModel(type As AlignmentDisplayStyleType) As DisplayStyle
            Return GetDisplayStyle(type, "Model")
        End Function

        Public Function GetDisplayStylePlan(type As AlignmentDisplayStyleType) As DisplayStyle
            Return GetDisplayStyle(type, "Plan")
        End Function

        Private Function GetDisplayStyle(type As AlignmentDisplayStyleType, view As String) As DisplayStyle
            Dim style As DisplayStyle = DisplayStyles.Find(Function(s) s.Type = type AndAlso s.View = view)
            If style Is Nothing Then
                style = New DisplayStyle With {.Type = type, .View = view}
                DisplayStyles.Add(style)
            End If
            Return style
        End Function
    End Class

    Public Class AlignmentLabelStyleSet
        Inherits DBObject
    End Class
End Namespace
