Imports Autodesk.AutoCAD
Imports Autodesk.AutoCAD.DatabaseServices
Imports Xunit

Public Class PosloviTests

    ''' <summary>
    ''' Takes column broj_stupca from the first 13 rows and joins it with "|". The 13 rows are two
    ''' pipe rows, a total row and a blank row for Krak C, the same for Krak B, then three pipe
    ''' rows, a total row and a blank row for Kolektor A.
    ''' </summary>
    Private Shared Function Stupac(ByVal broj_stupca As Integer) As String
        Return String.Join("|", Tablica.Take(13).Select(Function(red) red(broj_stupca)))
    End Function

    ' 1: tablica svih kanala s promjerima iz crteža, natpisi iz prijevoda, forma na sredini monitora
    <Fact>
    Public Sub Tablica_kanala_s_promjerima_iz_crteza()
        Dim sredina As Point
        Dim gumb3 As Boolean = True
        Pokreni(Primjer(), False, Sub(f)
                                      ' The centre must be measured inside the action, while the
                                      ' form is still shown at its final position.
                                      sredina = f.Location + New Size(f.Width \ 2, f.Height \ 2)
                                      gumb3 = f.Controls("Button3").Visible
                                      f.Close()
                                  End Sub)
        Assert.Equal("Krak C|Krak C|Ukupno||Krak B|Krak B|Ukupno||Kolektor A|Kolektor A|Kolektor A|Ukupno|", Stupac(0))
        ' Column 17 holds each pipe's diameter as read from the drawing; total and blank rows
        ' leave it empty.
        Assert.Equal("188.2|235.4|||235.4|296.6|||300|400|400||", Stupac(17))
        Assert.Equal("47.498|57.324|||33.933|62.158|||33.604|55.612|63.814||", Stupac(20))
        Assert.Equal(Lista_Prijevod_Hidraulika(16), Forma.Controls("Button1").Text)
        Assert.Equal(Lista_Prijevod_Hidraulika(57), CType(Forma.Controls("DataGridView1"), DataGridView).Columns(25).HeaderText)
        Dim zaslon As Rectangle = Screen.PrimaryScreen.WorkingArea
        ' A tolerance of ±2 px allows for integer halving of odd widths and heights.
        Assert.InRange(sredina.X - zaslon.Width \ 2, -2, 2)
        Assert.InRange(sredina.Y - zaslon.Height \ 2, -2, 2)
        ' With manual sizing (automatski = False) Button3 is hidden; the automatic test expects it
        ' shown.
        Assert.False(gumb3)
    End Sub

    ' stablo pritoka: glavni kanal, pritok i pritok pritoka; kanal bez okna na drugom kanalu je glavni
    <Fact>
    Public Sub Stablo_kanala()
        Pokreni(Primjer(), False, Sub(f) f.Close())
        ' Only Kolektor A is a root, and Krak C hangs under Krak B at level 2.
        Assert.Equal({"Kolektor A"}, nod_root1)
        Assert.Equal({"Kolektor A", "Kolektor A\Krak B", "Kolektor A\Krak B\Krak C"}, NOD_STRING)
        Assert.Equal({0, 1, 2}, NOD_LEVEL)
        Assert.Equal({"Kolektor A", "Kolektor A", "Kolektor A"}, NOD_ROOT)

        ' The replacement edits the xdata of shaft R8 of kind OKNO, changing its last value from
        ' RB2 to RX. Krak C then has no shaft on another channel, so it becomes a second root at
        ' level 0.
        Pokreni(Primjer("1000" & vbLf & "R8" & vbLf & "1000" & vbLf & "OKNO" & vbLf & "1000" & vbLf & "RB2", "1000" & vbLf & "R8" & vbLf & "1000" & vbLf & "OKNO" & vbLf & "1000" & vbLf & "RX"), False, Sub(f) f.Close())
        Assert.Equal({"Kolektor A", "Krak C"}, nod_root1)
        Assert.Equal({"Kolektor A", "Kolektor A\Krak B", "Krak C"}, NOD_STRING)
        Assert.Equal({0, 1, 0}, NOD_LEVEL)
    End Sub

    ' ukupni protok pritoka ulazi u cijev kanala na oknu gdje se pritok ulijeva, u zbroj kanala i u kumulativ
    <Fact>
    Public Sub Dotok_pritoka()
        Pokreni(Primjer(), False, Sub(f) f.Close())
        ' Column 11 names the tributary and column 12 its total flow, entered on the pipe where it
        ' joins. Column 14 is each pipe's flow including that inflow, and column 15 is the
        ' cumulative flow. For Krak C, 15.55 + 22.88 = 38.43. That total enters Krak B's second
        ' pipe, giving 18.66 + 61.2 = 79.86. Kolektor A then runs 31.1 + 100.63 = 131.73, + 30.99
        ' = 162.72.
        Assert.Equal("|||||Krak C||||Krak B|||", Stupac(11))
        Assert.Equal("0|0|0||0|38.43|0||0|79.86|0|0|", Stupac(12))
        Assert.Equal("15.55|22.88|38.43||18.66|61.2|79.86||31.1|100.63|30.99|162.72|", Stupac(14))
        Assert.Equal("15.55|38.43|||18.66|79.86|||31.1|131.73|162.72||", Stupac(15))
    End Sub

    ' 2: automatsko dimenzioniranje iz kataloga
    <Fact>
    Public Sub Automatsko_dimenzioniranje()
        Dim gumb3 As Boolean = False
        Pokreni(Primjer(), True, Sub(f)
                                     gumb3 = f.Controls("Button3").Visible
                                     f.Close()
                                 End Sub)
        ' Automatic sizing raises only Krak C's first pipe, from 188.2 to 235.4; every other
        ' diameter stays as drawn.
        Assert.Equal("235.4|235.4|||235.4|296.6|||300|400|400||", Stupac(17))
        Assert.True(gumb3)
        ' No warning appears when the catalogue had a big enough profile for every pipe.
        Assert.Empty(Poruke)
    End Sub

    ' kad katalog nema dovoljno velik profil: upozorenje i dalje ručno dimenzioniranje
    <Fact>
    Public Sub Katalog_bez_dovoljno_velikog_profila()
        ' These are shared module globals, so they are saved here and restored in Finally;
        ' otherwise later tests would inherit the changed values.
        Dim pocetni As Double = MINIMALNI_PROFIL_CIJEVI_POCETNI
        Dim ispunjenost As Double = ISPUNJENOST_PROFILA
        Try
            Pokreni(Primjer(), True, Sub(f) f.Close())
            ' With a starting minimum of 1200 the run is expected to give exactly one warning,
            ' switch KORISITI_AUTOMATSKO_DIMENZIONIRANJE back to 0 and keep the drawn diameters.
            MINIMALNI_PROFIL_CIJEVI_POCETNI = 1200
            Pokreni(Primjer(), True, Sub(f) f.Close())
            Assert.Equal({"ESScad - Upozorenje"}, Poruke)
            Assert.Equal(0, KORISITI_AUTOMATSKO_DIMENZIONIRANJE)
            Assert.Equal("188.2|235.4|||235.4|296.6|||300|400|400||", Stupac(17))

            ' cijev OD koja ni s najvećim profilom ne prolazi zadržava unutarnji promjer zadnjeg profila
            MINIMALNI_PROFIL_CIJEVI_POCETNI = pocetni
            ' Setting the fill ratio to 1 makes the third run fail again. The assertions after
            ' Finally check that run: Poruke is cleared on every run, so the single warning comes
            ' from it alone.
            ISPUNJENOST_PROFILA = 1
            Pokreni(Primjer(), True, Sub(f) f.Close())
        Finally
            MINIMALNI_PROFIL_CIJEVI_POCETNI = pocetni
            ISPUNJENOST_PROFILA = ispunjenost
        End Try
        Assert.Equal({"ESScad - Upozorenje"}, Poruke)
        Assert.Equal("593.2|235.4|||235.4|296.6|||300|400|400||", Stupac(17))
    End Sub

    ' 3: tablica u crtežu
    <Fact>
    Public Sub Ispis_tablice_na_crtez()
        ' Button2 places the table, and "10,20" answers the point prompt.
        Dim crtez As String = IO.File.ReadAllText(Pokreni(Primjer(), False, Sub(f) Klik(f, "Button2"), "10,20" & vbLf))
        ' The form must already be closed by the table command; no later tick found it still
        ' visible.
        Assert.False(Ostala_otvorena)
        Assert.Contains(vbLf & "List 1 / 1" & vbLf, crtez)
        Assert.Contains(vbLf & "162.72" & vbLf, crtez)
        Assert.Contains(vbLf & "Naziv" & vbLf, crtez)
    End Sub

    ' prekinut odabir točke ne crta ništa
    <Fact>
    Public Sub Prekinut_odabir_tocke()
        ' Empty console input cancels the point prompt.
        Dim crtez As String = Pokreni(Primjer(), False, Sub(f) Klik(f, "Button2"), "")
        ' The baseline is a fresh copy of the unchanged drawing, counted the same way.
        Assert.Equal(Broj_entiteta(Primjer()), Broj_entiteta(crtez))
    End Sub

    ' više od 35 redaka ide na više listova
    <Fact>
    Public Sub Tablica_na_vise_listova()
        ' Builds a drawing in code: 41 shafts R0 to R40, 10 units apart, and 40 pipes C0 to C39
        ' linking neighbours on one channel. That yields more rows than one sheet holds.
        Dim db As New Database()
        Using tr As Transaction = db.TransactionManager.StartTransaction()
            Dim bt As BlockTable = tr.GetObject(db.BlockTableId, OpenMode.ForRead)
            Dim btr As BlockTableRecord = tr.GetObject(bt.Item(BlockTableRecord.ModelSpace), OpenMode.ForWrite)
            For i = 0 To 40
                Dim okno As New Circle With {.Layer = "ESS_KANAL_1", .Radius = 0.5, .Center = New Geometry.Point3d(10 * i, 0, 0)}
                ' The "ESScad" application name is stored with code 1001 and every other value as
                ' a 1000 string, matching the layout Tekst reads.
                okno.XData = New ResultBuffer((From v In {"ESScad", "R" & i, "OKNO", "O" & i} Select New TypedValue(If(v = "ESScad", 1001, 1000), v)).ToArray())
                btr.AppendEntity(okno)
                If i < 40 Then
                    ' Each pipe's xdata is 11 leading values, 18 copies of "0.1", then "7.3" and
                    ' "OD": 31 values in all.
                    Dim podaci As String() = {"ESScad", "C" & i, "CIJEV", "K", "PVC", "250", "1", "0", "0", "0", "0"}.Concat(Enumerable.Repeat("0.1", 18)).Concat({"7.3", "OD"}).ToArray()
                    Dim cijev As New Line(okno.Center, New Geometry.Point3d(10 * i + 10, 0, 0)) With {.Layer = "ESS_KANAL_1"}
                    cijev.XData = New ResultBuffer((From v In podaci Select New TypedValue(If(v = "ESScad", 1001, 1000), v)).ToArray())
                    btr.AppendEntity(cijev)
                End If
            Next
        End Using
        Dim put As String = IO.Path.GetTempFileName()
        ' The drawing is saved as DXF so Pokreni can open it through Host like any other file.
        db.DxfOut(put, 8, False)
        Dim crtez As String = IO.File.ReadAllText(Pokreni(put, False, Sub(f) Klik(f, "Button2"), "0,0" & vbLf))
        Assert.Contains(vbLf & "List 1 / 2" & vbLf, crtez)
        Assert.Contains(vbLf & "List 2 / 2" & vbLf, crtez)
    End Sub

    ' 4: predloženi profili upisani u cijevi, oznake i uzdužni presjek; forma se opet prikazuje
    <Fact>
    Public Sub Izmjena_profila_u_crtezu()
        Dim prikazana As Boolean = False
        Dim crtez As String = Pokreni(Primjer(), True, Sub(f)
                                                          ' Button3 writes the proposed profiles. The form is
                                                          ' expected to be shown again before Button1 closes
                                                          ' it.
                                                          Klik(f, "Button3")
                                                          prikazana = f.Visible
                                                          Klik(f, "Button1")
                                                      End Sub)
        Assert.True(prikazana)
        ' The saved drawing is reopened so the reads below see what the command wrote.
        Host.OpenDrawing(crtez)
        ocitaj_podatke_CIJEV("C7", "ESS_KANAL_3")
        ' The C7 pipe now holds DN250 OD with a 7.3 wall, so its inner diameter is 250 - 2 x 7.3 =
        ' 235.4.
        Assert.Equal({"235.4", "7.3"}, {GLOBAL_DN, GLOBAL_DEB_STJENKE_F2})
        ' The pipe label keeps "DN250 DN", while the longitudinal-section text gets the new data
        ' 250;OD;7.3.
        Assert.Equal("DN250 DN", Tekst("C7", "TEKST CIJEVI", "ESS_KANAL_3"))
        Assert.Equal("DN250 250;OD;7.3", Tekst("C7", "UZDUZNI PRESJEK", "ESS_KANAL_3"))
        ocitaj_podatke_CIJEV("C1", "ESS_KANAL_1")
        ' The BETON pipe C1 keeps 400, because automatic sizing proposed no change for it.
        Assert.Equal("400", GLOBAL_DN)
    End Sub

    ' 5: Zatvori zatvara formu i naredba završava bez promjene crteža
    <Fact>
    Public Sub Zatvaranje_forme()
        ' Button1 alone is clicked, with no table or profile action.
        Dim crtez As String = Pokreni(Primjer(), False, Sub(f) Klik(f, "Button1"))
        Assert.False(Ostala_otvorena)
        ' Equal group-0 counts show that the saved drawing gained no records.
        Assert.Equal(Broj_entiteta(Primjer()), Broj_entiteta(crtez))
    End Sub

End Class
