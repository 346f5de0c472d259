' Stand-in for AutoCAD (not AutoCAD itself): the drawing database that src/ calls, held in memory,
' read from and written to the DXF subset described in README.md.
Imports System.Globalization
Imports System.IO
Imports Autodesk.AutoCAD.Geometry

Namespace DatabaseServices

    Public Enum OpenMode
        ForRead
        ForWrite
    End Enum

    Public Enum DxfCode
        [Operator] = -4
        Start = 0
        LayerName = 8
        ExtendedDataRegAppName = 1001
    End Enum

    Public Enum TextHorizontalMode
        TextLeft = 0
        TextCenter = 1
        TextRight = 2
    End Enum

    Public Enum TextVerticalMode
        TextBase = 0
        TextBottom = 1
        TextVerticalMid = 2
    End Enum

    Public Structure TypedValue
        Public ReadOnly TypeCode As Short
        Public ReadOnly Value As Object
        Public Sub New(ByVal typeCode As Integer, ByVal value As Object)
            Me.TypeCode = CShort(typeCode)
            Me.Value = value
        End Sub
    End Structure

    Public Class ResultBuffer
        Implements IEnumerable
        Friend ReadOnly Values As New List(Of TypedValue)
        Public Sub New(ByVal ParamArray values As TypedValue())
            Me.Values.AddRange(values)
        End Sub
        Public Function GetEnumerator() As ResultBufferEnumerator
            Return New ResultBufferEnumerator(Values)
        End Function
        Private Function GetEnumerator1() As IEnumerator Implements IEnumerable.GetEnumerator
            Return Values.GetEnumerator()
        End Function
    End Class

    Public Class ResultBufferEnumerator
        Private ReadOnly values As List(Of TypedValue)
        Private position As Integer = -1
        Friend Sub New(ByVal values As List(Of TypedValue))
            Me.values = values
        End Sub
        Public Function MoveNext() As Boolean
            position += 1
            Return position < values.Count
        End Function
        Public ReadOnly Property Current As TypedValue
            Get
                Return values(position)
            End Get
        End Property
    End Class

    Public Structure ObjectId
        Friend ReadOnly Target As DBObject
        Friend Sub New(ByVal target As DBObject)
            Me.Target = target
        End Sub
    End Structure

    Public Class ObjectIdCollection
        Inherits ObjectModel.Collection(Of ObjectId)
        Public Sub New()
        End Sub
        Public Sub New(ByVal ids As ObjectId())
            MyBase.New(New List(Of ObjectId)(ids))
        End Sub
    End Class

    Public Class DBObject
        Implements IDisposable
        Public Sub Dispose() Implements IDisposable.Dispose
        End Sub
    End Class

    Public Class Entity
        Inherits DBObject
        Friend DxfName As String
        Friend ReadOnly Sections As New List(Of List(Of TypedValue))
        Public Property Layer As String = "0"
        Public Property ColorIndex As Integer = 256
        Public Property Visible As Boolean = True

        Public Sub SetDatabaseDefaults(ByVal db As Database)
            ' The database argument is ignored here, whereas AutoCAD takes the current layer and
            ' colour from the database.
            Layer = "0"
            ColorIndex = 256
        End Sub

        ' Each 1001 value starts one application's section; a section given here replaces that
        ' application's section and leaves the others.
        Public WriteOnly Property XData As ResultBuffer
            Set(ByVal value As ResultBuffer)
                ' No registration check is made here, whereas AutoCAD throws eRegappIdNotFound
                ' when the 1001 application name is not in the RegApp table.
                For Each tv In value.Values
                    If tv.TypeCode = DxfCode.ExtendedDataRegAppName Then
                        Dim app As String = tv.Value
                        Sections.RemoveAll(Function(s) CStr(s(0).Value) = app)
                        Sections.Add(New List(Of TypedValue))
                    End If
                    Sections(Sections.Count - 1).Add(tv)
                Next
            End Set
        End Property

        Public Function GetXDataForApplication(ByVal applicationName As String) As ResultBuffer
            For Each s In Sections
                If String.Equals(s(0).Value, applicationName, StringComparison.OrdinalIgnoreCase) Then Return New ResultBuffer(s.ToArray())
            Next
            Return Nothing
        End Function
    End Class

    Public Class Line
        Inherits Entity
        Public Property StartPoint As Point3d
        Public Property EndPoint As Point3d
        Public Sub New()
            DxfName = "LINE"
        End Sub
        Public Sub New(ByVal pointer1 As Point3d, ByVal pointer2 As Point3d)
            Me.New()
            StartPoint = pointer1
            EndPoint = pointer2
        End Sub
        Public ReadOnly Property Length As Double
            Get
                Return Math.Sqrt((EndPoint.X - StartPoint.X) ^ 2 + (EndPoint.Y - StartPoint.Y) ^ 2 + (EndPoint.Z - StartPoint.Z) ^ 2)
            End Get
        End Property
    End Class

    Public Class Circle
        Inherits Entity
        Public Property Center As Point3d
        Public Property Radius As Double
        Public Sub New()
            DxfName = "CIRCLE"
        End Sub
    End Class

    Public Class DBText
        Inherits Entity
        Public Property Position As Point3d
        Public Property AlignmentPoint As Point3d
        Public Property Height As Double
        Public Property Rotation As Double
        Public Property WidthFactor As Double = 1
        Public Property TextString As String = ""
        Public Property HorizontalMode As TextHorizontalMode
        Public Property VerticalMode As TextVerticalMode
        Public Sub New()
            DxfName = "TEXT"
        End Sub
    End Class

    Public Class RegAppTableRecord
        Inherits DBObject
        Public Property Name As String
    End Class

    Public Class RegAppTable
        Inherits DBObject
        Friend ReadOnly Names As New HashSet(Of String)(StringComparer.OrdinalIgnoreCase)
        Public Function Has(ByVal key As String) As Boolean
            Return Names.Contains(key)
        End Function
        Public Function Add(ByVal value As RegAppTableRecord) As ObjectId
            Names.Add(value.Name)
            Return New ObjectId(value)
        End Function
        Public Sub UpgradeOpen()
        End Sub
    End Class

    Public Class BlockTableRecord
        Inherits DBObject
        Public Shared ReadOnly ModelSpace As String = "*Model_Space"
        Private ReadOnly db As Database
        Friend Sub New(ByVal db As Database)
            Me.db = db
        End Sub
        Public Function AppendEntity(ByVal entity As Entity) As ObjectId
            db.Entities.Add(entity)
            Return New ObjectId(entity)
        End Function
    End Class

    Public Class BlockTable
        Inherits DBObject
        Friend ModelSpaceRecord As BlockTableRecord
        Default Public ReadOnly Property Item(ByVal key As String) As ObjectId
            Get
                If Not String.Equals(key, BlockTableRecord.ModelSpace, StringComparison.OrdinalIgnoreCase) Then Throw New KeyNotFoundException(key)
                Return New ObjectId(ModelSpaceRecord)
            End Get
        End Property
    End Class

    Public Class Transaction
        Implements IDisposable
        Public Function GetObject(ByVal id As ObjectId, ByVal mode As OpenMode) As DBObject
            ' The open mode is ignored and the object itself is returned, so writing to an entity
            ' opened ForRead succeeds here, whereas AutoCAD throws eNotOpenForWrite.
            Return id.Target
        End Function
        Public Sub AddNewlyCreatedDBObject(ByVal obj As DBObject, ByVal add As Boolean)
        End Sub
        Public Sub Commit()
        End Sub
        Public Sub Dispose() Implements IDisposable.Dispose
        End Sub
    End Class

    Public Class TransactionManager
        Public Function StartTransaction() As Transaction
            Return New Transaction()
        End Function
    End Class

    Public Class Database
        Friend ReadOnly Entities As New List(Of Entity)
        Private ReadOnly blocks As New BlockTable()
        Private ReadOnly regApps As New RegAppTable()
        Public ReadOnly Property TransactionManager As New TransactionManager()

        Public Sub New()
            blocks.ModelSpaceRecord = New BlockTableRecord(Me)
        End Sub

        Public ReadOnly Property BlockTableId As ObjectId
            Get
                Return New ObjectId(blocks)
            End Get
        End Property

        Public ReadOnly Property RegAppTableId As ObjectId
            Get
                Return New ObjectId(regApps)
            End Get
        End Property

        ' Reads LINE, CIRCLE and TEXT of the ENTITIES section with their xdata; the rest is skipped.
        Public Sub DxfIn(ByVal fileName As String, ByVal logFilename As String)
            Dim lines As String() = File.ReadAllLines(fileName)
            Dim inEntities As Boolean = False
            Dim ent As Entity = Nothing
            Dim p1 As Double() = Nothing, p2 As Double() = Nothing
            For i = 0 To lines.Length - 2 Step 2
                Dim code As Integer = CInt(lines(i).Trim())
                Dim value As String = lines(i + 1).Trim()
                If code = 0 Then
                    If ent IsNot Nothing Then Finish(ent, p1, p2)
                    ent = Nothing
                    p1 = New Double(2) {}
                    p2 = New Double(2) {}
                    If value = "ENDSEC" Then inEntities = False
                    If inEntities AndAlso value = "LINE" Then ent = New Line()
                    If inEntities AndAlso value = "CIRCLE" Then ent = New Circle()
                    If inEntities AndAlso value = "TEXT" Then ent = New DBText()
                ElseIf code = 2 AndAlso value = "ENTITIES" Then
                    inEntities = True
                ElseIf ent IsNot Nothing Then
                    Dim number As Double
                    Double.TryParse(value, NumberStyles.Float, CultureInfo.InvariantCulture, number)
                    Dim text As DBText = TryCast(ent, DBText)
                    Select Case code
                        Case 8 : ent.Layer = value
                        Case 62 : ent.ColorIndex = CInt(number)
                        Case 10, 20, 30 : p1(code \ 10 - 1) = number
                        Case 11, 21, 31 : p2(code \ 10 - 1) = number
                        Case 40
                            If text IsNot Nothing Then text.Height = number Else DirectCast(ent, Circle).Radius = number
                        Case 1 : text.TextString = value
                        Case 50 : text.Rotation = number * Math.PI / 180
                        Case 41 : text.WidthFactor = number
                        Case 72 : text.HorizontalMode = CInt(number)
                        Case 73 : text.VerticalMode = CInt(number)
                        Case 1001
                            ent.Sections.Add(New List(Of TypedValue) From {New TypedValue(1001, value)})
                            regApps.Names.Add(value)
                        Case 1000 : ent.Sections(ent.Sections.Count - 1).Add(New TypedValue(1000, value))
                    End Select
                End If
            Next
        End Sub

        Private Sub Finish(ByVal ent As Entity, ByVal p1 As Double(), ByVal p2 As Double())
            Dim a As New Point3d(p1(0), p1(1), p1(2))
            Dim b As New Point3d(p2(0), p2(1), p2(2))
            If TypeOf ent Is Line Then
                DirectCast(ent, Line).StartPoint = a
                DirectCast(ent, Line).EndPoint = b
            ElseIf TypeOf ent Is Circle Then
                DirectCast(ent, Circle).Center = a
            Else
                DirectCast(ent, DBText).Position = a
                DirectCast(ent, DBText).AlignmentPoint = b
            End If
            Entities.Add(ent)
        End Sub

        Public Sub DxfOut(ByVal fileName As String, ByVal precision As Integer, ByVal saveThumbnail As Boolean)
            Dim w As New StringWriter(CultureInfo.InvariantCulture)
            Dim writePair = Sub(code As Integer, value As Object)
                                w.WriteLine(code.ToString().PadLeft(3))
                                w.WriteLine(Convert.ToString(value, CultureInfo.InvariantCulture))
                            End Sub
            Dim writePoint = Sub(first As Integer, p As Point3d)
                                 writePair(first, Math.Round(p.X, precision))
                                 writePair(first + 10, Math.Round(p.Y, precision))
                                 writePair(first + 20, Math.Round(p.Z, precision))
                             End Sub
            ' Only an ENTITIES section is written, whereas AutoCAD's DxfOut also writes the
            ' header, tables and blocks.
            writePair(0, "SECTION")
            writePair(2, "ENTITIES")
            For Each ent In Entities
                writePair(0, ent.DxfName)
                writePair(8, ent.Layer)
                If ent.ColorIndex <> 256 Then writePair(62, ent.ColorIndex)
                If TypeOf ent Is Line Then
                    writePoint(10, DirectCast(ent, Line).StartPoint)
                    writePoint(11, DirectCast(ent, Line).EndPoint)
                ElseIf TypeOf ent Is Circle Then
                    writePoint(10, DirectCast(ent, Circle).Center)
                    writePair(40, DirectCast(ent, Circle).Radius)
                Else
                    Dim text As DBText = ent
                    writePoint(10, text.Position)
                    writePair(40, text.Height)
                    writePair(1, text.TextString)
                    writePair(50, Math.Round(text.Rotation * 180 / Math.PI, precision))
                    writePair(41, text.WidthFactor)
                    writePair(72, CInt(text.HorizontalMode))
                    writePoint(11, text.AlignmentPoint)
                    writePair(73, CInt(text.VerticalMode))
                End If
                For Each tv In ent.Sections.SelectMany(Function(s) s)
                    writePair(tv.TypeCode, tv.Value)
                Next
            Next
            writePair(0, "ENDSEC")
            writePair(0, "EOF")
            File.WriteAllText(fileName, w.ToString())
        End Sub
    End Class

End Namespace
