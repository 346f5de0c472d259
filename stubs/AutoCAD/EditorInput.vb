' Stand-in for AutoCAD (not AutoCAD itself): the editor, its selection filters and its point prompt.
Imports System.Globalization
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.Geometry

Namespace EditorInput

    Public Enum PromptStatus
        [Error] = -5001
        Cancel = -5002
        OK = 5100
    End Enum

    Public Class SelectionFilter
        Friend ReadOnly Values As TypedValue()
        Public Sub New(ByVal value As TypedValue())
            Values = value
        End Sub
    End Class

    Public Class SelectionSet
        Private ReadOnly ids As ObjectId()
        Friend Sub New(ByVal ids As ObjectId())
            Me.ids = ids
        End Sub
        Public Function GetObjectIds() As ObjectId()
            Return ids
        End Function
    End Class

    Public Class PromptSelectionResult
        Public ReadOnly Property Status As PromptStatus
        Public ReadOnly Property Value As SelectionSet
        Friend Sub New(ByVal status As PromptStatus, ByVal value As SelectionSet)
            Me.Status = status
            Me.Value = value
        End Sub
    End Class

    Public Class PromptPointOptions
        Public Property Message As String
        Public Sub New(ByVal message As String)
            Me.Message = message
        End Sub
    End Class

    Public Class PromptPointResult
        Public ReadOnly Property Status As PromptStatus
        Public ReadOnly Property Value As Point3d
        Friend Sub New(ByVal status As PromptStatus, ByVal value As Point3d)
            Me.Status = status
            Me.Value = value
        End Sub
    End Class

    Public Class Editor
        Private ReadOnly db As Database
        Friend Sub New(ByVal db As Database)
            Me.db = db
        End Sub

        ' Every entity of the drawing, in drawing order, that passes the filter.
        Public Function SelectAll(ByVal filter As SelectionFilter) As PromptSelectionResult
            Dim ids = db.Entities.Where(Function(ent) Passes(ent, filter.Values, 0, False)).Select(Function(ent) New ObjectId(ent)).ToArray()
            If ids.Length = 0 Then Return New PromptSelectionResult(PromptStatus.Error, Nothing)
            Return New PromptSelectionResult(PromptStatus.OK, New SelectionSet(ids))
        End Function

        ' The items of a group are joined by AND, or by OR inside "<or" ... "or>". Types and layers
        ' are comma lists with the wildcards * and ?.
        Private Shared Function Passes(ByVal ent As Entity, ByVal values As TypedValue(), ByRef i As Integer, ByVal isOr As Boolean) As Boolean
            Dim result As Boolean = Not isOr
            Do While i < values.Length
                Dim tv As TypedValue = values(i)
                i += 1
                Dim one As Boolean
                If tv.TypeCode = DxfCode.Operator Then
                    Dim op As String = CStr(tv.Value).ToLowerInvariant()
                    If op.EndsWith(">") Then Return result
                    ' Every opening operator other than "<or" groups by AND here, so "<not" and
                    ' "<xor" act as "<and", unlike AutoCAD, which negates or exclusive-ors their
                    ' operands.
                    one = Passes(ent, values, i, op = "<or")
                ElseIf tv.TypeCode = DxfCode.ExtendedDataRegAppName Then
                    one = ent.GetXDataForApplication(tv.Value) IsNot Nothing
                Else
                    ' Any code other than Start, operator or application name is matched against
                    ' the layer here, whereas AutoCAD compares each DXF code with its own
                    ' property.
                    Dim have As String = If(tv.TypeCode = DxfCode.Start, ent.DxfName, ent.Layer)
                    one = CStr(tv.Value).Split(","c).Any(Function(s) s <> "" AndAlso UCase(have) Like UCase(s.Trim()))
                End If
                result = If(isOr, result Or one, result And one)
            Loop
            Return result
        End Function

        ' Reads "x,y" from standard input; an empty line or the end of input is a cancel.
        Public Function GetPoint(ByVal options As PromptPointOptions) As PromptPointResult
            Console.Write(options.Message & " ")
            Dim line As String = Console.In.ReadLine()
            Dim parts As String() = If(line, "").Split(","c)
            Dim x, y As Double
            If parts.Length < 2 OrElse Not Double.TryParse(parts(0), NumberStyles.Float, CultureInfo.InvariantCulture, x) OrElse Not Double.TryParse(parts(1), NumberStyles.Float, CultureInfo.InvariantCulture, y) Then
                Return New PromptPointResult(PromptStatus.Cancel, Nothing)
            End If
            Return New PromptPointResult(PromptStatus.OK, New Point3d(x, y, 0))
        End Function
    End Class

End Namespace
