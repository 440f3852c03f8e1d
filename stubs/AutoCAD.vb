' Stand-in for AutoCAD Civil 3D 2011: the AutoCAD .NET types that the plug-ins call, written from
' their callers. The drawing is held in memory, read from a plain XML file and saved back to it.
Imports System.Globalization
Imports System.IO
Imports System.Xml.Serialization
Imports Autodesk.AECC.Interop.Land
Imports Autodesk.AutoCAD.ApplicationServices
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.Geometry
Imports Autodesk.Civil.Land.DatabaseServices
Imports Autodesk.Civil.Land.DatabaseServices.Styles
Imports Autodesk.Civil.Settings

Namespace Autodesk.AutoCAD.Runtime
    <AttributeUsage(AttributeTargets.Assembly, AllowMultiple:=True)>
    Public Class CommandClassAttribute
        Inherits Attribute
        Public ReadOnly Property Type As Type
        Public Sub New(type As Type)
            Me.Type = type
        End Sub
    End Class

    <AttributeUsage(AttributeTargets.Method, AllowMultiple:=True)>
    Public Class CommandMethodAttribute
        Inherits Attribute
        Public ReadOnly Property GlobalName As String
        Public Sub New(globalName As String)
            Me.GlobalName = globalName
        End Sub
    End Class

    ''' <summary>
    ''' This stub's exception carries only a message; AutoCAD's Runtime.Exception also carries an
    ''' ErrorStatus code that callers can test.
    ''' </summary>
    Public Class Exception
        Inherits System.Exception
        Public Sub New(message As String)
            MyBase.New(message)
        End Sub
    End Class
End Namespace

Namespace Autodesk.AutoCAD.ApplicationServices
    Public Class Application
        Public Shared ReadOnly Property DocumentManager As New DocumentCollection
    End Class

    Public Class DocumentCollection
        Public Property MdiActiveDocument As Document
    End Class

    Public Class Document
        Public ReadOnly Property Database As Database
        Public ReadOnly Property Editor As New EditorInput.Editor
        Public Sub New(database As Database)
            Me.Database = database
        End Sub
    End Class
End Namespace

Namespace Autodesk.AutoCAD.EditorInput
    Public Enum PromptStatus
        OK
        Cancel
    End Enum

    Public Class PromptOptions
        Public Property Message As String
        Public Property AllowNone As Boolean
        Public Sub New(message As String)
            Me.Message = message
        End Sub
    End Class

    Public Class PromptEntityOptions
        Inherits PromptOptions
        Public Sub New(message As String)
            MyBase.New(message)
        End Sub
    End Class

    Public Class PromptPointOptions
        Inherits PromptOptions
        Public Property LimitsChecked As Boolean
        Public Sub New(message As String)
            MyBase.New(message)
        End Sub
    End Class

    Public Class PromptEntityResult
        Public Property Status As PromptStatus = PromptStatus.Cancel
        Public Property ObjectId As ObjectId
    End Class

    Public Class PromptPointResult
        Public Property Status As PromptStatus = PromptStatus.Cancel
        Public Property Value As Point3d
    End Class

    ' The command line: messages go to standard output, answers are read a line each from standard input.
    Public Class Editor
        Public Sub WriteMessage(message As String, ParamArray parameter As Object())
            Console.Write(If(parameter.Length = 0, message, String.Format(message, parameter)))
        End Sub

        ' An object is picked by typing its handle.
        Public Function GetEntity(options As PromptEntityOptions) As PromptEntityResult
            Dim result As New PromptEntityResult
            Dim handle As Long
            If Long.TryParse(Ask(options), handle) AndAlso
               HostApplicationServices.WorkingDatabase.Objects.Exists(Function(o) o.Handle = handle) Then
                result.Status = PromptStatus.OK
                result.ObjectId = New ObjectId(New IntPtr(handle))
            End If
            Return result
        End Function

        ' A point is typed as x,y or x,y,z.
        Public Function GetPoint(options As PromptPointOptions) As PromptPointResult
            Dim result As New PromptPointResult
            Dim answer As String() = If(Ask(options), "").Split(","c)
            Dim xyz(2) As Double
            Dim ok As Boolean = answer.Length = 2 OrElse answer.Length = 3
            For i As Integer = 0 To answer.Length - 1
                ok = ok AndAlso Double.TryParse(answer(i), NumberStyles.Float, CultureInfo.InvariantCulture, xyz(i))
            Next
            If ok Then
                result.Status = PromptStatus.OK
                result.Value = New Point3d(xyz(0), xyz(1), xyz(2))
            End If
            Return result
        End Function

        ' Prints the prompt and reads one answer, Nothing at end of input; an empty answer is asked
        ' again unless AllowNone.
        Private Function Ask(options As PromptOptions) As String
            Dim answer As String
            Do
                Console.Write(options.Message)
                answer = Console.ReadLine()?.Trim()
            Loop While answer = "" AndAlso answer IsNot Nothing AndAlso Not options.AllowNone
            Return answer
        End Function
    End Class
End Namespace

Namespace Autodesk.AutoCAD.DatabaseServices
    ' Wraps the handle of an object in the drawing.
    Public Structure ObjectId
        Private ReadOnly handle As Long
        Public Shared ReadOnly Null As ObjectId

        Public Sub New(oldId As IntPtr)
            handle = oldId.ToInt64()
        End Sub

        Public ReadOnly Property OldIdPtr As IntPtr
            Get
                Return New IntPtr(handle)
            End Get
        End Property

        Public ReadOnly Property IsNull As Boolean
            Get
                Return handle = 0
            End Get
        End Property

        Public ReadOnly Property IsValid As Boolean
            Get
                Return Not IsNull
            End Get
        End Property

        Public Shared Operator =(a As ObjectId, b As ObjectId) As Boolean
            Return a.handle = b.handle
        End Operator

        Public Shared Operator <>(a As ObjectId, b As ObjectId) As Boolean
            Return a.handle <> b.handle
        End Operator
    End Structure

    Public Class ObjectIdCollection
        Inherits List(Of ObjectId)
    End Class

    Public Enum OpenMode
        ForWrite
    End Enum

    Public Class DBObject
        <XmlAttribute> Public Handle As Long
        <XmlAttribute> Public Name As String

        Public ReadOnly Property ObjectId As ObjectId
            Get
                Return New ObjectId(New IntPtr(Handle))
            End Get
        End Property
    End Class

    Public Class Polyline
        Inherits DBObject
        <XmlElement("Vertex")> Public Vertices As New List(Of Point3d)
    End Class

    Public Class HostApplicationServices
        ''' <summary>
        ''' Always the active document's database and read-only in this stub; in AutoCAD a program
        ''' may set WorkingDatabase to another database, such as one read from a file.
        ''' </summary>
        Public Shared ReadOnly Property WorkingDatabase As Database
            Get
                Return Application.DocumentManager.MdiActiveDocument.Database
            End Get
        End Property
    End Class

    ' The drawing: its objects and its settings.
    Public Class Database
        Private Shared ReadOnly Serializer As New XmlSerializer(GetType(Database))

        <XmlElement(GetType(Polyline)), XmlElement(GetType(Surface)), XmlElement(GetType(Site)),
         XmlElement(GetType(Alignment)), XmlElement(GetType(AlignmentStyle)),
         XmlElement(GetType(AlignmentLabelStyleSet)), XmlElement("CogoPoint", GetType(AeccPoint))>
        Public Objects As New List(Of DBObject)
        Public Settings As New SettingsRoot

        Public ReadOnly Property TransactionManager As TransactionManager
            Get
                Return New TransactionManager With {.Database = Me}
            End Get
        End Property

        Public Shared Function Open(fileName As String) As Database
            Using reader As New StreamReader(fileName)
                Return CType(Serializer.Deserialize(reader), Database)
            End Using
        End Function

        Public Sub SaveAs(fileName As String)
            Using writer As New StreamWriter(fileName)
                Serializer.Serialize(writer, Me)
            End Using
        End Sub

        Friend Function Add(obj As DBObject) As ObjectId
            obj.Handle = Objects.Select(Function(o) o.Handle).DefaultIfEmpty().Max() + 1
            Objects.Add(obj)
            Return obj.ObjectId
        End Function

        Friend Function GetObject(id As ObjectId) As DBObject
            Dim found As DBObject = Objects.Find(Function(o) o.ObjectId = id)
            If found Is Nothing Then Throw New Runtime.Exception("The drawing has no object " & id.OldIdPtr.ToString())
            Return found
        End Function

        ' The object of type T with that name; throws where the drawing has none.
        Friend Function Named(Of T As DBObject)(name As String, kind As String) As T
            Dim found As T = Objects.OfType(Of T)().FirstOrDefault(Function(o) o.Name = name)
            If found Is Nothing Then Throw New Runtime.Exception("The drawing has no " & kind & " named " & name)
            Return found
        End Function

        Friend Function IdsOf(Of T As DBObject)() As ObjectIdCollection
            Dim ids As New ObjectIdCollection
            ids.AddRange(Objects.OfType(Of T)().Select(Function(o) o.ObjectId))
            Return ids
        End Function
    End Class

    Public Class TransactionManager
        Friend Database As Database

        Public Function StartTransaction() As Transaction
            Return New Transaction With {.Database = Database}
        End Function
    End Class

    ' Objects are changed in the drawing as they are written: Commit and Dispose have nothing left to do.
    Public Class Transaction
        Implements IDisposable
        Friend Database As Database

        ''' <summary>
        ''' The mode is ignored here and any object can be changed; AutoCAD lets a program change
        ''' only an object opened for write.
        ''' </summary>
        Public Function GetObject(id As ObjectId, mode As OpenMode) As DBObject
            Return Database.GetObject(id)
        End Function

        Public Sub Commit()
        End Sub

        ''' <summary>
        ''' Nothing is undone here when Commit was not called; AutoCAD aborts a transaction disposed
        ''' without Commit and rolls back its changes.
        ''' </summary>
        Public Sub Dispose() Implements IDisposable.Dispose
        End Sub
    End Class
End Namespace

Namespace Autodesk.AutoCAD.Colors
    Public Class Color
        <XmlAttribute> Public Red, Green, Blue As Byte

        Public Shared Function FromRgb(red As Byte, green As Byte, blue As Byte) As Color
            Return New Color With {.Red = red, .Green = green, .Blue = blue}
        End Function
    End Class
End Namespace

Namespace Autodesk.AutoCAD.Geometry
    Public Structure Point3d
        <XmlAttribute> Public X, Y, Z As Double

        Public Sub New(x As Double, y As Double, z As Double)
            Me.X = x
            Me.Y = y
            Me.Z = z
        End Sub
    End Structure
End Namespace
