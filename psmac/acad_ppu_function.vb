' Builds AutoCAD drawings of PPU pipe elements from catalog data: branch tees, valves, vents,
' bends and weld joints. Small image builders turn a start point, an angle and diameters into
' Polyline vertex chains scaled by 1/1000, and COMM_PPU_CREATE_ELEMENT picks between them. The tee
' command draws two offset copies of a tee, one per pipe of a pair, and stores their links as
' Xdata. acadnet_PPU_Troinik_GetXdata reads the sizes back by vertex position, so the vertex order
' in the writers and in the reader must stay in step. The route routine splits a heat-network
' route into two pipes, joins neighbouring segments with catalog bends, trims pipe ends at tees
' and marks weld joints along each pipe.
Imports obmevel
Imports obmevel.psm_knl
Imports obmevel.psm_knl.psm_Kernel
Imports obmevel.psm_knl.psm_constants
Imports obmevel.psm_knl.psm_Global.psm_Vars
Imports obmevel.psm_knl.psm_function_system
Imports obmevel.psm_knl.psm_User.functions
Imports psm_ac.acad_function_net
Imports psm_ac.psm_Cmd.psm_commads
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.Geometry, Point3d = Autodesk.AutoCAD.Geometry.Point3d

''' <summary>
''' Holds only Shared members and no state of its own; everything flows through parameters, the
''' drawing helpers and the global catalog loaders.
''' </summary>
Public Class acad_ppu_function

    ''' <summary>
    ''' Returns the whole catalog entry whose first field equals ppuDia, or an empty string when
    ''' none matches. With duplicates the last match wins because the loop never stops early.
    ''' Example: with entries "159:…" and "219:…" and ppuDia 219, the second entry is returned.
    ''' </summary>
    Public Shared Function psm_PPU_Get_Info_TrubByDia(ppuDia As Integer) As String

        Dim diaList As New List(Of String)
        Dim rez As String = ""
        ' Entries are colon-separated strings whose first field is a PPU diameter.
        LOAD_LIST_TRUB_DIAMETRS_BYCATOLOGNAME(diaList, "Ст.тр.ППУ", True)
        For i As Integer = 0 To diaList.Count - 1
            ' An entry whose first field is not an integer makes CInt throw; the empty Catch skips
            ' that entry and the scan goes on.
            Try
                Dim d As Integer = CInt(diaList(i).Split(":")(0))
                If d = ppuDia Then
                    rez = diaList(i)
                End If
            Catch ex As Exception

            End Try
        Next
        Return rez

    End Function


    ''' <summary>
    ''' Draws a branch tee at the junction of trb1 and trb2 after the user picks a position in
    ''' FrmPosTroinik. It draws two copies, one offset to each side of the route axis, and tags each
    ''' copy with Xdata.
    ''' </summary>
    Public Shared Sub acadnet_PPU_Create_Image_troinikOtv_Para(pnt As piket, trb1 As Communic, trb2 As Communic)

        Dim D1 = trb1.GetProjectDia()
        Dim D2 = trb2.GetProjectDia()

        ' PPU diameters drive the catalog lookups, while the GetProjectDia values above set the
        ' drawn tick half-widths later (D1/2000, D2/2000).
        Dim D11 = trb1.Get_project_Ppu_Dia()
        Dim D22 = trb2.Get_project_Ppu_Dia()
        Dim para1 = psm_PPU_Get_Info_TrubByDia(D11)
        Dim para2 = psm_PPU_Get_Info_TrubByDia(D22)

        ' One tee object is attached to both pipes, and this happens before the angle check, so it
        ' stays attached when that check ends the method.
        Dim paraTrn As New Troinik_otvetvlenie(trb1, para1, 1, 1, True)
        paraTrn.Dmain_troinik = para1
        paraTrn.D_otv_list = para2
        trb1.Troynic = paraTrn
        trb2.Troynic = paraTrn

        ' Angle between trb2 (built as a piket at its segment start that carries the segment) and
        ' trb1's segment, in radians, from COMM_GET_ANGEL.
        Dim ang = COMM_GET_ANGEL(New piket(trb2.AXE.PlanSegment.base.x, trb2.AXE.PlanSegment.base.y, Nothing, Nothing, trb2.AXE.PlanSegment), trb1.AXE.PlanSegment)

        ang = ang * 180 / Math.PI
        ' Only a right angle is accepted, compared after rounding to two decimals: 89.996 rounds
        ' to 90.00 and passes, while 89.99 is rejected and the measured angle is shown.
        Dim w As Double = Math.Round(ang, 2)
        If w <> 90 Then

            psm_Msg_Box("Угол между участками не прямой и равен " + ang.ToString, vbOKOnly, "ПС Профиль")
            Exit Sub
        End If

        ' Catalog lengths in thousandths are scaled into drawing units, so an Lmain of 1500
        ' becomes 1.5.
        Dim L_main = paraTrn.Lmain / 1000.0
        Dim L_otv = paraTrn.L_otv / 1000.0

        ' pnt2 is the start of trb1's segment and the junction where the outline is built; ang1 is
        ' the pipe direction used for the later rotation.
        Dim pnt2 = New piket(trb1.AXE.PlanSegment.x, trb1.AXE.PlanSegment.y)
        Dim pnt1 = New piket(trb1.AXE.PlanSegment.base.x, trb1.AXE.PlanSegment.base.y)
        Dim ang1 = COMM_ATN2(pnt2, pnt1)

        ' Packed pairs: pnt4_w holds (main length, main half-diameter) and pnt5_w holds (branch
        ' length, branch half-diameter). The code below reads .x as a length and .y as a
        ' half-width.
        Dim pnt4_w = New piket(L_main, D1 / 2000.0)
        Dim pnt5_w = New piket(L_otv, D2 / 2000.0)

        ' Half-offsets of each pipe from the route axis, taken as DIST_AXE.Left / 2000. They stay
        ' 0 when a pipe has no section object, and then both copies land on the axis.
        Dim Min_dist1 As Double = 0
        Dim Min_dist2 As Double = 0

        Dim sec1 = trb1.GetSecObj
        Dim sec2 = trb2.GetSecObj
        If Not sec1 Is Nothing Then Min_dist1 = sec1.Truba1.DIST_AXE.Left / 2000.0
        If Not sec2 Is Nothing Then Min_dist2 = sec2.Truba1.DIST_AXE.Left / 2000.0

        ' statusPos from PntStatus1 tells which side of trb1 the branch lies on; the value 1 flips
        ' the offsets, the outline choice and the final rotation below.
        Dim statusPos = PntStatus1(trb1.AXE.PlanSegment, trb1.AXE.PlanSegment.base, trb2.AXE.PlanSegment.base)

        Dim frm = New FrmPosTroinik
        frm.ShowDialog()

        ' Nothing is drawn unless the dialog closes with OK. SetPos 3 and 4 are the side
        ' ("параллельно") positions, which GetXdata later detects in PositionLog.
        If frm.ByOK Then

            If (frm.SetPos = 1) Then paraTrn.PositionLog = "Отвод вниз"
            If (frm.SetPos = 2) Then paraTrn.PositionLog = "Отвод вверх"
            If (frm.SetPos = 3) Then paraTrn.PositionLog = "Отвод параллельно вправо"
            If (frm.SetPos = 4) Then paraTrn.PositionLog = "Отвод параллельно влево"

            Dim isRight As Boolean = (frm.SetPos = 3 Or frm.SetPos = 4)

            ' Outline for the down and up positions, as a linked chain. Vertices 0–1 are a tick of
            ' width D1 at the left main end, 2–3 the main pipe centred on pnt2, 4–6 a tick at the
            ' right end, 7–8 the branch running L_otv down from pnt2, and 9–10 a branch tick of
            ' width D2. acadnet_PPU_Troinik_GetXdata measures exactly these vertex pairs.
            Dim dop_para As New piket(pnt2.x - (pnt4_w.x / 2.0), pnt2.y + pnt4_w.y)

            dop_para.Add(New piket(pnt2.x - (pnt4_w.x / 2.0), pnt2.y - pnt4_w.y))
            dop_para.Add(New piket(pnt2.x - (pnt4_w.x / 2.0), pnt2.y))
            dop_para.Add(New piket(pnt2.x + (pnt4_w.x / 2.0), pnt2.y))
            dop_para.Add(New piket(pnt2.x + (pnt4_w.x / 2.0), pnt2.y + pnt4_w.y))
            dop_para.Add(New piket(pnt2.x + (pnt4_w.x / 2.0), pnt2.y - pnt4_w.y))
            dop_para.Add(New piket(pnt2.x + (pnt4_w.x / 2.0), pnt2.y))
            dop_para.Add(New piket(pnt2.x, pnt2.y))
            dop_para.Add(New piket(pnt2.x, pnt2.y - pnt5_w.x))
            dop_para.Add(New piket(pnt2.x + pnt5_w.y, pnt2.y - pnt5_w.x))
            dop_para.Add(New piket(pnt2.x - pnt5_w.y, pnt2.y - pnt5_w.x))


            ' Extra branch length for the second outline: twice the half-offset, which is the full
            ' axis spacing, dropped to 0 above 0.8. Example: Min_dist1 0.3 gives 0.6, while
            ' Min_dist1 0.45 would give 0.9 and so becomes 0.
            Dim dist As Double = 2 * Min_dist1
            If (2 * Min_dist1 > 0.8) Then dist = 0

            ' Same chain as dop_para except that vertices 8–10 sit dist further along the branch,
            ' so this copy's branch reaches past the other pipe.
            Dim dop_para1 As New piket(pnt2.x - (pnt4_w.x / 2.0), pnt2.y + pnt4_w.y)

            dop_para1.Add(New piket(pnt2.x - (pnt4_w.x / 2.0), pnt2.y - pnt4_w.y))
            dop_para1.Add(New piket(pnt2.x - (pnt4_w.x / 2.0), pnt2.y))
            dop_para1.Add(New piket(pnt2.x + (pnt4_w.x / 2.0), pnt2.y))
            dop_para1.Add(New piket(pnt2.x + (pnt4_w.x / 2.0), pnt2.y + pnt4_w.y))
            dop_para1.Add(New piket(pnt2.x + (pnt4_w.x / 2.0), pnt2.y - pnt4_w.y))
            dop_para1.Add(New piket(pnt2.x + (pnt4_w.x / 2.0), pnt2.y))
            dop_para1.Add(New piket(pnt2.x, pnt2.y))
            dop_para1.Add(New piket(pnt2.x, pnt2.y - pnt5_w.x - dist))
            dop_para1.Add(New piket(pnt2.x + pnt5_w.y, pnt2.y - pnt5_w.x - dist))
            dop_para1.Add(New piket(pnt2.x - pnt5_w.y, pnt2.y - pnt5_w.x - dist))

            Dim dp() As piket = {New piket(pnt2.x + pnt5_w.y, pnt2.y - pnt5_w.x),
                                 New piket(pnt2.x + pnt5_w.y, pnt2.y - pnt5_w.x)}

            ' rot runs -1, 0, 1 and step 0 is skipped, so exactly two copies are drawn, one on
            ' each side of the axis.
            Dim rot = -1

            Do

                ' LW is a colour index, not a line weight: 5 for the rot -1 copy and 1 for the rot
                ' 1 copy.
                Dim LW As Integer = IIf(rot = -1, 5, 1)

                If rot <> 0 Then

                    Dim p2D1 = dop_para
                    ' In both cases that pick dop_para1, this copy's offset before rotation is
                    ' +Min_dist1 in y (see pnt6 below), so the copy on that side gets the longer
                    ' branch.
                    If rot = 1 And statusPos = 1 And Not isRight Then
                        p2D1 = dop_para1
                    End If
                    If rot = -1 And Not statusPos = 1 And Not isRight Then
                        p2D1 = dop_para1
                    End If
                    ' paraTrn.AXE is replaced on each pass, so after the loop it refers to the rot
                    ' 1 copy. Each copy still gets its own Xdata, written inside the loop.
                    paraTrn.AXE = p2D1
                    paraTrn.AXE.ID_vector1 = trb1.MyTrassa.AXE.ID
                    paraTrn.AXE.ID_vector2 = trb2.MyTrassa.AXE.ID

                    ' Offset of this copy from the axis. Example: with Min_dist1 0.3, Min_dist2
                    ' 0.25 and statusPos 1, rot -1 gives (0.25, -0.3) and rot 1 gives (-0.25,
                    ' 0.3). For other statusPos values the y signs swap. IIf builds both
                    ' candidates before it chooses.
                    Dim pnt6 As piket = IIf(statusPos = 1, New piket(((-rot) * Min_dist2), (rot * Min_dist1)), New piket(((-Min_dist2) * rot), ((-Min_dist1) * rot)))


                    Dim hhid As String = ""
                    If Not isRight Then
                        ' The copy is drawn, then moved by pnt6, then rotated about pnt2 into
                        ' trb1's direction. Moving first keeps the offset perpendicular to the
                        ' pipe after the rotation. With statusPos 1 a further half turn points the
                        ' branch to the other side.
                        hhid = acadnet_add_polyLine2d(p2D1, LayerName:="_PSM_PPU_TROINIK_OTVETVLENIE", AColor:=LW)
                        Dim id = acadnet_Primitive_GetByHandle(hhid).ObjectId

                        acadnet_Primitive_move_ByID(id, pnt6)
                        acadnet_Primitive_Rotate(hhid, ang1 * 180 / Math.PI, pnt2)

                        If statusPos = 1 Then acadnet_Primitive_Rotate(hhid, 180, pnt2)
                    Else
                        ' Side positions draw a standard 90° bend from the catalog plus a tee
                        ' element built at angle 0, instead of the outline.
                        Dim dirY As Integer = IIf(statusPos = 1, -1, 1)
                        Dim Lotv As Integer = psm_PPU_Otvod_GetLenByTrb_for_ang90(trb2)
                        ' otvStart and otvEnd only give the directions of the bend's legs.
                        ' acadnet_PPU_Create_Image_Otvod_Standart places the leg ends at Lotv/1000
                        ' from pnt and returns them through its ByRef arguments, which here are
                        ' otvStart and otvEnd themselves.
                        Dim otvStart = New piket(pnt.x - Lotv, pnt.y)
                        Dim otvEnd = New piket(pnt.x, pnt.y - dirY * Lotv)
                        Dim otvPol As Polyline = acadnet_PPU_Create_Image_Otvod_Standart(trb2.GetProjectDia(), otvStart, pnt, otvEnd, Lotv, LW, otvStart, otvEnd)
                        Dim otvHandle As String = ""
                        Dim otvId = acadnet_add_entity(otvPol, otvHandle)
                        acadnet_Primitive_move_ByID(otvId, pnt6)
                        otvPol = acadnet_Primitive_GetByID(otvId)
                        ' The moved bend is read back for the x of its vertex 1, the tick at the
                        ' end of its first leg; only x is used.
                        Dim otvPnt = New piket(otvPol.GetPoint2dAt(1).X, 0)
                        acadnet_Primitive_Rotate(otvHandle, ang1 * 180 / Math.PI, pnt)

                        Dim trnEnt As Entity = COMM_PPU_CREATE_ELEMENT(PPU_ELEMENT.PPU_TROINIK_OTVOD, 0, trb1, trb2, LW, pnt)
                        acadnet_add_entity(trnEnt, hhid)
                        acadnet_Primitive_move(hhid, pnt6)
                        Dim trnPol As Polyline = trnEnt
                        ' Vertex 10 of the parallel tee outline is a tick corner at the branch
                        ' end, L2/2000 from its start. The second move shifts the tee along x by
                        ' otvPnt.x − trnPnt.x so that tick lines up with the bend's tick, and the
                        ' tee is then rotated about pnt2.
                        Dim trnPnt = New piket(trnPol.GetPoint2dAt(10).X, 0)
                        pnt6 = New piket(otvPnt.x - trnPnt.x, 0)
                        acadnet_Primitive_move(hhid, pnt6)
                        acadnet_Primitive_Rotate(hhid, ang1 * 180 / Math.PI, pnt2)
                    End If

                    ' Line weight 0.30 is set on the layer and the entity is set to ByLayer, so
                    ' the layer value is what shows.
                    acadnet_Layer_SetLW("_PSM_PPU_TROINIK_OTVETVLENIE", LineWeight.LineWeight030)
                    acadnet_primitive_SetLineWeight(hhid, LineWeight.ByLayer)
                    paraTrn.AXE.ID = hhid

                    ' Called after ID is assigned, because acadnet_PPU_Troinik_SetXdata finds the
                    ' entity through paraTrn.AXE.ID.
                    acadnet_PPU_Troinik_SetXdata(paraTrn)

                End If

                rot += 1

            Loop Until rot = 2

            MsgStart = True

        End If


    End Sub


    ''' <summary>
    ''' Side tee outline at pStart. The main pipe of length L1 is centred on pStart, with end ticks
    ''' of width D1. A branch of length L2 runs right along the axis to a tick of width D2. Example:
    ''' L1 2200 and L2 800 put the main ends at ±1.1 and the branch end at +0.8.
    ''' </summary>
    Public Shared Function acadnet_PPU_Create_Image_TroinikOtv_Parallel(ang As Double,
                                    D1 As Integer, D2 As Integer, L1 As Integer, L2 As Integer,
                                    acolor As Integer, pStart As piket) As Polyline


        Dim l1a = L1 / 2000.0
        Dim l2a = L2 / 1000.0

        Dim d1a = D1 / 2000.0
        Dim d2a = D2 / 2000.0

        Dim dop_para As New piket(pStart.x - l1a, pStart.y + d1a)

        dop_para.Add(New piket(pStart.x - l1a, pStart.y - d1a))
        dop_para.Add(New piket(pStart.x - l1a, pStart.y))
        dop_para.Add(New piket(pStart.x, pStart.y))
        dop_para.Add(New piket(pStart.x + d2a, pStart.y + d2a))

        dop_para.Add(New piket(pStart.x, pStart.y))
        dop_para.Add(New piket(pStart.x + d2a, pStart.y - d2a))

        dop_para.Add(New piket(pStart.x, pStart.y))
        dop_para.Add(New piket(pStart.x + l2a, pStart.y))
        dop_para.Add(New piket(pStart.x + l2a, pStart.y + d2a))
        dop_para.Add(New piket(pStart.x + l2a, pStart.y - d2a))

        dop_para.Add(New piket(pStart.x + l2a, pStart.y))
        dop_para.Add(New piket(pStart.x + l1a, pStart.y))
        dop_para.Add(New piket(pStart.x + l1a, pStart.y + d1a))
        dop_para.Add(New piket(pStart.x + l1a, pStart.y - d1a))
        dop_para.Add(New piket(0, 0))

        ' Rotation about pStart happens before the vertices are copied; the only call in this file
        ' passes 0, which skips it.
        If ang <> 0 Then dop_para = dop_para.Pik_Povorot(ang, New piket(pStart.x, pStart.y))

        Dim pol As New Polyline()
        dop_para.Reset()
        Dim i As Integer = 0
        Dim w As Double = 0.41
        ' The chain is walked from its head after Reset. i serves both as the vertex index and as
        ' the key for the bulge choice.
        Do While dop_para.MoveNext
            Dim b As Double = 0
            ' A bulge on vertex i shapes segment i→i+1, so segments 3→4, 4→5, 5→6 and 6→7 become
            ' arcs forming two lobes of size D2/2 beside pStart, with the sign choosing which side
            ' each arc bows to.
            If i = 4 Or i = 5 Then b = w
            If i = 3 Or i = 6 Then b = -w
            pol.AddVertexAt(i, New Point2d(dop_para.Current.x, dop_para.Current.y), b, 0, 0)
            i += 1
        Loop

        pol.LineWeight = LineWeight.LineWeight030
        pol.ColorIndex = acolor

        Return pol


    End Function

    ''' <summary>
    ''' Weld-joint mark: a line through p perpendicular to direction ang, reaching D/2000 to each
    ''' side. Example: D 325 and ang 0 put the ends at p ± (0, 0.1625).
    ''' </summary>
    Public Shared Function acadnet_PPU_Create_Image_svarnoy_styk(ang As Double, p As piket, trb As Communic) As piket


        Dim D1 = trb.GetProjectDia() / 2000.0
        Dim ang1 As Double = Math.PI / 2

        Dim pnt1 = New piket(p.x + D1 * Math.Cos(ang + ang1), p.y + D1 * Math.Sin(ang + ang1))
        Dim pnt2 = New piket(p.x + D1 * Math.Cos(ang - ang1), p.y + D1 * Math.Sin(ang - ang1))

        Return MakeLine(pnt1, pnt2)


    End Function
    ''' <summary>
    ''' Valve symbol with fixed sizes that do not depend on trb. It has ticks of ±0.062 at pStart
    ''' and pStart+2, axis up to 0.5, a crossed bow-tie of height ±0.16 between x 0.5 and 1.5, then
    ''' axis to the far tick. The whole chain is rotated about pStart by ang.
    ''' </summary>
    Public Shared Function acadnet_PPU_Create_Image_Kran(ang As Double, pStart As piket, trb As Communic, aColor As Integer) As Polyline

        Dim D1 As Double = 1.0
        Dim L As Double = 0.5
        Dim Lsvarka As Double = 0.16
        Dim Hsvarka As Double = 0.062


        Dim pnt1 = New piket(pStart.x + D1, pStart.y)
        Dim pnt2 = New piket(pStart.x, pStart.y + Hsvarka)

        pnt2.Add(New piket(pStart.x, pStart.y - Hsvarka))
        pnt2.Add(New piket(pStart.x, pStart.y))

        pnt2.Add(New piket(pnt1.x - L, pStart.y))
        pnt2.Add(New piket(pnt1.x - L, pStart.y - Lsvarka))

        pnt2.Add(New piket(pnt1.x + L, pStart.y + Lsvarka))
        pnt2.Add(New piket(pnt1.x + L, pStart.y - Lsvarka))

        pnt2.Add(New piket(pnt1.x - L, pStart.y + Lsvarka))
        pnt2.Add(New piket(pnt1.x - L, pStart.y - Lsvarka))

        pnt2.Add(New piket(pnt1.x + L, pStart.y + Lsvarka))
        pnt2.Add(New piket(pnt1.x + L, pStart.y))

        pnt2.Add(New piket(pnt1.x + D1, pStart.y))
        pnt2.Add(New piket(pnt1.x + D1, pStart.y + Hsvarka))
        pnt2.Add(New piket(pnt1.x + D1, pStart.y - Hsvarka))
        pnt2.Add(New piket(pnt1.x + D1, pStart.y - Hsvarka))

        pnt2 = pnt2.Pik_Povorot(ang, New piket(pStart.x, pStart.y))

        Dim pol As New Polyline()
        pnt2.Reset()
        Dim i As Integer = 0
        Do While pnt2.MoveNext
            pol.AddVertexAt(i, New Point2d(pnt2.Current.x, pnt2.Current.y), 0, 0, 0)
            i += 1
        Loop

        pol.LineWeight = LineWeight.LineWeight030
        pol.ColorIndex = aColor

        Return pol

    End Function

    ''' <summary>
    ''' Vent symbol with fixed sizes: ticks of ±0.0625 at pStart and at pStart+1.16, and a dot at
    ''' pStart+0.58, all rotated about pStart by ang.
    ''' </summary>
    Public Shared Function acadnet_PPU_Create_Image_vozduchnik(ang As Double, pStart As piket, trb As Communic, aColor As Integer) As Polyline

        Dim D1 = 0.58
        Dim Ldln = 0.125
        Dim Hshtr = 0.0625


        Dim pnt2 = New piket(pStart.x, pStart.y + Hshtr)

        pnt2.Add(New piket(pStart.x, pStart.y - Hshtr))
        pnt2.Add(New piket(pStart.x, pStart.y))

        pnt2.Add(New piket(pStart.x + D1 + Ldln / 4.0, pStart.y))

        pnt2.Add(New piket(pStart.x + D1 - Ldln / 4.0, pStart.y))
        pnt2.Add(New piket(pStart.x + D1 + Ldln / 4.0, pStart.y))
        pnt2.Add(New piket(pStart.x + 2 * D1, pStart.y))
        pnt2.Add(New piket(pStart.x + 2 * D1, pStart.y + Hshtr))
        pnt2.Add(New piket(pStart.x + 2 * D1, pStart.y - Hshtr))
        pnt2.Add(New piket(pStart.x + 2 * D1, pStart.y - Hshtr))

        pnt2 = pnt2.Pik_Povorot(ang, New piket(pStart.x, pStart.y))

        Dim pol As New Polyline()
        pnt2.Reset()
        Dim i As Integer = 0
        Do While pnt2.MoveNext
            ' Vertices 3 and 4 get bulge 1 (a half circle) and width Ldln/2. Segments 3→4 and 4→5
            ' therefore draw two half circles of diameter Ldln/2 around x = D1, which shows as a
            ' filled dot; all other segments are plain lines.
            Dim f As Double = IIf(i = 3 Or i = 4, Ldln / 2, 0)
            Dim d As Double = IIf(i = 3 Or i = 4, 1, 0)
            pol.AddVertexAt(i, New Point2d(pnt2.Current.x, pnt2.Current.y), d, f, f)
            i += 1
        Loop

        pol.LineWeight = LineWeight.LineWeight030
        pol.ColorIndex = aColor

        Return pol

    End Function

    ''' <summary>
    ''' Valve-with-vent symbol. End ticks of half-height Dia_Trb/2000 sit at pStart and pStart +
    ''' L_full/1000, a bow-tie of height ±0.2 spans pnt1.x ± L_min_vzd, and two small ellipses sit
    ''' at pnt1.x ± kDist/2000. Example from COMM_PPU_CREATE_ELEMENT: L_full 2200 and kDist 300 put
    ''' the bow-tie from pStart.x+0.5 to +1.7 and the ellipses at +0.95 and +1.25.
    ''' </summary>
    Public Shared Function acadnet_PPU_Create_Image_Kran_and_vozduchnik(ang As Double, pStart As piket, trb As Communic,
                                        aColor As Integer, modeposVz As Integer, Dia_Trb As Integer, L_full As Integer, kDist As Integer) As Polyline

        Dim D_vzd As Integer = IIf(Dia_Trb >= 219, 210, 150)

        ' L_full_vzd is half the full length; L_min_vzd is half of the full length minus 1000, so
        ' 2200 gives 1.1 and 0.6.
        Dim L_full_vzd = L_full / 2000.0
        Dim L_min_vzd = (L_full - 1000) / 2000.0

        Dim Ldln = 0.125
        Dim Hshtr = 0.2

        Dim dia = Dia_Trb / 2000.0

        Dim Ldistance = (L_full_vzd - L_min_vzd) / 2.0

        Dim x1 As Double = IIf(modeposVz = -1, pStart.x + Ldistance, pStart.x + 2 * L_full_vzd - Ldistance)


        Dim pnt1 = New piket(pStart.x + L_full_vzd, pStart.y)
        Dim pnt2 = New piket(pStart.x, pStart.y + dia)

        pnt2.Add(New piket(pStart.x, pStart.y - dia))
        pnt2.Add(New piket(pStart.x, pStart.y))


        If modeposVz = -1 Then
            pnt2.Add(New piket(pnt1.x - L_min_vzd, pStart.y))
            pnt2.Add(New piket(pnt1.x - L_min_vzd, pStart.y - Hshtr))
            pnt2.Add(New piket(pnt1.x + L_min_vzd, pStart.y + Hshtr))
            pnt2.Add(New piket(pnt1.x + L_min_vzd, pStart.y - Hshtr))

            pnt2.Add(New piket(pnt1.x - L_min_vzd, pStart.y + Hshtr))
            pnt2.Add(New piket(pnt1.x - L_min_vzd, pStart.y - Hshtr))

            pnt2.Add(New piket(pnt1.x + L_min_vzd, pStart.y + Hshtr))
            pnt2.Add(New piket(pnt1.x + L_min_vzd, pStart.y))
        Else
            pnt2.Add(New piket(pnt1.x - L_min_vzd, pStart.y))
            pnt2.Add(New piket(pnt1.x - L_min_vzd, pStart.y - Hshtr))
            pnt2.Add(New piket(pnt1.x + L_min_vzd, pStart.y + Hshtr))
            pnt2.Add(New piket(pnt1.x + L_min_vzd, pStart.y - Hshtr))

            pnt2.Add(New piket(pnt1.x - L_min_vzd, pStart.y + Hshtr))
            pnt2.Add(New piket(pnt1.x - L_min_vzd, pStart.y - Hshtr))

            pnt2.Add(New piket(pnt1.x + L_min_vzd, pStart.y + Hshtr))
            pnt2.Add(New piket(pnt1.x + L_min_vzd, pStart.y))
        End If


        pnt2.Add(New piket(pnt1.x + L_full_vzd, pStart.y))

        pnt2.Add(New piket(pnt1.x + L_full_vzd, pStart.y + dia))
        pnt2.Add(New piket(pnt1.x + L_full_vzd, pStart.y - dia))
        pnt2.Add(New piket(pnt1.x + L_full_vzd, pStart.y - dia))


        Dim pol As New Polyline()
        pnt2.Reset()
        Dim i As Integer = 0

        Do While pnt2.MoveNext
            Dim valID As Integer = IIf(modeposVz = -1, 3, 11)
            Dim w As Double = 0
            Dim isTrue As Integer = 0
            ' Vertices get no bulge and no width here, unlike the vent symbol.
            pol.AddVertexAt(i, New Point2d(pnt2.Current.x, pnt2.Current.y), isTrue, w, w)
            i += 1
        Loop

        pol.LineWeight = LineWeight.LineWeight030
        pol.ColorIndex = aColor

        Dim textname As String = "_PSM_PPU_KRAN_VZD"
        ' Only the first ellipse's result is kept in er, for the block below.
        Dim er = acadnet_CreateImage_Ellipse(New piket(pnt1.x - kDist / 2000.0, pnt1.y), 0.05,
                                    aColor, "", 1, "", textname, 0, 0, LineWeight.ByLayer)
        acadnet_CreateImage_Ellipse(New piket(pnt1.x + kDist / 2000.0, pnt1.y), 0.05,
                                    aColor, "", 1, "", textname, 0, 0, LineWeight.ByLayer)

        ' With an active file, this adds the polyline, the first ellipse and a dot polyline at the
        ' second ellipse's x to a block definition of that name, then inserts a block reference at
        ' pnt1 rotated by ang. Any exception here is swallowed, and the unrotated polyline is
        ' still returned.
        If PanelCommands.Commander.Get_ActiveFile Then
            Try
                Dim blkname = "PSM_PPU_ELEMENT_KRAN_VOZD"
                Dim db = _WorkDoc.Database
                acadnet_Blocks_AddByName(blkname)
                acadnet_add_entity_to_DataBase(db, pol, blkname)
                acadnet_add_entity_to_DataBase(db, er.Ent, blkname)

                Dim pol1 As New Polyline
                Dim x = pnt1.x + (kDist / 2000.0)
                Dim pnt3 = New piket(x + (Ldln / 4.0), pStart.y)
                pnt3.Add(New piket(x - (Ldln / 4.0), pStart.y))
                pnt3.Add(New piket(x + (Ldln / 4.0), pStart.y))
                pnt3.Reset()
                Dim j As Integer = 0
                ' Three vertices with half-width Ldln/2; segments 0→1 and 1→2 use bulge 1, giving
                ' two half circles around x drawn as a dot.
                Dim h As Double = Ldln / 2.0
                Dim d As Integer = 1
                Do While pnt3.MoveNext
                    If j = 2 Then d = -1
                    pol1.AddVertexAt(j, New Point2d(pnt3.Current.x, pnt3.Current.y), d, h, h)
                    j += 1
                Loop
                acadnet_add_entity_to_DataBase(db, pol1, blkname)
                acadnet_add_BlockReference(pnt1, blkname, 1, 1, 1, ang, textname)
            Catch ex As Exception

            End Try
        End If


        Return pol

    End Function


    ''' <summary>
    ''' Standard bend at corner p2, with legs of length L/1000 toward p1 and toward p3 and a tick of
    ''' width DIzo/1000 across each leg end. Vertex order is tick (b1,b2), a1, p2, a2, tick (b3,b4),
    ''' and only the directions of p1 and p3 matter. Leg ends come back through _P1 and _P2.
    ''' Example: p2 (0,0), p1 (-5,0), p3 (0,5), L 800, DIzo 400 give a1 (-0.8,0), a2 (0,0.8) and
    ''' ticks ±0.2.
    ''' </summary>
    Public Shared Function acadnet_PPU_Create_Image_Otvod_Standart(DIzo As Integer, p1 As piket, p2 As piket, p3 As piket, L As Integer, aColor As Integer,
                        ByRef _P1 As piket, ByRef _P2 As piket) As Polyline


        Dim ang = Math.Atan2(p1.y - p2.y, p1.x - p2.x)
        Dim ang1 = Math.Atan2(p3.y - p2.y, p3.x - p2.x)

        Dim cosA1 = Math.Cos(ang)
        Dim cosA2 = Math.Cos(ang1)
        Dim sinA1 = Math.Sin(ang)
        Dim sinA2 = Math.Sin(ang1)

        Dim ang2 = Math.PI / 2
        Dim pnt1 As New Polyline()


        Dim otvod_len = L / 1000.0
        Dim D1 = DIzo / 2000.0


        Dim a1 As New Point2d(p2.x + otvod_len * cosA1, p2.y + otvod_len * sinA1)
        Dim a2 As New Point2d(p2.x + otvod_len * cosA2, p2.y + otvod_len * sinA2)

        _P1 = New piket(a1.X, a1.Y)
        _P2 = New piket(a2.X, a2.Y)

        Dim b1 As New Point2d(a1.X + D1 * Math.Cos(ang + ang2), a1.Y + D1 * Math.Sin(ang + ang2))
        Dim b2 As New Point2d(a1.X + D1 * Math.Cos(ang - ang2), a1.Y + D1 * Math.Sin(ang - ang2))

        Dim b3 As New Point2d(a2.X + D1 * Math.Cos(ang1 + ang2), a2.Y + D1 * Math.Sin(ang1 + ang2))
        Dim b4 As New Point2d(a2.X + D1 * Math.Cos(ang1 - ang2), a2.Y + D1 * Math.Sin(ang1 - ang2))

        pnt1.AddVertexAt(0, b1, 0, 0, 0)
        pnt1.AddVertexAt(1, b2, 0, 0, 0)

        pnt1.AddVertexAt(2, a1, 0, 0, 0)
        pnt1.AddVertexAt(3, New Point2d(p2.x, p2.y), 0, 0, 0)
        pnt1.AddVertexAt(4, a2, 0, 0, 0)

        pnt1.AddVertexAt(5, b3, 0, 0, 0)
        pnt1.AddVertexAt(6, b4, 0, 0, 0)

        pnt1.LineWeight = LineWeight.LineWeight030
        pnt1.ColorIndex = aColor

        Return pnt1

    End Function

    ''' <summary>
    ''' Tags the outline found through TrnOtv.AXE.ID with one Xdata record: app name, the two linked
    ''' route axis IDs, the position label and CurrOtmH. acadnet_PPU_Troinik_GetXdata reads them
    ''' back as valArr(1)–(4). Nothing is written when no entity comes back.
    ''' </summary>
    Public Shared Sub acadnet_PPU_Troinik_SetXdata(TrnOtv As Troinik_otvetvlenie)
        Dim p As Polyline = acadnet_Primitive_GetByHandle(TrnOtv.AXE.ID)
        If Not p Is Nothing Then
            Dim tCode1() As Integer = {XD_APP, XD_STR, XD_STR, XD_STR, XD_DBL}
            Dim tVal1() As Object = {"ТРОЙНИК.ОТВ.ППУ.v3.0", TrnOtv.AXE.ID_vector1,
                                     TrnOtv.AXE.ID_vector2,
                                     TrnOtv.PositionLog, TrnOtv.CurrOtmH}
            acadnet_primitive_write_Xdata(TrnOtv.AXE.ID, tCode1, tVal1, True)

        End If
    End Sub

    ''' <summary>
    ''' Rebuilds a tee from an outline handle, taking links, position and height from Xdata and
    ''' sizes from the polyline's vertices. Any exception outside the inner Try blocks returns
    ''' Nothing. When no vertices load, the tee comes back without geometry.
    ''' </summary>
    Public Shared Function acadnet_PPU_Troinik_GetXdata(Hpl As String) As Troinik_otvetvlenie

        Dim trn As New Troinik_otvetvlenie
        Dim Handle As String = Hpl
        Dim valArr() As Object = Nothing
        Dim n As Integer
        Try
            acadnet_primitive_read_Xdata(Handle, valArr, "ТРОЙНИК.ОТВ.ППУ.v3.0")
            trn.AXE = acad_Primitive_Load_CoordPolyLine2D(Handle, 0, n, False, False, False, False, False)
            If Not trn.AXE Is Nothing Then
                trn.AXE.ID = Handle
                trn.AXE.ID_vector1 = valArr(1)
                trn.AXE.ID_vector2 = valArr(2)
                ' Entries 3 and 4 are read separately, so a record lacking them still loads with
                ' just the links set.
                Try
                    trn.PositionLog = valArr(3)
                    trn.CurrOtmH = valArr(4)

                Catch ex As Exception

                End Try

                ' Each .base steps one vertex along the chain, so these are vertices 0/1, 2/3, 7/8
                ' and 9/10 of the outline laid down by acadnet_PPU_Create_Image_troinikOtv_Para.
                Dim D_main_start = trn.AXE
                Dim D_main_end = trn.AXE.base
                Dim L_main_start = trn.AXE.base.base
                Dim L_main_end = trn.AXE.base.base.base
                Dim L_otv_start = trn.AXE.base.base.base.base.base.base.base
                Dim L_otv_end = trn.AXE.base.base.base.base.base.base.base.base
                Dim D_otv_start = trn.AXE.base.base.base.base.base.base.base.base.base
                Dim D_otv_end = trn.AXE.base.base.base.base.base.base.base.base.base.base

                Try
                    trn.Color = acadnet_Primitive_GetByHandle(Handle).ColorIndex

                Catch ex As Exception

                End Try

                ' Lengths go back to thousandths: vertices 2 and 3 at ±0.75 from the junction are
                ' 1.5 apart, so Lmain is 1500.
                trn.Lmain = CInt(L_main_start.Len(L_main_end) * 1000)
                ' Side-positioned outlines centre the main pipe on the junction, so vertices 2–3
                ' span only half of it.
                If CStr(trn.PositionLog).Contains("параллельно") Then trn.Lmain *= 2
                trn.L_otv = CInt(L_otv_start.Len(L_otv_end) * 1000)

                ' Ticks span twice the half-diameter: ±0.1625 is 0.325 apart, so Dmain is 325.
                trn.Dmain = CInt(D_main_start.Len(D_main_end) * 1000)
                trn.DSlave = CInt(D_otv_start.Len(D_otv_end) * 1000)

                trn.AXE.Name = "Тройниковое ответвление в ППУ Изоляции d=" +
                    trn.Dmain.ToString + "/" + trn.DSlave.ToString

            End If
        Catch ex As Exception
            Return Nothing
        End Try


        Return trn


    End Function



    ''' <summary>
    ''' Runs only for a route whose TypeComm is "Теплосеть". Bend records are the "ОТВОДЫ"
    ''' subcatalog split into lines, each a colon-separated record whose field 0 is matched against
    ''' field 2 of a PPU diameter entry.
    ''' </summary>
    Public Shared Sub acadnet_PPU_trassa_montashka_otvody_and_styki(trs As Trassa)

        If trs.TypeComm = "Теплосеть" Then

            Dim ppuDiaList As New List(Of String)
            Dim otvods() As String
            LOAD_LIST_TRUB_DIAMETRS_BYCATOLOGNAME(ppuDiaList, "Ст.тр.ППУ", False)
            Dim ppuCatalog = Get_DB_Catalog_ByName("КАТАЛОГИ ЭЛЕМЕНТОВ ПРЕДИЗОЛИРОВАННЫХ ТРУБОПРОВОДОВ")
            otvods = Get_DB_SubCatalog_ByName("ОТВОДЫ", ppuCatalog.RecordsCatalog).Split(Chr(10))

            Dim tp2 As piket = Nothing
            Dim tp1 As piket = Nothing
            Try
                Dim mess As String = ""
                ' GET_PARA_AXE_LINE yields the two pipe polylines tp1 and tp2. On failure the user
                ' sees its message and nothing is drawn; an exception in this block is swallowed.
                If trs.GET_PARA_AXE_LINE(tp1, tp2, mess) = False Then
                    psm_Msg_Box("Не могу соединить участки труб отводами" + vbNewLine +
                        "для сети: " + ActiveTrassa.SolutionName + "." + vbNewLine +
                        "Возможно имеется смена расстояния между" + vbNewLine +
                        "осями на прямом участке трассы." + vbNewLine + mess, vbOKOnly, "ПС Профиль")
                    Exit Sub
                Else
                    acadnet_add_polyLine2d(tp1, LayerName:="_PSM_TRASSA_TEPLO_T1",
                        AColor:=1)
                    acadnet_add_polyLine2d(tp2, LayerName:="_PSM_TRASSA_TEPLO_T2",
                        AColor:=5)
                End If

            Catch ex As Exception

            End Try

            Dim k = 0
            ' tp1 follows the pipes in order, so chain segment k becomes pipe k's right-side
            ' segment. The walk stops at the last vertex, whose base is Nothing.
            tp1.Reset()
            Do While tp1.MoveNext
                If tp1.Current.base Is Nothing Then Exit Do
                trs.Trubs(k).AXE.PlanSegment_R = MakeLine(tp1.Current, tp1.Current.base)
                k += 1
            Loop

            ' tp2 is walked from the last pipe backwards, and each segment is built end-to-start,
            ' which gives PlanSegment_L the same direction as PlanSegment_R.
            k = trs.Trubs.Count - 1
            tp2.Reset()
            Do While tp2.MoveNext
                If tp2.Current.base Is Nothing Then Exit Do
                trs.Trubs(k).AXE.PlanSegment_L = MakeLine(tp2.Current.base, tp2.Current)
                k -= 1
            Loop

            ' tk 0 handles the right pipe and tk 1 the left. A bend is drawn only between
            ' neighbouring pipes that both have sections and the same PPU diameter, and only if
            ' the catalog holds a bend record for that size.
            For tk = 0 To 1

                With trs
                    For i = 0 To .Trubs.Count - 2
                        Dim p1 = .Trubs(i)
                        Dim p2 = .Trubs(i + 1)
                        Dim sc1 = p1.GetSecObj
                        Dim sc2 As psm_uni_Sec.psm_Universal_Sec = p2.GetSecObj
                        If Not sc1 Is Nothing And Not sc2 Is Nothing Then
                            Dim d1 = p1.Get_project_Ppu_Dia
                            Dim d2 = p2.Get_project_Ppu_Dia
                            If d1 = d2 Then
                                Dim z = p1.GetProjectDia
                                Dim dia = ""
                                For n = 0 To ppuDiaList.Count - 1
                                    If ppuDiaList(n).Split(":")(0).Trim = d1.ToString.Trim Then
                                        dia = ppuDiaList(n).Split(":")(2).Trim
                                        Exit For
                                    End If
                                Next
                                For j = 0 To otvods.Length - 1
                                    If otvods(j).Split(":")(0).Trim = dia.Trim Then
                                        Dim pnt1 = IIf(tk = 0, p1.AXE.PlanSegment_R, p1.AXE.PlanSegment_L)
                                        Dim pnt2 = IIf(tk = 0, p2.AXE.PlanSegment_R, p2.AXE.PlanSegment_L)
                                        Dim pnt3 = New piket(pnt1.x, pnt1.y)
                                        pnt3.Add(pnt1.base)
                                        Dim pnt = pnt3.base
                                        pnt.Add(pnt2.base)
                                        Dim pnt4 As piket = pnt2.base

                                        ' Angle at the shared corner, in degrees rounded to two
                                        ' decimals; only an angle above 0 and up to 90 gets a
                                        ' bend.
                                        Dim ang = COMM_GET_ANGEL(pnt3, pnt)
                                        ang = Math.Round(ang * 180 / Math.PI, 2)

                                        ' The length field depends on the angle band: 61 and above
                                        ' uses field 4, 46–61 field 5, 31–46 field 6, and below 31
                                        ' field 7. Example: 45.5° uses field 6, and exactly 61°
                                        ' uses field 4.
                                        If ang > 0 And ang <= 90 Then
                                            Dim L = 1000
                                            If ang >= 61 Then L = CInt(otvods(j).Split(":")(4))
                                            If ang >= 46 And ang < 61 Then L = CInt(otvods(j).Split(":")(5))
                                            If ang >= 31 And ang < 46 Then L = CInt(otvods(j).Split(":")(6))
                                            If ang < 31 Then L = CInt(otvods(j).Split(":")(7))
                                            Dim LW As Integer = IIf(tk = 0, 1, 5)
                                            Dim polBypass As Polyline
                                            If tk = 0 Then
                                                ' The leg ends are passed ByRef as properties, so VB
                                                ' writes them back after the call: p1 now ends, and
                                                ' p2 now starts, at the bend rather than at the
                                                ' corner.
                                                polBypass = acadnet_PPU_Create_Image_Otvod_Standart(z, pnt3, pnt, pnt4, L, LW, p1.AXE.PlanEnd_R,
                                                p2.AXE.PlanStart_R)
                                            Else
                                                polBypass = acadnet_PPU_Create_Image_Otvod_Standart(z, pnt3, pnt, pnt4, L, LW, p1.AXE.PlanEnd_L,
                                                p2.AXE.PlanStart_L)
                                            End If
                                            Dim id = ""
                                            acadnet_add_entity(polBypass, id)
                                            acadnet_primitive_SetLayer(id, "_PSM_TRASSA_TEPLO_OTVOD")
                                        End If
                                    End If
                                Next
                            End If
                        End If
                    Next
                End With

            Next

            ' The outer ends of the run have no bend, so the first pipe starts, and the last pipe
            ' ends, at its own segment's endpoints.
            With trs.Trubs
                .Item(0).AXE.PlanStart_R = New piket(.Item(0).AXE.PlanSegment_R.x,
                                                     .Item(0).AXE.PlanSegment_R.y)

                .Item(0).AXE.PlanStart_L = New piket(.Item(0).AXE.PlanSegment_L.x,
                                                     .Item(0).AXE.PlanSegment_L.y)
                Dim j = .Count - 1

                .Item(j).AXE.PlanEnd_R = New piket(.Item(j).AXE.PlanSegment_R.base.x,
                                                     .Item(j).AXE.PlanSegment_R.base.y)

                .Item(j).AXE.PlanEnd_L = New piket(.Item(j).AXE.PlanSegment_L.base.x,
                                                     .Item(j).AXE.PlanSegment_L.base.y)
            End With

            'Ставим на тройнике начало на середину
            With trs.Para_TrnOtvs
                ' Pipe segment and tee position are compared with PntEqual2D at precision 4, and
                ' only tees mastered by this route count. The pipe then starts at the tee's
                ' pos_*_2 points and the previous pipe, if any, ends at pos_*_1. These override
                ' any bend ends set above.
                For i As Integer = 0 To trs.Trubs.Count - 1
                    Dim ps = trs.Trubs(i).AXE.PlanSegment
                    For j = 0 To .Count - 1
                        Dim prm = .Item(j)
                        If ps.PntEqual2D(prm.Plan_Axe_Position, 4) Then
                            If prm.trsMaster.AXE.ID = trs.AXE.ID Then
                                Dim trb = trs.Trubs(i)
                                trb.AXE.PlanStart_R = New piket(prm.pos_Right_2.x,
                                                           prm.pos_Right_2.y)
                                trb.AXE.PlanStart_L = New piket(prm.pos_Left_2.x,
                                                           prm.pos_Left_2.y)
                                Dim trbPrev = trs.Trubs(i).GetPrevTrb

                                If Not trbPrev Is Nothing Then

                                    trbPrev.AXE.PlanEnd_R = New piket(prm.pos_Right_1.x,
                                                           prm.pos_Right_1.y)
                                    trbPrev.AXE.PlanEnd_L = New piket(prm.pos_Left_1.x,
                                                           prm.pos_Left_1.y)
                                End If

                            End If
                        End If

                    Next
                Next
            End With

            ' Weld joints are placed every 11 units from each pipe's start, strictly short of its
            ' length. Example: L 30 gives marks at 11 and 22, L 22 gives only 11, and L 11 or less
            ' gives none.
            For i As Integer = 0 To trs.Trubs.Count - 1
                Dim tr = trs.Trubs(i)
                Dim stepp As Double = 11
                Dim ang = Math.Atan2(tr.AXE.PlanSegment.base.y - tr.AXE.PlanSegment.y,
                                      tr.AXE.PlanSegment.base.x - tr.AXE.PlanSegment.x)

                ' Each side has its own Try, so an exception skips that side's marks for this pipe
                ' only.
                Try
                    Dim L As Double = 0
                    ' A right pipe without its own end point is measured to the next pipe's end;
                    ' the left side has no such fallback.
                    If tr.AXE.PlanEnd_R Is Nothing Then
                        Dim nextT = tr.GetNextTrb
                        If Not nextT Is Nothing Then
                            L = tr.AXE.PlanStart_R.Len(nextT.AXE.PlanEnd_R)
                        End If
                    Else
                        L = tr.AXE.PlanStart_R.Len(tr.AXE.PlanEnd_R)
                    End If

                    Do While stepp < L

                        Dim pnt = New piket(tr.AXE.PlanStart_R.x + stepp * Math.Cos(ang),
                                            tr.AXE.PlanStart_R.y + stepp * Math.Sin(ang))

                        acadnet_add_polyLine2d_ID(acadnet_PPU_Create_Image_svarnoy_styk(ang, pnt, tr), AColor:=1,
                                                  LayerName:="_PSM_TRASSA_TEPLO_SVARNOY_STYK_T1")
                        stepp += 11

                    Loop
                Catch ex As Exception

                End Try

                Try
                    Dim L As Double = tr.AXE.PlanStart_L.Len(tr.AXE.PlanEnd_L)
                    stepp = 11

                    Do While stepp < L

                        Dim pnt = New piket(tr.AXE.PlanStart_L.x + stepp * Math.Cos(ang),
                                            tr.AXE.PlanStart_L.y + stepp * Math.Sin(ang))

                        acadnet_add_polyLine2d_ID(acadnet_PPU_Create_Image_svarnoy_styk(ang, pnt, tr), AColor:=5,
                                                  LayerName:="_PSM_TRASSA_TEPLO_SVARNOY_STYK_T2")
                        stepp += 11

                    Loop

                Catch ex As Exception

                End Try
            Next


        End If

    End Sub


    ''' <summary>
    ''' Returns the bend subcatalog as raw lines split on LF; callers still split each line on ":".
    ''' </summary>
    Public Shared Function PPU_GetOtvods() As String()
        Dim ppuDiaList As New List(Of String)
        LOAD_LIST_TRUB_DIAMETRS_BYCATOLOGNAME(ppuDiaList, "Ст.тр.ППУ", False)
        Dim ppuCatalog = Get_DB_Catalog_ByName("КАТАЛОГИ ЭЛЕМЕНТОВ ПРЕДИЗОЛИРОВАННЫХ ТРУБОПРОВОДОВ")
        Return Get_DB_SubCatalog_ByName("ОТВОДЫ", ppuCatalog.RecordsCatalog).Split(Chr(10))
    End Function

    ''' <summary>
    ''' Finds the first bend record whose field 9 equals Dia_mm numerically and returns its field 8
    ''' as an integer. Returns 0 when none matches. It also returns 0 when a record met before the
    ''' match fails to parse, since one Try covers the whole loop.
    ''' </summary>
    Public Shared Function PPU_OtvodGetRadius(Dia_mm As Integer) As Integer
        Dim otvods() As String = PPU_GetOtvods()
        Try
            For j = 0 To otvods.Length - 1
                If CDbl(otvods(j).Split(":")(9).Trim) = Dia_mm Then
                    Return CInt(otvods(j).Split(":")(8))
                End If
            Next
            Return 0
        Catch ex As Exception
            Return 0
        End Try

    End Function


    ''' <summary>
    ''' Bend length for a 90° corner. Maps the pipe's PPU diameter to field 2 of its catalog entry,
    ''' finds the bend record with that value in field 0 and returns field 4, the same field the
    ''' route routine uses for 61° and above. Returns 1000 when no record matches.
    ''' </summary>
    Public Shared Function psm_PPU_Otvod_GetLenByTrb_for_ang90(TRB As Communic) As Integer

        Dim ppuDia = TRB.Get_project_Ppu_Dia()
        Dim ppuDiaList As New List(Of String)
        Dim otvods() As String
        LOAD_LIST_TRUB_DIAMETRS_BYCATOLOGNAME(ppuDiaList, "Ст.тр.ППУ", False)
        Dim ppuCatalog = Get_DB_Catalog_ByName("КАТАЛОГИ ЭЛЕМЕНТОВ ПРЕДИЗОЛИРОВАННЫХ ТРУБОПРОВОДОВ")
        otvods = Get_DB_SubCatalog_ByName("ОТВОДЫ", ppuCatalog.RecordsCatalog).Split(Chr(10))
        Dim dia = ""
        For n = 0 To ppuDiaList.Count - 1
            If ppuDiaList(n).Split(":")(0).Trim = ppuDia.ToString.Trim Then
                dia = ppuDiaList(n).Split(":")(2).Trim
                Exit For
            End If
        Next

        For j = 0 To otvods.Length - 1
            If otvods(j).Split(":")(0).Trim = dia.Trim Then
                Return CInt(otvods(j).Split(":")(4))
            End If
        Next

        Return 1000

    End Function

    ''' <summary>
    ''' Looks up field 2 of the catalog entries for both pipes' PPU diameters, stopping once both
    ''' are found. It then shows both values to the user and returns Nothing.
    ''' </summary>
    Public Shared Function psm_PPU_Troynik_otv_PAR_GET_L1_L2(trb1 As Communic, trb2 As Communic) As piket
        Dim D11 = trb1.Get_project_Ppu_Dia()
        Dim D22 = trb2.Get_project_Ppu_Dia()
        Dim ppuDiaList As New List(Of String)
        LOAD_LIST_TRUB_DIAMETRS_BYCATOLOGNAME(ppuDiaList, "Ст.тр.ППУ", False)
        Dim ppuCatalog = Get_DB_Catalog_ByName("КАТАЛОГИ ЭЛЕМЕНТОВ ПРЕДИЗОЛИРОВАННЫХ ТРУБОПРОВОДОВ")
        Get_DB_SubCatalog_ByName("Тройниковые ответвления параллельные", ppuCatalog.RecordsCatalog).Split(Chr(10))
        Dim dia1 = ""
        Dim dia2 = ""

        For n = 0 To ppuDiaList.Count - 1
            Dim dia = ppuDiaList(n).Split(":")(0)
            If dia.Trim = D11.ToString.Trim Then
                dia1 = ppuDiaList(n).Split(":")(2).Trim
            End If
            If dia.Trim = D22.ToString.Trim Then
                dia2 = ppuDiaList(n).Split(":")(2).Trim
            End If
            If dia1 <> "" And dia2 <> "" Then Exit For
        Next


        psm_Msg_Box("T1:= " + dia1 + vbNewLine +
        "T2:= " + dia2 + vbNewLine, vbOKOnly, "ПС Профиль")
        Return Nothing
    End Function

    ''' <summary>
    ''' Picks an image builder by TypeElement. The tee branch uses trb1 as the pipe and the other
    ''' kinds use trb2, while D always comes from trb1. The two combined tee kinds differ only in
    ''' modeposVz (1 or -1) and use length 2200 and ellipse spacing 300. Unlisted kinds return
    ''' Nothing.
    ''' </summary>
    Public Shared Function COMM_PPU_CREATE_ELEMENT(TypeElement As PPU_ELEMENT, ang As Double, trb1 As Communic,
                                                   trb2 As Communic, aColor As Integer, position As piket) As Entity
        Dim ent As Entity = Nothing
        Dim trb = trb1
        If TypeElement <> PPU_ELEMENT.PPU_TROINIK_OTVOD Then trb = trb2
        Dim D = trb1.GetProjectDia
        Dim Lgood = 2200

        Select Case TypeElement

            Case PPU_ELEMENT.PPU_KRAN
                ent = acadnet_PPU_Create_Image_Kran(ang, position, trb, aColor)

            Case PPU_ELEMENT.PPU_VOZDUSHNIK
                ent = acadnet_PPU_Create_Image_vozduchnik(ang, position, trb, aColor)

            Case PPU_ELEMENT.PPU_TROINIK_BARABOTKA
                ent = acadnet_PPU_Create_Image_Kran_and_vozduchnik(ang, position, trb, aColor, 1, D, Lgood, 300)

            Case PPU_ELEMENT.PPU_TROINIK_KOTEL
                ent = acadnet_PPU_Create_Image_Kran_and_vozduchnik(ang, position, trb, aColor, -1, D, Lgood, 300)

            Case PPU_ELEMENT.PPU_TROINIK_OTVOD

                Dim D11 = psm_PPU_Get_Info_TrubByDia(trb1.Get_project_Ppu_Dia())
                Dim D22 = trb2.GetProjectDia
                ' Both tee lengths are the 90° bend length of the branch pipe, so the main pipe
                ' and the branch come out the same length.
                Dim L1 = psm_PPU_Otvod_GetLenByTrb_for_ang90(trb2)
                Dim L2 = L1
                psm_PPU_Troynik_otv_PAR_GET_L1_L2(trb1, trb2)
                ent = acadnet_PPU_Create_Image_TroinikOtv_Parallel(ang, D, D22, L1, L2, aColor, position)

        End Select

        Return ent

    End Function

End Class
