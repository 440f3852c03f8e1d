' Stand-in for AutoCAD Civil 3D 2011: the COM types that 002_COMInteropVBdotNet calls, written from
' their callers. There is no COM here: they are plain classes over the drawing that the host has
' open, and a COM object id is the handle that ObjectId.OldIdPtr gives.
Imports System.Runtime.InteropServices
Imports System.Xml.Serialization
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.Geometry
Imports Autodesk.Civil.ApplicationServices
Imports Autodesk.Civil.Land.DatabaseServices
Imports Autodesk.Civil.Land.DatabaseServices.Styles

Namespace Autodesk.AutoCAD.Interop
    <ProgId("AutoCAD.Application")>
    Public Class AcadApplication
        ' Creates the class of this assembly whose ProgId is the one given.
        Public Function GetInterfaceObject(progId As String) As Object
            Dim found As Type = GetType(AcadApplication).Assembly.GetTypes().FirstOrDefault(
                Function(t) t.GetCustomAttributes(GetType(ProgIdAttribute), False).Cast(Of ProgIdAttribute)().Any(Function(a) a.Value = progId))
            If found Is Nothing Then Throw New COMException("No class has the ProgId " & progId)
            Return Activator.CreateInstance(found)
        End Function
    End Class
End Namespace

Namespace Autodesk.AECC.Interop.UiLand
    <ProgId("AeccXUiLand.AeccApplication.8.0")>
    Public Class AeccApplication
        Public ReadOnly Property ActiveDocument As New AeccDocument
    End Class

    Public Class AeccDocument
        Inherits Land.AeccDatabase

        Public ReadOnly Property Database As Land.AeccDatabase
            Get
                Return Me
            End Get
        End Property
    End Class
End Namespace

Namespace Autodesk.AECC.Interop.Land
    Public Class AeccDatabase
        Public ReadOnly Property Points As New AeccPoints
        Public ReadOnly Property AlignmentsSiteless As New AeccAlignmentsSiteless

        ''' <summary>
        ''' A fresh list on each read in this stub, indexed only by position; Civil 3D's COM
        ''' collection of alignment styles also takes a style name as its index.
        ''' </summary>
        Public ReadOnly Property AlignmentStyles As List(Of AlignmentStyle)
            Get
                Return HostApplicationServices.WorkingDatabase.Objects.OfType(Of AlignmentStyle)().ToList()
            End Get
        End Property

        Public ReadOnly Property AlignmentLabelStyleSets As List(Of AlignmentLabelStyleSet)
            Get
                Return HostApplicationServices.WorkingDatabase.Objects.OfType(Of AlignmentLabelStyleSet)().ToList()
            End Get
        End Property
    End Class

    ' A COGO point of the drawing.
    Public Class AeccPoint
        Inherits DBObject
        <XmlAttribute> Public RawDescription As String
        <XmlAttribute> Public Number As Integer
        Public Location As Point3d
    End Class

    Public Class AeccPoints
        Public Function Add(location As Double()) As AeccPoint
            Dim point As New AeccPoint With {.Location = New Point3d(location(0), location(1), location(2))}
            HostApplicationServices.WorkingDatabase.Add(point)
            Return point
        End Function
    End Class

    Public Class AeccAlignment
        Public Property ObjectID As Integer
    End Class

    Public Class AeccAlignmentsSiteless
        ' Builds the alignment as Alignment.Create does, in no site.
        Public Function AddFromPolyline(alignmentName As String, layerName As String, polylineId As Integer,
                                        style As AlignmentStyle, labelStyleSet As AlignmentLabelStyleSet,
                                        addCurvesBetweenTangents As Boolean, eraseExistingEntities As Boolean) As AeccAlignment
            Dim options As New PolylineOptions With {.PlineId = New ObjectId(New IntPtr(polylineId)),
                .AddCurvesBetweenTangents = addCurvesBetweenTangents, .EraseExistingEntities = eraseExistingEntities}
            Dim id As ObjectId = Alignment.Create(CivilApplication.ActiveDocument, options, alignmentName, "",
                                                  layerName, style.Name, labelStyleSet.Name)
            Return New AeccAlignment With {.ObjectID = id.OldIdPtr.ToInt32()}
        End Function
    End Class
End Namespace
