' Stand-in for AutoCAD (not AutoCAD itself): the host's part. It opens a drawing, loads the plug-in,
' runs one command and saves the drawing:
'   acad.exe <plugin.dll> <drawing.dxf> <COMMAND> <saved.dxf>
Imports System.Reflection
Imports Autodesk.AutoCAD.ApplicationServices
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.Runtime

Public Module Host

    Public Function Main(ByVal args As String()) As Integer
        If args.Length <> 4 Then
            Console.Error.WriteLine("acad.exe <plugin.dll> <drawing.dxf> <COMMAND> <saved.dxf>")
            Return 2
        End If
        RunCommand(args(0), args(1), args(2), args(3))
        Return 0
    End Function

    ' Makes the drawing the active document.
    Public Function OpenDrawing(ByVal drawing As String) As Document
        Dim db As New Database()
        db.DxfIn(drawing, Nothing)
        Application.DocumentManager.MdiActiveDocument = New Document(db)
        Return Application.DocumentManager.MdiActiveDocument
    End Function

    Public Sub RunCommand(ByVal plugin As String, ByVal drawing As String, ByVal command As String, ByVal saved As String)
        Dim doc As Document = OpenDrawing(drawing)
        Dim method As MethodInfo = (From t In Assembly.LoadFrom(plugin).GetTypes()
                                    From m In t.GetMethods()
                                    Where m.GetCustomAttributes(GetType(CommandMethodAttribute), False).Cast(Of CommandMethodAttribute)().Any(Function(a) String.Equals(a.GlobalName, command, StringComparison.OrdinalIgnoreCase))
                                    Select m).First()
        method.Invoke(If(method.IsStatic, Nothing, Activator.CreateInstance(method.DeclaringType)), Nothing)
        doc.Database.DxfOut(saved, 8, False)
    End Sub

End Module
