Imports Autodesk.AutoCAD.EditorInput

' Odabir točke tablice: na OK postavlja IDENTIFIKATOR_ISKOP = 1 i VRATI_TOCKU_ISKOPA, na prekid ostavlja 0.
Public Class ISkop_DrawJig

    Public Sub StartJig()

        Dim oEditor As Editor = Autodesk.AutoCAD.ApplicationServices.Application.DocumentManager.MdiActiveDocument.Editor
        Dim rezultat As PromptPointResult = oEditor.GetPoint(New PromptPointOptions(vbLf & "Odaberite točku umetanja tablice:"))

        If rezultat.Status = PromptStatus.OK Then
            IDENTIFIKATOR_ISKOP = 1
            VRATI_TOCKU_ISKOPA = rezultat.Value
        End If

    End Sub

End Class
