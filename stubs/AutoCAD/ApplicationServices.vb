' Stand-in for AutoCAD (not AutoCAD itself): the application, its documents and its modal dialogs.
Imports System.Windows.Forms
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.EditorInput

Namespace ApplicationServices

    Public Class Document
        Public ReadOnly Property Database As Database
        Public ReadOnly Property Editor As Editor
        Friend Sub New(ByVal db As Database)
            Database = db
            Editor = New Editor(db)
        End Sub
    End Class

    Public Class DocumentCollection
        Public Property MdiActiveDocument As Document
    End Class

    Public NotInheritable Class Application
        Public Shared ReadOnly Property DocumentManager As New DocumentCollection()

        Public Shared Function ShowModalDialog(ByVal formToShow As Form) As DialogResult
            ' Shows the form without an owner window, whereas AutoCAD's ShowModalDialog parents it
            ' to the AutoCAD main window.
            Return formToShow.ShowDialog()
        End Function
    End Class

    Namespace Core
        Public NotInheritable Class Application
            Public Shared ReadOnly Property DocumentManager As DocumentCollection
                Get
                    Return ApplicationServices.Application.DocumentManager
                End Get
            End Property
        End Class
    End Namespace

End Namespace
