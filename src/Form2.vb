' Builds a per-pipe hydraulic table for the channels named in shared node lists, then either draws
' that table into the active AutoCAD drawing or writes the resized pipe diameters back to drawing
' entities. Form2_Load fills DataGridView1 in six passes. It reads pipe rows per channel, sums
' each channel into a total row and carries tributary totals into the pipes that receive them. It
' then recomputes running sums, rounds, and sizes each pipe by bisecting the Colebrook-White
' equation and interpolating the ODNOS_Q, ODNOS_H and ODNOS_V tables. Button2_Click and
' Button3_Click only read the finished grid, and Button3_Click finds a row's pipe id through the
' Lista_*_f2 lists, which are kept index-parallel to the grid rows. Form2_Shown runs after Load
' and only sets captions and position.
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.EditorInput
Imports Autodesk.AutoCAD.Geometry

''' <summary>
''' The class declares no fields of its own. Every value shared between handlers lives in the grid,
''' in the Lista_*_f2 lists or in module-level globals such as KORISITI_AUTOMATSKO_DIMENZIONIRANJE
''' and MINIMALNI_PROFIL_CIJEVI, so the values those globals hold when the form opens shape the
''' whole result.
''' </summary>
Public Class Form2

    ''' <summary>
    ''' Closes without drawing or writing anything back. Globals that Load already changed, such as
    ''' MINIMALNI_PROFIL_CIJEVI, GLOBAL_PAD_CIJEVI and possibly KORISITI_AUTOMATSKO_DIMENZIONIRANJE,
    ''' keep their new values after the form is gone.
    ''' </summary>
    Private Sub Button1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button1.Click
        Me.Close()
    End Sub

    ''' <summary>
    ''' Each pass reads what the previous one wrote. Every channel contributes its pipe rows, then a
    ''' total row whose column 0 holds Lista_Prijevod_Hidraulika(98), then one empty row. Later
    ''' passes rely on that shape: from a total row at j + 1 they jump to the next channel's first
    ''' pipe row with i = j + 3. The form can close itself from inside this handler when a fill
    ''' ratio falls outside the tables.
    ''' </summary>
    Private Sub Form2_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

        ' Button3 writes sizes back to the drawing, so it is offered only when automatic sizing is
        ' on at load. The visibility is set only here, so it does not change if sizing is switched
        ' off further down.
        If KORISITI_AUTOMATSKO_DIMENZIONIRANJE = 1 Then

            Button3.Visible = True

        Else

            Button3.Visible = False

        End If

        ' The five lists are cleared together and afterwards grow by one "0" for every Rows.Add.
        ' Index n in each list therefore describes grid row n. Button3_Click depends on this to
        ' find a pipe's id, ID/OD flag and wall thickness by row.
        Lista_Oib_cijevi_f2.Clear()
        Lista_ID_OD_cijevi_f2.Clear()
        Lista_MAT_cijevi_f2.Clear()
        Lista_debljina_stjenke_f2.Clear()
        Lista_Kon_dotok_f2.Clear()

        ' n_podataka counts the rows this loop has added, so it is the index of the row being
        ' filled. Each resolved manhole adds one row, and the last manhole of a channel adds two.
        Dim n_podataka As Integer = 0
        Dim i, j, k As Integer

        ' Both loops walk their lists from the end. Every NOD_ROOT entry equal to the current
        ' nod_root1 value yields one channel's rows, so a value repeated in nod_root1 produces
        ' that channel's rows again.
        For i = 0 To nod_root1.Count - 1

            Dim podatak1 As String = nod_root1(nod_root1.Count - 1 - i)

            For j = 0 To NOD_ROOT.Count - 1

                ' NOD_ROOT, NOD_ime, NOD_STRING and NOD_LEVEL are all indexed from j, which runs
                ' over NOD_ROOT. The code therefore treats them as parallel lists of the same
                ' length; with a shorter list the reversed index would point at a different item
                ' or throw.
                Dim root_temp As String = NOD_ROOT(NOD_ROOT.Count - 1 - j)

                If root_temp = podatak1 Then

                    ' trazi ostale podatke

                    Dim broj_kanala As String = "0"

                    ' LISTA_IMENA and LISTA_BROJEVA are read as parallel lists, and the last
                    ' matching name wins. When no name matches, broj_kanala stays "0" and the
                    ' channel is read as "ESS_KANAL_0".
                    For k = 0 To LISTA_BROJEVA.Count - 1

                        If LISTA_IMENA(k) = NOD_ime(NOD_ROOT.Count - 1 - j) Then

                            broj_kanala = LISTA_BROJEVA(k)

                        End If

                    Next

                    ' nalazi oibove cijevi na putu 
                    Dim string_svih_oibova As String = oibovi_postojeceg_kanala_obrnuto(broj_kanala)
                    ' The ids come out separated by ";". An entry starting with "R" is treated as
                    ' a manhole, and the entry right after it as the pipe leaving that manhole,
                    ' which is why the pipe reader is always called with k + 1.
                    Dim oibovi_postojeceg_kanala As String() = string_svih_oibova.Split(";")

                    ' upisivanje u datagridview

                    For k = 0 To UBound(oibovi_postojeceg_kanala)

                        ' Reset before every entry so a name from an earlier manhole cannot leak
                        ' through. If it is still "0" after ocitaj_podatke_ro, the entry adds no
                        ' row and n_podataka does not move.
                        GLOBAL_NAZIV_OKNA = "0"

                        ' Only entries starting with "R" drive rows. The pipe entries between them
                        ' are reached solely through the k + 1 reads below.
                        If Strings.Left(oibovi_postojeceg_kanala(k), 1) = "R" Then

                            Call ocitaj_podatke_ro(oibovi_postojeceg_kanala(k), "ESS_KANAL_" & broj_kanala)

                            ' There are three cases. The first manhole opens the channel's first
                            ' pipe row. The last manhole closes the previous pipe and adds the
                            ' total row plus a blank row. Every other manhole both closes the
                            ' previous pipe (its cell 1) and opens the next one (cell 2 of a new
                            ' row).
                            If GLOBAL_NAZIV_OKNA <> "0" Then

                                ' prve cijevi u sljedu

                                If k = 0 Then

                                    ' The first row of a channel gets the channel name in cell 0
                                    ' and the starting manhole in cell 2. Cell 1 stays empty until
                                    ' the next manhole is reached.
                                    DataGridView1.Rows.Add()

                                    ' Placeholders keep the five lists aligned with the new row.
                                    ' The real values replace them by row index once the pipe has
                                    ' been read.
                                    Lista_Oib_cijevi_f2.Add("0")
                                    Lista_ID_OD_cijevi_f2.Add("0")
                                    Lista_MAT_cijevi_f2.Add("0")
                                    Lista_debljina_stjenke_f2.Add("0")
                                    Lista_Kon_dotok_f2.Add("0")

                                    DataGridView1.Rows(n_podataka).Cells(0).Value = NOD_ime(NOD_ROOT.Count - 1 - j)
                                    DataGridView1.Rows(n_podataka).Cells(2).Value = GLOBAL_NAZIV_OKNA

                                    'popuni podatke o cijevima

                                    Call ocitaj_podatke_CIJEV(oibovi_postojeceg_kanala(k + 1), "ESS_KANAL_" & broj_kanala)

                                    ' Everything from here to the end of the branch reads the
                                    ' GLOBAL_ fields that the ocitaj_podatke_CIJEV call above is
                                    ' relied on to have set for this pipe.
                                    DataGridView1.Rows(n_podataka).Cells(3).Value = GLOBAL_DULJINA_CIJEVI

                                    Lista_Oib_cijevi_f2(n_podataka) = GLOBAL_OIB_CIJEVI
                                    Lista_ID_OD_cijevi_f2(n_podataka) = GLOBAL_DN_ID_CIJEVI
                                    Lista_MAT_cijevi_f2(n_podataka) = GLOBAL_MATERIJAL_CIJEVI_C
                                    Lista_debljina_stjenke_f2(n_podataka) = GLOBAL_DEB_STJENKE_F2

                                    ' The code reads positions 0, 1, 2, 5, 6, 9, 10, 13, 14, 16
                                    ' and 17 of this list. GLOBAL_PODACI_PRORACUNA must therefore
                                    ' have at least 18 ";"-separated entries, or an index
                                    ' exception ends the load.
                                    Dim podaci_proracuna As String() = GLOBAL_PODACI_PRORACUNA.Split(";")

                                    ' zamjena decimalnog separatota

                                    For n_dec = 0 To UBound(podaci_proracuna)

                                        ' 0.6.ToString() yields "0.6" or "0,6" under the current
                                        ' culture, so its second character is the active decimal
                                        ' separator. Each field is switched to it before CDbl:
                                        ' under a "." culture, "2,5" becomes "2.5" and parses as
                                        ' 2.5 instead of failing or being misread.
                                        Dim decimalni As Double = 0.6
                                        If Mid(decimalni.ToString, 2, 1) = "." Then
                                            podaci_proracuna(n_dec) = podaci_proracuna(n_dec).Replace(",", ".")
                                        End If
                                        If Mid(decimalni.ToString, 2, 1) = "," Then
                                            podaci_proracuna(n_dec) = podaci_proracuna(n_dec).Replace(".", ",")
                                        End If

                                    Next

                                    ' For example, positions 5, 9 and 13 holding "2", "1" and "0"
                                    ' give BROJ_SANITARNI = 3.
                                    Dim BROJ_SANITARNI As Double = CDbl(podaci_proracuna(5)) + CDbl(podaci_proracuna(9)) + CDbl(podaci_proracuna(13))

                                    DataGridView1.Rows(n_podataka).Cells(4).Value = BROJ_SANITARNI.ToString

                                    Dim SAN_OTPAD_VODA As Double = CDbl(podaci_proracuna(6)) + CDbl(podaci_proracuna(10)) + CDbl(podaci_proracuna(14))

                                    DataGridView1.Rows(n_podataka).Cells(6).Value = SAN_OTPAD_VODA.ToString

                                    'povrsina * oborine

                                    If BROJ_SANITARNI = 0 Then

                                        ' Without this branch a zero BROJ_SANITARNI would divide
                                        ' by zero. Column 5 simply shows 0.
                                        Dim kolicina_oborine As Double = 0

                                        DataGridView1.Rows(n_podataka).Cells(5).Value = kolicina_oborine.ToString

                                    Else

                                        ' Example: SAN_OTPAD_VODA = 12, BROJ_SANITARNI = 4 and
                                        ' H_INTENZITET_OB = 0.5 give 12 / (0.5 × 4) = 6 in column
                                        ' 5.
                                        Dim kolicina_oborine As Double = (SAN_OTPAD_VODA) / (H_INTENZITET_OB * BROJ_SANITARNI)

                                        DataGridView1.Rows(n_podataka).Cells(5).Value = kolicina_oborine.ToString

                                    End If

                                    ' tocka dotoka ukupni protok
                                    DataGridView1.Rows(n_podataka).Cells(7).Value = podaci_proracuna(0)
                                    ' tocka dotoka kumulativni protok
                                    DataGridView1.Rows(n_podataka).Cells(8).Value = podaci_proracuna(1)
                                    ' tuđe vode
                                    Dim tudje_vode_Double As Double = podaci_proracuna(2)
                                    ' Columns 7 and 8 keep the raw text of positions 0 and 1.
                                    ' Column 9 goes through an implicit Double conversion first,
                                    ' so "1.50" is shown as "1.5".
                                    DataGridView1.Rows(n_podataka).Cells(9).Value = tudje_vode_Double.ToString

                                    ' Positions 16 and 17 are summed into column 13 and also into
                                    ' Lista_Kon_dotok_f2 at the same row index.
                                    Dim KONCENTRIRANI_DOTOK As Double = CDbl(podaci_proracuna(16)) + CDbl(podaci_proracuna(17))
                                    Lista_Kon_dotok_f2(n_podataka) = KONCENTRIRANI_DOTOK.ToString
                                    DataGridView1.Rows(n_podataka).Cells(13).Value = KONCENTRIRANI_DOTOK.ToString
                                    ' tude vode 3l/s ulaz u okno
                                    Dim tuda_voda As Double = podaci_proracuna(2) * H_tude_vode
                                    ' Column 10 scales position 2 by H_tude_vode. For example, 4
                                    ' with H_tude_vode = 0.5 gives 2. Both columns 9 and 10 later
                                    ' enter the pipe's own flow in column 14.
                                    DataGridView1.Rows(n_podataka).Cells(10).Value = tuda_voda.ToString

                                    ' Collects into column 11 the names of nodes below this
                                    ' channel's node. A NOD_STRING entry counts when it differs
                                    ' from this channel's path, contains that path followed by
                                    ' "\", and has a matching NOD_LEVEL. Pass three later uses
                                    ' these names to route tributary totals into this pipe.
                                    For n_nod = 0 To NOD_STRING.Count - 1

                                        If NOD_STRING(n_nod) <> NOD_STRING(NOD_STRING.Count - 1 - j) Then

                                            If InStr(1, NOD_STRING(n_nod), NOD_STRING(NOD_STRING.Count - 1 - j) & "\", vbBinaryCompare) = 0 Then

                                            Else

                                                Dim podatak2 As String() = NOD_STRING(NOD_STRING.Count - 1 - j).Split("\")

                                                ' UBound + 1 is the segment count of this channel's
                                                ' path. For "A\B" it is 2, so "A\B\C" qualifies only
                                                ' if its NOD_LEVEL is 2, while deeper entries such
                                                ' as "A\B\C\D" with a higher level are left out.
                                                If NOD_LEVEL(n_nod) = UBound(podatak2) + 1 Then
                                                    ' Names are joined with ";". Pass three and the
                                                    ' sizing pass both split on ";", so a node name that
                                                    ' contains ";" would be read as two names.
                                                    If DataGridView1.Rows(n_podataka).Cells(11).Value = "" Then
                                                        DataGridView1.Rows(n_podataka).Cells(11).Value = NOD_ime(n_nod)
                                                    Else
                                                        DataGridView1.Rows(n_podataka).Cells(11).Value = DataGridView1.Rows(n_podataka).Cells(11).Value & ";" & NOD_ime(n_nod)
                                                    End If

                                                End If


                                            End If


                                        End If

                                    Next

                                    ' pad
                                    If GLOBAL_PAD_CIJEVI < 0 Then
                                        ' The sign is dropped in the shared GLOBAL_PAD_CIJEVI
                                        ' itself, not in a copy. The bisection later takes a
                                        ' square root of a term proportional to this slope, so a
                                        ' negative value would produce NaN there.
                                        GLOBAL_PAD_CIJEVI = GLOBAL_PAD_CIJEVI * -1
                                    End If

                                    ' Column 16 feeds the slope term of the sizing pass. Column 17
                                    ' starts as GLOBAL_DN and may be replaced by the automatic
                                    ' selection.
                                    DataGridView1.Rows(n_podataka).Cells(16).Value = GLOBAL_PAD_CIJEVI
                                    DataGridView1.Rows(n_podataka).Cells(17).Value = GLOBAL_DN
                                Else


                                    ' The last manhole closes the channel. Its name goes into cell
                                    ' 1 of the previous pipe row, the new row becomes the total
                                    ' row, and one more empty row follows. n_podataka grows here
                                    ' and again at the end of the branch, so the next channel
                                    ' starts two rows further down.
                                    If k = UBound(oibovi_postojeceg_kanala) Then

                                        DataGridView1.Rows.Add()

                                        Lista_Oib_cijevi_f2.Add("0")
                                        Lista_ID_OD_cijevi_f2.Add("0")
                                        Lista_MAT_cijevi_f2.Add("0")
                                        Lista_debljina_stjenke_f2.Add("0")
                                        Lista_Kon_dotok_f2.Add("0")

                                        DataGridView1.Rows(n_podataka - 1).Cells(1).Value = GLOBAL_NAZIV_OKNA
                                        DataGridView1.Rows(n_podataka).Cells(0).Value = Lista_Prijevod_Hidraulika(98)

                                        DataGridView1.Rows.Add()

                                        Lista_Oib_cijevi_f2.Add("0")
                                        Lista_ID_OD_cijevi_f2.Add("0")
                                        Lista_MAT_cijevi_f2.Add("0")
                                        Lista_debljina_stjenke_f2.Add("0")
                                        Lista_Kon_dotok_f2.Add("0")

                                        n_podataka = n_podataka + 1

                                        ' Adds one placeholder per row just added to the shared
                                        ' OIBOVI_CIJEVI_1 list. Pipe rows add nothing to it in
                                        ' this handler.
                                        OIBOVI_CIJEVI_1.Add("0")
                                        OIBOVI_CIJEVI_1.Add("0")

                                    Else

                                        ' The same manhole ends one pipe and starts the next: cell
                                        ' 1 of row n_podataka - 1 and cell 2 of row n_podataka
                                        ' both get its name.
                                        DataGridView1.Rows.Add()

                                        Lista_Oib_cijevi_f2.Add("0")
                                        Lista_ID_OD_cijevi_f2.Add("0")
                                        Lista_MAT_cijevi_f2.Add("0")
                                        Lista_debljina_stjenke_f2.Add("0")
                                        Lista_Kon_dotok_f2.Add("0")

                                        DataGridView1.Rows(n_podataka).Cells(0).Value = NOD_ime(NOD_ROOT.Count - 1 - j)
                                        DataGridView1.Rows(n_podataka).Cells(2).Value = GLOBAL_NAZIV_OKNA
                                        DataGridView1.Rows(n_podataka - 1).Cells(1).Value = GLOBAL_NAZIV_OKNA

                                        'popuni podatke o cijevima
                                        Call ocitaj_podatke_CIJEV(oibovi_postojeceg_kanala(k + 1), "ESS_KANAL_" & broj_kanala)

                                        ' From here the branch repeats the first-row branch column
                                        ' by column. A change to how a column is filled must be
                                        ' made in both copies, or the first pipe of each channel
                                        ' will differ from the others.
                                        DataGridView1.Rows(n_podataka).Cells(3).Value = GLOBAL_DULJINA_CIJEVI

                                        Lista_Oib_cijevi_f2(n_podataka) = GLOBAL_OIB_CIJEVI
                                        Lista_ID_OD_cijevi_f2(n_podataka) = GLOBAL_DN_ID_CIJEVI
                                        Lista_MAT_cijevi_f2(n_podataka) = GLOBAL_MATERIJAL_CIJEVI_C
                                        Lista_debljina_stjenke_f2(n_podataka) = GLOBAL_DEB_STJENKE_F2

                                        Dim podaci_proracuna As String() = GLOBAL_PODACI_PRORACUNA.Split(";")

                                        ' zamjena decimalnog separatota

                                        For n_dec = 0 To UBound(podaci_proracuna)

                                            Dim decimalni As Double = 0.6
                                            If Mid(decimalni.ToString, 2, 1) = "." Then
                                                podaci_proracuna(n_dec) = podaci_proracuna(n_dec).Replace(",", ".")
                                            End If
                                            If Mid(decimalni.ToString, 2, 1) = "," Then
                                                podaci_proracuna(n_dec) = podaci_proracuna(n_dec).Replace(".", ",")
                                            End If

                                        Next

                                        Dim BROJ_SANITARNI As Double = CDbl(podaci_proracuna(5)) + CDbl(podaci_proracuna(9)) + CDbl(podaci_proracuna(13))

                                        DataGridView1.Rows(n_podataka).Cells(4).Value = BROJ_SANITARNI.ToString

                                        Dim SAN_OTPAD_VODA As Double = CDbl(podaci_proracuna(6)) + CDbl(podaci_proracuna(10)) + CDbl(podaci_proracuna(14))

                                        DataGridView1.Rows(n_podataka).Cells(6).Value = SAN_OTPAD_VODA.ToString

                                        'povrsina * oborine

                                        If BROJ_SANITARNI = 0 Then

                                            Dim kolicina_oborine As Double = 0

                                            DataGridView1.Rows(n_podataka).Cells(5).Value = kolicina_oborine.ToString

                                        Else

                                            Dim kolicina_oborine As Double = (SAN_OTPAD_VODA) / (H_INTENZITET_OB * BROJ_SANITARNI)

                                            DataGridView1.Rows(n_podataka).Cells(5).Value = kolicina_oborine.ToString

                                        End If

                                        ' tocka dotoka ukupni protok
                                        DataGridView1.Rows(n_podataka).Cells(7).Value = podaci_proracuna(0)
                                        ' tocka dotoka kumulativni protok
                                        DataGridView1.Rows(n_podataka).Cells(8).Value = podaci_proracuna(1)
                                        ' tuđe vode
                                        Dim tudje_vode_Double As Double = podaci_proracuna(2)
                                        DataGridView1.Rows(n_podataka).Cells(9).Value = tudje_vode_Double.ToString
                                        ' tude vode 3l/s ulaz u okno
                                        Dim tuda_voda As Double = podaci_proracuna(2) * H_tude_vode
                                        DataGridView1.Rows(n_podataka).Cells(10).Value = tuda_voda.ToString

                                        Dim KONCENTRIRANI_DOTOK As Double = CDbl(podaci_proracuna(16)) + CDbl(podaci_proracuna(17))
                                        Lista_Kon_dotok_f2(n_podataka) = KONCENTRIRANI_DOTOK.ToString
                                        DataGridView1.Rows(n_podataka).Cells(13).Value = KONCENTRIRANI_DOTOK.ToString

                                        For n_nod = 0 To NOD_STRING.Count - 1

                                            If NOD_STRING(n_nod) <> NOD_STRING(NOD_STRING.Count - 1 - j) Then

                                                If InStr(1, NOD_STRING(n_nod), NOD_STRING(NOD_STRING.Count - 1 - j) & "\", vbBinaryCompare) = 0 Then

                                                Else

                                                    Dim podatak2 As String() = NOD_STRING(NOD_STRING.Count - 1 - j).Split("\")

                                                    If NOD_LEVEL(n_nod) = UBound(podatak2) + 1 Then
                                                        If DataGridView1.Rows(n_podataka).Cells(11).Value = "" Then
                                                            DataGridView1.Rows(n_podataka).Cells(11).Value = NOD_ime(n_nod)
                                                        Else
                                                            DataGridView1.Rows(n_podataka).Cells(11).Value = DataGridView1.Rows(n_podataka).Cells(11).Value & ";" & NOD_ime(n_nod)
                                                        End If

                                                    End If

                                                End If

                                            End If

                                        Next

                                        ' pad
                                        If GLOBAL_PAD_CIJEVI < 0 Then
                                            GLOBAL_PAD_CIJEVI = GLOBAL_PAD_CIJEVI * -1
                                        End If

                                        DataGridView1.Rows(n_podataka).Cells(16).Value = GLOBAL_PAD_CIJEVI
                                        DataGridView1.Rows(n_podataka).Cells(17).Value = GLOBAL_DN

                                    End If

                                End If

                                ' Advances once for every manhole that resolved to a name,
                                ' matching the one row that each branch above added for it.
                                n_podataka = n_podataka + 1

                            End If

                        End If

                    Next


                End If

            Next

        Next

        ' protok

        i = 0
        ' i marks the first pipe row of the current channel and j its last pipe row. Channel one
        ' starts at row 0.
        j = 0

        ' Pass two sums every channel into its total row. Column 14 of each pipe becomes that
        ' pipe's own flow, and column 15 becomes the running sum of column 14 down the channel.
        For red = 0 To DataGridView1.Rows.Count - 1

            If DataGridView1.Rows(red).Cells(0).Value = Lista_Prijevod_Hidraulika(98) Then

                ' The row just above the total row is the channel's last pipe, so the total row
                ' itself sits at j + 1.
                j = red - 1

                ' Cells left empty on the total row are set to "0" first, because CDbl of an empty
                ' string throws, and the sums below read these cells back as numbers.
                If DataGridView1.Rows(j + 1).Cells(3).Value = "" Then DataGridView1.Rows(j + 1).Cells(3).Value = "0"
                If DataGridView1.Rows(j + 1).Cells(4).Value = "" Then DataGridView1.Rows(j + 1).Cells(4).Value = "0"
                If DataGridView1.Rows(j + 1).Cells(6).Value = "" Then DataGridView1.Rows(j + 1).Cells(6).Value = "0"
                If DataGridView1.Rows(j + 1).Cells(7).Value = "" Then DataGridView1.Rows(j + 1).Cells(7).Value = "0"
                If DataGridView1.Rows(j + 1).Cells(8).Value = "" Then DataGridView1.Rows(j + 1).Cells(8).Value = "0"
                If DataGridView1.Rows(j + 1).Cells(9).Value = "" Then DataGridView1.Rows(j + 1).Cells(9).Value = "0"
                If DataGridView1.Rows(j + 1).Cells(10).Value = "" Then DataGridView1.Rows(j + 1).Cells(10).Value = "0"

                ' The total row is highlighted so it stands apart from the pipe rows in the grid.
                DataGridView1.Rows(red).DefaultCellStyle.BackColor = Color.Aqua

                ' Each pipe's columns 3, 4, 6 to 10 and 13 are added into the total row one by
                ' one. For example, pipe lengths 40, 35 and 25 leave 100 in the total row's column
                ' 3.
                For ii = i To j

                    Dim uk_duljina As Double = CDbl(DataGridView1.Rows(j + 1).Cells(3).Value) + CDbl(DataGridView1.Rows(ii).Cells(3).Value)
                    DataGridView1.Rows(j + 1).Cells(3).Value = uk_duljina.ToString

                    Dim broj_sanitarni As Double = CDbl(DataGridView1.Rows(j + 1).Cells(4).Value) + CDbl(DataGridView1.Rows(ii).Cells(4).Value)
                    DataGridView1.Rows(j + 1).Cells(4).Value = broj_sanitarni.ToString

                    Dim sanitarno_otpadne_vode As Double = CDbl(DataGridView1.Rows(j + 1).Cells(6).Value) + CDbl(DataGridView1.Rows(ii).Cells(6).Value)
                    DataGridView1.Rows(j + 1).Cells(6).Value = sanitarno_otpadne_vode.ToString

                    Dim ukupni_protok As Double = CDbl(DataGridView1.Rows(j + 1).Cells(7).Value) + CDbl(DataGridView1.Rows(ii).Cells(7).Value)
                    DataGridView1.Rows(j + 1).Cells(7).Value = ukupni_protok.ToString

                    Dim kumulativni_protok As Double = CDbl(DataGridView1.Rows(j + 1).Cells(8).Value) + CDbl(DataGridView1.Rows(ii).Cells(8).Value)
                    DataGridView1.Rows(j + 1).Cells(8).Value = kumulativni_protok.ToString

                    Dim tudje_vode As Double = CDbl(DataGridView1.Rows(j + 1).Cells(9).Value) + CDbl(DataGridView1.Rows(ii).Cells(9).Value)
                    DataGridView1.Rows(j + 1).Cells(9).Value = tudje_vode.ToString

                    Dim tuda_voda As Double = CDbl(DataGridView1.Rows(j + 1).Cells(10).Value) + CDbl(DataGridView1.Rows(ii).Cells(10).Value)
                    DataGridView1.Rows(j + 1).Cells(10).Value = tuda_voda.ToString

                    ' Column 12 starts at "0" on every pipe and on the total row. Pass three
                    ' overwrites it only on pipes that receive a tributary, and the rounding pass
                    ' then finds a number there.
                    DataGridView1.Rows(ii).Cells(12).Value = "0"
                    DataGridView1.Rows(j + 1).Cells(12).Value = "0"

                    Dim koncentrirani_dotok As Double = CDbl(DataGridView1.Rows(j + 1).Cells(13).Value) + CDbl(DataGridView1.Rows(ii).Cells(13).Value)
                    DataGridView1.Rows(j + 1).Cells(13).Value = koncentrirani_dotok.ToString

                    ' A pipe's own flow is columns 6 + 9 + 10 + 13. For example, 1.2 + 0.5 + 1.0 +
                    ' 0.3 = 3.0 goes into column 14.
                    Dim protok_clan As Double = CDbl(DataGridView1.Rows(ii).Cells(6).Value) + CDbl(DataGridView1.Rows(ii).Cells(9).Value) + CDbl(DataGridView1.Rows(ii).Cells(10).Value) + CDbl(DataGridView1.Rows(ii).Cells(13).Value)

                    DataGridView1.Rows(ii).Cells(14).Value = protok_clan.ToString

                    Dim ukupni_protok_SUM As Double = CDbl(DataGridView1.Rows(j + 1).Cells(14).Value) + CDbl(DataGridView1.Rows(ii).Cells(14).Value)


                    DataGridView1.Rows(j + 1).Cells(14).Value = ukupni_protok_SUM.ToString

                    ' Column 15 restarts at each channel's first pipe and then accumulates. Column
                    ' 14 values 2, 3 and 5 give 2, 5 and 10 in column 15.
                    If ii = i Then
                        Dim ukupni_protok_SUM_SVI As Double = DataGridView1.Rows(ii).Cells(14).Value
                        DataGridView1.Rows(ii).Cells(15).Value = ukupni_protok_SUM_SVI.ToString
                    Else
                        Dim ukupni_protok_SUM_SVI As Double = CDbl(DataGridView1.Rows(ii - 1).Cells(15).Value) + CDbl(DataGridView1.Rows(ii).Cells(14).Value)
                        DataGridView1.Rows(ii).Cells(15).Value = ukupni_protok_SUM_SVI.ToString
                    End If

                Next

                ' Skips the total row at j + 1 and the blank row at j + 2, so i lands on the next
                ' channel's first pipe row.
                i = j + 3

            End If

        Next


        ' tuđe vode i ostali dotok

        For i = 0 To DataGridView1.Rows.Count - 1

            ' Pass three runs over total rows from top to bottom and pushes each tributary
            ' channel's total into the pipe that receives it and into that pipe's channel total. A
            ' receiving channel's total is passed on only as it stands when its own total row is
            ' reached. A tributary whose total row lies lower in the grid therefore reaches the
            ' receiving pipe, but not whatever that receiving channel's total was already carried
            ' into.
            If DataGridView1.Rows(i).Cells(0).Value = Lista_Prijevod_Hidraulika(98) Then

                k = i - 1


                ' The last pipe row above a total row carries that channel's name in column 0.
                ' This is the name looked for in other pipes' column 11.
                Dim dodatni_dotok As String = DataGridView1.Rows(i - 1).Cells(0).Value

                For j = 0 To DataGridView1.Rows.Count - 1

                    ' Rows are scanned from the bottom up. Only pipes whose column 11 lists
                    ' inflowing channel names take part.
                    Dim dotok_cijev_na_putu As String = DataGridView1.Rows(DataGridView1.Rows.Count - 1 - j).Cells(11).Value

                    If DataGridView1.Rows(DataGridView1.Rows.Count - 1 - j).Cells(11).Value <> "" Then

                        If InStr(1, dotok_cijev_na_putu, ";", vbBinaryCompare) = 0 Then

                            ' tocka dotoka s jednom cijevi

                            If dotok_cijev_na_putu = dodatni_dotok Then

                                ' The name alone is not enough. The tributary's last manhole, cell
                                ' 1 of row i - 1, must also equal this pipe's starting manhole in
                                ' cell 2, so the inflow is booked only where the two channels
                                ' actually meet.
                                If DataGridView1.Rows(DataGridView1.Rows.Count - 1 - j).Cells(2).Value = DataGridView1.Rows(i - 1).Cells(1).Value Then

                                    ' The tributary total becomes column 12 of the receiving pipe
                                    ' and is added to its column 14. It is then added to the first
                                    ' total row at or below that pipe. Example: tributary total
                                    ' 10, pipe column 14 of 3 and receiving channel total 20
                                    ' become 13 and 30.
                                    DataGridView1.Rows(DataGridView1.Rows.Count - 1 - j).Cells(12).Value = DataGridView1.Rows(i).Cells(14).Value
                                    Dim UKUPNO_KUM As Double = CDbl(DataGridView1.Rows(DataGridView1.Rows.Count - 1 - j).Cells(14).Value) + CDbl(DataGridView1.Rows(DataGridView1.Rows.Count - 1 - j).Cells(12).Value)
                                    DataGridView1.Rows(DataGridView1.Rows.Count - 1 - j).Cells(14).Value = UKUPNO_KUM.ToString

                                    ' Searching downward from the receiving pipe, the first total
                                    ' row reached is that pipe's own channel total, because each
                                    ' channel's pipe rows sit directly above its total row.
                                    For kk = DataGridView1.Rows.Count - 1 - j To DataGridView1.Rows.Count - 1

                                        If DataGridView1.Rows(kk).Cells(0).Value = Lista_Prijevod_Hidraulika(98) Then


                                            Dim UKUPNO_KUM2 As Double = CDbl(DataGridView1.Rows(kk).Cells(14).Value) + CDbl(DataGridView1.Rows(DataGridView1.Rows.Count - 1 - j).Cells(12).Value)
                                            DataGridView1.Rows(kk).Cells(14).Value = UKUPNO_KUM2.ToString
                                            Exit For
                                        End If

                                    Next

                                Else

                                    ' The name matched but the manhole did not, so the name is
                                    ' removed from column 11. The sizing pass then no longer
                                    ' treats that channel as feeding this pipe.
                                    DataGridView1.Rows(DataGridView1.Rows.Count - 1 - j).Cells(11).Value = ""

                                End If

                            End If

                        Else

                            ' tocka dotoka s više cijevi
                            Dim dotok_cijev_na_putu_() As String = dotok_cijev_na_putu.Split(";")

                            ' With several names each one is checked on its own, using the same
                            ' manhole test as the single-name case.
                            For jj = 0 To UBound(dotok_cijev_na_putu_)

                                If dotok_cijev_na_putu_(jj) = dodatni_dotok Then

                                    If DataGridView1.Rows(DataGridView1.Rows.Count - 1 - j).Cells(2).Value = DataGridView1.Rows(i - 1).Cells(1).Value Then

                                        DataGridView1.Rows(DataGridView1.Rows.Count - 1 - j).Cells(12).Value = DataGridView1.Rows(i).Cells(14).Value
                                        Dim UKUPNO_KUM As Double = CDbl(DataGridView1.Rows(DataGridView1.Rows.Count - 1 - j).Cells(14).Value) + CDbl(DataGridView1.Rows(DataGridView1.Rows.Count - 1 - j).Cells(12).Value)
                                        DataGridView1.Rows(DataGridView1.Rows.Count - 1 - j).Cells(14).Value = UKUPNO_KUM.ToString

                                        For kk = DataGridView1.Rows.Count - 1 - j To DataGridView1.Rows.Count - 1

                                            If DataGridView1.Rows(kk).Cells(0).Value = Lista_Prijevod_Hidraulika(98) Then

                                                Dim UKUPNO_KUM2 As Double = CDbl(DataGridView1.Rows(kk).Cells(14).Value) + CDbl(DataGridView1.Rows(DataGridView1.Rows.Count - 1 - j).Cells(12).Value)
                                                DataGridView1.Rows(kk).Cells(14).Value = UKUPNO_KUM2.ToString
                                                Exit For

                                            End If

                                        Next

                                    Else

                                        ' Rebuilds the list without the rejected name. "A;B;C"
                                        ' with B rejected becomes "A;C", and every other copy of
                                        ' "B" in the list is dropped too.
                                        Dim dodatniBroj As Integer = 0
                                        Dim NoviString As String = ""
                                        For dd = 0 To UBound(dotok_cijev_na_putu_)

                                            If dotok_cijev_na_putu_(jj) = dotok_cijev_na_putu_(dd) Then

                                            Else

                                                If dodatniBroj = 0 Then
                                                    NoviString = dotok_cijev_na_putu_(dd)
                                                Else
                                                    NoviString = NoviString + ";" + dotok_cijev_na_putu_(dd)
                                                End If
                                                dodatniBroj = dodatniBroj + 1
                                            End If

                                        Next

                                        DataGridView1.Rows(DataGridView1.Rows.Count - 1 - j).Cells(11).Value = NoviString

                                    End If


                                End If

                            Next

                        End If

                    End If

                Next j

            End If

        Next i


        ' Pass four recomputes the column 15 running sums, because pass three has raised column 14
        ' on receiving pipes and the pass-two sums are stale. The total rows' column 15 is not
        ' touched.
        i = 0
        j = 0
        For red = 0 To DataGridView1.Rows.Count - 1

            If DataGridView1.Rows(red).Cells(0).Value = Lista_Prijevod_Hidraulika(98) Then

                j = red - 1

                For ii = i To j

                    ' ukupni protok kumulativno

                    If ii = i Then

                        Dim ukupni_protok_SUM_SVI As Double = DataGridView1.Rows(ii).Cells(14).Value
                        DataGridView1.Rows(ii).Cells(15).Value = ukupni_protok_SUM_SVI.ToString

                    Else

                        Dim ukupni_protok_SUM_SVI As Double = CDbl(DataGridView1.Rows(ii - 1).Cells(15).Value) + CDbl(DataGridView1.Rows(ii).Cells(14).Value)
                        DataGridView1.Rows(ii).Cells(15).Value = ukupni_protok_SUM_SVI.ToString
                    End If

                Next

                ' The same jump past the total and blank rows as in pass two.
                i = j + 3

            End If

        Next

        ' broj zaokruživanja
        For i = 0 To DataGridView1.Rows.Count - 1

            ' Pass five rounds the listed columns to 4 decimals on every row with text in column
            ' 0, which skips the blank separator rows. Math.Round defaults to rounding halves to
            ' even, so 0.123456 becomes 0.1235 and 0.00005 becomes 0.
            If DataGridView1.Rows(i).Cells(0).Value <> "" Then

                For j = 4 To 15
                    Dim zaokruzeni_broj As Double = 0

                    If j = 4 Or j = 5 Or j = 6 Or j = 9 Or j = 10 Or j = 12 Or j = 13 Or j = 14 Or j = 15 Then

                        ' Empty cells stay empty. A non-empty cell is converted to Double
                        ' implicitly under the current culture before rounding.
                        If DataGridView1.Rows(i).Cells(j).Value <> "" Then
                            zaokruzeni_broj = DataGridView1.Rows(i).Cells(j).Value
                            zaokruzeni_broj = Math.Round(zaokruzeni_broj, 4)
                            DataGridView1.Rows(i).Cells(j).Value = zaokruzeni_broj.ToString

                        End If
                    End If

                Next
            End If
        Next

        ' Pass six sizes each pipe row. With automatic sizing on, it picks a profile, computes the
        ' full-pipe velocity and flow, and picks a larger profile through GoTo PAUSE while the
        ' pipe is too full. It then interpolates the fill ratio and the partial-fill velocity into
        ' columns 20 to 25.
        i = 0
        j = 0

        For red = 0 To DataGridView1.Rows.Count - 1

            If DataGridView1.Rows(red).Cells(0).Value = Lista_Prijevod_Hidraulika(98) Then
                j = red - 1

                ' The minimum restarts from MINIMALNI_PROFIL_CIJEVI_POCETNI at each channel.
                ' Inside the channel it carries over from pipe to pipe, so a size forced upstream
                ' still applies to the pipes below it.
                If KORISITI_AUTOMATSKO_DIMENZIONIRANJE = 1 Then MINIMALNI_PROFIL_CIJEVI = MINIMALNI_PROFIL_CIJEVI_POCETNI

                For ii = i To j

                    ' AUTOMATSKI ODABIR PROFILA
                    If KORISITI_AUTOMATSKO_DIMENZIONIRANJE = 1 Then

                        ' A pipe that receives tributaries may not be smaller than them. The
                        ' minimum is raised to the largest column 17 value among all rows of the
                        ' listed channels. Example: a tributary with rows of 200 and 250 and a
                        ' current minimum of 160 gives a new minimum of 250. A tributary sized
                        ' earlier in this pass contributes its new size; one sized later
                        ' contributes its size as read.
                        If DataGridView1.Rows(ii).Cells(11).Value <> "" Then

                            For j1 = 0 To DataGridView1.Rows.Count - 1

                                ' Blank rows are skipped, and total rows carry the total label
                                ' instead of a channel name, so only pipe rows can match.
                                If DataGridView1.Rows(j1).Cells(0).Value <> "" Then

                                    Dim usputni_dotok As String = DataGridView1.Rows(ii).Cells(11).Value

                                    If InStr(1, usputni_dotok, ";", vbBinaryCompare) = 0 Then

                                        If usputni_dotok = DataGridView1.Rows(j1).Cells(0).Value Then

                                            If CDbl(DataGridView1.Rows(j1).Cells(17).Value) > MINIMALNI_PROFIL_CIJEVI Then MINIMALNI_PROFIL_CIJEVI = DataGridView1.Rows(j1).Cells(17).Value

                                        End If

                                    Else

                                        Dim usputni_dotok_() As String = usputni_dotok.Split(";")

                                        For jj = 0 To UBound(usputni_dotok_)

                                            If usputni_dotok_(jj) = DataGridView1.Rows(j1).Cells(0).Value Then

                                                If CDbl(DataGridView1.Rows(j1).Cells(17).Value) > MINIMALNI_PROFIL_CIJEVI Then MINIMALNI_PROFIL_CIJEVI = DataGridView1.Rows(j1).Cells(17).Value

                                            End If

                                        Next

                                    End If

                                End If

                            Next

                        End If

                    Else

                        ' With automatic sizing off, the profile is not chosen at all: the
                        ' hydraulics run on column 17 exactly as it was read.
                        GoTo RACUNSKI_DIO

                    End If

' Reached first by falling through from above, and again from the two GoTo PAUSE jumps whenever
' the current profile proves too small. Each time, the selection starts from the current
' MINIMALNI_PROFIL_CIJEVI.
PAUSE:
                    Dim minim_profil_Cijevi As String = odaberi_profil_prvi_put(MINIMALNI_PROFIL_CIJEVI, Lista_MAT_cijevi_f2(ii), Lista_ID_OD_cijevi_f2(ii))

                    ' "0" means no profile at or above the minimum exists for this material.
                    ' Automatic sizing is then switched off for the rest of the run, for every
                    ' later pipe in every channel, and this pipe is computed with its column 17
                    ' unchanged.
                    If minim_profil_Cijevi = "0" Then

                        KORISITI_AUTOMATSKO_DIMENZIONIRANJE = 0

                        Dim ime_programa As Object = "ESScad - Upozorenje"
                        Dim tekst_upozorenja As Object = Lista_Prijevod_Hidraulika(99) & vbNewLine & Lista_Prijevod_Hidraulika(100) & MINIMALNI_PROFIL_CIJEVI.ToString & " mm !" & vbNewLine & Lista_Prijevod_Hidraulika(101) & DataGridView1.Rows(ii).Cells(1).Value & " - " & DataGridView1.Rows(ii).Cells(2).Value
                        MsgBox(tekst_upozorenja, , ime_programa)

                    Else

                        ' The wall thickness goes into GLOBAL_DEBLJINA_STJENKE for the resize step
                        ' below and into the list at this row for Button3_Click, which rebuilds
                        ' the outer size from it.
                        Dim debeljina_stjenke As String = vrati_debljinu_stjenke_cijevi(minim_profil_Cijevi, Lista_MAT_cijevi_f2(ii), Lista_ID_OD_cijevi_f2(ii))

                        GLOBAL_DEBLJINA_STJENKE = debeljina_stjenke
                        Lista_debljina_stjenke_f2(ii) = debeljina_stjenke

                        ' Column 17 always holds the inner diameter used in the hydraulics. An
                        ' outer-diameter ("OD") size of 250 with a 7.3 wall becomes 250 - 14.6 =
                        ' 235.4, while an inner-diameter ("ID") size is kept as selected.
                        If Lista_ID_OD_cijevi_f2(ii) = "OD" Then

                            minim_profil_Cijevi = (minim_profil_Cijevi - (2 * (debeljina_stjenke))).ToString

                        Else

                            minim_profil_Cijevi = minim_profil_Cijevi

                        End If

                        DataGridView1.Rows(ii).Cells(17).Value = minim_profil_Cijevi

                    End If

RACUNSKI_DIO:
                    'RAČUNSKI DIO PROFILA

                    Dim pad_cijevi As Double = DataGridView1.Rows(ii).Cells(16).Value * 10 ' u mm
                    ' Column 16 is multiplied by 10 and then divided by 1000, a net division by
                    ' 100: 0.5 becomes 0.005. Column 17 and H_HRAPAVOST are divided by 1000: 235.4
                    ' becomes 0.2354.
                    Dim profil_cijevi As Double = DataGridView1.Rows(ii).Cells(17).Value ' u mm
                    Dim hrapavost_cijevi As Double = H_HRAPAVOST ' u m
                    ' The velocity is searched in the bracket from 0 to 10. If the true root lies
                    ' above 10, every step raises the lower bound and the result ends just under
                    ' 10.
                    Dim manji_broj As Double = 0.0
                    Dim veci_broj As Double = 10
                    Dim usporedba As Double = 1
                    Dim broji_petlje As Double = 1

                    Dim srednja_vrijednost As Double

                    pad_cijevi = pad_cijevi / 1000
                    profil_cijevi = profil_cijevi / 1000
                    hrapavost_cijevi = hrapavost_cijevi / 1000

                    ' BISEKCIJA ZA RIJEŠAVANJE KOLEBROOK - WHITE JEDNADŽBE ZA HIDRAULIČKI PROFIL KANALA

                    broji_petlje = 1
                    ' An active step adds 2 to the counter, one inside the branch and one at the
                    ' end, so at most 50 halvings of the bracket run. Once |usporedba| is at most
                    ' 0.00001, the remaining passes only count up.
                    Do While broji_petlje <= 100

                        If Math.Abs(usporedba) > 0.00001 Then

                            ' ChI_2 is the friction factor that this slope and diameter imply at
                            ' velocity v: 2·9.81·D·J / v². Re_B × √ChI_2 cancels v, so the right
                            ' side of the equation is fixed for the pipe, while the left side
                            ' 10^(-1/(2√ChI_2)) falls as v rises. The sign of usporedba therefore
                            ' tells on which side of the root the midpoint lies.
                            srednja_vrijednost = (manji_broj + veci_broj) / 2
                            Dim Povrsina_pr_pres_m As Double = srednja_vrijednost * profil_cijevi
                            Dim Re_B As Double = (Povrsina_pr_pres_m * 1000000) / 1.31
                            Dim ChI_2 As Double = (2 * 9.81) * profil_cijevi * pad_cijevi / (srednja_vrijednost ^ 2)
                            Dim PREPOSTAVLJENA_VRIJEDNOST_Vs As Double = 10 ^ (-1 / (2 * Math.Sqrt(ChI_2)))
                            Dim REVnDE_ChI As Double = Re_B * Math.Sqrt(ChI_2)
                            Dim REVnDE_ChI_Prva As Double = 2.51 / REVnDE_ChI
                            Dim VnProfil_hrapov As Double = (profil_cijevi * 3.71)
                            Dim VnProfil_hrapov_Druga As Double = hrapavost_cijevi / VnProfil_hrapov
                            Dim sume As Double = REVnDE_ChI_Prva + VnProfil_hrapov_Druga
                            usporedba = PREPOSTAVLJENA_VRIJEDNOST_Vs - sume

                            ' If the left side is below the fixed right side, the midpoint
                            ' velocity is too high and becomes the upper bound. If it is above,
                            ' the midpoint becomes the lower bound.
                            If usporedba < 0 Then

                                veci_broj = srednja_vrijednost
                                broji_petlje = broji_petlje + 1

                            End If

                            If usporedba > 0 Then

                                manji_broj = srednja_vrijednost
                                broji_petlje = broji_petlje + 1

                            End If

                        Else

                        End If

                        broji_petlje = broji_petlje + 1

                    Loop

                    ' Vmax is the full-pipe velocity in m/s (column 19), Qmax the full-pipe flow in
                    ' l/s (column 18).
                    Dim Vmax As Double = Math.Round(srednja_vrijednost, 3)
                    ' The rounded Vmax is used for Qmax. Example: Vmax = 1.2 and D = 0.2354 give
                    ' 1.2 × 0.05541 × 3.14159 × 1000 / 4 ≈ 52.226.
                    Dim Qmax As Double = Math.Round(Vmax * (profil_cijevi ^ 2) * 3.14159 * 1000 / 4, 3)

                    ' AUTOMATSKI ODABIR PROFILA
                    If KORISITI_AUTOMATSKO_DIMENZIONIRANJE = 1 Then
                        ' Compares the cumulative flow in column 15 with the full-pipe flow.
                        ' Example: 52 / 52.226 ≈ 0.9957 is above 0.99, so the next larger profile
                        ' is tried.
                        Dim proracunati_profil As Double = DataGridView1.Rows(ii).Cells(15).Value
                        Dim proracunati_profil_ As Double = proracunati_profil / Qmax

                        If proracunati_profil_ > 0.99 Then

                            Dim Dimenzija_cijevi As Double = CDbl(DataGridView1.Rows(ii).Cells(17).Value)
                            If Lista_ID_OD_cijevi_f2(ii) = "OD" Then
                                Dimenzija_cijevi = Dimenzija_cijevi + 2 * GLOBAL_DEBLJINA_STJENKE
                            End If

                            ' OD rows take the outer size, column 17 keeps the inner one. The +1
                            ' then forces the next selection to be strictly larger: 235.4 + 14.6 =
                            ' 250, then 251 as the new minimum.
                            MINIMALNI_PROFIL_CIJEVI = Dimenzija_cijevi + 1
                            GoTo PAUSE
                        End If

                    End If

                    ' Columns 18 and 19 are written only once the profile has been accepted, so a
                    ' rejected size never leaves its values in the grid.
                    DataGridView1.Rows(ii).Cells(18).Value = Qmax.ToString
                    DataGridView1.Rows(ii).Cells(19).Value = Vmax.ToString

                    ' The ratio of cumulative flow to full-pipe flow is stored rounded to 5 places
                    ' in column 22, and the table lookup below uses this rounded value.
                    Dim odnos_protoka As Double = DataGridView1.Rows(ii).Cells(15).Value / Qmax
                    odnos_protoka = Math.Round(odnos_protoka, 5)
                    DataGridView1.Rows(ii).Cells(22).Value = odnos_protoka.ToString

                    Dim pripadni_odnos_dimenzije As Double = 0

                    ' The lookup needs ODNOS_Q to be ascending. It finds the first index m of 1 or
                    ' more with ratio < ODNOS_Q(m); with entries 0, 0.1, 0.2 and 0.3, a ratio of
                    ' 0.15 gives m = 2. A ratio at or above every entry leaves m = Count - 1, so
                    ' the last interval is extended.
                    Dim BROJAC_PETLJE As Integer = 1
                    For j1 = 0 To ODNOS_Q.Count - 2
                        If odnos_protoka < ODNOS_Q(j1 + 1) Then
                            BROJAC_PETLJE = j1 + 1
                            Exit For
                        End If
                        BROJAC_PETLJE = j1 + 1
                    Next

                    If BROJAC_PETLJE > ODNOS_Q.Count - 1 Then

                        Dim ime_programa As Object = "ESScad - Upozorenje"
                        Dim tekst_upozorenja As Object = Lista_Prijevod_Hidraulika(102) & DataGridView1.Rows(ii).Cells(0).Value & vbNewLine & Lista_Prijevod_Hidraulika(101) & DataGridView1.Rows(ii).Cells(1).Value & " - " & DataGridView1.Rows(ii).Cells(2).Value
                        MsgBox(tekst_upozorenja, , ime_programa)

                        Me.Close()
                        Exit Sub

                    End If

                    Dim OdnosQ_gornji As Object = ODNOS_Q(BROJAC_PETLJE - 1)
                    Dim OdnosQ_donji As Object = ODNOS_Q(BROJAC_PETLJE)
                    Dim OdnosH_gornji As Object = ODNOS_H(BROJAC_PETLJE - 1)
                    Dim OdnosH_donji As Object = ODNOS_H(BROJAC_PETLJE)

                    ' Linear interpolation between table entries m - 1 and m. Example: Q entries
                    ' 0.4 and 0.5 with H entries 0.44 and 0.50 and a ratio of 0.45 give 0.50 +
                    ' (-0.06 × 0.05 / 0.1) = 0.47, which goes into column 23.
                    Dim razlika_Q As Double = OdnosQ_donji - odnos_protoka
                    Dim razlika_H As Double = OdnosH_gornji - OdnosH_donji
                    Dim razlika_QQ As Double = OdnosQ_donji - OdnosQ_gornji
                    pripadni_odnos_dimenzije = OdnosH_donji + ((razlika_H * razlika_Q) / razlika_QQ)
                    Dim dimenzija_pripadni_odnos_brz As Double = Math.Round(pripadni_odnos_dimenzije, 5)

                    DataGridView1.Rows(ii).Cells(23).Value = dimenzija_pripadni_odnos_brz.ToString
                    ' A ratio of 0.47 becomes a fill of 47 percent.
                    Dim postotak_ispunjenosti As Double = dimenzija_pripadni_odnos_brz * 100

                    ' AUTOMATSKI ODABIR PROFILA
                    If KORISITI_AUTOMATSKO_DIMENZIONIRANJE = 1 Then
                        ' An overfilled pipe is enlarged the same way as a pipe running above 0.99
                        ' of its capacity: the minimum becomes the current nominal size plus 1,
                        ' and the selection is rerun.
                        If postotak_ispunjenosti > ISPUNJENOST_PROFILA Then
                            Dim Dimenzija_cijevi As Double = CDbl(DataGridView1.Rows(ii).Cells(17).Value)
                            If Lista_ID_OD_cijevi_f2(ii) = "OD" Then
                                Dimenzija_cijevi = Dimenzija_cijevi + 2 * GLOBAL_DEBLJINA_STJENKE
                            End If
                            MINIMALNI_PROFIL_CIJEVI = Dimenzija_cijevi + 1
                            GoTo PAUSE
                        End If
                    End If

                    ' GORNJA GRANICA ISPUNJENOSTI
                    If postotak_ispunjenosti > 100 Then

                        ' A fill above 100 percent ends the whole load. The form closes, and rows
                        ' below this one are left unsized.
                        Dim ime_programa As Object = "ESScad - Upozorenje"
                        Dim tekst_upozorenja As Object = Lista_Prijevod_Hidraulika(102) & DataGridView1.Rows(ii).Cells(0).Value & vbNewLine & Lista_Prijevod_Hidraulika(101) & DataGridView1.Rows(ii).Cells(1).Value & " - " & DataGridView1.Rows(ii).Cells(2).Value
                        MsgBox(tekst_upozorenja, , ime_programa)

                        Me.Close()
                        Exit Sub

                    End If

                    postotak_ispunjenosti = Math.Round(postotak_ispunjenosti, 3)
                    DataGridView1.Rows(ii).Cells(20).Value = postotak_ispunjenosti.ToString

                    ' Multiplies the ratio by the diameter and converts back to column 17's units.
                    ' Example: 0.47 × 0.2354 × 1000 = 110.638.
                    Dim Vs As Double = dimenzija_pripadni_odnos_brz * (profil_cijevi) * 1000
                    Vs = Math.Round(Vs, 3)
                    DataGridView1.Rows(ii).Cells(21).Value = Vs.ToString

                    Dim pripadni_odnos_dimenzije_ As Double = dimenzija_pripadni_odnos_brz
                    Dim pripadni_odnos_dimenzije__ As Double = dimenzija_pripadni_odnos_brz

                    ' The bound of this loop is the count of ODNOS_Q, so ODNOS_H and ODNOS_V must
                    ' have at least as many entries, with ODNOS_H ascending, for the second lookup
                    ' to work.
                    Dim BROJAC_PETLJE_ As Integer = 1
                    For j1 = 0 To ODNOS_Q.Count - 2
                        If pripadni_odnos_dimenzije_ < ODNOS_H(j1 + 1) Then
                            BROJAC_PETLJE_ = j1 + 1
                            Exit For
                        End If
                        BROJAC_PETLJE_ = j1 + 1
                    Next

                    If BROJAC_PETLJE_ > ODNOS_Q.Count - 1 Then

                        Dim ime_programa As Object = "ESScad - Upozorenje"
                        Dim tekst_upozorenja As Object = Lista_Prijevod_Hidraulika(102) & DataGridView1.Rows(ii).Cells(0).Value & vbNewLine & Lista_Prijevod_Hidraulika(101) & DataGridView1.Rows(ii).Cells(1).Value & " - " & DataGridView1.Rows(ii).Cells(2).Value
                        MsgBox(tekst_upozorenja, , ime_programa)

                        Me.Close()
                        Exit Sub

                    End If

                    Dim VrijednostH_gornji As Object = ODNOS_H(BROJAC_PETLJE_ - 1)
                    Dim VrijednostH_donji As Object = ODNOS_H(BROJAC_PETLJE_)
                    Dim VrijednostV_gornji As Object = ODNOS_V(BROJAC_PETLJE_ - 1)
                    Dim VrijednostV_donji As Object = ODNOS_V(BROJAC_PETLJE_)

                    ' Interpolates the velocity ratio the same way. Example: H entries 0.44 and
                    ' 0.50 with V entries 0.95 and 1.0 and h = 0.47 give 1.0 + (-0.05 × 0.03 /
                    ' 0.06) = 0.975.
                    Dim VH As Object = VrijednostH_donji - pripadni_odnos_dimenzije_
                    Dim VV As Object = VrijednostV_gornji - VrijednostV_donji
                    Dim VHH As Object = VrijednostH_donji - VrijednostH_gornji
                    pripadni_odnos_dimenzije__ = VrijednostV_donji + (((VV * VH) / VHH))
                    Dim pripadni_KoefH_ABS As Double = Math.Round(pripadni_odnos_dimenzije__, 5)
                    DataGridView1.Rows(ii).Cells(24).Value = pripadni_KoefH_ABS.ToString

                    ' UPIS NOVOG podataka 25. stupac Vs abs
                    Dim Vs_apsolutna As Double = pripadni_KoefH_ABS * Vmax
                    ' Partial-fill velocity = velocity ratio × full-pipe velocity.
                    Vs_apsolutna = Math.Round(Vs_apsolutna, 5)
                    ' Example: 0.975 × 1.2 = 1.17 goes into column 25. Button2_Click later colours
                    ' this value when it lies outside the velocity limits.
                    DataGridView1.Rows(ii).Cells(25).Value = Vs_apsolutna.ToString

                    ' A zero ratio is stored as the string "0" by Double.ToString, so this test
                    ' catches it. Columns 24 and 25 are then forced to "0" instead of showing the
                    ' value interpolated at the table's low end.
                    If DataGridView1.Rows(ii).Cells(23).Value = "0" Then
                        DataGridView1.Rows(ii).Cells(24).Value = "0"
                        DataGridView1.Rows(ii).Cells(25).Value = "0"
                    End If

                Next

                ' The same jump to the next channel's first pipe row as in the earlier passes.
                i = j + 3
            End If
        Next


    End Sub

    Private Sub DataGridView1_CellContentClick(ByVal sender As System.Object, ByVal e As System.Windows.Forms.DataGridViewCellEventArgs) Handles DataGridView1.CellContentClick

    End Sub

    ''' <summary>
    ''' Runs the same bisection for a given slope and diameter. Here the slope string is divided by
    ''' 1000 only, without the ×10 that Form2_Load applies to column 16, and Vmax and Qmax are
    ''' rounded to 4 places instead of 3.
    ''' </summary>
    Sub racunanje_Qmax_i_Vmax(ByVal pad_Str As String, ByVal promjer_Str As String)

        Dim pad_cijevi As Double = pad_Str ' u mm
        Dim profil_cijevi As Double = promjer_Str ' u mm
        Dim hrapavost_cijevi As Double = H_HRAPAVOST ' u m
        Dim manji_broj As Double = 0.0
        Dim veci_broj As Double = 10
        Dim usporedba As Double = 1
        Dim broji_petlje As Double = 1

        pad_cijevi = pad_cijevi / 1000
        profil_cijevi = profil_cijevi / 1000
        hrapavost_cijevi = hrapavost_cijevi / 1000

        ' BISEKCIJA ZA RIJEŠAVANJE KOLEBROOK - WHITE JEDNADŽBE ZA HIDRAULIČKI PROFIL KANALA

        broji_petlje = 1
        Dim srednja_vrijednost As Double
        Do While broji_petlje <= 100

            If Math.Abs(usporedba) > 0.00001 Then

                srednja_vrijednost = (manji_broj + veci_broj) / 2
                Dim Povrsina_pr_pres_m As Double = srednja_vrijednost * profil_cijevi
                Dim Re_B As Double = (Povrsina_pr_pres_m * 1000000) / 1.31
                Dim ChI_2 As Double = (2 * 9.81) * profil_cijevi * pad_cijevi / (srednja_vrijednost ^ 2)
                Dim PREPOSTAVLJENA_VRIJEDNOST_Vs As Double = 10 ^ (-1 / (2 * Math.Sqrt(ChI_2)))
                Dim REVnDE_ChI As Double = Re_B * Math.Sqrt(ChI_2)
                Dim REVnDE_ChI_Prva As Double = 2.51 / REVnDE_ChI
                Dim VnProfil_hrapov As Double = (profil_cijevi * 3.71)
                Dim VnProfil_hrapov_Druga As Double = hrapavost_cijevi / VnProfil_hrapov
                Dim sume As Double = REVnDE_ChI_Prva + VnProfil_hrapov_Druga
                usporedba = PREPOSTAVLJENA_VRIJEDNOST_Vs - sume

                If usporedba < 0 Then

                    veci_broj = srednja_vrijednost
                    broji_petlje = broji_petlje + 1

                End If

                If usporedba > 0 Then

                    manji_broj = srednja_vrijednost
                    broji_petlje = broji_petlje + 1

                End If

            Else

            End If

            broji_petlje = broji_petlje + 1

        Loop

        Dim Vmax As Double = Math.Round(srednja_vrijednost, 4)
        Dim Qmax As Double = Math.Round(Vmax * (profil_cijevi ^ 2) * 3.14159 * 1000 / 4, 4)

    End Sub

    ''' <summary>
    ''' Draws the grid as one or more framed sheets in model space at a point the user places with a
    ''' jig. Each sheet holds up to 35 grid rows under a 26-column header. All entities are added in
    ''' one transaction that is committed only after the last sheet.
    ''' </summary>
    Private Sub Button2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button2.Click

        ' Clears the shared PROMJENA_CELIJE flag before drawing.
        PROMJENA_CELIJE = 0

        ' From here a failing statement is skipped. One inside the drawing transaction resumes
        ' after its Using block, so the transaction ends without Commit and the form closes.
        On Error Resume Next

        Dim acDoc As Autodesk.AutoCAD.ApplicationServices.Document = Autodesk.AutoCAD.ApplicationServices.Application.DocumentManager.MdiActiveDocument
        Dim acCurDb As Autodesk.AutoCAD.DatabaseServices.Database
        acCurDb = acDoc.Database


        ' ovisno o broju podataka crtaj novi okvir
        Dim br_reda As Integer = DataGridView1.RowCount - 1
        ' br_linija is the highest grid row index the drawing loop writes; rows past it are not
        ' drawn.
        Dim br_linija As Integer = br_reda - 1

        ' When br_linija comes out 0, it is taken from the grid instead: a row whose first cell is
        ' empty, as are the first cells of the two rows above it, sets it two rows back.
        If br_linija = 0 Then
            For r = 0 To br_reda
                If DataGridView1.Rows(r).Cells(0).Value Is Nothing And DataGridView1.Rows(r - 1).Cells(0).Value Is Nothing And DataGridView1.Rows(r - 2).Cells(0).Value Is Nothing Then
                    br_linija = r - 2
                End If
            Next
        End If

        Dim br_zaglavlja As Double = 0
        Dim brojazbog_zaglavlja As Integer = 0

        ' br_zaglavlja
        If br_linija < 36 Then
            ' One sheet per 35 rows, rounded up. Example: 70 gives 2 sheets, and 71 gives 71 \ 35
            ' + 1 = 3.
            br_zaglavlja = 1
        Else
            brojazbog_zaglavlja = br_linija Mod 35
            If brojazbog_zaglavlja = 0 Then
                br_zaglavlja = br_linija / 35
            Else
                br_zaglavlja = (br_linija \ 35) + 1
            End If
        End If

        ' The sheet count is kept in broj_zaglavlja_PUBLIC after the form is gone.
        broj_zaglavlja_PUBLIC = br_zaglavlja

        ' crtanje

        Me.Hide()

        ' If the jig is cancelled, GoTo leaves the Using block. The transaction is then disposed
        ' without Commit, so nothing from this click stays in the drawing.
        Using acTrans As Transaction = acCurDb.TransactionManager.StartTransaction()

            'dohvati bt 
            Dim bt As BlockTable
            bt = acTrans.GetObject(acCurDb.BlockTableId, OpenMode.ForRead)

            Dim btr As BlockTableRecord
            btr = acTrans.GetObject(bt.Item(BlockTableRecord.ModelSpace), OpenMode.ForWrite)

            ' UNOS TABLICE PROFILA
            Dim pt, pt0 As Point3d

            ' Reset before the jig runs, so a flag still at 0 afterwards is read as no point
            ' placed, and drawing is skipped.
            IDENTIFIKATOR_ISKOP = 0

            Dim UserDraw5 As New ISkop_DrawJig
            UserDraw5.StartJig()


            If IDENTIFIKATOR_ISKOP = 0 Then
                GoTo Prekid_Iskop
            End If

            Dim L1 As Line


            Dim origin As Point3d
            ' VRATI_TOCKU_ISKOPA supplies the sheet's top-left corner. The table starts 2.5 to the
            ' right of it and 0.5 below, which is the corner of the inner frame drawn later.
            Dim TempPt0 As Point3d = VRATI_TOCKU_ISKOPA

            origin = New Point3d((TempPt0.X + 2.5), TempPt0.Y - 0.5, 0.0)


            ' Sheets form the outer loop and columns the inner one. Each column is 1.5 wide, so 26
            ' columns fill exactly the 39-wide inner frame.
            For i = 1 To br_zaglavlja
                For ii = 0 To 25

                    Dim Naziv_reda As String = ""
                    Dim kon_voda As String = ""
                    Dim san_otpad_voda As String = ""
                    Dim tude_vode As String = ""

                    ' The four header lines sit at 0.35 steps inside a header 1.65 high and are
                    ' centred at 0.75, the middle of the column.
                    Dim pt1 As Point3d = New Point3d(origin.X + 0.75, origin.Y - 0.35, 0.0)
                    Dim pt2 As Point3d = New Point3d(origin.X + 0.75, origin.Y - 0.7, 0.0)
                    Dim pt3 As Point3d = New Point3d(origin.X + 0.75, origin.Y - 1.05, 0.0)
                    Dim pt4 As Point3d = New Point3d(origin.X + 0.75, origin.Y - 1.4, 0.0)

                    ' Column ii takes its four header strings from Lista_Prijevod_Hidraulika
                    ' indexes 373 + 4·ii to 376 + 4·ii; column 2 uses 381 to 384.
                    If ii = 0 Then
                        Naziv_reda = Lista_Prijevod_Hidraulika(373)
                        kon_voda = Lista_Prijevod_Hidraulika(374)
                        san_otpad_voda = Lista_Prijevod_Hidraulika(375)
                        tude_vode = Lista_Prijevod_Hidraulika(376)

                    End If
                    If ii = 1 Then
                        Naziv_reda = Lista_Prijevod_Hidraulika(377)
                        kon_voda = Lista_Prijevod_Hidraulika(378)
                        san_otpad_voda = Lista_Prijevod_Hidraulika(379)
                        tude_vode = Lista_Prijevod_Hidraulika(380)

                    End If
                    If ii = 2 Then
                        Naziv_reda = Lista_Prijevod_Hidraulika(381)
                        kon_voda = Lista_Prijevod_Hidraulika(382)
                        san_otpad_voda = Lista_Prijevod_Hidraulika(383)
                        tude_vode = Lista_Prijevod_Hidraulika(384)

                    End If
                    If ii = 3 Then
                        Naziv_reda = Lista_Prijevod_Hidraulika(385)
                        kon_voda = Lista_Prijevod_Hidraulika(386)
                        san_otpad_voda = Lista_Prijevod_Hidraulika(387)
                        tude_vode = Lista_Prijevod_Hidraulika(388)

                    End If
                    If ii = 4 Then
                        Naziv_reda = Lista_Prijevod_Hidraulika(389)
                        kon_voda = Lista_Prijevod_Hidraulika(390)
                        san_otpad_voda = Lista_Prijevod_Hidraulika(391)
                        tude_vode = Lista_Prijevod_Hidraulika(392)

                    End If
                    If ii = 5 Then
                        Naziv_reda = Lista_Prijevod_Hidraulika(393)
                        kon_voda = Lista_Prijevod_Hidraulika(394)
                        san_otpad_voda = Lista_Prijevod_Hidraulika(395)
                        tude_vode = Lista_Prijevod_Hidraulika(396)

                    End If
                    If ii = 6 Then
                        Naziv_reda = Lista_Prijevod_Hidraulika(397)
                        kon_voda = Lista_Prijevod_Hidraulika(398)
                        san_otpad_voda = Lista_Prijevod_Hidraulika(399)
                        tude_vode = Lista_Prijevod_Hidraulika(400)

                    End If
                    If ii = 7 Then
                        Naziv_reda = Lista_Prijevod_Hidraulika(401)
                        kon_voda = Lista_Prijevod_Hidraulika(402)
                        san_otpad_voda = Lista_Prijevod_Hidraulika(403)
                        tude_vode = Lista_Prijevod_Hidraulika(404)

                    End If
                    If ii = 8 Then
                        Naziv_reda = Lista_Prijevod_Hidraulika(405)
                        kon_voda = Lista_Prijevod_Hidraulika(406)
                        san_otpad_voda = Lista_Prijevod_Hidraulika(407)
                        tude_vode = Lista_Prijevod_Hidraulika(408)

                    End If
                    If ii = 9 Then
                        Naziv_reda = Lista_Prijevod_Hidraulika(409)
                        kon_voda = Lista_Prijevod_Hidraulika(410)
                        san_otpad_voda = Lista_Prijevod_Hidraulika(411)
                        tude_vode = Lista_Prijevod_Hidraulika(412)

                    End If
                    If ii = 10 Then
                        Naziv_reda = Lista_Prijevod_Hidraulika(413)
                        kon_voda = Lista_Prijevod_Hidraulika(414)
                        san_otpad_voda = Lista_Prijevod_Hidraulika(415)
                        tude_vode = Lista_Prijevod_Hidraulika(416)

                    End If
                    If ii = 11 Then
                        Naziv_reda = Lista_Prijevod_Hidraulika(417)
                        kon_voda = Lista_Prijevod_Hidraulika(418)
                        san_otpad_voda = Lista_Prijevod_Hidraulika(419)
                        tude_vode = Lista_Prijevod_Hidraulika(420)

                    End If
                    If ii = 12 Then
                        Naziv_reda = Lista_Prijevod_Hidraulika(421)
                        kon_voda = Lista_Prijevod_Hidraulika(422)
                        san_otpad_voda = Lista_Prijevod_Hidraulika(423)
                        tude_vode = Lista_Prijevod_Hidraulika(424)

                    End If
                    If ii = 13 Then
                        Naziv_reda = Lista_Prijevod_Hidraulika(425)
                        kon_voda = Lista_Prijevod_Hidraulika(426)
                        san_otpad_voda = Lista_Prijevod_Hidraulika(427)
                        tude_vode = Lista_Prijevod_Hidraulika(428)

                    End If
                    If ii = 14 Then
                        Naziv_reda = Lista_Prijevod_Hidraulika(429)
                        kon_voda = Lista_Prijevod_Hidraulika(430)
                        san_otpad_voda = Lista_Prijevod_Hidraulika(431)
                        tude_vode = Lista_Prijevod_Hidraulika(432)

                    End If
                    If ii = 15 Then
                        Naziv_reda = Lista_Prijevod_Hidraulika(433)
                        kon_voda = Lista_Prijevod_Hidraulika(434)
                        san_otpad_voda = Lista_Prijevod_Hidraulika(435)
                        tude_vode = Lista_Prijevod_Hidraulika(436)

                    End If
                    If ii = 16 Then
                        Naziv_reda = Lista_Prijevod_Hidraulika(437)
                        kon_voda = Lista_Prijevod_Hidraulika(438)
                        san_otpad_voda = Lista_Prijevod_Hidraulika(439)
                        tude_vode = Lista_Prijevod_Hidraulika(440)

                    End If
                    If ii = 17 Then
                        Naziv_reda = Lista_Prijevod_Hidraulika(441)
                        kon_voda = Lista_Prijevod_Hidraulika(442)
                        san_otpad_voda = Lista_Prijevod_Hidraulika(443)
                        tude_vode = Lista_Prijevod_Hidraulika(444)

                    End If
                    If ii = 18 Then
                        Naziv_reda = Lista_Prijevod_Hidraulika(445)
                        kon_voda = Lista_Prijevod_Hidraulika(446)
                        san_otpad_voda = Lista_Prijevod_Hidraulika(447)
                        tude_vode = Lista_Prijevod_Hidraulika(448)

                    End If
                    If ii = 19 Then
                        Naziv_reda = Lista_Prijevod_Hidraulika(449)
                        kon_voda = Lista_Prijevod_Hidraulika(450)
                        san_otpad_voda = Lista_Prijevod_Hidraulika(451)
                        tude_vode = Lista_Prijevod_Hidraulika(452)

                    End If
                    If ii = 20 Then
                        Naziv_reda = Lista_Prijevod_Hidraulika(453)
                        kon_voda = Lista_Prijevod_Hidraulika(454)
                        san_otpad_voda = Lista_Prijevod_Hidraulika(455)
                        tude_vode = Lista_Prijevod_Hidraulika(456)

                    End If
                    If ii = 21 Then
                        Naziv_reda = Lista_Prijevod_Hidraulika(457)
                        kon_voda = Lista_Prijevod_Hidraulika(458)
                        san_otpad_voda = Lista_Prijevod_Hidraulika(459)
                        tude_vode = Lista_Prijevod_Hidraulika(460)

                    End If
                    If ii = 22 Then
                        Naziv_reda = Lista_Prijevod_Hidraulika(461)
                        kon_voda = Lista_Prijevod_Hidraulika(462)
                        san_otpad_voda = Lista_Prijevod_Hidraulika(463)
                        tude_vode = Lista_Prijevod_Hidraulika(464)

                    End If
                    If ii = 23 Then
                        Naziv_reda = Lista_Prijevod_Hidraulika(465)
                        kon_voda = Lista_Prijevod_Hidraulika(466)
                        san_otpad_voda = Lista_Prijevod_Hidraulika(467)
                        tude_vode = Lista_Prijevod_Hidraulika(468)

                    End If
                    If ii = 24 Then
                        Naziv_reda = Lista_Prijevod_Hidraulika(469)
                        kon_voda = Lista_Prijevod_Hidraulika(470)
                        san_otpad_voda = Lista_Prijevod_Hidraulika(471)
                        tude_vode = Lista_Prijevod_Hidraulika(472)

                    End If
                    If ii = 25 Then
                        Naziv_reda = Lista_Prijevod_Hidraulika(473)
                        kon_voda = Lista_Prijevod_Hidraulika(474)
                        san_otpad_voda = Lista_Prijevod_Hidraulika(475)
                        tude_vode = Lista_Prijevod_Hidraulika(476)

                    End If


                    ' An empty header string draws no text, so a column can have fewer than four
                    ' header lines.
                    If Naziv_reda <> "" Then

                        Dim acText As New DBText

                        acText.SetDatabaseDefaults(acCurDb)

                        acText.HorizontalMode = TextHorizontalMode.TextCenter
                        acText.VerticalMode = TextVerticalMode.TextVerticalMid
                        acText.AlignmentPoint = pt1
                        acText.Rotation = 0.0
                        acText.Height = 0.2
                        acText.WidthFactor = 0.7
                        acText.TextString = Naziv_reda.ToString()
                        btr.AppendEntity(acText)
                        acTrans.AddNewlyCreatedDBObject(acText, True)

                    End If

                    If kon_voda <> "" Then

                        Dim acText As New DBText

                        acText.SetDatabaseDefaults(acCurDb)

                        acText.HorizontalMode = TextHorizontalMode.TextCenter
                        acText.VerticalMode = TextVerticalMode.TextVerticalMid
                        acText.AlignmentPoint = pt2
                        acText.Rotation = 0.0
                        acText.Height = 0.2
                        acText.WidthFactor = 0.7
                        acText.TextString = kon_voda.ToString()
                        btr.AppendEntity(acText)
                        acTrans.AddNewlyCreatedDBObject(acText, True)

                    End If

                    If san_otpad_voda <> "" Then

                        Dim acText As New DBText

                        acText.SetDatabaseDefaults(acCurDb)

                        acText.HorizontalMode = TextHorizontalMode.TextCenter
                        acText.VerticalMode = TextVerticalMode.TextVerticalMid
                        acText.AlignmentPoint = pt3
                        acText.Rotation = 0.0
                        acText.Height = 0.2
                        acText.WidthFactor = 0.7
                        acText.TextString = san_otpad_voda.ToString()
                        btr.AppendEntity(acText)
                        acTrans.AddNewlyCreatedDBObject(acText, True)
                    End If

                    If tude_vode <> "" Then

                        Dim acText As New DBText

                        acText.SetDatabaseDefaults(acCurDb)

                        acText.HorizontalMode = TextHorizontalMode.TextCenter
                        acText.VerticalMode = TextVerticalMode.TextVerticalMid
                        acText.AlignmentPoint = pt4
                        acText.Rotation = 0.0
                        acText.Height = 0.2
                        acText.WidthFactor = 0.7
                        acText.TextString = tude_vode.ToString()

                        btr.AppendEntity(acText)
                        acTrans.AddNewlyCreatedDBObject(acText, True)

                    End If

                    ' The angle 4.71238898 is 3π/2 radians. Together with angle 0, it gives the
                    ' header box 1.5 wide and 1.65 tall.
                    pt0 = PolarPoint(origin, 0, 1.5)
                    L1 = New Line(origin, pt0)
                    L1.SetDatabaseDefaults(acCurDb)
                    L1.Visible = True
                    btr.AppendEntity(L1)
                    acTrans.AddNewlyCreatedDBObject(L1, True)


                    pt = PolarPoint(origin, 4.71238898, 1.65)
                    L1 = New Line(origin, pt)
                    L1.SetDatabaseDefaults(acCurDb)
                    L1.Visible = True
                    btr.AppendEntity(L1)
                    acTrans.AddNewlyCreatedDBObject(L1, True)


                    Dim pt5 As Point3d = PolarPoint(pt0, 4.71238898, 1.65)
                    L1 = New Line(pt0, pt5)
                    L1.SetDatabaseDefaults(acCurDb)
                    L1.Visible = True
                    btr.AppendEntity(L1)
                    acTrans.AddNewlyCreatedDBObject(L1, True)


                    L1 = New Line(pt, pt5)
                    L1.SetDatabaseDefaults(acCurDb)
                    L1.Visible = True
                    btr.AppendEntity(L1)
                    acTrans.AddNewlyCreatedDBObject(L1, True)

                    Dim pt6 As Point3d = New Point3d(pt5.X, pt5.Y, 0.0)
                    Dim pt7 As Point3d = New Point3d(pt.X, pt.Y, 0.0)

                    ' Sheet i shows grid rows 35·(i − 1) to 35·(i − 1) + 34: on sheet 2, i1 = 0 is
                    ' grid row 35. The loop stops at the first row past br_linija.
                    For i1 = 0 To 34
                        Dim ii1 As Integer = i1 + 35 * i - 35
                        If ii1 > br_linija Then
                            Exit For
                        End If

                        ' Each data row is 0.7 tall. pt6 and pt7 carry the bottom corners of the
                        ' previous row, so the rows stack without gaps.
                        Dim ptA As Point3d = PolarPoint(pt6, 4.71238898, 0.7)
                        Dim ptB As Point3d = PolarPoint(pt7, 4.71238898, 0.7)

                        L1 = New Line(ptA, pt5)
                        L1.SetDatabaseDefaults(acCurDb)
                        L1.Visible = True
                        btr.AppendEntity(L1)
                        acTrans.AddNewlyCreatedDBObject(L1, True)


                        L1 = New Line(ptB, pt)
                        L1.SetDatabaseDefaults(acCurDb)
                        L1.Visible = True
                        btr.AppendEntity(L1)
                        acTrans.AddNewlyCreatedDBObject(L1, True)


                        L1 = New Line(ptB, ptA)
                        L1.SetDatabaseDefaults(acCurDb)
                        L1.Visible = True
                        btr.AppendEntity(L1)
                        acTrans.AddNewlyCreatedDBObject(L1, True)

                        ' The text goes in the middle of the row. For i1 = 2 its Y is origin.Y −
                        ' 1.65 − 0.35 − 1.4 = origin.Y − 3.4.
                        Dim ptC As Point3d = New Point3d(origin.X + 0.75, origin.Y - 1.65 - 0.35 - (i1 * 0.7), 0.0)

                        ' An empty cell gets its outline but no text. Jumping to Pauza1 still
                        ' moves pt6 and pt7 down, so the next row lines up.
                        If DataGridView1.Rows(ii1).Cells(ii).Value = Nothing Then
                            GoTo Pauza1
                        End If

                        Dim VrijednostStra As String = DataGridView1.Rows(ii1).Cells(ii).Value.ToString()

                        Dim acText As New DBText
                        acText.SetDatabaseDefaults(acCurDb)
                        acText.HorizontalMode = TextHorizontalMode.TextCenter
                        acText.VerticalMode = TextVerticalMode.TextVerticalMid
                        acText.AlignmentPoint = ptC
                        acText.Rotation = 0.0
                        acText.Height = 0.2
                        acText.WidthFactor = 0.8
                        acText.TextString = VrijednostStra

                        ' Colours are applied in order and the last one wins. Total rows get index
                        ' 11, column 20 always gets 3 (even on a total row), and column 25 gets 1
                        ' when the velocity lies outside H_min_brzina to H_max_brzina.
                        If DataGridView1.Rows(ii1).Cells(0).Value = Lista_Prijevod_Hidraulika(98) Then
                            acText.ColorIndex = 11
                        End If

                        If ii = 20 Then
                            acText.ColorIndex = 3
                        End If

                        If ii = 25 Then
                            If DataGridView1.Rows(ii1).Cells(ii).Value < H_min_brzina Or DataGridView1.Rows(ii1).Cells(ii).Value > H_max_brzina Then
                                acText.ColorIndex = 1
                            End If
                        End If

                        btr.AppendEntity(acText)
                        acTrans.AddNewlyCreatedDBObject(acText, True)
Pauza1:
                        pt6 = New Point3d(ptA.X, ptA.Y, 0.0)
                        pt7 = New Point3d(ptB.X, ptB.Y, 0.0)

                    Next

                    ' The next column starts at the top-right corner of this one.
                    origin = New Point3d(pt0.X, pt0.Y, 0.0)

                    ' After column 25 the sheet is complete. The next table moves 42 to the right,
                    ' and this sheet gets an outer frame of 42 × 29.7 at the base point plus 42·(i
                    ' − 1), with an inner frame of 39 × 28.7 offset by (2.5, −0.5).
                    If ii = 25 Then

                        origin = New Point3d(TempPt0.X + 2.5 + (42 * i), TempPt0.Y - 0.5, 0.0)

                        Dim TempPt1 As Point3d = New Point3d(TempPt0.X + (42 * i) - 42, TempPt0.Y, 0.0)
                        Dim TempPt2 As Point3d = PolarPoint(TempPt1, (0), 42)

                        L1 = New Line(TempPt1, TempPt2)
                        L1.SetDatabaseDefaults(acCurDb)
                        L1.Visible = True
                        btr.AppendEntity(L1)
                        acTrans.AddNewlyCreatedDBObject(L1, True)


                        Dim TempPt3 As Point3d = PolarPoint(TempPt1, 4.71238898, 29.7)
                        L1 = New Line(TempPt1, TempPt3)
                        L1.SetDatabaseDefaults(acCurDb)
                        L1.Visible = True
                        btr.AppendEntity(L1)
                        acTrans.AddNewlyCreatedDBObject(L1, True)

                        Dim TempPt5 As Point3d = PolarPoint(TempPt3, (0), 42)
                        L1 = New Line(TempPt5, TempPt3)
                        L1.SetDatabaseDefaults(acCurDb)
                        L1.Visible = True
                        btr.AppendEntity(L1)
                        acTrans.AddNewlyCreatedDBObject(L1, True)

                        L1 = New Line(TempPt5, TempPt2)
                        L1.SetDatabaseDefaults(acCurDb)
                        L1.Visible = True
                        btr.AppendEntity(L1)
                        acTrans.AddNewlyCreatedDBObject(L1, True)

                        'Naslov
                        Dim TempPt6 As Point3d = New Point3d(TempPt1.X + 2.5, TempPt1.Y - 0.5, 0.0)
                        Dim TempPt7 As Point3d = PolarPoint(TempPt6, (0), 39)

                        L1 = New Line(TempPt6, TempPt7)
                        L1.SetDatabaseDefaults(acCurDb)
                        L1.Visible = True
                        btr.AppendEntity(L1)
                        acTrans.AddNewlyCreatedDBObject(L1, True)

                        Dim TempPt8 As Point3d = PolarPoint(TempPt6, 4.71238898, 28.7)
                        L1 = New Line(TempPt6, TempPt8)
                        L1.SetDatabaseDefaults(acCurDb)
                        L1.Visible = True
                        btr.AppendEntity(L1)
                        acTrans.AddNewlyCreatedDBObject(L1, True)

                        Dim TempPt10 As Point3d = PolarPoint(TempPt8, (0), 39)
                        L1 = New Line(TempPt10, TempPt8)
                        L1.SetDatabaseDefaults(acCurDb)
                        L1.Visible = True
                        btr.AppendEntity(L1)
                        acTrans.AddNewlyCreatedDBObject(L1, True)

                        L1 = New Line(TempPt10, TempPt7)
                        L1.SetDatabaseDefaults(acCurDb)
                        L1.Visible = True
                        btr.AppendEntity(L1)
                        acTrans.AddNewlyCreatedDBObject(L1, True)

                        ' Three texts sit on the bottom edge of the inner frame: string 231
                        ' centred at 21, the sheet number right-aligned at 38 and string 233
                        ' left-aligned at 1.
                        Dim TempPt11 As Point3d = PolarPoint(TempPt8, (0), 21)
                        Dim acText As New DBText
                        acText.SetDatabaseDefaults(acCurDb)
                        acText.HorizontalMode = TextHorizontalMode.TextCenter
                        acText.VerticalMode = TextVerticalMode.TextBottom
                        acText.AlignmentPoint = TempPt11
                        acText.Height = 0.2
                        acText.WidthFactor = 0.8
                        acText.TextString = Lista_Prijevod_Hidraulika(231)
                        btr.AppendEntity(acText)
                        acTrans.AddNewlyCreatedDBObject(acText, True)

                        Dim TempPt12 As Point3d = PolarPoint(TempPt8, (0), 38)
                        Dim acText1 As New DBText
                        acText1.SetDatabaseDefaults(acCurDb)
                        acText1.HorizontalMode = TextHorizontalMode.TextRight
                        acText1.VerticalMode = TextVerticalMode.TextBottom
                        acText1.AlignmentPoint = TempPt12
                        acText1.Height = 0.2
                        acText1.WidthFactor = 0.8
                        ' Shows the page as "i / n", for example the second of three sheets as "2
                        ' / 3".
                        acText1.TextString = (Lista_Prijevod_Hidraulika(232) & CStr(i) & " / " & CStr(br_zaglavlja))
                        btr.AppendEntity(acText1)
                        acTrans.AddNewlyCreatedDBObject(acText1, True)

                        Dim TempPt13 As Point3d = PolarPoint(TempPt8, (0), 1)
                        Dim acText2 As New DBText
                        acText2.SetDatabaseDefaults(acCurDb)
                        acText2.HorizontalMode = TextHorizontalMode.TextLeft
                        acText2.VerticalMode = TextVerticalMode.TextBottom
                        acText2.AlignmentPoint = TempPt13
                        acText2.Height = 0.2
                        acText2.WidthFactor = 0.8
                        acText2.TextString = (Lista_Prijevod_Hidraulika(233))
                        btr.AppendEntity(acText2)
                        acTrans.AddNewlyCreatedDBObject(acText2, True)

                    End If

                Next

            Next

            ' The single Commit makes every sheet of this click appear together.
            acTrans.Commit()
            acTrans.Dispose()
        End Using

Prekid_Iskop:

        ' Reached both after drawing and after a cancelled jig.
        Me.Close()


    End Sub

    ''' <summary>
    ''' Pushes the sizes from the grid back into the drawing in two transactions. The first rewrites
    ''' the extended data of pipe lines and updates their longitudinal data through a helper. The
    ''' second rewrites "DN" labels. The form is hidden while this runs.
    ''' </summary>
    Private Sub Button3_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button3.Click

        Me.Hide()
        ' prebroji broj blokova-ocistiti tablicu
        Dim Nis11 As String = "0"
        ' Nis1 to Nis30 hold extended-data positions 1 to 30, where position 0 is the application
        ' name. They are declared once for all entities, so an entity with fewer entries keeps the
        ' previous entity's values in the higher positions.
        Dim Nis1 As String = "0"
        Dim Nis2 As String = "0"
        Dim Nis3 As String = "0"
        Dim Nis4 As String = "0"
        Dim Nis5 As String = "0"
        Dim Nis6 As String = "0"
        Dim Nis7 As String = "0"
        Dim Nis8 As String = "0"
        Dim Nis9 As String = "0"
        Dim Nis10 As String = "0"
        Dim Nis12 As String = "0"
        Dim Nis13 As String = "0"
        Dim Nis14 As String = "0"
        Dim Nis15 As String = "0"
        Dim Nis16 As String = "0"
        Dim Nis17 As String = "0"
        Dim Nis18 As String = "0"
        Dim Nis19 As String = "0"
        Dim Nis20 As String = "0"
        Dim Nis21 As String = "0"
        Dim Nis22 As String = "0"
        Dim Nis23 As String = "0"
        Dim Nis24 As String = "0"
        Dim Nis25 As String = "0"
        Dim Nis26 As String = "0"
        Dim Nis27 As String = "0"
        Dim Nis28 As String = "0"
        Dim Nis29 As String = "0"
        Dim Nis30 As String = "0"

        Dim acDoc As Autodesk.AutoCAD.ApplicationServices.Document = Autodesk.AutoCAD.ApplicationServices.Application.DocumentManager.MdiActiveDocument
        Dim db As Autodesk.AutoCAD.DatabaseServices.Database = acDoc.Database


        Using tr As Transaction = db.TransactionManager.StartTransaction()
            ' uzmi ca blokova
            Dim oIdSelectionSet As ObjectIdCollection = New ObjectIdCollection
            ' SelectAll with this filter picks every LINE carrying "ESScad" extended data, without
            ' prompting the user.
            Dim oTypedValue(1) As TypedValue
            oTypedValue.SetValue(New TypedValue(DxfCode.Start, "LINE"), 0)
            oTypedValue.SetValue(New TypedValue(DxfCode.ExtendedDataRegAppName, "ESScad"), 1)
            Dim oSelectionFilter As New Autodesk.AutoCAD.EditorInput.SelectionFilter(oTypedValue)
            Dim oEditor As Autodesk.AutoCAD.EditorInput.Editor = Autodesk.AutoCAD.ApplicationServices.Core.Application.DocumentManager.MdiActiveDocument.Editor
            Dim oPromptSelectionResult As Autodesk.AutoCAD.EditorInput.PromptSelectionResult = oEditor.SelectAll(oSelectionFilter)

            If oPromptSelectionResult.Status = Autodesk.AutoCAD.EditorInput.PromptStatus.OK Then
                Dim oSelectionSet As Autodesk.AutoCAD.EditorInput.SelectionSet = oPromptSelectionResult.Value
                oIdSelectionSet = New ObjectIdCollection(oSelectionSet.GetObjectIds)
                For Each acObjectId In oIdSelectionSet

                    ' Open the selected object for write
                    Dim acEnt As Entity = tr.GetObject(acObjectId, OpenMode.ForWrite)

                    ' AutoCAD accepts extended data only under a registered application name, so
                    ' "ESScad" is registered if it is missing.
                    Dim oRegAppTable As RegAppTable = _
                            tr.GetObject(db.RegAppTableId, OpenMode.ForRead)

                    If Not oRegAppTable.Has("ESScad") Then
                        oRegAppTable.UpgradeOpen()
                        Dim oRegAppTableRecord As RegAppTableRecord = _
                                New RegAppTableRecord
                        oRegAppTableRecord.Name = "ESScad"
                        oRegAppTable.Add(oRegAppTableRecord)
                        tr.AddNewlyCreatedDBObject(oRegAppTableRecord, True)
                    End If

                    ' Check if it's a line
                    If TypeOf (acEnt) Is Line Then
                        ' Cast the entity to a line
                        Dim acLin As Line = acEnt
                        Dim Link1 As Integer = 0
                        ' prebroji podatke

                        Dim oResultBuffer As ResultBuffer = acEnt.GetXDataForApplication("ESScad")
                        ' Leaves at once. The transaction is disposed without Commit, so nothing
                        ' this pass changed is kept, and the Me.Show at the end is not reached.
                        If oResultBuffer Is Nothing Then
                            oRegAppTable.Dispose()
                            tr.Dispose()
                            Exit Sub
                        End If

                        Dim oResultBufferEnumerator As ResultBufferEnumerator = _
                            oResultBuffer.GetEnumerator()

                        ' Values are read purely by position: Link1 counts entries, and entry n
                        ' goes into Nisn.
                        While oResultBufferEnumerator.MoveNext()
                            Dim oTypedValue1 As TypedValue = _
                                oResultBufferEnumerator.Current

                            If Link1 = 1 Then Nis1 = oTypedValue1.Value.ToString
                            If Link1 = 2 Then Nis2 = oTypedValue1.Value.ToString
                            If Link1 = 3 Then Nis3 = oTypedValue1.Value.ToString
                            If Link1 = 4 Then Nis4 = oTypedValue1.Value.ToString
                            If Link1 = 5 Then Nis5 = oTypedValue1.Value.ToString
                            If Link1 = 6 Then Nis6 = oTypedValue1.Value.ToString
                            If Link1 = 7 Then Nis7 = oTypedValue1.Value.ToString
                            If Link1 = 8 Then Nis8 = oTypedValue1.Value.ToString
                            If Link1 = 9 Then Nis9 = oTypedValue1.Value.ToString
                            If Link1 = 10 Then Nis10 = oTypedValue1.Value.ToString

                            If Link1 = 11 Then Nis11 = oTypedValue1.Value.ToString

                            If Link1 = 12 Then Nis12 = oTypedValue1.Value.ToString
                            If Link1 = 13 Then Nis13 = oTypedValue1.Value.ToString
                            If Link1 = 14 Then Nis14 = oTypedValue1.Value.ToString
                            If Link1 = 15 Then Nis15 = oTypedValue1.Value.ToString
                            If Link1 = 16 Then Nis16 = oTypedValue1.Value.ToString

                            If Link1 = 17 Then Nis17 = oTypedValue1.Value.ToString
                            If Link1 = 18 Then Nis18 = oTypedValue1.Value.ToString
                            If Link1 = 19 Then Nis19 = oTypedValue1.Value.ToString
                            If Link1 = 20 Then Nis20 = oTypedValue1.Value.ToString
                            If Link1 = 21 Then Nis21 = oTypedValue1.Value.ToString
                            If Link1 = 22 Then Nis22 = oTypedValue1.Value.ToString
                            If Link1 = 23 Then Nis23 = oTypedValue1.Value.ToString
                            If Link1 = 24 Then Nis24 = oTypedValue1.Value.ToString
                            If Link1 = 25 Then Nis25 = oTypedValue1.Value.ToString
                            If Link1 = 26 Then Nis26 = oTypedValue1.Value.ToString
                            If Link1 = 27 Then Nis27 = oTypedValue1.Value.ToString
                            If Link1 = 28 Then Nis28 = oTypedValue1.Value.ToString
                            If Link1 = 29 Then Nis29 = oTypedValue1.Value.ToString
                            If Link1 = 30 Then Nis30 = oTypedValue1.Value.ToString

                            Link1 = Link1 + 1
                        End While

                        ' The same separator switch as in Form2_Load, applied to Nis2 to Nis30.
                        ' Nis1 is left alone because it is the pipe id, compared exactly with
                        ' Lista_Oib_cijevi_f2. Under a "," culture "235.4" becomes "235,4".
                        Dim decimalni1 As Double = 0.6
                        If Mid(decimalni1.ToString, 2, 1) = "." Then
                            Nis2 = Nis2.Replace(",", ".")
                            Nis3 = Nis3.Replace(",", ".")
                            Nis4 = Nis4.Replace(",", ".")
                            Nis5 = Nis5.Replace(",", ".")
                            Nis6 = Nis6.Replace(",", ".")
                            Nis7 = Nis7.Replace(",", ".")
                            Nis8 = Nis8.Replace(",", ".")
                            Nis9 = Nis9.Replace(",", ".")
                            Nis10 = Nis10.Replace(",", ".")
                            Nis11 = Nis11.Replace(",", ".")
                            Nis12 = Nis12.Replace(",", ".")
                            Nis13 = Nis13.Replace(",", ".")
                            Nis14 = Nis14.Replace(",", ".")
                            Nis15 = Nis15.Replace(",", ".")
                            Nis16 = Nis16.Replace(",", ".")
                            Nis17 = Nis17.Replace(",", ".")
                            Nis18 = Nis18.Replace(",", ".")
                            Nis19 = Nis19.Replace(",", ".")
                            Nis20 = Nis20.Replace(",", ".")
                            Nis21 = Nis21.Replace(",", ".")
                            Nis22 = Nis22.Replace(",", ".")
                            Nis23 = Nis23.Replace(",", ".")
                            Nis24 = Nis24.Replace(",", ".")
                            Nis25 = Nis25.Replace(",", ".")
                            Nis26 = Nis26.Replace(",", ".")
                            Nis27 = Nis27.Replace(",", ".")
                            Nis28 = Nis28.Replace(",", ".")
                            Nis29 = Nis29.Replace(",", ".")
                            Nis30 = Nis30.Replace(",", ".")

                        End If

                        If Mid(decimalni1.ToString, 2, 1) = "," Then
                            Nis2 = Nis2.Replace(".", ",")
                            Nis3 = Nis3.Replace(".", ",")
                            Nis4 = Nis4.Replace(".", ",")
                            Nis5 = Nis5.Replace(".", ",")
                            Nis6 = Nis6.Replace(".", ",")
                            Nis7 = Nis7.Replace(".", ",")
                            Nis8 = Nis8.Replace(".", ",")
                            Nis9 = Nis9.Replace(".", ",")
                            Nis10 = Nis10.Replace(".", ",")
                            Nis11 = Nis11.Replace(".", ",")
                            Nis12 = Nis12.Replace(".", ",")
                            Nis13 = Nis13.Replace(".", ",")
                            Nis14 = Nis14.Replace(".", ",")
                            Nis15 = Nis15.Replace(".", ",")
                            Nis16 = Nis16.Replace(".", ",")
                            Nis17 = Nis17.Replace(".", ",")
                            Nis18 = Nis18.Replace(".", ",")
                            Nis19 = Nis19.Replace(".", ",")
                            Nis20 = Nis20.Replace(".", ",")
                            Nis21 = Nis21.Replace(".", ",")
                            Nis22 = Nis22.Replace(".", ",")
                            Nis23 = Nis23.Replace(".", ",")
                            Nis24 = Nis24.Replace(".", ",")
                            Nis25 = Nis25.Replace(".", ",")
                            Nis26 = Nis26.Replace(".", ",")
                            Nis27 = Nis27.Replace(".", ",")
                            Nis28 = Nis28.Replace(".", ",")
                            Nis29 = Nis29.Replace(".", ",")
                            Nis30 = Nis30.Replace(".", ",")

                        End If

                        ' Position 2 marks pipe lines. Only grid rows with a size in column 17 and
                        ' the same pipe id in the parallel list are used.
                        If Nis2 = "CIJEV" Then
                            ' upisi podatke o promjeni dimenzije cijevi
                            For j1 = 0 To DataGridView1.Rows.Count - 1
                                If DataGridView1.Rows(j1).Cells(17).Value <> "" Then
                                    If Nis1 = Lista_Oib_cijevi_f2(j1) Then


                                        ' Position 5 gets the size the drawing uses: column 17 for
                                        ' "ID" pipes, or column 17 plus two walls for "OD" pipes.
                                        ' For example, 188.2 + 2 × 5.9 = 200.
                                        If Lista_ID_OD_cijevi_f2(j1) = "ID" Then
                                            Nis5 = DataGridView1.Rows(j1).Cells(17).Value
                                        Else
                                            Nis5 = (CDbl(DataGridView1.Rows(j1).Cells(17).Value) + 2 * CDbl(Lista_debljina_stjenke_f2(j1))).ToString
                                        End If

                                        ' The whole "ESScad" group is rewritten. Positions 1 to 28
                                        ' are kept as read, with the new Nis5; position 29 gets
                                        ' the wall thickness and position 30 the ID/OD flag from
                                        ' the row, so a later read finds them there.
                                        Dim xdatalist4444 As ResultBuffer = New ResultBuffer(New TypedValue(1001, "ESScad"), New TypedValue(1000, Nis1), New TypedValue(1000, Nis2), New TypedValue(1000, Nis3), New TypedValue(1000, Nis4), New TypedValue(1000, Nis5), New TypedValue(1000, Nis6), New TypedValue(1000, Nis7), New TypedValue(1000, Nis8), New TypedValue(1000, Nis9), New TypedValue(1000, Nis10), New TypedValue(1000, Nis11), New TypedValue(1000, Nis12), New TypedValue(1000, Nis13), New TypedValue(1000, Nis14), New TypedValue(1000, Nis15), New TypedValue(1000, Nis16), New TypedValue(1000, Nis17), New TypedValue(1000, Nis18), New TypedValue(1000, Nis19), New TypedValue(1000, Nis20), New TypedValue(1000, Nis21), New TypedValue(1000, Nis22), New TypedValue(1000, Nis23), New TypedValue(1000, Nis24), New TypedValue(1000, Nis25), New TypedValue(1000, Nis26), New TypedValue(1000, Nis27), New TypedValue(1000, Nis28), New TypedValue(1000, Lista_debljina_stjenke_f2(j1)), New TypedValue(1000, Lista_ID_OD_cijevi_f2(j1)))
                                        acLin.XData = xdatalist4444

                                        Dim oRegAppTable4444 As RegAppTable = _
                                          tr.GetObject(db.RegAppTableId, OpenMode.ForRead)

                                        ' A second application named after the pipe id is
                                        ' registered if missing and written with just the id.
                                        ' Setting XData replaces only the groups of the
                                        ' applications in the new buffer, so the "ESScad" group
                                        ' written just before stays.
                                        If Not oRegAppTable4444.Has(Nis1) Then
                                            oRegAppTable4444.UpgradeOpen()
                                            Dim oRegAppTableRecord4444 As RegAppTableRecord = _
                                                New RegAppTableRecord
                                            oRegAppTableRecord4444.Name = Nis1
                                            oRegAppTable4444.Add(oRegAppTableRecord4444)
                                            tr.AddNewlyCreatedDBObject(oRegAppTableRecord4444, True)
                                        End If
                                        Dim xdatalist444444 As ResultBuffer = New ResultBuffer(New TypedValue(1001, Nis1), New TypedValue(1000, Nis1))
                                        acLin.XData = xdatalist444444

                                        ' Passes the pipe id, its layer, the new size, the ID/OD
                                        ' flag and the wall thickness on, so
                                        ' PROMJENA_DIMENZIJE_CIJEVI_U_UZDUZNOM_PRESJEKU can update
                                        ' the related drawing content.
                                        PROMJENA_DIMENZIJE_CIJEVI_U_UZDUZNOM_PRESJEKU(Nis1, acLin.Layer, Nis5, Lista_ID_OD_cijevi_f2(j1), Lista_debljina_stjenke_f2(j1))

                                    End If
                                End If
                            Next

                        End If

                    End If
                Next
            End If


            ' The line changes are committed before the label pass opens its own transaction.
            tr.Commit()
            tr.Dispose()
        End Using


        Using tr As Transaction = db.TransactionManager.StartTransaction()

            Dim bt As BlockTable = tr.GetObject(db.BlockTableId, OpenMode.ForRead)

            Dim oRegAppTable1 As RegAppTable = _
            tr.GetObject(db.RegAppTableId, OpenMode.ForRead)

            If Not oRegAppTable1.Has("ESScad") Then
                oRegAppTable1.UpgradeOpen()
                Dim oRegAppTableRecord2 As RegAppTableRecord = _
                    New RegAppTableRecord
                oRegAppTableRecord2.Name = "ESScad"
                oRegAppTable1.Add(oRegAppTableRecord2)
                tr.AddNewlyCreatedDBObject(oRegAppTableRecord2, True)
            End If

            Dim oIdSelectionSet1 As ObjectIdCollection = New ObjectIdCollection
            Dim oTypedValue4 As TypedValue() = New TypedValue(4) {}


            ' The filter reads as (LINE or "Text,") and "ESScad" extended data. For DxfCode.Start,
            ' "Text," is a comma-separated list of entity type names.
            oTypedValue4.SetValue(New TypedValue(DxfCode.Operator, "<or"), 0)
            oTypedValue4.SetValue(New TypedValue(DxfCode.Start, "LINE"), 1)
            oTypedValue4.SetValue(New TypedValue(DxfCode.Start, "Text,"), 2)
            oTypedValue4.SetValue(New TypedValue(DxfCode.Operator, "or>"), 3)
            oTypedValue4.SetValue(New TypedValue(DxfCode.ExtendedDataRegAppName, "ESScad"), 4)
            Dim oSelectionFilter1 As New Autodesk.AutoCAD.EditorInput.SelectionFilter(oTypedValue4)
            Dim oEditor1 As Autodesk.AutoCAD.EditorInput.Editor = Autodesk.AutoCAD.ApplicationServices.Core.Application.DocumentManager.MdiActiveDocument.Editor
            Dim oPromptSelectionResult1 As Autodesk.AutoCAD.EditorInput.PromptSelectionResult = oEditor1.SelectAll(oSelectionFilter1)

            If oPromptSelectionResult1.Status = Autodesk.AutoCAD.EditorInput.PromptStatus.OK Then
                Dim oSelectionSet1 As Autodesk.AutoCAD.EditorInput.SelectionSet = oPromptSelectionResult1.Value
                oIdSelectionSet1 = New ObjectIdCollection(oSelectionSet1.GetObjectIds)

                For Each acObjectId1 In oIdSelectionSet1

                    Dim Linkssss1 As Integer = 0
                    ' Open the selected object for write
                    Dim acEnt As Entity = tr.GetObject(acObjectId1, OpenMode.ForWrite)

                    ' The same early exit as in the first pass: no Commit and no Me.Show.
                    Dim xdata As ResultBuffer = acEnt.GetXDataForApplication("ESScad")
                    If xdata Is Nothing Then
                        oRegAppTable1.Dispose()
                        tr.Dispose()
                        Exit Sub
                    End If
                    Dim xdataEnumerator As ResultBufferEnumerator = _
                    xdata.GetEnumerator()


                    While xdataEnumerator.MoveNext()
                        Dim xdTypedValue As TypedValue = _
                             xdataEnumerator.Current
                        If Linkssss1 = 1 Then Nis1 = xdTypedValue.Value.ToString
                        If Linkssss1 = 2 Then Nis2 = xdTypedValue.Value.ToString
                        If Linkssss1 = 3 Then Nis3 = xdTypedValue.Value.ToString
                        If Linkssss1 = 4 Then Nis4 = xdTypedValue.Value.ToString
                        If Linkssss1 = 5 Then Nis5 = xdTypedValue.Value.ToString
                        If Linkssss1 = 6 Then Nis6 = xdTypedValue.Value.ToString
                        If Linkssss1 = 7 Then Nis7 = xdTypedValue.Value.ToString
                        If Linkssss1 = 8 Then Nis8 = xdTypedValue.Value.ToString
                        If Linkssss1 = 9 Then Nis9 = xdTypedValue.Value.ToString
                        If Linkssss1 = 10 Then Nis10 = xdTypedValue.Value.ToString

                        If Linkssss1 = 11 Then Nis11 = xdTypedValue.Value.ToString

                        If Linkssss1 = 12 Then Nis12 = xdTypedValue.Value.ToString
                        If Linkssss1 = 13 Then Nis13 = xdTypedValue.Value.ToString
                        If Linkssss1 = 14 Then Nis14 = xdTypedValue.Value.ToString
                        If Linkssss1 = 15 Then Nis15 = xdTypedValue.Value.ToString
                        If Linkssss1 = 16 Then Nis16 = xdTypedValue.Value.ToString

                        If Linkssss1 = 17 Then Nis17 = xdTypedValue.Value.ToString
                        If Linkssss1 = 18 Then Nis18 = xdTypedValue.Value.ToString
                        If Linkssss1 = 19 Then Nis19 = xdTypedValue.Value.ToString
                        If Linkssss1 = 20 Then Nis20 = xdTypedValue.Value.ToString
                        If Linkssss1 = 21 Then Nis21 = xdTypedValue.Value.ToString
                        If Linkssss1 = 22 Then Nis22 = xdTypedValue.Value.ToString
                        If Linkssss1 = 23 Then Nis23 = xdTypedValue.Value.ToString
                        If Linkssss1 = 24 Then Nis24 = xdTypedValue.Value.ToString
                        If Linkssss1 = 25 Then Nis25 = xdTypedValue.Value.ToString
                        If Linkssss1 = 26 Then Nis26 = xdTypedValue.Value.ToString
                        If Linkssss1 = 27 Then Nis27 = xdTypedValue.Value.ToString
                        If Linkssss1 = 28 Then Nis28 = xdTypedValue.Value.ToString
                        If Linkssss1 = 29 Then Nis29 = xdTypedValue.Value.ToString
                        If Linkssss1 = 30 Then Nis30 = xdTypedValue.Value.ToString

                        Linkssss1 = Linkssss1 + 1
                    End While


                    Dim decimalni1 As Double = 0.6
                    If Mid(decimalni1.ToString, 2, 1) = "." Then
                        Nis2 = Nis2.Replace(",", ".")
                        Nis3 = Nis3.Replace(",", ".")
                        Nis4 = Nis4.Replace(",", ".")
                        Nis5 = Nis5.Replace(",", ".")
                        Nis6 = Nis6.Replace(",", ".")
                        Nis7 = Nis7.Replace(",", ".")
                        Nis8 = Nis8.Replace(",", ".")
                        Nis9 = Nis9.Replace(",", ".")
                        Nis10 = Nis10.Replace(",", ".")
                        Nis11 = Nis11.Replace(",", ".")
                        Nis12 = Nis12.Replace(",", ".")
                        Nis13 = Nis13.Replace(",", ".")
                        Nis14 = Nis14.Replace(",", ".")
                        Nis15 = Nis15.Replace(",", ".")
                        Nis16 = Nis16.Replace(",", ".")
                        Nis17 = Nis17.Replace(",", ".")
                        Nis18 = Nis18.Replace(",", ".")
                        Nis19 = Nis19.Replace(",", ".")
                        Nis20 = Nis20.Replace(",", ".")
                        Nis21 = Nis21.Replace(",", ".")
                        Nis22 = Nis22.Replace(",", ".")
                        Nis23 = Nis23.Replace(",", ".")
                        Nis24 = Nis24.Replace(",", ".")
                        Nis25 = Nis25.Replace(",", ".")
                        Nis26 = Nis26.Replace(",", ".")
                        Nis27 = Nis27.Replace(",", ".")
                        Nis28 = Nis28.Replace(",", ".")
                        Nis29 = Nis29.Replace(",", ".")
                        Nis30 = Nis30.Replace(",", ".")

                    End If

                    If Mid(decimalni1.ToString, 2, 1) = "," Then
                        Nis2 = Nis2.Replace(".", ",")
                        Nis3 = Nis3.Replace(".", ",")
                        Nis4 = Nis4.Replace(".", ",")
                        Nis5 = Nis5.Replace(".", ",")
                        Nis6 = Nis6.Replace(".", ",")
                        Nis7 = Nis7.Replace(".", ",")
                        Nis8 = Nis8.Replace(".", ",")
                        Nis9 = Nis9.Replace(".", ",")
                        Nis10 = Nis10.Replace(".", ",")
                        Nis11 = Nis11.Replace(".", ",")
                        Nis12 = Nis12.Replace(".", ",")
                        Nis13 = Nis13.Replace(".", ",")
                        Nis14 = Nis14.Replace(".", ",")
                        Nis15 = Nis15.Replace(".", ",")
                        Nis16 = Nis16.Replace(".", ",")
                        Nis17 = Nis17.Replace(".", ",")
                        Nis18 = Nis18.Replace(".", ",")
                        Nis19 = Nis19.Replace(".", ",")
                        Nis20 = Nis20.Replace(".", ",")
                        Nis21 = Nis21.Replace(".", ",")
                        Nis22 = Nis22.Replace(".", ",")
                        Nis23 = Nis23.Replace(".", ",")
                        Nis24 = Nis24.Replace(".", ",")
                        Nis25 = Nis25.Replace(".", ",")
                        Nis26 = Nis26.Replace(".", ",")
                        Nis27 = Nis27.Replace(".", ",")
                        Nis28 = Nis28.Replace(".", ",")
                        Nis29 = Nis29.Replace(".", ",")
                        Nis30 = Nis30.Replace(".", ",")

                    End If

                    ' Labels carry "TEKST CIJEVI" at position 2, "DN" at position 3 and the pipe
                    ' id at position 1. A match rewrites the text with the new size, for example
                    ' "DN200". Lines that pass the filter fail the DBText test and are left
                    ' unchanged.
                    If Nis2 = "TEKST CIJEVI" Then
                        For j1 = 0 To DataGridView1.Rows.Count - 1
                            If DataGridView1.Rows(j1).Cells(17).Value <> "" Then
                                If Nis1 = Lista_Oib_cijevi_f2(j1) Then
                                    If Nis3 = "DN" Then
                                        If Lista_ID_OD_cijevi_f2(j1) = "ID" Then
                                            Nis5 = DataGridView1.Rows(j1).Cells(17).Value
                                        Else
                                            Nis5 = (CDbl(DataGridView1.Rows(j1).Cells(17).Value) + 2 * CDbl(Lista_debljina_stjenke_f2(j1))).ToString
                                        End If

                                        If TypeOf (acEnt) Is DBText Then
                                            Dim acEnt2 As DBText = acEnt
                                            acEnt2.TextString = "DN" & Nis5.ToString
                                        End If

                                    End If
                                End If
                            End If
                        Next
                    End If
                Next
            End If
            tr.Commit()
            tr.Dispose()
        End Using


        ' Shows the form again only after both passes have committed.
        Me.Show()
    End Sub

    ''' <summary>
    ''' Shown fires after Load, so the grid is already filled when captions and column headers are
    ''' set from Lista_Prijevod_Hidraulika here.
    ''' </summary>
    Private Sub Form2_Shown(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Shown

        Me.Text = Lista_Prijevod_Hidraulika(55)
        Button1.Text = Lista_Prijevod_Hidraulika(16)
        Button2.Text = Lista_Prijevod_Hidraulika(55)
        Button3.Text = Lista_Prijevod_Hidraulika(56)

        DataGridView1.Columns(0).HeaderText = Lista_Prijevod_Hidraulika(58)
        DataGridView1.Columns(1).HeaderText = Lista_Prijevod_Hidraulika(59)
        DataGridView1.Columns(2).HeaderText = Lista_Prijevod_Hidraulika(60)
        DataGridView1.Columns(3).HeaderText = Lista_Prijevod_Hidraulika(61)
        DataGridView1.Columns(4).HeaderText = Lista_Prijevod_Hidraulika(363)
        DataGridView1.Columns(5).HeaderText = Lista_Prijevod_Hidraulika(364)
        DataGridView1.Columns(6).HeaderText = Lista_Prijevod_Hidraulika(365)
        DataGridView1.Columns(7).HeaderText = Lista_Prijevod_Hidraulika(366)
        DataGridView1.Columns(8).HeaderText = Lista_Prijevod_Hidraulika(367)
        DataGridView1.Columns(9).HeaderText = Lista_Prijevod_Hidraulika(368)
        DataGridView1.Columns(10).HeaderText = Lista_Prijevod_Hidraulika(369)
        DataGridView1.Columns(11).HeaderText = Lista_Prijevod_Hidraulika(75)
        DataGridView1.Columns(12).HeaderText = Lista_Prijevod_Hidraulika(370)
        DataGridView1.Columns(13).HeaderText = Lista_Prijevod_Hidraulika(255)
        DataGridView1.Columns(14).HeaderText = Lista_Prijevod_Hidraulika(371)
        DataGridView1.Columns(15).HeaderText = Lista_Prijevod_Hidraulika(372)
        DataGridView1.Columns(16).HeaderText = Lista_Prijevod_Hidraulika(80)
        DataGridView1.Columns(17).HeaderText = Lista_Prijevod_Hidraulika(81)
        DataGridView1.Columns(18).HeaderText = Lista_Prijevod_Hidraulika(82)
        DataGridView1.Columns(19).HeaderText = Lista_Prijevod_Hidraulika(83)
        DataGridView1.Columns(20).HeaderText = Lista_Prijevod_Hidraulika(84)
        DataGridView1.Columns(21).HeaderText = Lista_Prijevod_Hidraulika(85)
        DataGridView1.Columns(22).HeaderText = Lista_Prijevod_Hidraulika(86)
        DataGridView1.Columns(23).HeaderText = Lista_Prijevod_Hidraulika(87)
        DataGridView1.Columns(24).HeaderText = Lista_Prijevod_Hidraulika(88)
        DataGridView1.Columns(25).HeaderText = Lista_Prijevod_Hidraulika(57)

        ' postavljanje forme na sredinu korištenog monitora

        For Each oScreen As Screen In Screen.AllScreens
            ' Centres the form on the screen named in screen_device, measured on that screen's
            ' working area. Example: a working height of 1080 and a form height of 600 place the
            ' top 240 below the screen's top edge.
            If oScreen.DeviceName = screen_device Then

                Me.StartPosition = FormStartPosition.Manual
                Dim po_visini As Integer = (oScreen.WorkingArea.Height / 2) - (Me.Height / 2)
                Dim po_sirini As Integer = (oScreen.WorkingArea.Width / 2) - (Me.Width / 2)
                Me.Location = oScreen.Bounds.Location + New Point(po_sirini, po_visini)
                Exit For

            End If
        Next

        ' Removes the title-bar box, leaving the form's buttons as the way out.
        ControlBox = False

    End Sub
End Class
