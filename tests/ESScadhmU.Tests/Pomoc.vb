Imports Autodesk.AutoCAD
Imports Autodesk.AutoCAD.DatabaseServices

<Assembly: Xunit.CollectionBehavior(DisableTestParallelization:=True)>

' Pokreće naredbu ESSHIDRAULIKA kao AutoCAD, a ono što bi korisnik radio na formi radi tajmer.
Public Module Pomoc

    ''' <summary>
    ''' One string array per row of DataGridView1, with each cell taken through CStr, as the grid
    ''' stood when the timer first caught the form.
    ''' </summary>
    Public Tablica As New List(Of String())
    ''' <summary>
    ''' Captions of the non-Form2 forms that the timer closed during the last run.
    ''' </summary>
    Public Poruke As New List(Of String)
    ''' <summary>
    ''' The Form2 caught in the last run; Nothing until the timer sees it shown.
    ''' </summary>
    Public Forma As Form
    ''' <summary>
    ''' True when the form was still visible on the tick after the action ran, meaning the action
    ''' did not close it.
    ''' </summary>
    Public Ostala_otvorena As Boolean
    ''' <summary>
    ''' Module state lives for the whole test session, and the assembly attribute above turns off
    ''' parallel test runs, so these fields are never shared by two concurrent runs.
    ''' </summary>
    Private pokrenuto As Boolean

    Public Function Primjer(Optional ByVal izmjena As String = "", Optional ByVal novo As String = "") As String
        ' Each call writes a new temp copy, so a run that saves or edits a drawing never touches
        ' primjer.dxf.
        Dim crtez As String = IO.Path.GetTempFileName()
        Dim tekst As String = IO.File.ReadAllText(IO.Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "primjer.dxf"))
        ' An empty izmjena leaves the text unchanged; otherwise every occurrence is replaced, not
        ' only the first.
        IO.File.WriteAllText(crtez, If(izmjena = "", tekst, tekst.Replace(izmjena, novo)))
        Return crtez
    End Function

    Public Sub Klik(ByVal forma As Form, ByVal gumb As String)
        CType(forma.Controls(gumb), Button).PerformClick()
    End Sub

    ' Vraća put do crteža spremljenog nakon naredbe.
    Public Function Pokreni(ByVal crtez As String, ByVal automatski As Boolean, ByVal radnja As Action(Of Form), Optional ByVal ulaz As String = "") As String
        ' prvo pokretanje u sesiji čita postavke, pa se tek nakon njega može zadati način dimenzioniranja
        If Not pokrenuto Then
            ' Set before the recursive call, so the warm-up run does not start another warm-up.
            pokrenuto = True
            ' The warm-up works on a copy where "ENTITIES" is replaced with "BLOCKS", and it
            ' simply closes the form.
            Pokreni(Primjer("ENTITIES", "BLOCKS"), False, Sub(f) f.Close())
        End If
        ' Must be set after the warm-up, because that first run reads the settings and would
        ' overwrite this value.
        KORISITI_AUTOMATSKO_DIMENZIONIRANJE = If(automatski, 1, 0)
        Tablica.Clear()
        Poruke.Clear()
        Forma = Nothing
        Ostala_otvorena = False
        ' A Forms timer raises Tick on the UI thread while the command's form runs its message
        ' loop, so the handler can inspect and drive forms every 100 ms without a second thread.
        Dim tajmer As New Timer With {.Interval = 100}
        AddHandler tajmer.Tick, Sub()
                                    ' poruke se zatvaraju prve: forma se obrađuje tek kad je Form2_Load gotov
                                    Dim forme As List(Of Form) = Application.OpenForms.Cast(Of Form)().ToList()
                                    ' Every form except Form2 is treated as a message box: its
                                    ' caption is recorded and it is closed.
                                    For Each f In forme.Where(Function(x) TypeOf x IsNot Form2)
                                        Poruke.Add(f.Text)
                                        f.Close()
                                    Next
                                    Dim forma2 As Form = forme.FirstOrDefault(Function(x) TypeOf x Is Form2)
                                    ' On the tick after the action ran, the form is closed if
                                    ' still open; Ostala_otvorena records whether it had stayed
                                    ' visible.
                                    If Forma IsNot Nothing Then
                                        ' radnja je gotova, a forma je još otvorena
                                        If Forma.Visible Then Ostala_otvorena = True
                                        Forma.Close()
                                    ElseIf forme.Count = 1 AndAlso forma2 IsNot Nothing AndAlso forma2.Visible Then
                                        Forma = forma2
                                        Dim grid As DataGridView = forma2.Controls("DataGridView1")
                                        For Each red As DataGridViewRow In grid.Rows
                                            Tablica.Add((From c As DataGridViewCell In red.Cells Select CStr(c.Value)).ToArray())
                                        Next
                                        ' Forma is assigned first, so the action runs once per
                                        ' run; later ticks take the branch above.
                                        radnja(forma2)
                                    End If
                                End Sub
        tajmer.Start()
        ' Console input answers the command's prompts; an empty string ends input at once, as a
        ' cancelled prompt would.
        Console.SetIn(New IO.StringReader(ulaz))
        Dim spremljeno As String = IO.Path.GetTempFileName()
        ' The plug-in is loaded from the assembly that holds Form2, and the call returns only when
        ' the command has finished and the drawing is saved.
        Host.RunCommand(GetType(Form2).Assembly.Location, crtez, "ESSHIDRAULIKA", spremljeno)
        ' Disposing stops this run's timer before the next run starts its own.
        tajmer.Dispose()
        Return spremljeno
    End Function

    ' Tekst aktivnog crteža s ESScad podacima (oib, vrsta): "tekst podatak3;podatak4;..."
    Public Function Tekst(ByVal oib As String, ByVal vrsta As String, ByVal sloj As String) As String
        Using tr As Transaction = ApplicationServices.Application.DocumentManager.MdiActiveDocument.Database.TransactionManager.StartTransaction()
            For Each id In odaberi_entitete("TEXT", sloj)
                Dim t As DBText = tr.GetObject(id, OpenMode.ForRead)
                Dim podaci As String() = xdata_vrijednosti(t)
                ' Xdata position 0 is the application name, 1 the id and 2 the kind; the result is
                ' the text followed by every value from position 3 on.
                If podaci(1) = oib And podaci(2) = vrsta Then Return t.TextString & " " & String.Join(";", podaci.Skip(3))
            Next
        End Using
        ' Nothing when no text on the layer matches both the id and the kind.
        Return Nothing
    End Function

    Public Function Broj_entiteta(ByVal crtez As String) As Integer
        ' Counts lines equal to "  0", the DXF group code that opens every record. This gives a
        ' figure for comparing two drawings rather than an exact entity count.
        Return IO.File.ReadAllLines(crtez).Where(Function(l) l = "  0").Count()
    End Function

End Module
