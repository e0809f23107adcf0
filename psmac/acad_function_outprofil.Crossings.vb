' Builds the drawing primitives for the active route's crossings on a profile and appends them to
' a caller-supplied list. The single shared method first draws connector lines between linked
' crossing pairs. It then walks every crossing and, depending on the style settings, adds
' GOST-style elevation callouts, a rotated comment text with its leader lines, and a cross-section
' shape chosen by crossing kind: cable, pipe group with casings and beam supports, channel,
' conduit or rectangle. Shields, project shells and a status cross come last. Layout values come
' from the global route, its scale factors and the settings object.
Imports obmevel.psm_intf
Imports obmevel.psm_knl
Imports obmevel.psm_knl.psm_Kernel
Imports obmevel.psm_dc
Imports obmevel.milania
Imports obmevel.psm_atm
Imports psm_ac.psm_Cmd.psm_commads

Partial Public Class acad_function_outprofil

    ''' <summary>
    ''' Appends primitives to ents rather than writing to db. db is used only to resolve block
    ''' references and to append a text briefly so its extents can be measured. A failure for one
    ''' crossing shows a message box with the crossing index, and the loop moves on to the next
    ''' crossing. Primitives added for that crossing before the failure stay in ents.
    ''' </summary>
    Public Shared Sub COMM_DRAW_PERES(ByRef ents As List(Of acad_function_net.acad_ImageDataPrimitive), ByRef db As Teigha.DatabaseServices.Database)

        ' True when the setting is anything other than "Да". In that mode the per-crossing drawing
        ' at the condition further down skips project crossings.
        Dim no_gost As Boolean = psm_Global.psm_Vars.psmSettings.Out_PrPeres_CAD_SYSTEM <> "Да"
        ' Horizontal and vertical scale factors of the active route. Millimetre sizes are turned
        ' into drawing units as mm / 1000 (or / 2000 for a radius) times these factors.
        Dim kofX As Double = psm_Global.psm_Vars.ActiveTrassa.ms.x
        Dim kofY As Double = psm_Global.psm_Vars.ActiveTrassa.ms.y

        ' For each linked pair of crossings, both crossing zones (indices 0 and 1) are joined when
        ' both ends have that zone. The H1 heights are joined by one colour-7 line and the H2
        ' heights by another, so each complete zone gives two lines.
        For Each svz In psm_Global.psm_Vars.ActiveTrassa.SvjazkaPeres
            Dim x1 = svz.per1.ProfPos.x
            Dim x2 = svz.per2.ProfPos.x
            For i = 0 To 1
                Dim er1 = svz.per1.ExHZone(i)
                Dim er2 = svz.per2.ExHZone(i)
                ' VB's And evaluates both operands, so both ExHZone lookups run even when the
                ' first one is Nothing.
                If er1 IsNot Nothing And er2 IsNot Nothing Then
                    ents.Add(psm_out.acadnet_CreateImage_line(New piket(x1, er1.H1.H), New piket(x2, er2.H1.H), 7, , "_PSM_PERES_LINE_CONNECT"))
                    ents.Add(psm_out.acadnet_CreateImage_line(New piket(x1, er1.H2.H), New piket(x2, er2.H2.H), 7, , "_PSM_PERES_LINE_CONNECT"))
                End If
            Next
        Next
        With psm_Global.psm_Vars.ActiveTrassa.Pereses
            Dim isGaz As Boolean = psm_Global.psm_Vars.ActiveTrassa.TypeComm = "Газопровод"
            Dim allPeres As New List(Of Double)
            ' The index i is kept, not replaced by For Each, because it is passed to
            ' GetOffSets_Per_InActTrs through Item(i) and printed in the error message.
            For i = 0 To .Count - 1
                With .Item(i)
                    ' The GOST callout block runs only under this exact style string.
                    ' Calc_vynoska_Peres is called first because the code below reads the .vti it
                    ' prepares.
                    If psm_Global.psm_Vars.psmSettings.Oforml_STYLE_PERES = "По ГОСТ 21.704-2011" Then
                        .Calc_vynoska_Peres()
                        Try
                            ' For crossings whose upper-cased name contains "ОСЬ", the callout is
                            ' suppressed (vti cleared) and Specif is drawn as two texts. The part
                            ' after ":" goes 0.75 above the position, and the part before it goes
                            ' 0.4 left and 0.25 above. If Specif has no ":", arr(1) throws before
                            ' anything is added and the empty Catch leaves only the cleared
                            ' callout.
                            If .Name.ToUpper.IndexOf("ОСЬ") <> -1 Then
                                .vti = Nothing
                                Dim arr = .Specif.Split(":")
                                Dim p2 As New piket(.ProfPos.x, .ProfPos.y + 0.75)
                                Dim p1 As New piket(.ProfPos.x - 0.4, .ProfPos.y + 0.25)
                                Dim img = psm_out.acadnet_CreateImage_Text(p2, arr(1).Trim(), DEF_HTXT, 0, , , , "_PSM_PERES_TEXT_AD")
                                ents.Add(img)
                                img = psm_out.acadnet_CreateImage_Text(p1, arr(0).Trim(), DEF_HTXT, 0, , , , "_PSM_PERES_TEXT_AD")
                                ents.Add(img)
                            End If
                        Catch ex As Exception
                        End Try

                        If Not .vti Is Nothing Then
                            ' The block name combines side and text direction. For example, Left =
                            ' True and Uptxt = False gives "PSM_OTM_LEFT_DW", which is placed on
                            ' layer "_PSM_OTM_LEFT_DW". The block is marked to be exploded and
                            ' carries the callout object.
                            Dim bname As String = IIf(.vti.Left, "PSM_OTM_LEFT", "PSM_OTM_RIGHT") & IIf(.vti.Uptxt, "_UP", "_DW")

                            Dim img = psm_out.acadnet_CreateImage_BlockReference(bname, 1, 1, 1, 0, db, .vti.pos)
                            img.LayerName = "_" & bname
                            img.IsExplode = True
                            img.iv_trb = .vti
                            ents.Add(img)

                            ' The horizontal leader starts 0.02 beyond the block's insertion point
                            ' on the block's side and runs at the callout height to the crossing's
                            ' x position.
                            Dim xpos_l As Double = IIf(.vti.Left, .vti.pos.x - 0.02, .vti.pos.x + 0.02)
                            Dim xpos_p As Double = .ProfPos.x
                            Dim p1 As New piket(xpos_l, .vti.pos.y)
                            Dim p2 As New piket(xpos_p, .vti.pos.y)
                            ents.Add(psm_out.acadnet_CreateImage_line(p1, p2, 7, , "_PSM_OTM_LINE_", ""))

                        End If
                    End If
                    ' Equivalent to: draw when no_gost is False, or when the crossing is not a
                    ' project one.
                    If Not no_gost Or (no_gost And Not .IsProject) Then
                        Try
                            Dim xpos As Double = .ProfPos.x
                            ' Top level of the crossing in drawing units. It becomes yline_pv, the
                            ' reference height for every shape and leader below.
                            Dim ypos = .ProfPos.H1.H * kofY
                            Dim yBF_out As Double = 0
                            Dim is_truba As Boolean
                            Dim is_telph As Boolean
                            ' IIf evaluates both branches, so maxDia_peres and GB.h are read even
                            ' when HKabelEditPiket selects 0. For project crossings Dia_peres
                            ' replaces the value unconditionally.
                            Dim d_dia As Double = IIf(.HKabelEditPiket, 0, .maxDia_peres)
                            If .IsProject Then d_dia = .Dia_peres
                            Dim d_dia_Kanal As Double = IIf(.HKabelEditPiket, 0, CInt(.GB.h))
                            is_truba = .isTruba
                            is_telph = .isTelph
                            ' yBF_out is the depth from the top down to the ground-facing edge. It
                            ' is half a pipe diameter (mm / 2000) or a full conduit height (mm /
                            ' 1000). For example, a 530 mm pipe with kofY = 1 gives 0.265. The
                            ' conduit test comes second, so it wins when both flags are set.
                            If is_truba Then yBF_out = d_dia * kofY / 2000
                            If is_telph Then yBF_out = d_dia_Kanal * kofY / 1000
                            Dim comment As String = .Profil_Comment(Not psm_Global.psm_Vars.ActiveTrassa.IsGAZ, psm_Global.psm_Vars.ActiveTrassa)
                            ' A user-defined text offset for this crossing. Without one the offset
                            ' stays (0, 0), and that zero x selects the straight-leader branch
                            ' below.
                            Dim off As profil_per_offset = psm_User.functions.GetOffSets_Per_InActTrs(psm_Global.psm_Vars.ActiveTrassa.Pereses.Item(i))
                            Dim ptOffsetTxt As New psm_point2d(0, 0)
                            If Not off Is Nothing Then
                                ptOffsetTxt = New psm_point2d(off.offX, off.offY)
                            End If
                            ' The comment's base height comes from the route's _UGor level. The
                            ' text starts 0.6 above it by default, or 0.4 above it when a fixed
                            ' comment distance is configured.
                            Dim ypos_comment = psm_Global.psm_Vars.ActiveTrassa._UGor * kofY
                            Dim ypos_comment_off = 0.6
                            If psm_Global.psm_Vars.psmSettings.Oforml_Comment_Dist > 0 Then ypos_comment_off = 0.4
                            Dim xpos_comment As Double = xpos
                            ' On gas routes, comments that mention the start or end of a project
                            ' casing are shifted left by one text height.
                            If isGaz AndAlso (psm_function_system.Str_FindSubStr(comment, "начало пр. футляра", True) Or psm_function_system.Str_FindSubStr(comment, "конец пр. футляра", True)) Then
                                xpos_comment = xpos_comment - DEF_HTXT
                            End If
                            Dim offsetYComments As Double = 0
                            Try
                                Dim ypos_exhz = .ProfPos.y
                                ' The offset is chosen so that adding it to ypos_comment gives
                                ' Oforml_Comment_Dist + ProfPos.y. For example, base 100, distance
                                ' 2 and ProfPos.y 95 give an offset of -3, and the comment base
                                ' becomes 97. The offset is applied only when the distance is
                                ' positive.
                                offsetYComments = psm_Global.psm_Vars.psmSettings.Oforml_Comment_Dist - ypos_comment + ypos_exhz
                            Catch ex As Exception

                            End Try
                            If psm_Global.psm_Vars.psmSettings.Oforml_Comment_Dist > 0 Then ypos_comment = ypos_comment + offsetYComments
                            Dim txt_layer As String = "_PSM_PERES_TXT"
                            If .IsProject Then txt_layer = "_PSM_PR_PERES_TXT"
                            ' This is the visible comment text, rotated 90 degrees and
                            ' left-aligned. Project crossings get their own layer.
                            Dim img_txt_point = psm_out.acadnet_CreateImage_Text(New piket(xpos_comment + ptOffsetTxt.x, ypos_comment + ypos_comment_off), comment, DEF_HTXT, Math.PI / 2, Teigha.DatabaseServices.TextHorizontalMode.TextLeft, Teigha.DatabaseServices.TextVerticalMode.TextVerticalMid, .acadColor,
                                                 txt_layer)
                            ents.Add(img_txt_point)
                            ' An identical text is appended straight to db only to measure it. Its
                            ' extents give y_txt, and it is then deleted. The leaders below are
                            ' sized from that measured height, so they end just past the rotated
                            ' text.
                            Dim img_txt = psm_out.acadnet_CreateImage_Text(New piket(xpos_comment + ptOffsetTxt.x, ypos_comment + ypos_comment_off), comment, DEF_HTXT, Math.PI / 2, Teigha.DatabaseServices.TextHorizontalMode.TextLeft, Teigha.DatabaseServices.TextVerticalMode.TextVerticalMid, .acadColor,
                                                 "_PSM_PERES_TXT")
                            Dim obj_id As Teigha.DatabaseServices.ObjectId = psm_out.acadnet_primitive_append(db, img_txt)


                            ' yline_pn is the reference for the status cross, 0.5 below the top.
                            ' The conduit branch moves both values later, before the cross is
                            ' drawn.
                            Dim yline_pv As Double = ypos
                            Dim yline_pn As Double = yline_pv - 0.5
                            Dim colorb As Integer = .acadColor
                            ' Leaders are drawn only if the measuring text produced an entity.
                            ' Otherwise y_txt is unavailable and the crossing gets no leaders.
                            If Not img_txt.Ent Is Nothing Then
                                Dim txt_Ent = acad_function_net.acadnet_Primitive_GetByID(obj_id, db)
                                Dim y_txt = acad_function_net.acadnet_Primitive_GetExtents_ByID_or_Ent(obj_id, True, txt_Ent).Base.y
                                acad_function_net.acadnet_Primitive_Delete_ByID(obj_id, db)

                                ' The lower end of the leader is either the ground point scaled by
                                ' kofY (setting "Да") or the top minus yBF_out. For example, a top
                                ' of 95 and a 530 mm pipe at kofY = 1 give 94.735.
                                Dim y_ground As Double = IIf(psm_Global.psm_Vars.psmSettings.OnLineToBlackZem = "Да", .ProfPos.y * kofY, yline_pv - yBF_out)
                                ' A zero x offset gives a straight vertical leader under the text.
                                ' A non-zero one goes to the branch further down, which draws an
                                ' elbow out to the shifted text.
                                If ptOffsetTxt.x = 0 Then
                                    If psm_Global.psm_Vars.psmSettings.Oforml_Comment_Dist = 0 Then
                                        If Not .pH1H2 Is Nothing Then
                                            ' A top level of exactly 0 is treated as a
                                            ' construction-axis crossing. The leader then starts
                                            ' from the profile position itself rather than from
                                            ' y_ground.
                                            If yline_pv = 0 Then 'по строительной оси
                                                ents.Add(psm_out.acadnet_CreateImage_line(New piket(.ProfPos.x, .ProfPos.y * kofY), New piket(xpos, .pH1H2.H2.H), colorb,
                                                    , "_PSM_PERES_LINE"))
                                                ents.Add(psm_out.acadnet_CreateImage_line(New piket(xpos, .pH1H2.H1.H * kofY), New piket(xpos, y_txt + 0.2), colorb,
                                                    , "_PSM_PERES_LINE"))
                                            Else
                                                ' When pH1H2 is known and the ground end is at or
                                                ' above its H2, the leader is split into two lines.
                                                ' One runs from the ground down to H2, and the other
                                                ' from H1 up to the text, so nothing is drawn
                                                ' between H2 and H1. Otherwise a single line runs
                                                ' from the ground to the text.
                                                If y_ground >= .pH1H2.H2.H Then
                                                    ents.Add(psm_out.acadnet_CreateImage_line(New piket(xpos, y_ground), New piket(xpos, .pH1H2.H2.H), colorb,
                                                        , "_PSM_PERES_LINE"))
                                                    ents.Add(psm_out.acadnet_CreateImage_line(New piket(xpos, .pH1H2.H1.H), New piket(xpos, y_txt + 0.2), colorb,
                                                        , "_PSM_PERES_LINE"))
                                                Else
                                                    ents.Add(psm_out.acadnet_CreateImage_line(New piket(xpos, y_ground), New piket(xpos, y_txt + 0.2), colorb,
                                                        , "_PSM_PERES_LINE"))
                                                End If
                                            End If
                                        Else
                                            If yline_pv = 0 Then 'по строительной оси
                                                ents.Add(psm_out.acadnet_CreateImage_line(New piket(.ProfPos.x, .ProfPos.y * kofY), New piket(xpos, y_txt + 0.2), colorb,
                                                    , "_PSM_PERES_LINE"))
                                            Else
                                                ents.Add(psm_out.acadnet_CreateImage_line(New piket(xpos, y_ground), New piket(xpos, y_txt + 0.2), colorb,
                                                    , "_PSM_PERES_LINE"))
                                            End If
                                        End If
                                    End If
                                    ' With no fixed distance, only a stub is drawn, from the
                                    ' comment base to 0.1 below the text start. With a fixed
                                    ' distance, the line runs from the text start down to the
                                    ' crossing top.
                                    If psm_Global.psm_Vars.psmSettings.Oforml_Comment_Dist = 0 Then
                                        ents.Add(psm_out.acadnet_CreateImage_line(New piket(xpos, ypos_comment), New piket(xpos, ypos_comment + ypos_comment_off - 0.1), colorb,
                                            , "_PSM_PERES_LINE"))
                                    Else
                                        ents.Add(psm_out.acadnet_CreateImage_line(New piket(xpos, ypos_comment + ypos_comment_off - 0.1), New piket(xpos, yline_pv), colorb,
                                            , "_PSM_PERES_LINE"))
                                    End If
                                Else
                                    ' In the offset layout the elbow is anchored 0.2 above the
                                    ' measured text y, or 0.4 when a fixed comment distance is
                                    ' set.
                                    Dim ypos_c As Double = y_txt + 0.2
                                    If psm_Global.psm_Vars.psmSettings.Oforml_Comment_Dist > 0 Then ypos_c = y_txt + 0.4
                                    If psm_Global.psm_Vars.psmSettings.Oforml_Comment_Dist = 0 Then
                                        If Not .pH1H2 Is Nothing Then
                                            If yline_pv = 0 Then 'по строительной оси
                                                ents.Add(psm_out.acadnet_CreateImage_line(.ProfPos, New piket(xpos, .pH1H2.H2.H), colorb,
                                                    , "_PSM_PERES_LINE"))
                                                ents.Add(psm_out.acadnet_CreateImage_line(New piket(xpos, .pH1H2.H1.H), New piket(xpos, ypos_c + ptOffsetTxt.y + 0.2), colorb,
                                                    , "_PSM_PERES_LINE"))
                                            Else
                                                If y_ground >= .pH1H2.H2.H Then
                                                    ents.Add(psm_out.acadnet_CreateImage_line(New piket(xpos, y_ground), New piket(xpos, .pH1H2.H2.H), colorb,
                                                        , "_PSM_PERES_LINE"))
                                                    ents.Add(psm_out.acadnet_CreateImage_line(New piket(xpos, .pH1H2.H1.H * kofY), New piket(xpos, ypos_c + ptOffsetTxt.y + 0.2), colorb,
                                                        , "_PSM_PERES_LINE"))
                                                Else
                                                    ents.Add(psm_out.acadnet_CreateImage_line(New piket(xpos, y_ground), New piket(xpos, ypos_c + ptOffsetTxt.y + 0.2), colorb,
                                                        , "_PSM_PERES_LINE"))
                                                End If
                                            End If
                                        Else
                                            If yline_pv = 0 Then 'по строительной оси
                                                ents.Add(psm_out.acadnet_CreateImage_line(New piket(xpos, ypos_c + ptOffsetTxt.y + 0.2), New piket(xpos, .ProfPos.y), colorb,
                                                    , "_PSM_PERES_LINE"))
                                            Else
                                                ents.Add(psm_out.acadnet_CreateImage_line(New piket(xpos, ypos_c + ptOffsetTxt.y + 0.2), New piket(xpos, y_ground), colorb,
                                                    , "_PSM_PERES_LINE"))
                                            End If
                                        End If
                                        ' These two lines form the elbow. One slants from the
                                        ' shifted text column at ypos_c + offY to the crossing
                                        ' axis 0.2 higher. The other rises vertically in the
                                        ' shifted column from ypos_c to ypos_c + offY.
                                        ents.Add(psm_out.acadnet_CreateImage_line(New piket(xpos + ptOffsetTxt.x, ypos_c + ptOffsetTxt.y), New piket(xpos, ypos_c + ptOffsetTxt.y + 0.2), colorb,
                                            , "_PSM_PERES_LINE"))
                                        ents.Add(psm_out.acadnet_CreateImage_line(New piket(xpos + ptOffsetTxt.x, ypos_c), New piket(xpos + ptOffsetTxt.x, ypos_c + ptOffsetTxt.y), colorb,
                                                           , "_PSM_PERES_LINE"))
                                    End If
                                    ' A three-part joggle links the shifted text column to the
                                    ' crossing axis near the comment. There is a vertical piece in
                                    ' the shifted column, then a diagonal back to xpos, then a
                                    ' vertical piece down. With no fixed distance it spans +0.6 to
                                    ' 0; otherwise it spans +0.4 to 0 and then continues down to
                                    ' the crossing top.
                                    If psm_Global.psm_Vars.psmSettings.Oforml_Comment_Dist = 0 Then
                                        ents.Add(psm_out.acadnet_CreateImage_line(New piket(xpos + ptOffsetTxt.x, ypos_comment + 0.6), New piket(xpos + ptOffsetTxt.x, ypos_comment + 0.4), colorb,
                                            , "_PSM_PERES_LINE"))
                                        ents.Add(psm_out.acadnet_CreateImage_line(New piket(xpos + ptOffsetTxt.x, ypos_comment + 0.4), New piket(xpos, ypos_comment + 0.2), colorb,
                                            , "_PSM_PERES_LINE"))
                                        ents.Add(psm_out.acadnet_CreateImage_line(New piket(xpos, ypos_comment + 0.2), New piket(xpos, ypos_comment), colorb,
                                            , "_PSM_PERES_LINE"))
                                    Else
                                        ents.Add(psm_out.acadnet_CreateImage_line(New piket(xpos + ptOffsetTxt.x, ypos_comment + 0.4), New piket(xpos + ptOffsetTxt.x, ypos_comment + 0.2), colorb,
                                            , "_PSM_PERES_LINE"))
                                        ents.Add(psm_out.acadnet_CreateImage_line(New piket(xpos + ptOffsetTxt.x, ypos_comment + 0.2), New piket(xpos, ypos_comment), colorb,
                                            , "_PSM_PERES_LINE"))
                                        ents.Add(psm_out.acadnet_CreateImage_line(New piket(xpos, ypos_comment), New piket(xpos, yline_pv), colorb,
                                            , "_PSM_PERES_LINE"))
                                    End If
                                End If
                            End If
                            ' futlas_size_dia means one common casing is drawn around the whole
                            ' group. fullaf_size_2dia means each pipe gets its own casing taken
                            ' from futlaf_2dia. futlaf_out_ents collects the outer pipe ellipses
                            ' so the project shell hatch further down can be given them.
                            Dim futlas_size_dia As Boolean = False
                            Dim fullaf_size_2dia As Boolean = False
                            Dim futlaf_2dia As List(Of Integer) = Nothing
                            Dim futlaf_out_ents As New List(Of Teigha.DatabaseServices.Entity)

                            ' The first matching kind flag among cable, pipe, channel, conduit and
                            ' rectangle decides the cross-section. A crossing with none of these
                            ' flags gets no shape.
                            If .isKabel Then 'кабель

                                Dim axe_line As piket = Nothing
                                If .IsProject Then
                                    ' A project cable is drawn as a closed box Dia_project mm wide
                                    ' and high, sitting on the top level. For example, 100 mm
                                    ' gives knut = 0.1, a half width of 0.05 * kofX and a height
                                    ' of 0.1 * kofY.
                                    Dim knut = .Dia_project / 1000
                                    axe_line = New piket(xpos - knut / 2 * kofX, yline_pv * kofY)
                                    axe_line.Add(New piket(xpos - knut / 2 * kofX, (yline_pv + knut) * kofY))
                                    axe_line.Add(New piket(xpos + knut / 2 * kofX, (yline_pv + knut) * kofY))
                                    axe_line.Add(New piket(xpos + knut / 2 * kofX, yline_pv * kofY))
                                    ents.Add(acad_function_net.acadnet_createImage_polyLine2d(axe_line, True, False, "_PSM_PERES_KAB_LINE", .acadColor))
                                Else
                                    If .KabelType = "Высокого напряжения" Then
                                        ' The high-voltage mark starts from a 0.05-high vertical
                                        ' stroke at xpos - 0.1. Two more vertices 0.2 to the right
                                        ' are added using the heights held by the line. Other
                                        ' cables, and pipes with HKabelEditPiket, get a plain
                                        ' 0.2-wide horizontal tick at the top level.
                                        axe_line = psm_User.functions.MakeLine(New piket(xpos - 0.1, 0, New descrH(yline_pv + 0.05, "не определен")), New piket(xpos - 0.1, 0, New descrH(yline_pv, "не определен")))
                                        axe_line.Add(New piket(axe_line.base.x + 0.2, 0, axe_line.base.H1))
                                        axe_line.Add(New piket(axe_line.base.x + 0.2, 0, axe_line.H1))
                                    Else
                                        axe_line = psm_User.functions.MakeLine(New piket(xpos - 0.1, 0, New descrH(yline_pv, "не определен")), New piket(xpos + 0.1, 0, New descrH(yline_pv, "не определен")))
                                    End If
                                    If Not axe_line Is Nothing Then ents.Add(acad_function_net.acadnet_createImage_polyLine2d(axe_line, False, True, "_PSM_PERES_LINE", .acadColor))

                                End If


                            ElseIf .isTruba Then 'труба
                                If .HKabelEditPiket Then
                                    Dim axe_line As piket = Nothing
                                    axe_line = psm_User.functions.MakeLine(New piket(xpos - 0.1, 0, New descrH(yline_pv, "не определен")), New piket(xpos + 0.1, 0, New descrH(yline_pv, "не определен")))

                                    If Not axe_line Is Nothing Then ents.Add(acad_function_net.acadnet_createImage_polyLine2d(axe_line, False, True, "_PSM_PERES_LINE", .acadColor))
                                Else
                                    Dim conector_name As String = Nothing
                                    Dim sum_dia_mtr_relative As Double = 0
                                    Dim dia_axes_left As New List(Of Integer)
                                    Dim is_project_big As Boolean = False
                                    ' A project on a heat-network route with more than one pipe
                                    ' uses the project pipe data for diameters, casings, offsets
                                    ' and axis spacing throughout the rest of the pipe branch.
                                    If Not .MyTrassa Is Nothing Then
                                        If .MyTrassa.TypeComm = "Теплосеть" Then
                                            is_project_big = .CountTrb > 1
                                        End If
                                    End If
                                    Try
                                        ' Outer and inner diameters both start as the
                                        ' comma-separated DiaS_peres list. For project crossings
                                        ' with a pipe profile they are replaced below.
                                        Dim arr_diams_out As String() = .DiaS_peres.Split(",")
                                        Dim arr_diams_in As String() = .DiaS_peres.Split(",")
                                        Dim arr_trb = .Get_project_Trubs()
                                        ' A multi-pipe project profile repeats the same outer and
                                        ' inner diameter once per pipe and takes axis spacings
                                        ' from GetTrbDistans. A single-pipe profile gives
                                        ' one-element arrays.
                                        If .IsProject Then

                                            If Not .MyTrbProfil Is Nothing Then
                                                If .MyTrbProfil.GetTrbCount > 1 Then
                                                    Dim out_dia As Integer = .MyTrbProfil.GetProjectDia()
                                                    Dim in_dia As Integer = CInt(.MyTrbProfil.innerDia)
                                                    Dim arrd As New List(Of String)
                                                    Dim arrd_in As New List(Of String)
                                                    ' Each pipe adds one outer and one inner entry, so
                                                    ' both arrays hold GetTrbCount entries.
                                                    For iii = 0 To .MyTrbProfil.GetTrbCount - 1
                                                        arrd.Add(out_dia.ToString)
                                                        arrd_in.Add(in_dia.ToString)
                                                    Next
                                                    arr_diams_out = arrd.ToArray
                                                    arr_diams_in = arrd_in.ToArray
                                                    dia_axes_left = .GetTrbDistans
                                                Else
                                                    Dim out_dia As Integer = .MyTrbProfil.GetProjectDia()
                                                    Dim in_dia As Integer = CInt(.MyTrbProfil.innerDia)
                                                    arr_diams_out = {out_dia.ToString}
                                                    arr_diams_in = {in_dia.ToString}
                                                End If
                                            End If
                                        Else
                                            ' For existing pipes every gap gets the same sDists
                                            ' distance, so n pipes give n - 1 entries. For
                                            ' example, "219,219,325" gives two gaps. If sDists
                                            ' cannot be read, the gap stays 0.
                                            Dim dst_left As Integer = 0
                                            Try
                                                dst_left = .sDists
                                            Catch ex As Exception

                                            End Try
                                            For ii = 0 To arr_diams_out.Length - 2
                                                dia_axes_left.Add(dst_left)
                                            Next
                                        End If
                                        If Not .IsProject Then
                                            ' The casing list is parsed from FDia. A count equal
                                            ' to the pipe count means one casing per pipe. A
                                            ' single positive value means one common casing, and a
                                            ' single 0 turns both modes off.
                                            If .IsListDia(.FDia, futlaf_2dia) Then
                                                fullaf_size_2dia = futlaf_2dia.Count = arr_diams_out.Length
                                                If futlaf_2dia.Count = 1 Then
                                                    futlas_size_dia = futlaf_2dia(0) > 0
                                                    If Not futlas_size_dia Then fullaf_size_2dia = False
                                                End If
                                            End If
                                        Else
                                            ' Project crossings always start in common-casing
                                            ' mode. The project casing check below can switch them
                                            ' to per-pipe mode.
                                            futlas_size_dia = True
                                        End If
                                        If Not is_project_big Then
                                            If .IsProject Then
                                                If Not .prFut Is Nothing Then
                                                    ' The project casing description is split on single
                                                    ' spaces after repeated spaces are collapsed. When
                                                    ' it holds as many tokens as there are pipes, each
                                                    ' pipe gets a casing of diameter GetDF and the
                                                    ' common casing is switched off.
                                                    Dim sFutlars = .prFut.DF.Trim
                                                    While sFutlars.IndexOf("  ") <> -1
                                                        sFutlars = sFutlars.Replace("  ", " ")
                                                    End While
                                                    Dim arrFuts As String() = sFutlars.Split(" ")

                                                    fullaf_size_2dia = arr_diams_out.Length = arrFuts.Length
                                                    If fullaf_size_2dia Then futlas_size_dia = False
                                                    If fullaf_size_2dia Then
                                                        futlaf_2dia = New List(Of Integer)
                                                        For Each s In arr_diams_out
                                                            Dim d As Integer = CInt(s)
                                                            futlaf_2dia.Add(.prFut.GetDF)
                                                        Next
                                                    End If
                                                End If
                                            End If
                                        End If
                                        Dim offsetY As New List(Of Integer)
                                        ' For large heat-network projects the outer diameters,
                                        ' casing diameters and casing vertical offsets are all
                                        ' taken from the project pipes. Per-pipe casings apply
                                        ' when the counts agree.
                                        If is_project_big Then
                                            arr_diams_out = .Get_project_Diams(False)
                                            futlaf_2dia = .Get_project_Diams_Int(True)
                                            offsetY = .Get_project_OffsetY_Int()
                                            fullaf_size_2dia = arr_diams_out.Length = futlaf_2dia.Count
                                        End If
                                        ' The loop works out the total axis width of the group.
                                        ' Large projects add each pipe's DIST_AXE.Right except the
                                        ' last one; for example, 500 and 600 mm at kofX = 1 give
                                        ' 1.1. Existing crossings take GetWidthTrubsAxes / 1000,
                                        ' and this is the same on every pass.
                                        For iqui = 0 To arr_diams_out.Length - 1
                                            If is_project_big Then
                                                If iqui < arr_diams_out.Length - 1 Then
                                                    sum_dia_mtr_relative += arr_trb(iqui).DIST_AXE.Right / 1000 * kofX
                                                End If
                                            Else
                                                Dim cur_more_0 = iqui > 0 And iqui < arr_diams_out.Length - 2
                                                Dim curDia As Integer = CInt(arr_diams_out(iqui))
                                                If Not .IsProject Then
                                                    Dim corr_offsetY As Double = 0
                                                    Dim sum_Width As Double = .GetWidthTrubsAxes(corr_offsetY) / 1000
                                                    sum_dia_mtr_relative = sum_Width
                                                End If
                                            End If

                                        Next
                                        ' x1_axes starts half the group width left of xpos, so the
                                        ' group is centred on the crossing. For example, xpos 100
                                        ' with width 1.1 gives 99.45. x1 places casings and
                                        ' supports, and x2 places the pipe ellipses.
                                        Dim x1_axes As Double = xpos - sum_dia_mtr_relative * kofX / 2
                                        Dim x2_axes As Double = x1_axes
                                        Dim on_futlaf As Boolean = False
                                        If Not .IsProject Then
                                            ' An existing crossing with no casing, or a single
                                            ' zero casing, counts as uncased. That case, and the
                                            ' common-casing case, recompute the pipe start from
                                            ' GetWidthTrubsAxes with its second argument True.
                                            on_futlaf = futlaf_2dia.Count = 0
                                            If futlaf_2dia.Count = 1 Then on_futlaf = futlaf_2dia(0) = 0
                                        End If
                                        If futlas_size_dia Or on_futlaf Then
                                            Dim new_corr_offsetY As Double = 0
                                            Dim new_sum_Width As Double = .GetWidthTrubsAxes(new_corr_offsetY, True) / 1000
                                            x2_axes = xpos - new_sum_Width * kofX / 2
                                        End If
                                        If .IsProject Then
                                            Dim new_corr_offsetY As Double = 0
                                            Dim new_sum_Width As Double = .GetWidthTrubsAxes(new_corr_offsetY, True) / 1000
                                            x2_axes = xpos - new_sum_Width * kofX / 2
                                            ' On heat-network projects the casing positions are
                                            ' made to coincide with the pipe positions.
                                            If .MyTrassa.TypeComm = "Теплосеть" Then x1_axes = x2_axes
                                        End If
                                        ' Both statements after Then belong to the single-line If.
                                        ' With one diameter the casing anchor moves to xpos, and
                                        ' the pipe anchor does too unless the crossing is a
                                        ' project one.
                                        If arr_diams_out.Length = 1 Then x1_axes = xpos : If Not .IsProject Then x2_axes = xpos
                                        Dim dia_axes_right As Double = 0
                                        ' For projects the largest numeric diameter in the list
                                        ' can raise maxDia. That value then sets the common bottom
                                        ' for the vertical placement below.
                                        Dim maxDia As Integer = .maxDia_peres
                                        If .IsProject Then
                                            For Each s In arr_diams_out
                                                If psm_sys.IsNumeric(s) Then maxDia = Math.Max(maxDia, CInt(s))
                                            Next s
                                        End If
                                        For ii = 0 To arr_diams_out.Length - 1

                                            ' A missing or non-numeric inner diameter leaves
                                            ' in_dia at 0, which turns off the inner ellipse.
                                            Dim out_dia As Integer = CInt(arr_diams_out(ii))
                                            Dim in_dia As Integer = 0
                                            Try
                                                in_dia = CInt(arr_diams_in(ii))
                                            Catch ex As Exception

                                            End Try

                                            ' dia_axes is the pipe's scaled radius. With per-pipe
                                            ' casings it becomes the casing radius, so existing
                                            ' pipes are spaced by their casings.
                                            Dim dia_axes = out_dia / 2000 * kofX

                                            If Not is_project_big Then
                                                If fullaf_size_2dia Then
                                                    Try
                                                        dia_axes = futlaf_2dia(ii) / 2000 * kofX
                                                    Catch ex As Exception
                                                    End Try
                                                End If
                                            End If
                                            ' Moving to the next pipe: large projects add the
                                            ' previous pipe's right distance, and other projects
                                            ' add the gap. Existing pipes add the previous radius,
                                            ' the gap and the current radius. For example, radii
                                            ' 0.1095 and 0.1625 with a 300 mm gap advance by
                                            ' 0.572.
                                            If ii > 0 Then
                                                If is_project_big Then
                                                    x1_axes += arr_trb(ii - 1).DIST_AXE.Right / 1000 * kofX
                                                    x2_axes += arr_trb(ii - 1).DIST_AXE.Right / 1000 * kofX
                                                Else
                                                    Dim cur_diams As Double = (dia_axes_left(ii - 1) / 1000) * kofX
                                                    If .IsProject Then
                                                        x1_axes += cur_diams
                                                        x2_axes += cur_diams
                                                    Else
                                                        x1_axes += dia_axes_right + cur_diams + dia_axes
                                                        x2_axes += dia_axes_right + cur_diams + dia_axes

                                                    End If
                                                End If
                                            End If
                                            dia_axes_right = dia_axes

                                            ' Pipes are aligned at the bottom. The largest pipe is
                                            ' centred at the top level and smaller ones are
                                            ' lowered. For example, max 530 and out 219 lower the
                                            ' centre by 0.1555, so both bottoms sit 0.265 below
                                            ' yline_pv. For existing crossings this also writes
                                            ' maxDia_peres back into Dia_peres.
                                            Dim y_axes As Double = yline_pv
                                            If Not .IsProject Then
                                                .Dia_peres = .maxDia_peres
                                                y_axes = yline_pv - .Dia_peres / 2000 + out_dia / 2000
                                            Else
                                                y_axes = yline_pv - maxDia / 2000 + out_dia / 2000
                                            End If

                                            ' The optional oval is lifted so that an outer radius
                                            ' below 0.1 reaches 0.1. For example, 100 mm lifts it
                                            ' by 0.05. For "в.тр." axes with maxDia under 200 it
                                            ' is lowered by 0.2 - maxDia / 1000; for example, 150
                                            ' lowers it by 0.05.
                                            If psm_Global.psm_Vars.psmSettings.Oforml_Dia_Acad = "Да" And Not .IsProject Then
                                                Dim kofY_stop_dia As Double = 0
                                                If out_dia / 2000 < 0.1 Then kofY_stop_dia = 0.1 - out_dia / 2000
                                                Dim is_Shit As Boolean = .AXE.H1.type = "в.тр."
                                                Dim kofX_stop_dia As Double = 0
                                                If maxDia / 1000 < 0.2 And is_Shit Then kofX_stop_dia = maxDia / 1000 - 0.2

                                                Dim clr As Integer = 0
                                                Try
                                                    clr = .acadColor
                                                Catch ex As Exception
                                                    clr = 0
                                                End Try
                                                Dim pt_ref = New piket(x1_axes, y_axes + kofY_stop_dia + kofX_stop_dia)
                                                Dim type As String
                                                ' Pipes with a radius of 0.1 or less use the "_200"
                                                ' arc layer. The "в.тр." axis type swaps which of
                                                ' the two arc layer arguments receives that layer.
                                                type = "_PSM_PERES_OVAL_ARC_200"
                                                If out_dia / 2000 > 0.1 Then
                                                    type = "_PSM_PERES_OVAL_ARC"
                                                End If
                                                If .AXE.H1.type = "в.тр." Then
                                                    psm_out.acadnet_CreateImage_Oval(pt_ref, 0.1, out_dia * kofY, clr, type, "_PSM_PERES_OVAL_ARC_PIKET", "_PSM_PERES_OVAL_LINE", ents)
                                                Else
                                                    psm_out.acadnet_CreateImage_Oval(pt_ref, 0.1, out_dia * kofY, clr, "_PSM_PERES_OVAL_ARC_PIKET", type, "_PSM_PERES_OVAL_LINE", ents)
                                                End If
                                            End If
                                            Dim el_type As String = "_PSM_PERES_ELLIPSE"
                                            Dim el_type_futl As String = "_PSM_PERES_ELLIPSE_FUTLAR"
                                            If .IsProject Then
                                                el_type = "_PSM_PERES_ELLIPSE_PROJECT"
                                                el_type_futl = "_PSM_PERES_ELLIPSE_PROJECT_FUTLAR"
                                            End If
                                            ' Ellipses use the scaled radius and the ratio ms.x /
                                            ' kofY. Project pipes with a wall thickness also get
                                            ' an outer and, when the inner diameter is known and
                                            ' differs, an inner ellipse. Every positive-diameter
                                            ' pipe then adds ent2, which is recorded for the shell
                                            ' hatch.
                                            If out_dia > 0 Then
                                                If .IsProject Then
                                                    If Not .MyTrbProfil Is Nothing Then
                                                        Dim SW = .MyTrbProfil.sw
                                                        If SW > 0 Then
                                                            Dim in_trb_dia As Integer = CInt(out_dia - 2 * SW)
                                                            Dim pt_ref_truba = New piket(x2_axes, y_axes)
                                                            Dim ent = acad_function_net.acadnet_CreateImage_Ellipse(pt_ref_truba, out_dia * kofY / 2000, .acadColor, conector_name, psm_Global.psm_Vars.ActiveTrassa.ms.x / kofY, , el_type)
                                                            If in_dia <> 0 Then
                                                                If Not arr_diams_in Is Nothing Then
                                                                    If arr_diams_in.Count = arr_diams_out.Count Then
                                                                        If out_dia <> in_dia Then
                                                                            Dim pt_ref_truba_in = New piket(x2_axes, y_axes)
                                                                            Dim ent_in = acad_function_net.acadnet_CreateImage_Ellipse(pt_ref_truba_in, in_dia * kofY / 2000, .acadColor, conector_name, psm_Global.psm_Vars.ActiveTrassa.ms.x / kofY, , "_PSM_PERES_ELLIPSE_PROJECT_IN")
                                                                            ents.Add(ent_in)
                                                                        End If
                                                                    End If
                                                                End If
                                                            End If


                                                            ents.Add(ent)
                                                        End If
                                                    End If
                                                End If
                                                Dim pt_ref_truba2 = New piket(x2_axes, y_axes)
                                                Dim ent2 = acad_function_net.acadnet_CreateImage_Ellipse(pt_ref_truba2, out_dia * kofY / 2000, .acadColor, conector_name, psm_Global.psm_Vars.ActiveTrassa.ms.x / kofY, , el_type)
                                                futlaf_out_ents.Add(ent2.Ent)
                                                ents.Add(ent2)
                                            End If

                                            ' A per-pipe casing is drawn in colour 7 at the casing
                                            ' anchor only when its diameter differs from the
                                            ' pipe's. It is raised by FDY, by the project casing's
                                            ' LY, or by that pipe's project offset for large
                                            ' projects, each in mm / 1000.
                                            If fullaf_size_2dia Then
                                                If futlaf_2dia(ii) > 0 Then
                                                    Dim yyy = .FDY / 1000
                                                    If Not is_project_big Then
                                                        If .IsProject Then
                                                            If Not .prFut Is Nothing Then
                                                                yyy = .prFut.LY / 1000
                                                            End If
                                                        End If
                                                    Else
                                                        yyy = offsetY(ii) / 1000
                                                    End If

                                                    If CDbl(arr_diams_out(ii)) <> futlaf_2dia(ii) Then ents.Add(acad_function_net.acadnet_CreateImage_Ellipse(New piket(x1_axes, y_axes + yyy), futlaf_2dia(ii) * kofY / 2000, 7, conector_name, psm_Global.psm_Vars.ActiveTrassa.ms.x / kofY, , el_type_futl))
                                                End If
                                            End If
                                            ' A beam support is drawn only when psmDataBeam is set
                                            ' and the parsed beam height is non-zero. Four hatched
                                            ' contours are stacked under the pipe: a 0.05-thick
                                            ' slab 0.05 wider than the pipe on each side, the beam
                                            ' W by H, and two 0.1-thick layers of beam width.
                                            If .psmDataBeam <> "" Then
                                                Dim data_beam As New milania.Beam(.psmDataBeam)
                                                If data_beam.H <> 0 Then
                                                    Dim y_trb_dia = out_dia * kofY / 2000
                                                    Dim x_trb_dia = out_dia * kofX / 2000
                                                    Dim y_step = 0.05 * kofY
                                                    Dim x_step = 0.05 * kofX
                                                    Dim y_beam = 0.1 * kofY
                                                    Dim x_step_sum = x_trb_dia + x_step
                                                    Dim x_beam = data_beam.W / 2000 * kofX
                                                    Dim x_beam_min = data_beam.W / 2000 * kofX
                                                    Dim y_beam_dia = data_beam.H / 1000 * kofY
                                                    Dim p0 As piket
                                                    ' For example, with a 219 mm pipe, kofX = kofY = 1,
                                                    ' W 200 and H 300, the slab spans -0.1095 to -0.1595
                                                    ' below the axis. The beam continues to -0.4595, and
                                                    ' the two layers end at -0.5595 and -0.6595. The
                                                    ' slab half width is 0.1595 and the beam half width
                                                    ' is 0.1.
                                                    p0 = New piket(x1_axes - x_step_sum, y_axes - y_trb_dia)
                                                    p0.Add(New piket(x1_axes + x_step_sum, y_axes - y_trb_dia))
                                                    p0.Add(New piket(x1_axes + x_step_sum, y_axes - y_trb_dia - y_step))
                                                    p0.Add(New piket(x1_axes - x_step_sum, y_axes - y_trb_dia - y_step))
                                                    Dim p1 As piket
                                                    p1 = New piket(x1_axes - x_beam, y_axes - y_trb_dia - y_step)
                                                    p1.Add(New piket(x1_axes + x_beam, y_axes - y_trb_dia - y_step))
                                                    p1.Add(New piket(x1_axes + x_beam, y_axes - y_trb_dia - y_step - y_beam_dia))
                                                    p1.Add(New piket(x1_axes - x_beam, y_axes - y_trb_dia - y_step - y_beam_dia))
                                                    Dim p2 As piket
                                                    p2 = New piket(x1_axes - x_beam_min, y_axes - y_trb_dia - y_step - y_beam_dia)
                                                    p2.Add(New piket(x1_axes + x_beam_min, y_axes - y_trb_dia - y_step - y_beam_dia))
                                                    p2.Add(New piket(x1_axes + x_beam_min, y_axes - y_trb_dia - y_step - y_beam_dia - y_beam))
                                                    p2.Add(New piket(x1_axes - x_beam_min, y_axes - y_trb_dia - y_step - y_beam_dia - y_beam))
                                                    Dim p3 As piket
                                                    p3 = New piket(x1_axes - x_beam_min, y_axes - y_trb_dia - y_step - y_beam_dia - y_beam)
                                                    p3.Add(New piket(x1_axes + x_beam_min, y_axes - y_trb_dia - y_step - y_beam_dia - y_beam))
                                                    p3.Add(New piket(x1_axes + x_beam_min, y_axes - y_trb_dia - y_step - y_beam_dia - 2 * y_beam))
                                                    p3.Add(New piket(x1_axes - x_beam_min, y_axes - y_trb_dia - y_step - y_beam_dia - 2 * y_beam))
                                                    Dim pList As piket() = {p0, p1, p2, p3}
                                                    ' The parallel arrays give, by contour, the hatch
                                                    ' angle, scale and pattern. The beam hatch is
                                                    ' rotated 90 degrees, and layer names end in 1 to 4
                                                    ' matching this order.
                                                    Dim uglList As Double() = {0, Math.PI / 2, 0, 0}
                                                    Dim StepList As Double() = {0.05, 0.1, 0.05, 0.05}
                                                    Dim typeList As String() = {"ANSI31", "ANSI35", "ANSI31", "GRAVEL"}
                                                    Dim ent_struct As acad_function_net.acad_ImageDataPrimitive
                                                    For ib = 0 To pList.Length - 1
                                                        Dim index = ib + 1
                                                        ent_struct = acad_function_net.acadnet_createImage_polyLine2d(pList(ib), True, False, "_PSM_PERES_BALKA_CONTUR_" & index.ToString)
                                                        psm_out.acadnet_CreateImage_Hatch_obj(typeList(ib), "_PSM_PERES_BALKA_STRIHOVKA_" & index.ToString, ent_struct, 7, StepList(ib), uglList(ib))
                                                        ents.Add(ent_struct)
                                                    Next
                                                End If
                                            End If
                                        Next
                                        If is_project_big Then
                                            Dim sec_obj = .GetSecObj()
                                            If Not sec_obj Is Nothing And .MyTrassa.TypeComm = "Теплосеть" Then
                                                ' The heat-network foundation is a PLAN_W by
                                                ' Osnovanie.h rectangle centred on the crossing. Its
                                                ' top is Niz mm below the bottom of the largest
                                                ' pipe. It is drawn only for a positive height and
                                                ' is hatched with ANSI35 at scale 0.25.
                                                Dim sizes As New piket(sec_obj.PLAN_W / 1000 * kofX, sec_obj.Osnovanie.h / 1000)
                                                If sizes.y > 0 Then
                                                    Dim yns = yline_pv - maxDia / 2000 - sec_obj.Niz / 1000
                                                    Dim pts As New piket(.ProfPos.x - sizes.x / 2, yns)
                                                    pts.Add(New piket(.ProfPos.x - sizes.x / 2, yns - sizes.y))
                                                    pts.Add(New piket(.ProfPos.x + sizes.x / 2, yns - sizes.y))
                                                    pts.Add(New piket(.ProfPos.x + sizes.x / 2, yns))
                                                    Dim ent = psm_out.acadnet_CreateImage_RectByCenterX(New piket(.ProfPos.x, yns - sizes.y), 7, New piket(sizes.x, sizes.y), "_PSM_PERES_TS_OSNOVANIE")
                                                    Dim hatch_um = 0.25
                                                    psm_out.acadnet_CreateImage_Hatch_obj("ANSI35", "_PSM_PERES_TS_OSNOVANIE_STRISH", ent, , hatch_um)
                                                    ents.Add(ent)
                                                End If
                                            End If
                                        End If
                                    Catch ex As Exception

                                    End Try
                                End If
                            ElseIf .isKanal Then 'канал
                                ' The channel box is GB.w wide, using half of it each side, and
                                ' GB.h high, rising from the top level. For example, GB.w 1200 at
                                ' ms.x = 1 gives a half width of 0.6. The optional solid fill
                                ' covers the triangle made by its lower and right edges.
                                Dim size_pt = New piket(CInt(.GB.w) * psm_Global.psm_Vars.ActiveTrassa.ms.x / 2000, CInt(.GB.h) * kofY / 1000)
                                Dim p1 As piket = New piket(xpos - size_pt.x, yline_pv)
                                p1.Add(New piket(xpos + size_pt.x, yline_pv))
                                p1.Add(New piket(xpos + size_pt.x, yline_pv + size_pt.y))
                                p1.Add(New piket(xpos - size_pt.x, yline_pv + size_pt.y))
                                ents.Add(acad_function_net.acadnet_createImage_polyLine2d(p1, True, False, "_PSM_PERES_KANAL", .acadColor))
                                If psm_Global.psm_Vars.psmSettings.Kanal_Hatch = "Да" Then
                                    Dim p2 As piket = New piket(xpos - size_pt.x, yline_pv)
                                    p2.Add(New piket(xpos + size_pt.x, yline_pv))
                                    p2.Add(New piket(xpos + size_pt.x, yline_pv + size_pt.y))
                                    Dim ent = acad_function_net.acadnet_createImage_polyLine2d(p2, True, False, "_PSM_PERES_LINE", 0)
                                    psm_out.acadnet_CreateImage_Hatch_obj("SOLID", "_PSM_ZALIVKA_KANAL", ent, 0, 0.99)
                                    ents.Add(ent)
                                End If
                                ' A horizontal line of total length ms.x is drawn at the profile's
                                ' H2 level, centred on the crossing.
                                Dim no_conrol_legth = 1 * psm_Global.psm_Vars.ActiveTrassa.ms.x / 2
                                Dim img = psm_out.acadnet_CreateImage_line(New piket(xpos - no_conrol_legth, .ProfPos.H2.H * kofY), New piket(xpos + no_conrol_legth, .ProfPos.H2.H * kofY),
                                    , , "_PSM_PERES_LINE")
                                ents.Add(img)
                            ElseIf .isTelph Then 'телефонная канализация

                                ' The conduit box hangs below the top level. yline_pv and yline_pn
                                ' then move to its middle and to 0.5 below its bottom, and the
                                ' shield and cross below use them. For example, GB.h 500 at kofY =
                                ' 1 gives ypos - 0.25 and ypos - 1.0.
                                Dim size_pt = New piket(CInt(.GB.w) * psm_Global.psm_Vars.ActiveTrassa.ms.x / 2000, CInt(.GB.h) * kofY / 1000)
                                Dim p1 As piket = New piket(xpos - size_pt.x, yline_pv)
                                p1.Add(New piket(xpos + size_pt.x, yline_pv))
                                p1.Add(New piket(xpos + size_pt.x, yline_pv - size_pt.y))
                                p1.Add(New piket(xpos - size_pt.x, yline_pv - size_pt.y))
                                ents.Add(acad_function_net.acadnet_createImage_polyLine2d(p1, True, False, "_PSM_PERES_LINE", .acadColor))

                                yline_pv = ypos - (size_pt.y) / 2
                                yline_pn = ypos - (size_pt.y) - 0.5
                            ElseIf .isRect Then
                                ' The rectangle is shifted up by half its height, so it is centred
                                ' vertically on the top level.
                                Dim size_pt = New piket(CInt(.GB.w) * psm_Global.psm_Vars.ActiveTrassa.ms.x / 2000, CInt(.GB.h) * kofY / 1000)
                                Dim xrmove As Double = size_pt.y / 2
                                Dim p1 As piket = New piket(xpos - size_pt.x, yline_pv + xrmove)
                                p1.Add(New piket(xpos + size_pt.x, yline_pv + xrmove))
                                p1.Add(New piket(xpos + size_pt.x, yline_pv - size_pt.y + xrmove))
                                p1.Add(New piket(xpos - size_pt.x, yline_pv - size_pt.y + xrmove))
                                ents.Add(acad_function_net.acadnet_createImage_polyLine2d(p1, True, False, "_PSM_PERES_LINE", .acadColor))
                            End If
                            ' A positive project casing diameter is copied into FDia on the
                            ' crossing object itself.
                            If Not .prFut Is Nothing Then
                                If .prFut.GetDF > 0 Then
                                    .FDia = .prFut.GetDF
                                End If
                            End If

                            ' The common casing for project crossings uses the first value
                            ' psm_str_GetFirstVal reads from DF with "Х", "X" or ":" as
                            ' separators, raised by LY. Existing crossings use the single FDia
                            ' value raised by FDY, and the optional oval comes first.
                            If futlas_size_dia Then
                                Dim new_conector_name As String = ""
                                If psm_Global.psm_Vars.psmSettings.Oforml_Dia_Acad = "Да" And Not .IsProject Then
                                    psm_out.acadnet_CreateImage_Oval(New piket(xpos, yline_pv + .FDY * kofY / 1000), 0.1, futlaf_2dia(0), .acadColor,
                                    "_PSM_PERES_FUTLAR_OVAL", "_PSM_PERES_FUTLAR_OVAL", "_PSM_PERES_FUTLAR_OVAL", ents)
                                End If
                                If .IsProject Then
                                    Try
                                        Dim futsize = psm_str_GetFirstVal(.prFut.DF, {"Х", "X", ":"})
                                        If futsize > 0 Then
                                            Dim ent_futl_in_pr = acad_function_net.acadnet_CreateImage_Ellipse(New piket(xpos, yline_pv + .prFut.LY / 1000), futsize * kofY / 2000, , new_conector_name, psm_Global.psm_Vars.ActiveTrassa.ms.x / kofY, , "_PSM_PERES_ELLIPSE_PROJECT_FUTLAR")
                                            ents.Add(ent_futl_in_pr)
                                        End If
                                    Catch ex As Exception

                                    End Try

                                Else
                                    Dim ent_futl = acad_function_net.acadnet_CreateImage_Ellipse(New piket(xpos, yline_pv + .FDY / 1000), futlaf_2dia(0) * kofY / 2000, , new_conector_name, psm_Global.psm_Vars.ActiveTrassa.ms.x / kofY, , "_PSM_PERES_ELLIPSE_FUTLAR")
                                    ents.Add(ent_futl)
                                End If

                            End If
                            If Not .Shit Is Nothing Then
                                Try
                                    ' Shield sizes are scaled and stored as Integer, so the
                                    ' products are rounded before the / 1000 conversion. The
                                    ' rectangle is drawn only when both sides are positive, and
                                    ' its anchor is lowered by half its height and raised by FDY.
                                    Dim ix As Integer = .Shit.w * psm_Global.psm_Vars.ActiveTrassa.ms.x
                                    Dim iy As Integer = .Shit.h * psm_Global.psm_Vars.ActiveTrassa.ms.y
                                    If ix > 0 And iy > 0 Then
                                        ents.Add(psm_out.acadnet_CreateImage_RectByCenterX(New piket(xpos, yline_pv - iy / 2000 + .FDY / 1000), 0, New piket(ix / 1000, iy / 1000), "_PSM_PERES_RECT"))
                                    End If
                                Catch ex As Exception

                                End Try
                            End If
                            If .IsProject Then
                                Dim MyTrbProfil = .MyTrbProfil
                                If Not MyTrbProfil Is Nothing Then
                                    If Not MyTrbProfil.prOboyma Is Nothing Then
                                        Try
                                            ' The project shell is drawn from the crossing's
                                            ' prOboyma when the pipe profile has one. Its ANSI35
                                            ' hatch is given the collected outer pipe ellipses. A
                                            ' hatch failure is ignored, but the rectangle is still
                                            ' added.
                                            Dim X_Obolochka As Double = .prOboyma.ObSize.x * psm_Global.psm_Vars.ActiveTrassa.ms.x
                                            Dim Y_Obolochka As Double = .prOboyma.ObSize.y * psm_Global.psm_Vars.ActiveTrassa.ms.y
                                            If X_Obolochka > 0 And Y_Obolochka > 0 Then
                                                Dim ent = psm_out.acadnet_CreateImage_RectByCenterX(New piket(xpos, yline_pv - Y_Obolochka / 2 + .prOboyma.LY / 1000), 0, New piket(X_Obolochka, Y_Obolochka), "_PSM_PERES_OBOYMA")
                                                Try
                                                    psm_out.acadnet_CreateImage_Hatch_obj("ANSI35", "_PSM_STRICHOVKA_IZOL", ent, 0, 0.25)
                                                    ent.OutEntsForHatch = futlaf_out_ents.ToArray
                                                Catch ex As Exception

                                                End Try
                                                ents.Add(ent)
                                            End If

                                        Catch ex As Exception

                                        End Try
                                    End If
                                End If
                            End If
                            'крестик
                            Dim crossDist = psm_Global.psm_Vars.psmSettings.SizeCross / 2
                            ' The status cross is two colour-1 diagonals of half size SizeCross /
                            ' 2, centred on yline_pn.
                            If .isStatusCorss Then
                                ents.Add(psm_out.acadnet_CreateImage_line(New piket(xpos - crossDist, yline_pn + crossDist), New piket(xpos + crossDist, yline_pn - crossDist),
                                    1, 0, "_PSM_PERES_CROSS_LINE"))
                                ents.Add(psm_out.acadnet_CreateImage_line(New piket(xpos + crossDist, yline_pn + crossDist), New piket(xpos - crossDist, yline_pn - crossDist),
                                    1, 0, "_PSM_PERES_CROSS_LINE"))
                            End If

                        Catch ex As Exception
                            ' The message includes the crossing index and its comment text.
                            ' Because this Catch sits inside the loop, drawing continues with the
                            ' next crossing.
                            psm_function_system.psm_Msg_Box("[" & i.ToString & "] " & vbCrLf & "Функция (COMM DRAW_PERES). Описание ошибки: " & ex.Message & vbCrLf & "для пересечения: " & .Profil_Comment(Not psm_Global.psm_Vars.ActiveTrassa.IsGAZ) & vbCrLf & "Обязательно обратитесь к разработчику ООО CyleLia", MsgBoxStyle.OkOnly, "ПС Профиль")
                        End Try

                    End If

                End With
            Next

        End With
    End Sub


End Class
