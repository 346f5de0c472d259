Imports Autodesk.AutoCAD.ApplicationServices
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.EditorInput
Imports Autodesk.AutoCAD.Geometry

Public Module Globalne

    ' prijevod, postavke i odnosi punjenja (Naredbe ih čita pri prvom pokretanju)
    Public Lista_Prijevod_Hidraulika As New List(Of String)
    ''' <summary>
    ''' Set only from the KORISITI_AUTOMATSKO_DIMENZIONIRANJE line of Postavke_Hidraulika.txt, read
    ''' with CInt, and keeps 0 when that line is absent.
    ''' </summary>
    Public KORISITI_AUTOMATSKO_DIMENZIONIRANJE As Integer = 0
    Public MINIMALNI_PROFIL_CIJEVI_POCETNI As Double
    ''' <summary>
    ''' Naredbe does not set this one from the settings file, unlike MINIMALNI_PROFIL_CIJEVI_POCETNI
    ''' above it.
    ''' </summary>
    Public MINIMALNI_PROFIL_CIJEVI As Double
    Public ISPUNJENOST_PROFILA As Double
    Public H_HRAPAVOST As Double
    Public H_INTENZITET_OB As Double
    Public H_tude_vode As Double
    Public H_min_brzina As Double
    Public H_max_brzina As Double
    ''' <summary>
    ''' ODNOS_H, ODNOS_Q and ODNOS_V are parallel: index n of each holds column 0, 1 and 2 of the
    ''' n-th line of Odnosi_punjenja.txt.
    ''' </summary>
    Public ODNOS_H As New List(Of Double)
    Public ODNOS_Q As New List(Of Double)
    Public ODNOS_V As New List(Of Double)

    ' kanali crteža i stablo pritoka
    Public LISTA_IMENA As New List(Of String)
    ''' <summary>
    ''' Parallel to LISTA_IMENA: the same index holds the channel's number, taken from its layer
    ''' name after "ESS_KANAL_", so "ESS_KANAL_12" gives "12".
    ''' </summary>
    Public LISTA_BROJEVA As New List(Of String)
    ''' <summary>
    ''' Names of the main channels, those that flow into no other channel, ordered by channel
    ''' number.
    ''' </summary>
    Public nod_root1 As New List(Of String)
    ''' <summary>
    ''' NOD_ROOT, NOD_ime, NOD_STRING and NOD_LEVEL are parallel, with one entry per tree node in
    ''' depth-first order: main channel name, node name, path joined by "\" and depth starting at 0.
    ''' </summary>
    Public NOD_ROOT As New List(Of String)
    Public NOD_ime As New List(Of String)
    Public NOD_STRING As New List(Of String)
    Public NOD_LEVEL As New List(Of Integer)
    ''' <summary>
    ''' Device name of the screen under the mouse cursor, set just before Form2 opens.
    ''' </summary>
    Public screen_device As String = ""

    ' podaci Form2
    Public Lista_Oib_cijevi_f2 As New List(Of String)
    Public Lista_ID_OD_cijevi_f2 As New List(Of String)
    Public Lista_MAT_cijevi_f2 As New List(Of String)
    Public Lista_debljina_stjenke_f2 As New List(Of String)
    Public Lista_Kon_dotok_f2 As New List(Of String)
    Public OIBOVI_CIJEVI_1 As New List(Of String)
    Public PROMJENA_CELIJE As Integer = 0
    Public broj_zaglavlja_PUBLIC As Double = 0
    Public IDENTIFIKATOR_ISKOP As Integer = 0
    Public VRATI_TOCKU_ISKOPA As Point3d

    ' zadnje očitano okno i cijev
    Public GLOBAL_NAZIV_OKNA As String = "0"
    Public GLOBAL_OIB_CIJEVI As String = "0"
    Public GLOBAL_DULJINA_CIJEVI As String = "0"
    Public GLOBAL_MATERIJAL_CIJEVI_C As String = ""
    Public GLOBAL_PAD_CIJEVI As Double = 0
    Public GLOBAL_PODACI_PRORACUNA As String = ""
    Public GLOBAL_DEB_STJENKE_F2 As String = "0"
    Public GLOBAL_DN_ID_CIJEVI As String = ""
    Public GLOBAL_DN As String = "0"
    Public GLOBAL_DEBLJINA_STJENKE As Double = 0

    Public Function PolarPoint(ByVal pPt As Point3d, ByVal dAng As Double, ByVal dDist As Double) As Point3d
        ' The angle is in radians and is measured from +X, and Z is kept. For example, (1,2,0) at
        ' angle π/2 and distance 3 gives (1,5,0).
        Return New Point3d(pPt.X + dDist * Math.Cos(dAng), pPt.Y + dDist * Math.Sin(dAng), pPt.Z)
    End Function

    ' datoteka pored DLL-a
    Public Function datoteka(ByVal ime As String) As String
        ' Resolves a file name against the folder of the loaded assembly, not the current
        ' directory, so the text files must sit beside the DLL.
        Return IO.Path.Combine(IO.Path.GetDirectoryName(Reflection.Assembly.GetExecutingAssembly().Location), ime)
    End Function

    ' broj zapisan s "." ili "," u broj
    Public Function broj(ByVal tekst As String) As Double
        ' Commas become dots before invariant parsing, so "2,5" and "2.5" both give 2.5. Empty or
        ' non-numeric text throws FormatException.
        Return Double.Parse(tekst.Replace(",", "."), Globalization.CultureInfo.InvariantCulture)
    End Function

    ' entiteti s ESScad podacima na sloju (dopušteni zamjenski znakovi), redom kojim stoje u crtežu
    Public Function odaberi_entitete(ByVal tip As String, ByVal sloj As String) As ObjectId()
        ' Type and layer accept comma lists and wildcards, and all three conditions must hold, so
        ' only entities that carry ESScad xdata are returned.
        Dim filter As TypedValue() = {New TypedValue(DxfCode.Start, tip), New TypedValue(DxfCode.LayerName, sloj), New TypedValue(DxfCode.ExtendedDataRegAppName, "ESScad")}
        Dim odabir As PromptSelectionResult = Application.DocumentManager.MdiActiveDocument.Editor.SelectAll(New SelectionFilter(filter))
        ' No match gives an empty array rather than Nothing, so callers' For Each loops simply run
        ' zero times.
        If odabir.Status <> PromptStatus.OK Then Return New ObjectId() {}
        Return odabir.Value.GetObjectIds()
    End Function

    ' ESScad podaci entiteta; (0) je naziv aplikacije, (1) OIB, (2) vrsta ...
    Public Function xdata_vrijednosti(ByVal ent As Entity) As String()
        ' Callers pass only entities found by odaberi_entitete, so the ESScad buffer is present
        ' and index 0 holds the application name.
        Return (From tv As TypedValue In ent.GetXDataForApplication("ESScad") Select CStr(tv.Value)).ToArray()
    End Function

    ' OIB-ovi okana i cijevi kanala od gornjeg okna prema izljevu, spojeni s ";"
    Public Function oibovi_postojeceg_kanala_obrnuto(ByVal broj_kanala As String) As String
        Dim oibovi As New List(Of String)
        Using tr As Transaction = Application.DocumentManager.MdiActiveDocument.Database.TransactionManager.StartTransaction()
            For Each id In odaberi_entitete("CIRCLE,LINE", "ESS_KANAL_" & broj_kanala)
                Dim podaci As String() = xdata_vrijednosti(tr.GetObject(id, OpenMode.ForRead))
                ' Only manholes and pipes are collected. Any other ESScad kind on the channel
                ' layer is skipped.
                If podaci(2) = "OKNO" Or podaci(2) = "CIJEV" Then oibovi.Add(podaci(1))
            Next
        End Using
        ' Selection order is drawing order, so reversing it puts the entity drawn last first.
        oibovi.Reverse()
        Return String.Join(";", oibovi)
    End Function

    ''' <summary>
    ''' Returns its result through GLOBAL_NAZIV_OKNA. If several circles carry the same OIB, the
    ''' last one in drawing order wins.
    ''' </summary>
    Public Sub ocitaj_podatke_ro(ByVal oib As String, ByVal sloj As String)
        Using tr As Transaction = Application.DocumentManager.MdiActiveDocument.Database.TransactionManager.StartTransaction()
            For Each id In odaberi_entitete("CIRCLE", sloj)
                Dim podaci As String() = xdata_vrijednosti(tr.GetObject(id, OpenMode.ForRead))
                If podaci(1) = oib And podaci(2) = "OKNO" Then GLOBAL_NAZIV_OKNA = podaci(3)
            Next
        End Using
    End Sub

    ''' <summary>
    ''' Fills the GLOBAL_ pipe fields for the line with this OIB. GLOBAL_DEBLJINA_STJENKE is not
    ''' touched here.
    ''' </summary>
    Public Sub ocitaj_podatke_CIJEV(ByVal oib As String, ByVal sloj As String)
        Using tr As Transaction = Application.DocumentManager.MdiActiveDocument.Database.TransactionManager.StartTransaction()
            For Each id In odaberi_entitete("LINE", sloj)
                Dim cijev As Line = tr.GetObject(id, OpenMode.ForRead)
                Dim podaci As String() = xdata_vrijednosti(cijev)
                If podaci(1) = oib And podaci(2) = "CIJEV" Then
                    GLOBAL_OIB_CIJEVI = oib
                    GLOBAL_DULJINA_CIJEVI = Math.Round(cijev.Length, 2).ToString
                    GLOBAL_MATERIJAL_CIJEVI_C = podaci(4)
                    GLOBAL_PAD_CIJEVI = broj(podaci(6))
                    ' Joins the 18 items podaci(11) through podaci(28). It throws when the xdata
                    ' holds fewer than 29 items.
                    GLOBAL_PODACI_PRORACUNA = String.Join(";", podaci, 11, 18)
                    GLOBAL_DEB_STJENKE_F2 = broj(podaci(29)).ToString
                    GLOBAL_DN_ID_CIJEVI = podaci(30)
                    ' unutarnji promjer: kod OD cijevi DN umanjen za dvije stjenke
                    If podaci(30) = "OD" Then
                        ' For example, an OD pipe with DN 110 and wall 4.2 gives an inner diameter
                        ' of 110 − 2·4.2 = 101.6.
                        GLOBAL_DN = (broj(podaci(5)) - 2 * broj(podaci(29))).ToString
                    Else
                        GLOBAL_DN = broj(podaci(5)).ToString
                    End If
                End If
            Next
        End Using
    End Sub

    ' katalog cijevi: materijal;ID|OD;DN;debljina stjenke
    Private Function katalog_cijevi() As IEnumerable(Of String())
        ' The file is read again on every call, blank lines are skipped, and each row becomes its
        ' ";"-separated columns.
        Return From linija In IO.File.ReadAllLines(datoteka("Katalog_cijevi.txt")) Where linija <> "" Select linija.Split(";"c)
    End Function

    ' najmanji DN materijala i vrste koji nije manji od minimalnog, "0" kad takvog nema
    Public Function odaberi_profil_prvi_put(ByVal minimalni_profil As Double, ByVal materijal As String, ByVal id_od As String) As String
        ' Sorting goes through broj, so it is numeric: "90" comes before "110". With DNs 110, 160
        ' and 200 and a minimum of 150, the result is "160".
        Dim profili = From red In katalog_cijevi() Where red(0) = materijal And red(1) = id_od And broj(red(2)) >= minimalni_profil Order By broj(red(2)) Select red(2)
        ' FirstOrDefault gives Nothing when no row qualifies, which becomes "0".
        Return If(profili.FirstOrDefault(), "0")
    End Function

    Public Function vrati_debljinu_stjenke_cijevi(ByVal profil As String, ByVal materijal As String, ByVal id_od As String) As String
        ' First throws InvalidOperationException when no catalog row matches. The result is
        ' written with the current culture's decimal separator, which broj reads either way.
        Return (From red In katalog_cijevi() Where red(0) = materijal And red(1) = id_od And red(2) = profil Select debljina = broj(red(3)).ToString).First()
    End Function

    ' upis DN-a, ID/OD i debljine stjenke u unose uzdužnog presjeka cijevi
    Public Sub PROMJENA_DIMENZIJE_CIJEVI_U_UZDUZNOM_PRESJEKU(ByVal oib As String, ByVal sloj As String, ByVal profil As String, ByVal id_od As String, ByVal debljina_stjenke As String)
        Using tr As Transaction = Application.DocumentManager.MdiActiveDocument.Database.TransactionManager.StartTransaction()
            For Each id In odaberi_entitete("TEXT", sloj)
                Dim tekst As DBText = tr.GetObject(id, OpenMode.ForWrite)
                Dim podaci As String() = xdata_vrijednosti(tekst)
                If podaci(1) = oib And podaci(2) = "UZDUZNI PRESJEK" Then
                    ' Setting XData replaces the whole ESScad section with exactly these six
                    ' values, so any further ESScad items the text held are dropped.
                    tekst.XData = New ResultBuffer(New TypedValue(1001, "ESScad"), New TypedValue(1000, oib), New TypedValue(1000, podaci(2)), New TypedValue(1000, profil), New TypedValue(1000, id_od), New TypedValue(1000, debljina_stjenke))
                    ' For example, profil "160" gives the label "DN160".
                    tekst.TextString = "DN" & profil
                End If
            Next
            ' Without Commit, AutoCAD discards the xdata and text changes when the transaction is
            ' disposed.
            tr.Commit()
        End Using
    End Sub

End Module
