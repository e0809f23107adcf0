' Builds drawing primitives for a pipeline route profile sheet in the psm_out class: picket labels
' with tee and bend suffixes, tee symbols, and dimensions between route pipes and the
' communications crossing them. Each routine reads a route (Trassa), its pipes (Trubs) and its
' crossings (Pereses). It converts positions with the route's scale pair trs.ms, using x
' horizontally and y vertically, and appends each result to the ents list passed ByRef. Values in
' psmSettings decide which texts appear. Many lookups sit in Try blocks that drop the failing item
' silently, so one bad pipe or crossing does not stop the rest.
Imports Autodesk.AutoCAD.Colors
Imports Autodesk.AutoCAD.DatabaseServices
Imports acad_function_net
Imports obmevel.psm_knl.psm_user
Imports obmevel.psm_knl.psm_User.functions
Imports obmevel.psm_knl.psm_Global
Imports obmevel.psm_knl.psm_Global.psm_Vars
Imports obmevel.psm_knl.psm_Kernel
Imports obmevel.psm_knl.psm_function_system
Imports obmevel.psm_knl
Imports Autodesk.AutoCAD.Geometry, Point3d = Autodesk.AutoCAD.Geometry.Point3d
Imports milania
Imports obmevel.psm_knl.psm_uni_Sec
Imports obmevel.psm_knl.psm_mat
Imports Autodesk.AutoCAD.EditorInput
Imports psm_Vars = obmevel.psm_knl.psm_Global.psm_Vars

Partial Public Class psm_out
    ''' <summary>
    ''' For each pipe of the route, adds a rotated text with its start picket name plus tee and bend
    ''' suffixes. The last pipe also gets a text at its end picket. posPiket gives the y of the
    ''' header row where connection picket names go.
    ''' </summary>
    Private Shared Sub COMM_Project_Draw_PIKETY(ByVal trs As Trassa, ByRef ents As List(Of acad_ImageDataPrimitive), posPiket As piket)
        ' True when the points-name setting equals "Да"; in that case no text is added below, only
        ' tee symbols.
        Dim OformlDrawPointsName = psmSettings.Oforml_Draw_PointsName = "Да"
        ' Horizontal offset of a connection name from the pipe x, four fifths of the text height;
        ' for example, DEF_HTXT 2.5 gives 2.0.
        Dim dist As Double = psm_Cmd.psm_commads.DEF_HTXT - psm_Cmd.psm_commads.DEF_HTXT / 5
        ' Header row keyed "PLN_RAZ"; when it is Nothing, tee symbols and connection names are
        ' skipped.
        Dim _razdel_plano As piket = trs.MyShapka.GetStringByKey("PLN_RAZ")
        ' Vertical base for header rows: the route base level times the vertical scale, minus the
        ' header range height (range base y minus range y). Header row y values are added to it.
        Dim a As Double = trs._UGor * TryCast(trs.ms, psm_point2d).y - (TryCast(trs.MyShapka.Range.base, psm_point2d).y - TryCast(trs.MyShapka.Range, psm_point2d).y)
        ' Indexed with the pipe index below, so it must hold one picket per pipe in the same
        ' order; a Nothing entry skips the labels of that pipe.
        Dim _psm_Pikets As arrPikets = Trassa_Generate_planPikets(trs)
        ' Horizontal scale; pipe axis x values are multiplied by it to get drawing x.
        Dim k As Double = TryCast(trs.ms, psm_point2d).x
        For i = 0 To trs.Trubs.Count - 1
            Dim obj As Integer = 1
            Dim b As piket = Nothing
            Dim c As Trassa = Nothing
            Dim draw_align As Integer = 0
            Dim angle As Integer
            ' psm_IsConnect fills c, b, draw_align and angle ByRef. obj becomes 57 for a connected
            ' start and stays 1 otherwise, and it is passed to the text builder.
            If psm_IsConnect(trs, trs.Trubs(i), False, True, c, b, draw_align, angle) Then obj = 57
            Dim axeConnect As String = ""
            Dim _name_axe As String = ""
            Dim _pik As piket = _psm_Pikets(i)
            If _pik IsNot Nothing Then
                Dim _name As String = ""
                Dim _piket_name As String = Trassa_Generate_PiketName(trs, _pik, trs.Trubs(i), False)
                Try
                    ' c and b stay Nothing when there is no connection. Any exception here is
                    ' swallowed and leaves _name empty, so the fallback below uses the bare picket
                    ' name.
                    _name_axe = Trassa_Generate_PiketName(c, b, Nothing, False)
                    If _name_axe <> "" Then
                        Dim mater As String = ""
                        Try
                            mater = trs.Trubs(i).Mater
                        Catch ex As Exception

                        End Try

                        axeConnect = trs.Trubs(i).Trassa_Troynik_String(draw_align, mater, c)
                        ' Only the two profile settings put the connected route's picket in
                        ' parentheses; with the plan-row-only setting it is drawn as separate
                        ' header text further down.
                        If psmSettings.Draw_Connect_PIKET = "В профиле и в графе ""развернутый план""" Or psmSettings.Draw_Connect_PIKET = "В профиле" Then
                            _name = _name & _piket_name & "(" & _name_axe & ")" & axeConnect
                        Else
                            _name = _name & _piket_name & axeConnect
                        End If
                    End If
                Catch ex As Exception

                End Try

                Dim ch = trs.Trubs(i)
                ' A set LV_Trb gives the fixed "(2 отвода 90°)" suffix instead of the slope check
                ' below.
                Dim AngelConnect As Boolean = (ch.LV_Trb IsNot Nothing)
                Dim z1 As Boolean = False
                ' Turn-angle pipes replace the whole label with the picket name, "УП", the turn
                ' number and the angle string, so any tee suffix built above is dropped.
                If ch.IS_ANGEL Then
                    Try
                        Dim _angel As String = ch.UG_POV_F()
                        Dim angelpiklast As String = ""
                        If trs.INDEX_PIK.Trim <> "" Then angelpiklast = "^" & trs.INDEX_PIK & "^"
                        _name = _piket_name & " УП" & ch.UG_POV_NUM.ToString & " " & _angel

                    Catch ex As Exception

                    End Try
                ElseIf z1 And trs.TypeComm = "Газопровод" Then
                    If str_FindSubStr(_name, "тройник", True, 0) = False Then
                        _name = ""
                    End If
                Else
                    ' For other pipes, when no connection label was built, falls back to the bare
                    ' picket name.
                    If _name = "" Then _name = _piket_name & axeConnect
                End If
                Dim __xdtrb = ch.GetPrevTrb(1)
                If AngelConnect Then
                    _name = _name & "(2 отвода 90°)"
                Else
                    ' Slope magnitude, rounded to three decimals, is matched against tangents of
                    ' standard bends with ±0.001 tolerance: 0.577 (30°), 1.000 (45°) and 1.732
                    ' (60°). Example: func_Uklon -1.7321 rounds to 1.732 and adds "(отвод 60°)".
                    Dim mn As Double = Math.Round(Math.Abs(ch.func_Uklon), 3)
                    Dim b60 As Boolean = mn >= 1.731 And mn <= 1.733
                    Dim b45 As Boolean = mn >= 0.999 And mn <= 1.001

                    If (mn >= 0.576 And mn <= 0.578) Or b45 Or b60 Then
                        Dim val As String = "30"
                        If b45 Then val = "45"
                        If b60 Then val = "60"
                        _name = _name & "(отвод " & val.ToString & "°)"
                    Else
                        ' When this pipe's slope matches no bend, the preceding pipe from
                        ' GetPrevTrb(1) is checked the same way, and its bend is appended to this
                        ' pipe's label.
                        If __xdtrb IsNot Nothing Then
                            Dim mn2 As Double = Math.Round(Math.Abs(__xdtrb.func_Uklon), 3)
                            Dim b602 As Boolean = mn2 >= 1.731 And mn2 <= 1.733
                            Dim b452 As Boolean = mn2 >= 0.999 And mn2 <= 1.001

                            If (mn2 >= 0.576 And mn2 <= 0.578) Or b452 Or b602 Then
                                Dim val As String = "30"
                                If b452 Then val = "45"
                                If b602 Then val = "60"
                                _name = _name & "(отвод " & val.ToString & "°)"
                            End If
                        End If

                    End If


                End If

                Dim _dist As Double
                ch = Nothing
                ' Drawing x of the pipe start: axis x times the horizontal scale.
                _dist = trs.Trubs(i).AXE.x * k
                ' A tee symbol is placed only when a tee string was built and the header has the
                ' plan row.
                If axeConnect <> "" And _razdel_plano IsNot Nothing Then
                    Dim v2 As New piket(_dist, a + _razdel_plano.y)
                    ents.Add(acadnet_CreateImage_Troynik_GAZ(v2, angle, 0, "_PSM_TROYNIK"))
                    Dim mater As String = trs.Trubs(i).Mater

                    ' Connection picket names go into the header row at posPiket, shifted right by
                    ' dist and rotated 90°.
                    Dim _pos As Double = a + posPiket.y
                    Dim v3 As New piket(_dist + dist, _pos)
                    If psmSettings.Draw_Connect_PIKET = "В графе ""развернутый план""" Or psmSettings.Draw_Connect_PIKET = "В профиле и в графе ""развернутый план""" Then
                        If Not OformlDrawPointsName Then
                            ents.Add(acadnet_CreateImage_Mtext(v3, _name_axe, psm_Cmd.psm_commads.DEF_HTXT, 90, "_PSM_CONNECT_PIKET", 3, New piket(_pos - 0.5, _pos - 0.5), New piket(_pos + 0.5, _pos + 0.5),
                                                           AttachmentPoint.MiddleCenter, "0.6", Nothing))
                        End If

                    End If

                End If
                ' The main label sits left of the pipe start by 1.2 text heights and 0.4 above the
                ' route base level. Example: x 100 with DEF_HTXT 2.5 puts it at x 97.
                Dim v As New piket(_dist - psm_Cmd.psm_commads.DEF_HTXT - psm_Cmd.psm_commads.DEF_HTXT / 5, trs._UGor + 0.4)
                ' Labels containing "тройник" use the tee picket layer; all others use the plain
                ' picket layer.
                Dim s As String = IIf(str_FindSubStr(_name, "тройник", True, 0), "_PSM_PROJECT_TROYNIK_PIK_NAME", "_PSM_PROJECT_PIKET_NAME")

                ' Angle pipes override the connection value with 5.
                If trs.Trubs(i).IS_ANGEL Then
                    obj = 5
                End If
                If Not OformlDrawPointsName Then
                    ents.Add(acadnet_CreateImage_Mtext(v, _name, psm_Cmd.psm_commads.DEF_HTXT, 90, s, obj, Nothing, Nothing,
                                       AttachmentPoint.BaseAlign, "0.6", Nothing))
                End If

            End If

            ' The last pipe also gets a label at its end picket _pik.base. Its connection check
            ' passes True as the first flag and sets obj to 3 when connected.
            If i = trs.Trubs.Count - 1 Then
                If _pik IsNot Nothing AndAlso _pik.base IsNot Nothing Then
                    Dim trb = trs.Trubs(i)
                    Dim _name As String = Trassa_Generate_PiketName(trs, _pik.base, Nothing, False)

                    Dim draw_align_conn As Integer = 0

                    axeConnect = ""
                    ' c, b and angle are overwritten ByRef here, and the tee symbol below uses
                    ' this angle.
                    If psm_IsConnect(trs, trb, True, True, c, b, draw_align_conn, angle) Then
                        obj = 3
                        Try
                            Dim _name_axe_ As String = Trassa_Generate_PiketName(c, b, Nothing, False)
                            If _name_axe_ <> "" Then
                                Dim mater As String = trb.Mater

                                axeConnect = trb.Trassa_Troynik_String(draw_align_conn, mater, c)
                                _name = _name & axeConnect
                                ' The end x comes from AXE.base, the pipe's end point, times the
                                ' horizontal scale.
                                Dim _dist As Double = TryCast(trs.Trubs(i).AXE.base, psm_point2d).x * k
                                Dim _pos As Double = a + posPiket.y
                                Dim v2 As New piket(_dist + dist, _pos)


                                If Not OformlDrawPointsName Then
                                    ents.Add(acadnet_CreateImage_Mtext(v2, _name_axe_, psm_Cmd.psm_commads.DEF_HTXT, 90, "_PSM_CONNECT_PIKET", 3, New piket(_pos - 0.5, _pos - 0.5), New piket(_pos + 0.5, _pos + 0.5),
                                                                       AttachmentPoint.MiddleCenter, "0.6", Nothing))

                                End If
                            End If
                        Catch ex As Exception

                        End Try

                    Else
                        obj = 1
                    End If
                    If trs.Trubs(i).IS_ANGEL Then
                        obj = 5
                    End If
                    If axeConnect <> "" And _razdel_plano IsNot Nothing Then

                        ' For the last pipe the tee symbol is placed at the pipe's end x, like
                        ' the label.
                        Dim v2 As New piket(TryCast(trs.Trubs(i).AXE.base, psm_point2d).x * k, a + _razdel_plano.y)
                        ents.Add(acadnet_CreateImage_Troynik_GAZ(v2, angle, 0, "_PSM_TROYNIK"))
                    End If
                    ' The end label always goes to the plain picket layer, even when a tee suffix
                    ' was appended.
                    Dim v As New piket(TryCast(trs.Trubs(i).AXE.base, psm_point2d).x * k - psm_Cmd.psm_commads.DEF_HTXT - psm_Cmd.psm_commads.DEF_HTXT / 5, trs._UGor + 0.4)
                    If Not OformlDrawPointsName Then
                        ents.Add(acadnet_CreateImage_Mtext(v, _name, psm_Cmd.psm_commads.DEF_HTXT, 90, "_PSM_PROJECT_PIKET_NAME", obj, Nothing, Nothing, AttachmentPoint.BaseAlign, "0.6", Nothing))
                    End If
                End If
            End If
        Next
    End Sub
    ''' <summary>
    ''' For each crossing, gathers route pipes whose axis span contains the crossing's edges. It
    ''' then asks cPiket.Shorts_Perpendicular for a dimension, added on layer "_PSM_PERP_DIM".
    ''' </summary>
    Private Shared Sub COMM_GEO_DRAW_COMM_HOLE_GNB(ByVal trs As Trassa, ByVal vdist As Double, ByRef ents As List(Of acad_ImageDataPrimitive), dbDoc As Database)

        Dim vscale As Double = TryCast(trs.ms, psm_point2d).y
        Dim hscale As Double = TryCast(trs.ms, psm_point2d).x
        If trs.Pereses IsNot Nothing Then
            For Each peres As Communic In trs.Pereses
                Dim block As New List(Of Communic)
                Dim ppx As Double = TryCast(peres.ProfPos, psm_point2d).x
                ' Profile x divided by the horizontal scale gives the plan distance; for example,
                ' 500 with scale 10 gives 50.
                Dim peresdistPLan As Double = TryCast(peres.ProfPos, psm_point2d).x / hscale
                Dim z1 = 0.0

                ' Width over 1000 is the offset to each side of the crossing, so 50 with 0.2 tests
                ' 49.8 and 50.2. A crossing inside a parent casing uses zero, so only its centre
                ' is tested.
                Dim lgrad As Double = peres.GetWidthTrubsAxes(z1, False) / 1000
                If peres.isParentExistFutlar() Then lgrad = 0.0

                Dim __left As Double = peresdistPLan - lgrad
                Dim __right As Double = peresdistPLan + lgrad

                Dim pikL As New piket(__left, 0)
                pikL.Add(New piket(__right, 0))
                For Each trb As Communic In trs.Trubs

                    ' Pipes connected to the crossing with either flag value are excluded.
                    Dim draw_align_ As Boolean = acad_function_outprofil.acad_psm_IsConnect_ByPeresItem(trs, trb, peres, False, True) Or _
                        acad_function_outprofil.acad_psm_IsConnect_ByPeresItem(trs, trb, peres, True, True)
                    Dim c61 As Boolean = False
                    If lgrad = 0.0 Then
                        c61 = trb.AXE.InIntervalX(__left, False)
                    Else
                        c61 = trb.AXE.InIntervalX(__left, False) Or trb.AXE.InIntervalX(__right, False)
                    End If
                    ' Crossings with autoFutlar never collect pipes.
                    If Not peres.autoFutlar And c61 And Not draw_align_ Then
                        block.Add(trb)
                    End If
                Next
                If block.Count > 0 Then
                    Dim _harak As Communic = Nothing

                    Dim _diatrub As Double = 0
                    Dim _ddhoriz As Double = 0

                    Try
                        ' GetWidthTrubsAxes also returns a horizontal offset in _ddhoriz ByRef.
                        ' For a project crossing that offset becomes the max diameter divided by
                        ' 2000. An error leaves both values at zero.
                        _diatrub = peres.GetWidthTrubsAxes(_ddhoriz, False) / 1000

                        If peres.isParentExistFutlar Then
                            _diatrub = 0.0
                        End If
                        If peres.IsProject Then
                            _ddhoriz = (peres.maxDia_peres) / 2000
                        End If

                    Catch ex As Exception

                    End Try

                    Dim vcontrolmode = psmSettings.Oforml_ControlMode
                    ' Height zone of the crossing; when it is Nothing, no dimension is produced
                    ' for this crossing.
                    Dim zoneOfLine As piket = GetZone_(peres, True, vcontrolmode, 0)
                    Dim ddpik As piket = Nothing
                    Dim xyz As Boolean = zoneOfLine IsNot Nothing
                    If xyz Then
                        Dim ppik As New piket(0, 0, New descrH(Math.Min(zoneOfLine.H1.H, zoneOfLine.H2.H), "не определен"), New descrH(Math.Max(zoneOfLine.H1.H, zoneOfLine.H2.H), "не определен"))
                        ' Middle height of the crossing zone; both height bounds passed on equal
                        ' it because DeltaPeres stays 0.
                        Dim ppikhr As Double = ppik.H1.H + (ppik.H2.H - ppik.H1.H) / 2

                        Dim exHandleVert As List(Of Line) = Nothing

                        ' The project diameter of the first collected pipe, divided by 2000, is
                        ' passed as ComDia.
                        Dim ComDia As Double = (block(0).GetProjectDia(False)) / 2000
                        Dim DeltaPeres As Double = 0
                        If lgrad = 0 Then DeltaPeres = 0
                        ddpik = cPiket.Shorts_Perpendicular(block, peresdistPLan, _diatrub, ppikhr - DeltaPeres, ppikhr + DeltaPeres, _harak, exHandleVert, _ddhoriz, ComDia)
                    End If
                    ' A dimension is added only when Shorts_Perpendicular returned both a picket
                    ' and a pipe in _harak.
                    If ddpik IsNot Nothing And _harak IsNot Nothing Then
                        ents.Add(acadnet_CreateImage_dimention(ddpik, ddpik.base, 0.3, "", "_PSM_PERP_DIM", dbDoc, True, Nothing, "psm_dim_profil_Y", True))
                    End If
                End If
            Next
        End If
    End Sub
    ''' <summary>
    ''' For every pipe and crossing pair where the crossing lies within the pipe's x span,
    ''' dimensions the vertical gap between their height zones when the zones do not overlap.
    ''' </summary>
    Private Shared Sub COMM_GEO_DRAW_COMM_HOLE(ByVal trs As Trassa, ByVal vdist As Double, ByRef ents As List(Of acad_ImageDataPrimitive), dbDoc As Database)

        Dim vscale As Double = TryCast(trs.ms, psm_point2d).y
        Dim hscale As Double = TryCast(trs.ms, psm_point2d).x

        For Each trb As Communic In trs.Trubs
            If trs.Pereses IsNot Nothing Then
                For j = 0 To trs.Pereses.Count - 1
                    Dim DrawStvol As Boolean = False
                    Dim peres As Communic = trs.Pereses(j)
                    Dim draw_align As Boolean = acad_function_outprofil.acad_psm_IsConnect_ByPeresItem(trs, trb, peres, False, True) Or _
                        acad_function_outprofil.acad_psm_IsConnect_ByPeresItem(trs, trb, peres, True, True)
                    Dim pp As Double = TryCast(peres.ProfPos, psm_point2d).x

                    ' pp / hscale gives the plan distance, compared inclusively with AXE.x and
                    ' AXE.base.x. The test passes only when the start x is not greater than the
                    ' end x.
                    If Not peres.autoFutlar And _
                        pp / hscale >= TryCast(trb.AXE, psm_point2d).x And _
                        pp / hscale <= TryCast(trb.AXE.base, psm_point2d).x And _
                        Not draw_align And Not DrawStvol Then
                        Try
                            Dim profileName1 = trb.isProjectKabel
                            Dim pergKbl = peres.isKabel

                            Dim vcontrolmode = psmSettings.Oforml_ControlMode
                            ' The pipe zone is taken at the crossing position pp, while the
                            ' crossing zone is taken at 0.
                            Dim pikTrb As piket = GetZone_(trb, False, vcontrolmode, pp)
                            Dim pikPeres As piket = GetZone_(peres, True, vcontrolmode, 0)

                            Try
                                ' Stores the pipe's heights on the crossing, and a later pipe over
                                ' the same crossing overwrites them. A Nothing pikTrb throws here
                                ' and the error is ignored.
                                trs.Pereses(j).pH1H2 = New piket(0, 0, New descrH(pikTrb.H1.H, "не определен"), New descrH(pikTrb.H2.H, "не определен"))
                            Catch ex As Exception

                            End Try


                            If pikTrb IsNot Nothing And pikPeres IsNot Nothing Then
                                Dim mn1 As Double = 0
                                Dim mx1 As Double = 0

                                ' Overlapping height ranges get no gap dimension.
                                Dim _cross As Boolean = CrossHIntervals(pikTrb, pikPeres, mn1, mx1)

                                ' Bounds are normalised to the minimum in H1 and the maximum in
                                ' H2, because zones may hold the heights in either order.
                                Dim iz As New piket(0, 0, New descrH(Math.Min(pikTrb.H1.H, pikTrb.H2.H), "не определен"), New descrH(Math.Max(pikTrb.H1.H, pikTrb.H2.H), "не определен"))
                                Dim iz2 As New piket(0, 0, New descrH(Math.Min(pikPeres.H1.H, pikPeres.H2.H), "не определен"), New descrH(Math.Max(pikPeres.H1.H, pikPeres.H2.H), "не определен"))

                                If Not _cross Then
                                    Dim ppikhr As Double = iz.H1.H + (iz.H2.H - iz.H1.H) / 2
                                    Dim ppikhr2 As Double = iz2.H1.H + (iz2.H2.H - iz2.H1.H) / 2

                                    Dim vert As piket
                                    Dim vert2 As piket
                                    ' The lower object is found by midpoint, and the dimension
                                    ' runs from its top to the other's bottom. Example: pipe
                                    ' 10.0–10.5 and crossing 11.2–11.6 have midpoints 10.25 and
                                    ' 11.4, giving a gap from 10.5 to 11.2, that is 0.7.
                                    If ppikhr < ppikhr2 Then
                                        vert = New piket(pp, iz.H2.H)
                                        vert2 = New piket(pp, iz2.H1.H)
                                    Else
                                        vert = New piket(pp, iz2.H2.H)
                                        vert2 = New piket(pp, iz.H1.H)
                                    End If
                                    ' A vdist of zero draws every gap. Otherwise the gap divided
                                    ' by the route's vertical scale must not exceed vdist.
                                    If Math.Abs(TryCast(vert, psm_point2d).y - TryCast(vert2, psm_point2d).y) / TryCast(trs.ms, psm_point2d).y <= vdist Or vdist = 0 Then
                                        ' Heights become drawing y by multiplying by vscale; x
                                        ' stays pp, already a profile coordinate.
                                        DirectCast(vert, psm_point2d).y *= vscale
                                        DirectCast(vert2, psm_point2d).y *= vscale
                                        ents.Add(acadnet_CreateImage_dimention(vert, vert2, 0.3, "", "_PSM_VERT_DIM", dbDoc, True, Nothing, "psm_dim_profil_Y", False))
                                    End If
                                End If
                            End If
                        Catch ex As Exception

                        End Try

                    End If
                Next
            End If
        Next
    End Sub
#Region "Построение объектов"

    ''' <summary>
    ''' Returns Nothing for every crossing, project or not, so callers get no entity.
    ''' </summary>
    Public Function Create_Image_Peres_Gabarit(ByVal peres As Communic) As Entity
        If peres.IsProject Then
            If peres.isProjectKanal Then
                Dim _section = peres.GetSecObj
                If _section IsNot Nothing Then
                    Dim d As Double = _section.GetKanW(2 * _section.GKanal.Kw) / 1000
                End If
            Else
                If peres.prOboyma IsNot Nothing Then
                    Dim w As Double = peres.prOboyma.ObSize.x
                End If
                If peres.prFut IsNot Nothing Then
                    Dim fn = peres.IsFDia
                End If
            End If
        End If

        Return Nothing
    End Function

#End Region
End Class
