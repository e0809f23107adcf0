' Builds AutoCAD drawing primitives for a route profile: slabs and thermal insulation under or
' over a communication, a background grid, red, geological and engineering ground lines, and depth
' labels in a table row. Route coordinates are multiplied by trs.ms.x and trs.ms.y, and most
' results are appended to a caller-supplied list rather than written to the drawing. The grid is
' the exception: its lines go straight into a new block definition in the database, and only a
' reference to that block joins the list. Helpers collect unique pipe diameters, look up a wall
' thickness and compare doubles at two decimals. Most drawing routines swallow exceptions, so a
' failure leaves the list holding whatever was added before it.
Imports obmevel.psm_knl.psm_Global
Imports obmevel.psm_knl.psm_Kernel
Imports obmevel.psm_knl.psm_function_system
Imports acad_function_net
Imports obmevel.psm_knl.psm_User
Imports obmevel.psm_knl.psm_Korpus_Model_Calc
Imports obmevel.psm_knl.psm_ValueTypes
Imports obmevel.psm_dc.psm_DataConnector.psm_DataConnector_Base
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.Geometry, Point3d = Autodesk.AutoCAD.Geometry.Point3d
Imports Autodesk.AutoCAD.Colors
Imports Autodesk.AutoCAD.Runtime
Imports psm_ac.psm_Cmd

Partial Public Class psm_out
#Region "Коммуникации"
    ''' <summary>
    ''' Draws a slab of thickness Plita.HP below the communication axis, from axe.x plus the left
    ''' offset to axe.base.x minus the right offset. It adds a straight bottom edge, two end
    ''' verticals and interior verticals every 1.5 axis units.
    ''' </summary>
    Public Shared Sub COMM_DRAW_PLITS(ByVal trs As Trassa, ByRef ents As IList(Of acad_function_net.acad_ImageDataPrimitive), ByVal trb As Communic)
        Dim ms_k_x As Double = trs.ms.x
        Dim ms_k_y As Double = trs.ms.y
        Dim axe As piket = trb.AXE
        Dim zabeg_LX As Double = 0
        StdVal_SetHval(trb.Plita.Edit_LX, zabeg_LX, False, True)
        Dim zabeg_RX As Double = 0
        StdVal_SetHval(trb.Plita.Edit_RX, zabeg_RX, False, True)
        ' The start is pushed right by the left offset and the end pulled left by the right
        ' offset, and both are then scaled to drawing units.
        Dim X1 As Double = (axe.x + zabeg_LX) * ms_k_x
        Dim X2 = (axe.base.x - zabeg_RX) * ms_k_x
        ' HP is given in millimetres, so 300 mm at ms.y = 10 becomes 0.3 * 10 = 3 drawing units.
        Dim HP = (trb.Plita.HP / 1000) * ms_k_y
        Try
            Dim Y1 = axe.pGetCurrentH(axe.x + zabeg_LX, False).H1.H * ms_k_y
            Dim Y2 = axe.pGetCurrentH(axe.base.x - zabeg_RX, False).H1.H * ms_k_y
            ' The bottom edge joins only the two end heights, while the interior verticals below
            ' take the height at each station.
            ents.Add(psm_ac.psm_out.acadnet_CreateImage_line(New piket(X1, Y1 - HP), New piket(X2, Y2 - HP), 0, 20, "0", "", Nothing))
            ents.Add(psm_ac.psm_out.acadnet_CreateImage_line(New piket(X1, Y1), New piket(X1, Y1 - HP), 0, 20, "0", "", Nothing))
            ents.Add(psm_ac.psm_out.acadnet_CreateImage_line(New piket(X2, Y2), New piket(X2, Y2 - HP), 0, 20, "0", "", Nothing))
            ' xx is a Single, so the stations are kept in single precision. For example, with
            ' axe.x = 0 and a left offset of 0.5, ticks fall at 2, 3.5, 5 and so on, while xx
            ' stays at or below the right end.
            Dim xx As Single = axe.x + zabeg_LX + 1.5
            Do While xx <= axe.base.x - zabeg_RX
                Try
                    Dim Y = axe.pGetCurrentH(xx, False).H1.H * ms_k_y
                    Dim X = xx * ms_k_x
                    ents.Add(psm_ac.psm_out.acadnet_CreateImage_line(New piket(X, Y), New piket(X, Y - HP), 0, 20, "0", "", Nothing))
                Catch ex As Exception
                    ' If the height lookup fails at a station, ticking stops there, and the lines
                    ' already added stay in the list.
                    Exit Do
                End Try
                xx += 1.5
            Loop
        Catch ex As Exception
        End Try
        axe = Nothing
    End Sub

    ''' <summary>
    ''' Draws thermal insulation of thickness TpIzo.HP as a closed four-point outline with an ANSI37
    ''' hatch. The outline goes below the axis for "снизу" and above the pipe for "сверху", compared
    ''' case-insensitively; any other value draws nothing.
    ''' </summary>
    Public Shared Sub COMM_DRAW_TEPLO_IZOLACIA(ByVal trs As Trassa, ByRef ents As IList(Of acad_function_net.acad_ImageDataPrimitive), ByVal trb As Communic)
        Dim HT As Double = 0.05 'высота текста

        Dim ms_k_x As Double = trs.ms.x
        Dim ms_k_y As Double = trs.ms.y
        Dim axe As piket = trb.AXE

        Dim zabeg_LX As Double : StdVal_SetHval(trb.TpIzo.LX, zabeg_LX, False, True)
        Dim zabeg_RX As Double : StdVal_SetHval(trb.TpIzo.RX, zabeg_RX, False, True)

        Dim X1 As Double = (axe.x + zabeg_LX) * ms_k_x
        Dim X2 As Double = (axe.base.x - zabeg_RX) * ms_k_x

        Dim HP = (trb.TpIzo.HP / 1000) * ms_k_y

        Try

            Dim Y1 As Double = axe.pGetCurrentH(axe.x + zabeg_LX, False).H1.H * ms_k_y
            Dim Y2 As Double = axe.pGetCurrentH(axe.base.x - zabeg_RX, False).H1.H * ms_k_y

            If trb.TpIzo.TypePosIzo.ToUpper = "снизу".ToUpper Then

                ' When IsDwnTp is true, the insulation is shifted down by the slab thickness, so
                ' it sits beneath the slab drawn by COMM_DRAW_PLITS.
                If trb.IsDwnTp() Then
                    Y1 = Y1 - trb.Plita.HP * ms_k_y / 1000
                    Y2 = Y2 - trb.Plita.HP * ms_k_y / 1000
                End If
                ' Vertices run start-top, start-bottom, end-bottom, end-top, and the True argument
                ' to the polyline call closes the outline.
                Dim p As New piket(X1, Y1)
                p.Add(New piket(X1, Y1 - HP))
                p.Add(New piket(X2, Y2 - HP))
                p.Add(New piket(X2, Y2))
                Dim ent = acad_function_net.acadnet_createImage_polyLine2d(p, True, False,
                               "_PSM_TRASSA_TRUBA_NIZ", 0, 1,
                               -1, 0, 0, -1)
                psm_ac.psm_out.acadnet_CreateImage_Hatch_obj("ANSI37", "_PSM_TRASSA_TRUBA_NIZ", ent,
                                                             1, HT, 0)
                ents.Add(ent)
            End If
            If trb.TpIzo.TypePosIzo.ToUpper = "сверху".ToUpper Then
                ' The upper outline begins one project diameter above the axis height. For
                ' example, 500 mm at ms.y = 10 lifts it by 5 drawing units.
                Dim dia = (trb.GetProjectDia(False) / 1000) * ms_k_y
                Dim p As New piket(X1, Y1 + dia)
                p.Add(New piket(X1, Y1 + dia + HP))
                p.Add(New piket(X2, Y2 + dia + HP))
                p.Add(New piket(X2, Y2 + dia))

                Dim ent = acad_function_net.acadnet_createImage_polyLine2d(p, True, False,
                                              "_PSM_TRASSA_TRUBA_NIZ", 0, 1,
                                              -1, 0, 0, -1)
                psm_ac.psm_out.acadnet_CreateImage_Hatch_obj("ANSI37", "_PSM_TRASSA_TRUBA_NIZ", ent,
                                                             0, HT, 0)
                ents.Add(ent)
            End If
        Catch ex As Exception
        End Try
        axe = Nothing
    End Sub
#End Region

#Region "СЕТКА"
    ''' <summary>
    ''' Exits at once when grid output is set to "Нет". The grid origin is x = 0 and y = _UGor
    ''' scaled. The width is the full route length in drawing units plus 1. The block name is
    ''' stamped with the current time down to the millisecond.
    ''' </summary>
    Public Shared Sub COMM_DRAW_GRID(ByVal trs As Trassa, ByRef ents As List(Of acad_ImageDataPrimitive),
                                     ByRef dbDoc As Database)
        Try
            If psmSettings.grid_out = "Нет" Then Exit Sub
            Dim p As New piket(0, ((CInt(trs._UGor)) * trs.ms.y))
            Dim W As Integer = CInt(trs.Get_Len_Full * trs.ms.x) + 1
            ' CLng rounds the level difference before Abs is applied. With _UGor = 100, H2 = 112.4
            ' and ms.y = 10: CLng(-12.4) = -12, then (12 + 2) * 10 gives H = 140.
            Dim H As Integer = CInt((Math.Abs(CLng(trs._UGor - trs.RangeBlackGround.H2.H)) + 2) * trs.ms.y)
            Dim vr As Date = Now
            Dim GridBlkName As String = "PSM_GRID_" & CStr(vr.Year) & "_" & CStr(vr.Month) & CStr(vr.Day) & "_" & _
                CStr(vr.Hour) & "_" & CStr(vr.Minute) & "_" & CStr(DateAndTime.Now.Second) & "ms_" & CStr(DateAndTime.Now.Millisecond)
            COMM_ADD_GRID(ents, p, W, H, "_PSM_GRID", GridBlkName, dbDoc)
        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Creates an empty block definition with the given name only if the block table lacks it. The
    ''' table is opened for read and upgraded only when adding. The transaction is committed in both
    ''' cases, and when the name already exists the new record is never added to the database.
    ''' </summary>
    Public Overloads Shared Sub acadnet_Blocks_AddByNameTo_DataBase _
   (ByRef dbDoc As Database, ByVal bName As String)
        Using t As Transaction = dbDoc.TransactionManager.StartTransaction
            Dim BlkRec As New BlockTableRecord
            BlkRec.Name = bName
            Dim BlkTab As BlockTable = t.GetObject(dbDoc.BlockTableId, OpenMode.ForRead)
            If BlkTab.Has(bName) = False Then
                BlkTab.UpgradeOpen()
                BlkTab.Add(BlkRec)
                t.AddNewlyCreatedDBObject(BlkRec, True)
            End If
            t.Commit()
        End Using
    End Sub

    ''' <summary>
    ''' Writes three passes of vertical and horizontal lines into block BLK_NAME, with steps of 0.1,
    ''' 0.5 and 1 drawing units. Each pass passes its dy_array and LineW_array entries (LineWeight
    ''' 0.09, 0.20 and 0.15 mm) as the third and fourth line arguments. A coarse line overlaps the
    ''' fine ones at shared positions; for example, x = 1 is drawn in all three passes. Only the
    ''' block reference reaches ents.
    ''' </summary>
    Public Shared Sub COMM_ADD_GRID(ByRef ents As List(Of acad_ImageDataPrimitive), ByVal p As piket, _
                                    ByVal W As Integer, ByVal H As Integer, _
     ByVal SLOY As String, ByVal BLK_NAME As String, ByRef dbDoc As Database)
        acadnet_Blocks_AddByNameTo_DataBase(dbDoc, BLK_NAME)
        Try

            Dim dx_array(2) As Double
            dx_array(0) = 0.1
            dx_array(1) = 0.5
            dx_array(2) = 1

            Dim dy_array(2) As Double
            dy_array(0) = 254
            dy_array(1) = 115
            dy_array(2) = 7

            Dim LineW_array(2) As LineWeight
            LineW_array(0) = 9
            LineW_array(1) = 20
            LineW_array(2) = 15

            For I As Integer = 0 To dx_array.Length - 1
                Dim x As Double = W
                ' With W = 10, the third pass draws 11 verticals (0 to 10) and the second pass
                ' draws 21.
                For d As Double = 0 To x Step dx_array(I)
                    Dim lnV As acad_ImageDataPrimitive = acadnet_CreateImage_line(New piket(p.x + d, p.y), New piket(p.x + d, p.y + H), dy_array(I), LineW_array(I), SLOY, "", Nothing)
                    acadnet_add_entity_to_DataBase(dbDoc, lnV.Ent, BLK_NAME, "")
                Next
                Dim y As Double = H
                For d As Double = 0 To y Step dx_array(I)
                    Dim lnH As acad_ImageDataPrimitive = acadnet_CreateImage_line(New piket(p.x, p.y + d), New piket(p.x + W, p.y + d), dy_array(I), LineW_array(I), SLOY, "", Nothing)
                    acadnet_add_entity_to_DataBase(dbDoc, lnH.Ent, BLK_NAME, "")
                Next
            Next

            ' The block lines already carry p's absolute coordinates, so the reference is placed
            ' at (p.x, 0, 0); with the caller's p.x of 0, the geometry appears where it was drawn.
            ' If the reference could not be created, the DirectCast on Nothing throws and the
            ' Catch leaves ents unchanged.
            Dim Grid_blk As acad_ImageDataPrimitive = acadnet_CreateImage_BlockReference(BLK_NAME, 1, 1, 1, 0, dbDoc)
            DirectCast(Grid_blk.Ent, BlockReference).Position = New Point3d(p.x, 0, 0)

            If Not Grid_blk.Ent Is Nothing Then
                Grid_blk.LayerName = SLOY
                ents.Add(Grid_blk)
            End If
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Resolves the block id by name and builds a BlockReference at pos, or at the origin when pos
    ''' is Nothing, with the given scale factors. The reference is not added to the database, and
    ''' any exception yields Nothing.
    ''' </summary>
    Public Shared Function acadnet_CreateImage_BlockReference(ByVal blkName As String, _
                                    ByVal x_scl As Double, ByVal y_scl As Double, ByVal z_scl As Double, _
                                    ByVal rot As Double, ByVal db As Database, _
                                    Optional ByVal pos As piket = Nothing) As acad_ImageDataPrimitive
        Dim Targ As acad_ImageDataPrimitive
        Dim blkID As ObjectId
        Try
            Targ = New acad_ImageDataPrimitive
            Dim ignore As Integer
            blkID = acadnet_blocks_GetByName_fromdatabase(blkName, ignore, db)

            Dim x, y As Double
            If Not pos Is Nothing Then
                x = pos.x
                y = pos.y
            End If

            Targ.Ent = New BlockReference(New Point3d(x, y, 0), blkID)
            DirectCast(Targ.Ent, BlockReference).ScaleFactors = New Scale3d(x_scl, y_scl, z_scl)
            Return Targ
        Catch ex As Exception
            Return Nothing
        End Try
    End Function


#End Region

#Region "Красная Линия-ГЕО-ИНЖ"
    ''' <summary>
    ''' Runs the same steps for the red, geological and engineering line collections. Each point
    ''' from add_Next_Pnt that is not Nothing is appended to the route's matching forPLN list, which
    ''' is created on first use and never cleared here. The point is then drawn as an open polyline
    ''' on its own layer with colour 0, 141 or 6. There is no Try, so errors reach the caller.
    ''' </summary>
    Public Shared Sub COMM_DRAW_RED_RELEF(ByVal trs As Trassa, ByRef ents As List(Of acad_ImageDataPrimitive))
        Dim ms_k_y As Double = trs.ms.y
        For i As Integer = 0 To trs.allredLines.Count - 1
            Dim p As piket = add_Next_Pnt(i, trs.allredLines)
            If Not p Is Nothing Then
                If trs.redforPLN Is Nothing Then
                    trs.redforPLN = New List(Of piket)
                End If
                trs.redforPLN.Add(p)
                ents.Add(acad_function_net.acadnet_createImage_polyLine2d(p, False, True, "_PSM_GEO_ZEM_RED", 0, ms_k_y))
            End If
        Next
        For i As Integer = 0 To trs.allgeoLines.Count - 1
            Dim p As piket = add_Next_Pnt(i, trs.allgeoLines)
            If Not p Is Nothing Then
                If trs.geoforPLN Is Nothing Then
                    trs.geoforPLN = New List(Of piket)
                End If
                trs.geoforPLN.Add(p)
                ents.Add(acad_function_net.acadnet_createImage_polyLine2d(p, False, True, "_PSM_GEO_ZEM_GEO", 141, ms_k_y))
            End If
        Next
        For i As Integer = 0 To trs.allingLines.Count - 1
            Dim p As piket = add_Next_Pnt(i, trs.allingLines)
            If Not p Is Nothing Then
                If trs.ingforPLN Is Nothing Then
                    trs.ingforPLN = New List(Of piket)
                End If
                trs.ingforPLN.Add(p)
                ents.Add(acad_function_net.acadnet_createImage_polyLine2d(p, False, True, "_PSM_GEO_ZEM_ING", 6, ms_k_y))
            End If
        Next
    End Sub
#End Region

#Region "Функции общие"
    ''' <summary>
    ''' Appends each communication's project diameter as a string, only if it is not already
    ''' present. Entries already in Ulist are kept, and new ones follow in order of first
    ''' appearance.
    ''' </summary>
    Public Shared Sub UnicumDiaTrubs(ByVal trs As Trassa, ByRef Ulist As List(Of String))
        Dim trb As Communics = trs.Trubs
        For I As Integer = 0 To trb.Count - 1
            Dim Dia As Integer = trb.Item(I).GetProjectDia(False)
            Dim dia_s As String = CStr(Dia)
            If Ulist.Count > 0 Then
                If Ulist.IndexOf(dia_s) = -1 Then
                    Ulist.Add(dia_s)
                End If
            Else
                Ulist.Add(dia_s)
            End If
        Next
        trb = Nothing
    End Sub

    ''' <summary>
    ''' Returns the 1-based position of the diameter, or 0 when it is absent because IndexOf gives
    ''' -1. For example, with {"100","200"} and dia 200 the result is 2.
    ''' </summary>
    Public Shared Function getUnicumNemByDia(ByVal ul As List(Of String), ByVal dia As Integer) As Integer
        Try
            getUnicumNemByDia = ul.IndexOf(CStr(dia)) + 1
        Catch ex As Exception
            getUnicumNemByDia = 0
        End Try
    End Function

#End Region

#Region "Таблица Толщины Стенок тр-да"
    ''' <summary>
    ''' Picks the wall thickness by nominal diameter: up to 50 gives 3.0, 51–125 gives 4.0, 126–200
    ''' gives 5.0, 201–500 gives 6.0, 501–800 gives 8.0, 801–1000 gives 10.0, and above 1000 gives
    ''' 12.0. A non-zero Wtrb replaces the table value only when Steel is False. It is formatted
    ''' with an optional decimal, so 4 becomes "4" and 4.5 stays "4.5".
    ''' </summary>
    Public Shared Function Select_stenka(ByVal Dia As Integer, ByVal Wtrb As Double, ByVal Steel As Boolean) As String
        Select_stenka = "3.0"
        If Dia > 50 Then
            Select_stenka = "4.0"
        End If
        If Dia > 125 Then
            Select_stenka = "5.0"
        End If
        If Dia > 200 Then
            Select_stenka = "6.0"
        End If
        If Dia > 500 Then
            Select_stenka = "8.0"
        End If
        If Dia > 800 Then
            Select_stenka = "10.0"
        End If
        If Dia > 1000 Then
            Select_stenka = "12.0"
        End If
        If Wtrb <> 0 And Not Steel Then
            Select_stenka = Format(Wtrb, "0.#")
        End If
    End Function
#End Region

#Region " Таблица отметок Заложения"
    ''' <summary>
    ''' Treats two values as equal when they print the same with two decimals. For example, 1.004
    ''' and 1.0 both give "01.00", while 1.00 and 1.01 differ.
    ''' </summary>
    Public Shared Function psm_Equal_Dbl(v1 As Double, v2 As Double) As Boolean
        Dim s_v1 = Format(v1, "00.00")
        Dim s_v2 = Format(v2, "00.00")
        Return s_v1 = s_v2
    End Function
    ''' <summary>
    ''' Writes the depth label for a table column at (X, Ytabl). A G_red value that is not HErrVAl()
    ''' replaces the G_blk value. In the "От существующей и планируемой земли" mode, the G_blk value
    ''' is appended in parentheses. If the start and end values differ, two labels are placed otstup
    ''' to each side of X; otherwise one label is placed at X.
    ''' </summary>
    Public Shared Sub COMM_OUT_ZALOZHENIE(ByVal G1_blk As Double, ByVal G2_blk As Double, _
                                          ByVal G1_red As Double, ByVal G2_red As Double, _
                                          ByVal Ytabl As Double, ByRef ents As List(Of acad_ImageDataPrimitive), _
                                          ByVal ang As Double, ByVal col As Integer, ByVal X As Double, _
                                          ByVal otstup As Double, ByVal alH_C As TextHorizontalMode)
        Dim res1 As String = (New descrH(G1_blk, "не определен")).FH(False, "#0.00")
        Dim res2 As String = (New descrH(G2_blk, "не определен")).FH(False, "#0.00")
        Dim fl_otstup As Boolean = Not (psm_Equal_Dbl(G1_blk, G2_blk))
        ' The red values are compared only when both are defined, and only if the base values
        ' already matched.
        If (G1_red <> HErrVAl()) And (G2_red <> HErrVAl()) Then
            If Not fl_otstup Then
                fl_otstup = Not (psm_Equal_Dbl(G1_red, G2_red))
            End If
        End If
        Dim res1_zem As String = ""
        Dim res2_zem As String = ""
        If psmSettings.Oforml_Out_Glubina_mode = "От существующей и планируемой земли" Then
            res1_zem = "(" & res1 & ")"
            res2_zem = "(" & res2 & ")"
        End If

        If G1_red <> HErrVAl() Then
            res1 = New descrH(G1_red, "не определен").FH(False, "#0.00") & res1_zem
        End If
        If G2_red <> HErrVAl() Then
            res2 = New descrH(G2_red, "не определен").FH(False, "#0.00") & res2_zem
        End If

        Dim X1 = X
        ' For example, with X = 50 and otstup = 2, the start label goes at 48 and the end label at
        ' 52.
        If fl_otstup Then X1 -= otstup
        ents.Add(acadnet_CreateImage_Text(New piket(X1, Ytabl), res1, _
                                          psm_commads.DEF_HTXT, ang, alH_C, TextVerticalMode.TextVerticalMid, _
                                   col, "_PSM_TABL_TXT_TRASSA_ZAL_ZEM", True, True))
        If fl_otstup Then
            X1 = X + otstup
            ents.Add(acadnet_CreateImage_Text(New piket(X1, Ytabl), res2, _
                                              psm_commads.DEF_HTXT, ang, alH_C, TextVerticalMode.TextVerticalMid, _
                                              col, "_PSM_TABL_TXT_TRASSA_ZAL_ZEM", True, True))
        End If
    End Sub
#End Region

End Class
