' Builds drawing primitives for the longitudinal profile of a route (Trassa) and appends them to a
' caller-supplied list of acad_ImageDataPrimitive; nothing here writes to the drawing directly.
' Surface objects are classified by substrings of their names: boundary markers divide a table row
' into segments, and fences, rails, buildings, pits and supports each go to their own add routine.
' The two pits farthest apart along the profile get leader labels and a pair of drilling-boundary
' flags. For gas pipelines the file also adds control tubes and turn arcs at pipe joints, and most
' steps swallow their own exceptions so one bad object does not stop the rest.
Imports Autodesk.AutoCAD.Geometry, Point3d = Autodesk.AutoCAD.Geometry.Point3d
Imports Autodesk.AutoCAD.GraphicsSystem
Imports Autodesk.AutoCAD.Runtime
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.BoundaryRepresentation
Imports Autodesk.AutoCAD.GraphicsInterface
Imports System.Collections.Generic
Imports System.Windows.Forms
Imports Microsoft.VisualBasic
Imports acad_function_net.acad_function_net
Imports Autodesk.AutoCAD.ApplicationServices
Imports Autodesk.AutoCAD.EditorInput
Imports HostMgd.Transactionmanager
Imports System.Runtime.InteropServices
Imports Teigha.Core
Imports psm_ac.psm_Cmd.psm_commads
Imports obmevel.psm_knl
Imports obmevel.psm_knl.psm_Kernel
Imports obmevel.psm_knl.psm_function_system
Imports obmevel.psm_dc.psm_Consts
Imports psm_ac.psm_ApplyChanges
Imports obmevel.psm_knl.psm_Global

Partial Public Class acad_function_outprofil

    ''' <summary>
    ''' Returns the integer before the first occurrence of a separator in the upper-cased string,
    ''' trying each separator in turn, so the last one that parses wins. A failed parse keeps the
    ''' earlier value, and 0 comes back if none succeed. Example: "12X5" with "X" gives 12, and a
    ''' string with no separator, such as "7", parses whole to 7.
    ''' </summary>
    Public Shared Function psm_str_GetFirstVal(s As String, ParamArray ch() As String) As Integer
        s = s.ToUpper
        Dim rez As Integer = 0
        For i As Int32 = 0 To ch.Length - 1
            Try
                rez = CInt(s.Split(ch(i))(0))
            Catch ex As Exception
            End Try
        Next
        Return rez
    End Function

    ''' <summary>
    ''' Draws vertical ticks across the table row found by Key: one at x 0, one at each surface
    ''' boundary object and one at the full scaled route length. It returns early when the route has
    ''' no surface objects or the row is missing.
    ''' </summary>
    Public Shared Sub COMM_DRAW_POVERH_TYPE(ByVal trs As obmevel.psm_knl.psm_Kernel.Trassa, ByRef ents As System.Collections.Generic.List(Of acad_function_net.acad_ImageDataPrimitive), _
                                     ByVal Key As String, ByVal withLentxt As Boolean)
        Dim layName As String = "_PSM_TABL_GRANICA_POKR_LINE"
        If trs.Poverhes Is Nothing Then Return
        Dim shp As psm_Kernel.Shap = trs.MyShapka
        Dim keyStr As psm_Kernel.piket = shp.GetStringByKey(Key)
        If keyStr Is Nothing Then Return
        ' Half the row height; 0.25 is kept when the row's H2 cannot be read.
        Dim h2 As Double = 0.25
        Try
            h2 = keyStr.H2.H / 2
        Catch ex As Exception
        End Try
        ' Vertical shift that moves header-local row y into profile space, so both ends of each
        ' tick span the row centred on keyStr.y.
        Dim dYPost As Double = trs._UGor - (shp.Range.base.y - shp.Range.y)
        Dim ch1Y As Double = dYPost + keyStr.y - h2
        Dim ch2Y As Double = dYPost + keyStr.y + h2
        ' The right edge is taken from the active route, not from trs, scaled by its horizontal
        ' factor.
        Dim maxX As Double = psm_Vars.ActiveTrassa.Get_Len_Full * psm_Vars.ActiveTrassa.ms.x
        Dim lxs As List(Of Double) = New List(Of Double)()
        lxs.Add(0)
        ents.Add(acadnet_CreateImage_line(New psm_Kernel.piket(0, ch1Y), New psm_Kernel.piket(0, ch2Y), 0, LineWeight.ByLayer, layName, ""))
        For Each pov As ObjPoverh In trs.Poverhes
            Dim X As Double = pov.ProfPos.x
            ' Either marker phrase, matched case-insensitively, makes the object a segment
            ' boundary.
            If (Str_FindSubStr(pov.Name, "граница поверхности", True) Or Str_FindSubStr(pov.Name, "Граница поверхностей", True)) Then
                lxs.Add(X)
                ents.Add(acadnet_CreateImage_line(New psm_Kernel.piket(X, ch1Y), New psm_Kernel.piket(X, ch2Y), 0, LineWeight.ByLayer, layName, ""))
            End If
        Next
        lxs.Add(maxX)
        ents.Add(acadnet_CreateImage_line(New psm_Kernel.piket(maxX, ch1Y), New psm_Kernel.piket(maxX, ch2Y), 0, LineWeight.ByLayer, layName, ""))
        ' Boundaries are sorted first because surface objects need not be ordered by x, so each
        ' adjacent pair is one segment. Example: x values 0, 1200, 500 with ms.x 100 sort to 0,
        ' 500, 1200 and give the labels "5,00" at x 250 and "7,00" at x 850.
        If withLentxt Then
            lxs.Sort()
            For i As Integer = 0 To lxs.Count - 2
                Dim len As Double = lxs(i + 1) - lxs(i)
                Dim pos As New psm_Kernel.piket(lxs(i) + len / 2, dYPost + keyStr.y)
                Dim L As Double = len / trs.ms.x
                ' The length is converted back to unscaled units and printed with two decimals and
                ' a comma separator.
                Dim lTxt As String = [String].Format("{0:0.00}", L).Replace(".", ",")
                ents.Add(acadnet_CreateImage_Text(pos, lTxt, psm_Cmd.psm_commads.DEF_HTXT, 0, TextHorizontalMode.TextMid, TextVerticalMode.TextVerticalMid, 7, "_PSM_GNB_TABL_LEN_POK_TXT", True, True))
            Next
        End If
    End Sub

    ''' <summary>
    ''' Scans every surface object named exactly "Котлован", ignoring case, and returns through max
    ''' and min the ones with the largest and smallest ProfPos.x. It is True only when both were
    ''' found and are not Equal, so a single pit gives False.
    ''' </summary>
    Public Shared Function GetMaxAndMinKotlovan(trs As obmevel.psm_knl.psm_Kernel.Trassa, ByRef max As psm_Kernel.ObjPoverh, ByRef min As psm_Kernel.ObjPoverh) As Boolean
        Dim maxX As Double = Double.MinValue
        Dim minX As Double = Double.MaxValue
        For Each pov As ObjPoverh In trs.Poverhes
            If (pov.Name.ToUpper = "Котлован".ToUpper) Then
                If pov.ProfPos.x < minX Then
                    minX = pov.ProfPos.x
                    min = pov
                End If
                If pov.ProfPos.x > maxX Then
                    maxX = pov.ProfPos.x
                    max = pov
                End If
            End If
        Next
        If Not min Is Nothing And Not max Is Nothing Then
            Return Not max.Equals(min)
        End If
        Return False
    End Function

    ''' <summary>
    ''' Returns 3 when the route lacks two distinct pits and 0 otherwise.
    ''' </summary>
    Public Shared Function isPublicPrintGNB(trs As Trassa) As Integer
        Dim min, max As Object
        min = Nothing
        max = Nothing
        If Not GetMaxAndMinKotlovan(trs, max, min) Then
            Return 3
        End If
        Return 0
    End Function

    Public Shared Sub COMM_DRAW_POVERH_OBJECTS(ByVal trs As obmevel.psm_knl.psm_Kernel.Trassa,
                                        ByRef ents As System.Collections.Generic.List(Of acad_function_net.acad_ImageDataPrimitive))
        Dim ObjS As ObjPoverhs = trs.Poverhes
        Dim maxKotlovan, minKotlovan As ObjPoverh
        ' One object can match several name filters and be drawn by each; a failure in one object
        ' is swallowed so the loop continues.
        For i As Integer = 0 To ObjS.Count - 1
            Try
                If Str_FindSubStr(ObjS(i).Name, "Забор", True) Then
                    acadnet_add_Zabor(trs, ObjS(i), "_PSM_GEO_ZABOR", ents)
                End If
                If Str_FindSubStr(ObjS(i).Name, "рельса", True) Then
                    acadnet_add_Relsa(trs, ObjS(i), "_PSM_GEO_RELSA", ents)
                End If
                Dim op As ObjPoverh
                ' Buildings and pits share the same add routine and differ only in layer.
                If Str_FindSubStr(ObjS(i).Name, "Здание", True) Or Str_FindSubStr(ObjS(i).Name, "Котлован", True) Then
                    Dim layNAme As String = "_PSM_GEO_ZDANIE"
                    If Str_FindSubStr(ObjS(i).Name, "Котлован", True) Then
                        layNAme = "_PSM_GEO_KOTLOVAN"
                    End If
                    acadnet_add_Home(ObjS(i), layNAme, ents)
                End If
                op = ObjS(i)
                If Not op Is Nothing And Str_FindSubStr(ObjS(i).Name, "Опора", True) Then
                    acadnet_add_profil_Opora(trs, op, "_PSM_TRASSA_OPORA", ents, i)
                End If
            Catch ex As Exception
            End Try

        Next
        maxKotlovan = Nothing
        minKotlovan = Nothing
        ' The arguments are passed in swapped order, so minKotlovan receives the pit with the
        ' largest x and maxKotlovan the one with the smallest. The smallest-x pit is therefore
        ' labelled as the left, working pit and the largest-x pit as the right, receiving pit.
        If GetMaxAndMinKotlovan(trs, minKotlovan, maxKotlovan) Then
            PRINT_MLEADER_KOTLOVAN(maxKotlovan, False, ents)
            PRINT_MLEADER_KOTLOVAN(minKotlovan, True, ents)

            ' The flag row sits at the top of the background range, and vertical lines drop from
            ' it down to _UGor.
            Dim Ymax As Double = trs.RangeBlackGround.H2.H
            Dim rightix As Double = minKotlovan.ProfPos.x
            Dim leftix As Double = minKotlovan.ProfPos.base.x
            Dim hFlagLeader As Double = 10
            ' The left flag is placed at the start of the first pipe's axis, scaled horizontally,
            ' so Trubs must not be empty here.
            Dim HostLineX As Double = trs.Trubs(0).AXE.x * trs.ms.x
            ' The right flag sits midway across the receiving pit's x range, between ProfPos.x and
            ' ProfPos.base.x.
            Dim FlagBasePosX As Double = rightix + (leftix - rightix) / 2
            Dim posHostPointPoint As New psm_Kernel.piket(HostLineX, Ymax)
            Dim posLeaderFlagGNB As New psm_Kernel.piket(FlagBasePosX, Ymax)
            Dim yOffset As Double = 0
            acadnet_add_Flag(trs, posHostPointPoint, -1, "_PSM_FLAG_GNB_LEFT", ents, hFlagLeader, yOffset)
            acadnet_add_Flag(trs, posLeaderFlagGNB, +1, "_PSM_FLAG_GNB_RIGHT", ents, hFlagLeader, yOffset)
            Dim Ymax2 As Double = trs._UGor

            Dim th As Double = 0.30
            ' Both captions sit 0.30 above the flag line, left-aligned at the left flag and
            ' right-aligned at the right one.
            Dim pstxt1 As New psm_Kernel.piket(HostLineX, Ymax + yOffset + th)
            Dim pstxt2 As New psm_Kernel.piket(FlagBasePosX, Ymax + yOffset + th)
            ents.Add(acadnet_CreateImage_Text(pstxt1, "граница буровых работ", 0.25, 0, TextHorizontalMode.TextLeft, TextVerticalMode.TextVerticalMid, -1, "_PSM_FLAG_TEXT_LEFT", True, True))
            ents.Add(acadnet_CreateImage_Text(pstxt2, "граница буровых работ", 0.25, 0, TextHorizontalMode.TextRight, TextVerticalMode.TextVerticalMid, -1, "_PSM_FLAG_TEXT_RIGHT", True, True))

            ents.Add(acadnet_CreateImage_line(New psm_Kernel.piket(HostLineX, Ymax + yOffset), New psm_Kernel.piket(FlagBasePosX, Ymax + yOffset), -1, LineWeight.ByLayer, "_PSM_FLAG_LINE", ""))
            ents.Add(acadnet_CreateImage_line(New psm_Kernel.piket(HostLineX, Ymax2), New psm_Kernel.piket(HostLineX, Ymax), -1, LineWeight.ByLayer, "_PSM_FLAG_LINE_LEFT", ""))
            ents.Add(acadnet_CreateImage_line(New psm_Kernel.piket(FlagBasePosX, Ymax2), New psm_Kernel.piket(FlagBasePosX, Ymax), -1, LineWeight.ByLayer, "_PSM_FLAG_LINE_RIGHT", ""))

        End If
        ObjS = Nothing
    End Sub

    ''' <summary>
    ''' Adds a multileader for one pit. The host point is the centre of the pit's x range at the
    ''' lower of its two end heights minus Hpodval, with every coordinate and size multiplied by 10.
    ''' Example: x 2 to 4, heights 10.5 and 10.2, Hpodval 2 give host (30, 82).
    ''' </summary>
    Public Shared Sub PRINT_MLEADER_KOTLOVAN(ByVal pov As ObjPoverh, ByVal asRight As Boolean, ByRef ents As List(Of acad_ImageDataPrimitive))
        Dim myixMin As Double = pov.ProfPos.x
        Dim myixMax As Double = pov.ProfPos.base.x
        Dim H1L As Double = pov.ProfPos.H1.H
        Dim H1R As Double = pov.ProfPos.base.H1.H
        Dim minH1 As Double = IIf(H1L < H1R, H1L - pov.Hpodval, H1R - pov.Hpodval)
        ' Size and the last dimension are fixed at 2, and only the depth comes from the object,
        ' each with one decimal.
        Dim txtSize As String = Format(2, "0.0")
        Dim txtHpodval As String = Format(pov.Hpodval, "0.0")
        Dim txtMop As String = Format(2, "0.0")
        Dim ScalePoverh As Double = 10
        Dim dXhost As Double = (myixMin + (myixMax - myixMin) / 2) * ScalePoverh
        Dim posHost As New psm_Kernel.piket(dXhost, minH1 * ScalePoverh)
        Dim dir As Integer = -1
        Dim txtKotl As String = "Рабочий котлован"
        Dim LayName As String = "_PSM_KOTLOVAN_INFO_LEFT"
        ' The left pit's leader points in the negative x direction and the right pit's in the
        ' positive direction, each with its own title and layer.
        If asRight Then
            dir = 1
            txtKotl = "Приемный котлован"
            LayName = "_PSM_KOTLOVAN_INFO_RIGHT"
        End If

        Dim txt As String = txtKotl & vbCrLf & txtSize & "x" & txtHpodval & "x" & txtMop
        Dim mleader As acad_ImageDataPrimitive = acadnet_CreateImage_MLeader(txt, posHost, LayName, 0.25 * ScalePoverh, 0.15 * ScalePoverh, dir * 1.0 * ScalePoverh, -1.5 * ScalePoverh, asRight, Nothing, "_NONE")
        ents.Add(mleader)
    End Sub

    Public Shared Sub COMM_DRAW_GAZ_TRBCONTROL_KRAN(ByVal trs As obmevel.psm_knl.psm_Kernel.Trassa,
                            ByRef ents As System.Collections.Generic.List(Of acad_function_net.acad_ImageDataPrimitive))
        ' Runs only for the "Газопровод" route type.
        If trs.TypeComm = "Газопровод" Then
            For Ntrb As Integer = 0 To trs.Trubs.Count - 1
                Dim DF As Integer = 0
                Dim DX As Integer = 0
                Dim trb As obmevel.psm_knl.psm_Kernel.Communic = trs.Trubs(Ntrb)
                Try
                    ' If reading the pipe profile data throws, DF stays 0 and the pipe is skipped
                    ' below.
                    DF = trb.prFut.GetDF
                    DX = trb.prFut.LX
                    ' When the pipe's end is higher than its start, the offset is taken from the
                    ' right side and negated.
                    If trb.AXE.base.H1.H > trb.AXE.H1.H Then DX = 0 - trb.prFut.RX
                Catch ex As Exception
                End Try


                If (trb.TrbControl.ShowObj = "Да") And (DF > 0) Then
                    ' This calls the Sub overload with the pipe's own route, and the integer DX is
                    ' widened to Double.
                    COMM_ACAD_DRAW_CONTROL_TRUBA(trb.MyTrassa, trs.Trubs(Ntrb), DX, ents)
                End If
                trb = Nothing
            Next
        End If

    End Sub

    ''' <summary>
    ''' Overload for the "Проект ГНБ (газопровод)" route type. X0 is in unscaled units and is
    ''' multiplied by ms.x only for ground lookups and drawing. It returns True once a control tube
    ''' is added and False for any other type or on an exception.
    ''' </summary>
    Public Shared Function COMM_ACAD_DRAW_CONTROL_TRUBA(ByVal X0 As Double, ByVal trs As obmevel.psm_knl.psm_Kernel.Trassa,
                            ByVal axe As obmevel.psm_knl.psm_Kernel.piket,
                            ByRef ents As System.Collections.Generic.List(Of acad_function_net.acad_ImageDataPrimitive), ByVal DF As Integer) As Boolean
        If trs.TypeComm <> "Проект ГНБ (газопровод)" Then Return False
        Dim MS As Double = trs.ms.x
        Try
            Dim y1 As Double = trs.GetRedZem(X0 * MS)
            ' When the design ground lookup returns the error value, the first relief line's
            ' height at the same scaled x is used.
            If y1 = HErrVAl() Then y1 = trs.RelefLines(0).pGetCurrentH(X0 * MS).H1.H
            ' The tube bottom is raised from the axis by half the pipe diameter, read in
            ' millimetres and converted to metres: DF 110 adds 0.055.
            Dim y2 As Double = axe.pGetCurrentH(X0).H1.H + DF / 2000
            Dim delta As Integer = 57
            ' A 57 mm span is centred on X0, and the tube is anchored at its left end.
            Dim mas() As Double = {(X0 - delta / 2000) * MS, (X0 + delta / 2000) * MS}
            Dim lw As LineWeight = -1
            ents.Add(acadnet_Create_Profil_ControlTrubka(New obmevel.psm_knl.psm_Kernel.piket(mas(0), y1, New obmevel.psm_knl.psm_Kernel.descrH(y2, "не определен")), _
                                                    New obmevel.psm_knl.psm_Kernel.piket(0.15, 0.25, New obmevel.psm_knl.psm_Kernel.descrH((0.093), _
                                                                                "не определен")), _
                                                    New obmevel.psm_knl.psm_Kernel.piket(0.097, 0.091), "_PSM_CONTROL_TRUBKA", 0, lw))
            Return True
        Catch ex As Exception
            Return False
        End Try
    End Function
    Public Shared Sub COMM_ACAD_DRAW_CONTROL_TRUBA(ByVal Trs As obmevel.psm_knl.psm_Kernel.Trassa, ByVal trb As obmevel.psm_knl.psm_Kernel.Communic, ByVal DX As Double, _
                            ByRef ents As System.Collections.Generic.List(Of acad_function_net.acad_ImageDataPrimitive))
        Try
            Dim MS As Double = Trs.ms.x
            ' Tube position in metres: the axis start plus posX1 and DX converted from
            ' millimetres. Example: AXE.x 12, posX1 500, DX -200 give 12.3.
            Dim X0 As Double = trb.AXE.x + trb.TrbControl.posX1 / 1000 + DX / 1000

            Dim y1 As Double = Trs.GetRedZem(X0)
            If y1 = HErrVAl() Then y1 = Trs.RelefLines(0).pGetCurrentH(X0 * MS).H1.H
            Dim y2 As Double = trb.AXE.pGetCurrentH(X0).H1.H + trb.prFut.GetDF / 2000
            ' With delta 0 the tube is anchored exactly at X0.
            Dim delta As Integer = 0
            Dim mas() As Double = {(X0 - delta / 2000) * MS, (X0 + delta / 2000) * MS}
            Dim lw As LineWeight = -1
            ents.Add(acadnet_Create_Profil_ControlTrubka(New obmevel.psm_knl.psm_Kernel.piket(mas(0), y1, New obmevel.psm_knl.psm_Kernel.descrH(y2, "не определен")), _
                                                    New obmevel.psm_knl.psm_Kernel.piket(0.15, 0.25, New obmevel.psm_knl.psm_Kernel.descrH((0.093), _
                                                                                "не определен")), _
                                                    New obmevel.psm_knl.psm_Kernel.piket(0.097, 0.091), "_PSM_CONTROL_TRUBKA", 0, lw))
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' For gas pipelines, compares the plan direction of each pipe with the next one and draws a
    ''' half ellipse of radius Dia_project/2000, so 160 gives 0.08, at the end of the first pipe of
    ''' each turned pair.
    ''' </summary>
    Public Shared Sub COMM_DRAW_ACR_POVOROT(ByVal trs As obmevel.psm_knl.psm_Kernel.Trassa,
                            ByRef ents As System.Collections.Generic.List(Of acad_function_net.acad_ImageDataPrimitive))
        Dim trbs As obmevel.psm_knl.psm_Kernel.Communics = trs.Trubs
        Dim MS As Double = trs.ms.x

        If trs.TypeComm = "Газопровод" Then
            ' Pairs start at index 0, so every joint from pipes 0 and 1 onward is checked.
            For Ntrb As Integer = 0 To trbs.Count - 2
                Dim axe1 As obmevel.psm_knl.psm_Kernel.piket = trbs(Ntrb).AXE.PlanSegment
                Dim axe2 As obmevel.psm_knl.psm_Kernel.piket = trbs(Ntrb + 1).AXE.PlanSegment
                Try
                    Dim Angel As Double = COMM_GET_ANGEL(axe1, axe2)
                    ' The angle is converted to degrees and rounded, so only turns that round to
                    ' at least 1 degree draw an arc. Example: 0.004 rad is about 0.23 degrees, 180
                    ' minus that rounds to 180, and nothing is drawn.
                    If CInt(180 - Angel * 180 / Math.PI) <> 180 Then
                        Dim pst As New psm_Kernel.piket(trbs(Ntrb).AXE.base.x * MS, trbs(Ntrb).AXE.base.H1.H)
                        Dim R As Double = trbs(Ntrb).Dia_project / 2000
                        ents.Add(acadnet_CreateImage_Ellipse(pst, R, 0, CStr(0), 0.20, "", "_PSM_ARC_POVOROT", 0, Math.PI, LineWeight.ByLayer))
                    End If
                Catch ex As Exception
                    ' An error is reported with a 1-based pipe number, and the loop goes on to the
                    ' next joint.
                    psm_Msg_Box("Ошибка вывода дуги в месте поворота на участке трубопровода № " & (Ntrb + 1).ToString() & vbCr & ex.Message, MsgBoxStyle.OkOnly, "ПС Профиль")
                End Try
            Next

        End If
        trbs = Nothing
    End Sub

End Class
