Imports Autodesk.AutoCAD
Imports Xunit

Public Class GlobalneTests

    ''' <summary>
    ''' xUnit builds a new instance of this class for every test, so each test starts with a fresh
    ''' temporary copy of primjer.dxf as the active drawing and never reads changes left by another
    ''' test.
    ''' </summary>
    Public Sub New()
        Host.OpenDrawing(Primjer())
    End Sub

    <Fact>
    Public Sub Oibovi_kanala_od_gornjeg_okna_prema_izljevu()
        ' Ids are joined with ";" and alternate between R and C entries, starting from the highest
        ' R number; an unknown channel "9" gives an empty string, not Nothing.
        Assert.Equal("R4;C3;R3;C2;R2;C1;R1", oibovi_postojeceg_kanala_obrnuto("1"))
        Assert.Equal("R10;C7;R9;C6;R8", oibovi_postojeceg_kanala_obrnuto("3"))
        Assert.Equal("", oibovi_postojeceg_kanala_obrnuto("9"))
    End Sub

    <Fact>
    Public Sub Citanje_cijevi_i_okna()
        ' PVC OD 315 sa stjenkom 9.2: unutarnji promjer 315 - 2 x 9.2
        ocitaj_podatke_CIJEV("C4", "ESS_KANAL_2")
        Assert.Equal(296.6, CDbl(GLOBAL_DN), 6)
        Assert.Equal({"C4", "40", "PVC", "OD", "9.2"}, {GLOBAL_OIB_CIJEVI, GLOBAL_DULJINA_CIJEVI, GLOBAL_MATERIJAL_CIJEVI_C, GLOBAL_DN_ID_CIJEVI, GLOBAL_DEB_STJENKE_F2})
        Assert.Equal(1.0, GLOBAL_PAD_CIJEVI)
        Dim podaci As String() = GLOBAL_PODACI_PRORACUNA.Split(";"c)
        ' The calculation data hold 18 ";"-separated fields, and only positions 0, 2, 5, 6 and 16
        ' are checked.
        Assert.Equal(18, podaci.Length)
        Assert.Equal({"9", "0.7", "0.3", "20", "2"}, {podaci(0), podaci(2), podaci(5), podaci(6), podaci(16)})

        ' beton ID 400: unutarnji promjer je DN
        ocitaj_podatke_CIJEV("C1", "ESS_KANAL_1")
        Assert.Equal("400", GLOBAL_DN)
        Assert.Equal(0.8, GLOBAL_PAD_CIJEVI)

        ' cijev drugog kanala se ne čita
        ocitaj_podatke_CIJEV("C4", "ESS_KANAL_1")
        Assert.Equal("C1", GLOBAL_OIB_CIJEVI)

        ocitaj_podatke_ro("R5", "ESS_KANAL_2")
        Assert.Equal("RO3", GLOBAL_NAZIV_OKNA)
    End Sub

    <Fact>
    Public Sub Odabir_profila_iz_kataloga()
        ' Picks the smallest catalogue profile at or above the requested size: 250 matches
        ' exactly, 250.1 goes up to 315, BETON ID gives 300 for 250, and 631 has no profile, so
        ' the result is "0".
        Assert.Equal("250", odaberi_profil_prvi_put(250, "PVC", "OD"))
        Assert.Equal("315", odaberi_profil_prvi_put(250.1, "PVC", "OD"))
        Assert.Equal("300", odaberi_profil_prvi_put(250, "BETON", "ID"))
        Assert.Equal("0", odaberi_profil_prvi_put(631, "PVC", "OD"))
        Assert.Equal(9.2, CDbl(vrati_debljinu_stjenke_cijevi("315", "PVC", "OD")))
    End Sub

    <Fact>
    Public Sub Promjena_dimenzije_u_uzduznom_presjeku()
        ' Only C5's "UZDUZNI PRESJEK" text is rewritten, to "DN400" with data 400;OD;11.7.
        PROMJENA_DIMENZIJE_CIJEVI_U_UZDUZNOM_PRESJEKU("C5", "ESS_KANAL_2", "400", "OD", "11.7")
        Assert.Equal("DN400 400;OD;11.7", Tekst("C5", "UZDUZNI PRESJEK", "ESS_KANAL_2"))
        ' oznaka cijevi i unos druge cijevi ostaju
        Assert.Equal("DN250 DN", Tekst("C5", "TEKST CIJEVI", "ESS_KANAL_2"))
        Assert.Equal("DN315 315;OD;9.2", Tekst("C4", "UZDUZNI PRESJEK", "ESS_KANAL_2"))
    End Sub

End Class
