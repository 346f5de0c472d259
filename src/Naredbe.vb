Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.Runtime

''' <summary>
''' Runs ESSHIDRAULIKA: it loads settings once, reads channels and their manholes from the drawing,
''' builds the inflow tree into the Globalne lists and then opens Form2 modally.
''' </summary>
Public Class Naredbe

    ' za svaki kanal iz LISTA_IMENA naziv kanala u koji se ulijeva, "" za glavni kanal
    Private roditelji As New List(Of String)

    <CommandMethod("ESSHIDRAULIKA")>
    Public Sub ESSHIDRAULIKA()

        ' prijevod, postavke i odnosi punjenja čitaju se jednom u sesiji
        If Lista_Prijevod_Hidraulika.Count = 0 Then

            Lista_Prijevod_Hidraulika.AddRange(IO.File.ReadAllLines(datoteka("Prijevod_Hidraulika.txt")))

            For Each linija In IO.File.ReadAllLines(datoteka("Postavke_Hidraulika.txt"))
                Dim postavka As String() = linija.Split("="c)
                ' Keys not listed here are ignored.
                Select Case postavka(0)
                    Case "KORISITI_AUTOMATSKO_DIMENZIONIRANJE" : KORISITI_AUTOMATSKO_DIMENZIONIRANJE = CInt(postavka(1))
                    Case "MINIMALNI_PROFIL_CIJEVI_POCETNI" : MINIMALNI_PROFIL_CIJEVI_POCETNI = broj(postavka(1))
                    Case "ISPUNJENOST_PROFILA" : ISPUNJENOST_PROFILA = broj(postavka(1))
                    Case "H_HRAPAVOST" : H_HRAPAVOST = broj(postavka(1))
                    Case "H_INTENZITET_OB" : H_INTENZITET_OB = broj(postavka(1))
                    Case "H_tude_vode" : H_tude_vode = broj(postavka(1))
                    Case "H_min_brzina" : H_min_brzina = broj(postavka(1))
                    Case "H_max_brzina" : H_max_brzina = broj(postavka(1))
                End Select
            Next

            For Each linija In IO.File.ReadAllLines(datoteka("Odnosi_punjenja.txt"))
                Dim odnos As String() = linija.Split(";"c)
                ODNOS_H.Add(broj(odnos(0)))
                ODNOS_Q.Add(broj(odnos(1)))
                ODNOS_V.Add(broj(odnos(2)))
            Next

        End If

        ' kanali crteža: naziv iz podataka cijevi, broj iz sloja
        LISTA_IMENA.Clear()
        LISTA_BROJEVA.Clear()

        Using tr As Transaction = Autodesk.AutoCAD.ApplicationServices.Application.DocumentManager.MdiActiveDocument.Database.TransactionManager.StartTransaction()
            For Each id In odaberi_entitete("LINE", "ESS_KANAL_*")
                Dim cijev As Entity = tr.GetObject(id, OpenMode.ForRead)
                Dim podaci As String() = xdata_vrijednosti(cijev)
                If podaci(2) = "CIJEV" And Not LISTA_IMENA.Contains(podaci(3)) Then
                    LISTA_IMENA.Add(podaci(3))
                    ' Substring(10) drops the 10 characters of "ESS_KANAL_". A channel name
                    ' appearing on several lines keeps the layer of the first line found.
                    LISTA_BROJEVA.Add(cijev.Layer.Substring(10))
                End If
            Next
        End Using

        ' nazivi okana svakog kanala, izljevno okno zadnje
        Dim okna As New List(Of List(Of String))
        For Each broj_kanala In LISTA_BROJEVA
            Dim nazivi As New List(Of String)
            For Each oib In oibovi_postojeceg_kanala_obrnuto(broj_kanala).Split(";"c)
                ' Only OIBs beginning with "R" are looked up as manholes.
                If Strings.Left(oib, 1) = "R" Then
                    Call ocitaj_podatke_ro(oib, "ESS_KANAL_" & broj_kanala)
                    nazivi.Add(GLOBAL_NAZIV_OKNA)
                End If
            Next
            okna.Add(nazivi)
        Next

        ' kanal je pritok kanala na čijem je oknu njegovo izljevno okno
        roditelji.Clear()
        For i = 0 To LISTA_IMENA.Count - 1
            roditelji.Add("")
            For k = 0 To LISTA_IMENA.Count - 1
                ' Example: A has manholes [A1,A2,A3] and B has [B1,A2]. B's outlet A2 lies on A
                ' and A ends at A3, so B flows into A. The last check stops two channels sharing
                ' one outlet from becoming each other's parent. If several channels match, the
                ' last one wins.
                If k <> i And okna(k).Contains(okna(i).Last()) And okna(k).Last() <> okna(i).Last() Then roditelji(i) = LISTA_IMENA(k)
            Next
        Next

        ' stablo kao iz TreeView-a: glavni kanali i pritoci redom brojeva kanala
        nod_root1.Clear()
        NOD_ROOT.Clear()
        NOD_ime.Clear()
        NOD_STRING.Clear()
        NOD_LEVEL.Clear()

        ' Channels whose parent chain never reaches a main channel end up in none of the NOD_
        ' lists.
        For Each k In redoslijed_kanala()
            If roditelji(k) = "" Then
                nod_root1.Add(LISTA_IMENA(k))
                dodaj_cvor(k, LISTA_IMENA(k), 0, LISTA_IMENA(k))
            End If
        Next

        screen_device = Screen.FromPoint(Cursor.Position).DeviceName

        Autodesk.AutoCAD.ApplicationServices.Application.ShowModalDialog(New Form2)

    End Sub

    Private Function redoslijed_kanala() As IEnumerable(Of Integer)
        ' Val orders "2" before "10", and non-numeric numbers count as 0. ToList evaluates the
        ' order once.
        Return Enumerable.Range(0, LISTA_BROJEVA.Count).OrderBy(Function(k) Val(LISTA_BROJEVA(k))).ToList()
    End Function

    ''' <summary>
    ''' Adds the node first, then recurses into each tributary in number order. For example,
    ''' tributary B of A gets the path "A\B", level 1 and root "A".
    ''' </summary>
    Private Sub dodaj_cvor(ByVal k As Integer, ByVal put As String, ByVal razina As Integer, ByVal korijen As String)

        NOD_ime.Add(LISTA_IMENA(k))
        NOD_STRING.Add(put)
        NOD_LEVEL.Add(razina)
        NOD_ROOT.Add(korijen)

        For Each pritok In redoslijed_kanala()
            If roditelji(pritok) = LISTA_IMENA(k) Then dodaj_cvor(pritok, put & "\" & LISTA_IMENA(pritok), razina + 1, korijen)
        Next

    End Sub

End Class
