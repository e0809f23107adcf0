' Commands that build and annotate 3D models of pipe routes in the drawing. They read route, pipe
' and well data from the shared psm_Vars collections. They write text, 3D polylines and swept
' solids through the acadnet_* helpers. psm_trs_3dpoly walks each route's pipes in order, gathers
' vertex lists and calls MAKE_3D_TRUBA, which calls add_3dpolyFrom_Points for the sweep path.
' Other commands turn 3D polyline vertices into model pickets, fillet 2D polylines with a radius
' read from a text, copy water-supply well connections to the clipboard and label well depths;
' many steps swallow exceptions, so a failing item is skipped rather than stopping the command.
Imports Autodesk.AutoCAD.ApplicationServices
Imports Autodesk.AutoCAD.EditorInput
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.Geometry, Point3d = Autodesk.AutoCAD.Geometry.Point3d
Imports Autodesk.AutoCAD.Runtime
Imports System.Math
Imports obmevel.psm_knl
Imports obmevel.psm_knl.psm_Global
Imports obmevel.psm_knl.psm_Kernel
Imports obmevel.psm_knl.psm_User
Imports obmevel.psm_knl.psm_function_system
Imports milania.fnc
Imports milania.c_psm_functions

Imports psm_sys = obmevel.psm_knl.psm_function_system

Namespace PanelCommands
Partial Public Class Commander


    ''' <summary>
    ''' Each vertex of every selected 3D polyline becomes a picket at its X,Y, with its Z passed as
    ''' the height to COMM_PIKET_ADD_MODEL, which adds it to psm_Vars.mggtPiketsAll on layer
    ''' _PSM_GORIZONTALI.
    ''' </summary>
    <CommandMethod("PSM_PIKET_FROM_3DPOLY")>
    Sub psm_pik_from_3dpoly()
        Dim kw As String = "Укажите 3d-полилинию"
        Dim tp As String = "POLYLINE"
        Dim tp2 As String = "*"
        Dim plname As String = ""
        Dim polys As SelectionSet = acadnet_getSelectUserSet(kw, tp, tp2, plname)
        If polys Is Nothing Then Exit Sub
        Dim db As Database = acadnet_document_GetDatabase()
        Dim doc As Document = acadnet_document_Get()
        Dim piks As List(Of piket) = Nothing

        For Each pp As SelectedObject In polys
            plname = ""

            Dim pr As piket = Nothing

            Dim Ent As Entity = acadnet_Primitive_GetByID(pp.ObjectId, Nothing, plname, pr)
            ' Any selected entity that is not a Polyline3d is skipped without a message.
            If TypeOf Ent Is Polyline3d Then
                Dim poly3d As Polyline3d = Ent
                piks = New List(Of psm_Kernel.piket)

                ' The vertices are opened by ObjectId, so the document is locked and a transaction
                ' is opened; the transaction is committed once every vertex of this polyline has
                ' been added.
                Using doc.LockDocument
                    Using tr As Teigha.DatabaseServices.Transaction = db.TransactionManager.StartTransaction()
                        For Each objid As ObjectId In poly3d
                            Dim pnt As Point3d = CType(tr.GetObject(objid, OpenMode.ForRead), PolylineVertex3d).Position
                            Dim pik As New piket(pnt.X, pnt.Y, Nothing, Nothing, Nothing, Nothing, "", False)
                            Dim pikInfo As Object = Nothing
                            psm_Cmd.psm_commads.COMM_PIKET_ADD_MODEL(psm_Vars.mggtPiketsAll, pik, pnt.Z, HErrVAl(), False, 0, True, pikInfo, "_PSM_GORIZONTALI")
                        Next
                        tr.Commit()
                    End Using
                End Using

            End If
        Next

    End Sub


    ''' <summary>
    ''' Repeats until the user cancels or a check fails. Each pass reads a radius from a picked
    ''' text, passes a clone of the picked 2D polyline to FilletAll and then deletes the picked
    ''' original by handle.
    ''' </summary>
    <CommandMethod("PSM_POLY_ROUND_TXT")>
    Sub psm_poly_rnd_txt()
        Dim db As Database = acadnet_document_GetDatabase()
        Dim doc As Document = acadnet_document_Get()
        Dim filletId As ObjectId = Nothing

        While True
            Dim htxt As String = ""
            If Not acadnet_Primitive_GetUserEnt(htxt, "Укажите Текст:", "", False, False) Then Exit While
            Dim txt As Entity = acadnet_Primitive_GetByHandle(htxt, Nothing, False)
            Dim radius As String = ""
            If TypeOf txt Is DBText Then
                Try
                    ' The radius is the third piece of the text when it is split on the letter х,
                    ' cut before any "(", so "1х2х0,5(a)" gives "0,5". Too few pieces throw; the
                    ' exception is caught and radius stays empty, which ends the loop at the
                    ' numeric check.
                    radius = CType(txt, DBText).TextString.Split("х".ToArray())(2)
                    radius = radius.Split("(".ToArray())(0)
                Catch ex As System.Exception

                End Try
            End If

            If Not psm_sys.IsNumeric(radius) Then Exit While
            Dim sep As String = Globalization.CultureInfo.CurrentCulture.NumberFormat.NumberDecimalSeparator
            ' Comma and dot are both mapped to the current culture's separator, so CDbl parses
            ' either form.
            radius = radius.Replace(",", sep).Replace(".", sep)
            ' The fillet radius is four times the value read, so 0.5 gives 2.0.
            Dim rad As Double = CDbl(radius) * 4
            Dim hpoly As String = ""
            If Not acadnet_Primitive_GetUserEnt(hpoly, "Укажите 2d-полилинию:", "", False, False) Then Exit While
            Dim poly2d As Entity = acadnet_Primitive_GetByHandle(hpoly, Nothing, False)
            If Not TypeOf (poly2d) Is Polyline Then Exit While

            FilletAll(poly2d.Clone, rad, filletId, "")
            acadnet_Primitive_Delete(hpoly)
        End While
    End Sub


    ''' <summary>
    ''' Builds a tab-separated table of well connections for water-supply routes. It adds one row
    ''' per non-null, visible left or right well of each pipe, numbered in the order found.
    ''' </summary>
    <CommandMethod("PSM_COLS_LINK_TRB_DATA")>
    Sub psm_trs_cols_data()
        Dim tmp As New List(Of String)
        Dim sp As String = vbTab
        Dim head As String = "N подключения" & sp & "Имя трассы" & sp &
                             "N колодца" & sp & "Диаметр трубы, мм"

        Dim i As Integer = 1

        For Each vtr As Trassa In psm_Vars.PrTrasses
            If vtr.TypeComm = "Водопровод" Then
                For Each vtrb As Communic In vtr.Trubs
                    Dim col_left As DataColdec = vtrb.dtColLeft
                    If Not col_left Is Nothing And vtrb.LColVis Then
                        ' The counter is zero-padded to three digits, so the later string sort
                        ' keeps numeric order up to 999. From 1000 on, four-digit numbers sort
                        ' among the three-digit ones.
                        tmp.Add(Format(i, "000") & sp & vtr.SolutionName & sp & col_left.Col_Number & sp & vtrb.GetProjectDia(False))
                        i += 1
                    End If
                    Dim col_right As DataColdec = vtrb.dtColRight
                    If Not col_right Is Nothing And vtrb.RColVis Then
                        tmp.Add(Format(i, "000") & sp & vtr.SolutionName & sp & col_right.Col_Number & sp & vtrb.GetProjectDia(False))
                        i += 1
                    End If
                Next
            End If
        Next
        tmp.Sort()
        ' The header is inserted after sorting so that it stays first.
        tmp.Insert(0, head)

        Dim my_str As String = ""
        For Each ss As String In tmp
            my_str = my_str & ss & vbNewLine
        Next

        If my_str <> "" Then
            System.Windows.Forms.Clipboard.SetText(my_str) ''Передача текста в буфер обмена

            ' The main form is hidden while the message box is open and shown again afterwards.
            psm_acad_Global.Fmain_.hide()

            psm_Msg_Box(Now.ToString & vbCr & "Результат выполнения команды" & vbNewLine & "PSM_COLS_LINK_TRB_DATA" & vbCr & "находится в буфере обмена. По Ctrl+V можно вставить, к примеру, " & vbNewLine &
                        "в таблицы Excel" & vbNewLine & my_str, vbOKOnly, "ПС Профиль")

            psm_acad_Global.Fmain_.Show()

        End If


    End Sub
    ''' <summary>
    ''' Labels well depth, ground level Hzem0 minus bottom cDno, to two decimals; 152.40 − 150.15
    ''' gives "2.25". Each pipe labels its left well at its plan start. Only a pipe with no next
    ''' pipe also labels its right well at its plan end.
    ''' </summary>
    <CommandMethod("PSM_PIKET_GLUBINA")>
    Sub psm_trs_3dpoly_01()
        For Each trc As Trassa In psm_Global.psm_Vars.PrTrasses
            For Each vtrb As Communic In trc.Trubs
                Dim col_left As DataColdec = vtrb.dtColLeft
                If Not col_left Is Nothing Then

                    Try
                        Dim glub As Double = col_left.Hzem0.H1.H - col_left.cDno

                        acadnet_add_text(New piket(vtrb.AXE.PlanSegment.x, vtrb.AXE.PlanSegment.y, Nothing, Nothing, Nothing, Nothing, "", False), Format(glub, "0.00"), 1, 0, "_PMS_GLUBINA_COL_LOT", TextHorizontalMode.TextCenter, TextVerticalMode.TextBase, 6)

                    Catch ex As System.Exception
                    End Try

                End If

                If vtrb.GetNextTrb(1) Is Nothing Then
                    Dim col_right As DataColdec = vtrb.dtColRight
                    If Not col_right Is Nothing Then

                        Try
                            Dim glub As Double = col_right.Hzem0.H1.H - col_right.cDno

                            acadnet_add_text(New piket(vtrb.AXE.PlanSegment.base.x, vtrb.AXE.PlanSegment.base.y, Nothing, Nothing, Nothing, Nothing, "", False), Format(glub, "0.00"), 1, 0, "_PMS_GLUBINA_COL_LOT", TextHorizontalMode.TextCenter, TextVerticalMode.TextBase, 6)
                        Catch ex As System.Exception
                        End Try

                    End If
                End If
            Next
        Next
    End Sub

    <CommandMethod("PSM_TRS_3D_EXIST")>
    Sub COMM_EXIST_3D()
        ' Each existing communication is passed to comm_3d_exitst_network.
        For Each vcm As Communic In psm_Vars.ExComms
            comm_3d_exitst_network(vcm)

        Next

    End Sub

    <CommandMethod("PSM_COL_3D_EXIST")>
    Sub COMM_EXIST_3D_COL()
        ' COMM_EXIST_DRAW_COL is called again and again until it returns False.
        Do Until Not COMM_EXIST_DRAW_COL()
        Loop

    End Sub


    ''' <summary>
    ''' Draws the 3D model of every route in PrTrasses (Source = 0) or SvTrasses (any other value).
    ''' Per pipe it draws a case solid and elevation labels; per route it draws body solids and a 3D
    ''' polyline through all pipe ends, on a layer named after the route type.
    ''' </summary>
    Public Sub psm_trs_3dpoly(ByVal Source As Integer, Optional ByVal is3dBody As Boolean = True)
        Dim db As Database = acadnet_document_GetDatabase()
        If db Is Nothing Then Exit Sub

        ' IIf evaluates both collections before it picks one.
        Dim vSource As Trasses = IIf(Source = 0, psm_Vars.PrTrasses, psm_Vars.SvTrasses)

        If vSource Is Nothing Then Exit Sub

        For Each vtrc As Trassa In vSource

            If vtrc Is Nothing Then Continue For

            ' lst collects the whole route, lst_b the current run of pipe body still to be swept,
            ' and lst_f only the current pipe's case.
            Dim lst As New List(Of Point3d)
            Dim lst_b As New List(Of Point3d) ''трубы
            Dim lst_f As New List(Of Point3d)
            ' pred_H holds the previous pipe's end height. It is first read only when num > 0, so
            ' the starting -1 is never compared.
            Dim pred_H As Double = -1

            Dim num As Integer = 0

            Dim pred_pnt As New Point3d(0, 0, 0)

            Dim cntCol As Integer = vtrc.Trubs.Count

            For Each vvtrb As Communic In vtrc.Trubs
                If vvtrb Is Nothing Then Continue For

                Dim pt_start As piket = vvtrb.AXE.PlanSegment
                Dim pt_end As piket = vvtrb.AXE.PlanSegment.base

                ' Diameters are in millimetres and are converted to metres for the model.
                Dim dia As Double = vvtrb.GetProjectDia(False) / 1000
                Dim dia_futl As Double = 0

                Dim y_start As Double = vvtrb.AXE.H1.H
                Dim y_end As Double = vvtrb.AXE.base.H1.H

                ' For gravity routes the stored heights are raised by half the diameter, so 150.00
                ' with a 0.3 m pipe gives a path at 150.15.
                If vtrc.IsSamotek(False) Then
                    y_start = vvtrb.AXE.H1.H + dia / 2
                    y_end = vvtrb.AXE.base.H1.H + dia / 2
                End If
                lst_f.Clear()

                ' The case path is offset from the pipe path by LY at the start and RY at the end,
                ' both in millimetres. With no case, lst_f stays empty and dia_futl stays 0, so
                ' MAKE_3D_TRUBA returns at once.
                If Not vvtrb.prFut Is Nothing Then
                    dia_futl = vvtrb.prFut.GetDF / 1000

                    Dim vfst As New Point3d(pt_start.x, pt_start.y, y_start + vvtrb.prFut.LY / 1000)
                    Dim vfend As New Point3d(pt_end.x, pt_end.y, y_end + vvtrb.prFut.RY / 1000)

                    lst_f.Add(vfst)
                    lst_f.Add(vfend)
                End If

                Dim flgRazriv As Boolean = True

                ' A start label is needed for the first pipe and wherever the start height,
                ' rounded to two decimals, differs from the previous pipe's end.
                If num > 0 Then flgRazriv = Not Round(pred_H, 2) = Round(y_start, 2)

                num += 1

                Dim perepad As Double = 0
                ' The drop is measured against the previous end height; an end at 150.30 and a
                ' start at 149.10 give 1.2.
                If num > 1 Then perepad = Abs(y_start - pred_H)

                pred_H = y_end ''Если вытянем труб по предыдущей трубе то - перепад

                Dim v_st As New Point3d(pt_start.x, pt_start.y, y_start)

                ' A start point that repeats the previous end is skipped, so joined pipes share
                ' one vertex. If lst_b was cleared for a diameter change, the start is still added
                ' to lst_b so the next run begins at the joint.
                If Not pred_pnt.IsEqualTo(v_st) Then
                    lst.Add(v_st)
                    lst_b.Add(v_st)
                ElseIf lst_b.Count = 0 Then
                    lst_b.Add(v_st)
                End If

                pred_pnt = New Point3d(pt_end.x, pt_end.y, y_end)

                lst.Add(pred_pnt)
                lst_b.Add(pred_pnt)

                ' Only pipes longer than 12 in plan get a diameter label.
                If pt_start.Len(pt_end) > 12 Then
                    set_textDia(pt_start, pt_end, vtrc.color, "%%c" & vvtrb.GetProjectDia(False))
                End If

                ' The case solid is drawn in colour 254 with alpha 175.
                MAKE_3D_TRUBA(db, vtrc, lst_f, dia_futl, "_PSM_3D_FUTLAR", 254, 175)
                If is3dBody Then
                    ' A one-pipe route sweeps its single segment, and gravity routes sweep each
                    ' pipe on its own. Pressure routes keep extending lst_b and sweep it when the
                    ' next pipe's diameter differs, then clear it. At the last pipe they sweep
                    ' whatever has built up.
                    If cntCol = 1 Then
                        MAKE_3D_TRUBA(db, vtrc, lst_b, dia, "_PSM_3D_TRUBA")
                    Else
                        If vtrc.IsSamotek(False) Then
                            Dim lst_sam As New List(Of Point3d)
                            lst_sam.Add(New Point3d(pt_start.x, pt_start.y, y_start))
                            lst_sam.Add(New Point3d(pt_end.x, pt_end.y, y_end))
                            MAKE_3D_TRUBA(db, vtrc, lst_sam, dia, "_PSM_3D_TRUBA")
                        ElseIf num < cntCol Then
                            Dim vvtrb1 As Communic = vvtrb.GetNextTrb(1)

                            If Not vvtrb1 Is Nothing Then
                                Dim dia1 As Double = vvtrb1.GetProjectDia(False) / 1000
                                If dia1 <> dia Then
                                    MAKE_3D_TRUBA(db, vtrc, lst_b, dia, "_PSM_3D_TRUBA")
                                    lst_b.Clear() ''Очищаем следующий сегмент трубы может быть другой диаметр по длине
                                End If
                            End If
                        Else
                            MAKE_3D_TRUBA(db, vtrc, lst_b, dia, "_PSM_3D_TRUBA")
                        End If
                    End If
                End If


                Dim flgSz As Integer = 1

                If flgRazriv Then
                    Dim txt As String = "о.тр."
                    If vtrc.IsSamotek(False) Then txt = "лот."
                    ' Heights are formatted as "000.00", so 52.4 gives "052.40". The suffix
                    ' depends on whether the route is gravity.
                    acadnet_add_text(pt_start, Format(vvtrb.AXE.H1.H, "000.00") & txt,
                                     flgSz, 0, "_PSM_START_PIKET" & vtrc.TypeComm, TextHorizontalMode.TextLeft, TextVerticalMode.TextTop, vtrc.color)
                End If

                If vtrc.IsSamotek(False) Then
                    ' The drop from the previous pipe is labelled at the joint, this pipe's start.
                    ' Drops of 1 m or more and drops from 0.5 m up to 1 m go to separate layers
                    ' and colours. Smaller drops get no label.
                    If perepad >= 1 Then
                        acadnet_add_text(pt_start, Format(perepad, "0.0"),
                                     6, 0, "_PSM_PEREPAD_от_1_метра_" & vtrc.TypeComm, TextHorizontalMode.TextLeft, TextVerticalMode.TextTop, 1)
                    End If

                    If perepad < 1 And perepad >= 0.5 Then
                        acadnet_add_text(pt_start, Format(perepad, "0.0"),
                     6, 0, "_PSM_PEREPAD_от_05_метров_" & vtrc.TypeComm, TextHorizontalMode.TextLeft, TextVerticalMode.TextTop, 6)
                    End If

                End If

                Dim txt1 As String = "о.тр."
                If vtrc.IsSamotek(False) Then txt1 = "лот."

                ' Every pipe's end height is labelled, while a start label appears only where the
                ' heights do not join.
                acadnet_add_text(pt_end, Format(vvtrb.AXE.base.H1.H, "000.00") & txt1,
                   flgSz, 45, "_PSM_END_PIKET" & vtrc.TypeComm, TextHorizontalMode.TextLeft, TextVerticalMode.TextTop, vtrc.color)

            Next

            ' The route polyline goes on the layer named by the route type. A caption with the
            ' route's public name and file is placed at the route axis.
            If Not lst Is Nothing Then
                Try
                    If Not db Is Nothing Then
                        Dim objID_ As ObjectId
                        add_3dpolyFrom_Points(db, vtrc, lst, objID_)
                        acadnet_primitive_SetLayerByID(objID_, vtrc.TypeComm, Nothing)
                        acadnet_add_text(vtrc.AXE, "начало: " & vtrc.PublicSolutionName & vtrc.PublicFile, 0.25, 0, "_PSM_PODPISI_START", TextHorizontalMode.TextLeft, TextVerticalMode.TextTop, 7)
                    End If
                Catch ex As System.Exception

                End Try

            End If

        Next
    End Sub

    ''' <summary>
    ''' Sweeps a circular profile of diameter dia along a 3D polyline built from plocal and puts the
    ''' solid on layer Sloy. A color of -1 means the route's own colour, and a diameter of zero or
    ''' less draws nothing.
    ''' </summary>
    Public Sub MAKE_3D_TRUBA(ByVal db As Database, ByVal trs As psm_Kernel.Trassa, ByVal plocal As List(Of Point3d), ByVal dia As Double, ByVal Sloy As String, Optional ByVal color As Integer = -1, Optional alpha As Integer = 255)

        If dia <= 0 Then Exit Sub

        Dim v1 As ObjectId = Nothing
        Try
            Dim objID_ As ObjectId = Nothing
            add_3dpolyFrom_Points(db, trs, plocal, objID_)

            Dim pc As psm_Kernel.piket = New psm_Kernel.piket(0, 0, Nothing, Nothing, Nothing, Nothing, "", False)

            Dim r As Double = dia / 2

            ' The profile has radius dia/2 and is created at the origin in the route's colour.
            v1 = acadnet_add_Ellipse(pc, r, trs.color, "", 1, "", "0", 0, 0)

            Dim mySlide As Solid3d = Solid_Sweep(v1, objID_, Nothing, db, False, CByte(alpha), Nothing, Nothing, 0, 0)

            Dim ss3d As String = ""
            acadnet_add_entity(mySlide, ss3d, "")

            acadnet_primitive_SetLayer(ss3d, Sloy)

            Dim clr As Object = IIf(color = -1, trs.color, color)
            acadnet_Primitive_SetColor(ss3d, CInt(clr), db, Nothing)

        Catch ex As System.Exception

        End Try
        ' The profile circle is deleted only after the sweep has used it, or failed.
        acadnet_Primitive_DeleteByID(v1, Nothing)

    End Sub

    ''' <summary>
    ''' Copies the points into an array for acadnet_primitive_Create3dPolyline and returns the new
    ''' polyline's ObjectId through id. If an error occurs, a message box reports it and the caller
    ''' carries on.
    ''' </summary>
    Public Sub add_3dpolyFrom_Points(ByRef db As Database, ByRef trs As psm_Kernel.Trassa, ByVal p As List(Of Point3d), ByRef id As ObjectId)
        ''рисование полилинии из точек
        Try

            Dim sp(p.Count - 1) As Point3d
            p.CopyTo(sp)

            acadnet_primitive_Create3dPolyline(db, sp, alpha_entity(255, trs.color), id, False)
        Catch ex As System.Exception
            MsgBox("Ошибка 1124 " & vbCr & ex.Message)
        End Try
    End Sub

End Class
End Namespace
