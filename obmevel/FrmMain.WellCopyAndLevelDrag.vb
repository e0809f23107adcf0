' Manages the material lists of DataColdec objects and the mouse-driven editing of the profile
' picture on the main form. Colodeс_Body_copy fills the shared BuferMamerials buffer.
' Colodeс_Body_clear removes materials by Forma. Colodeс_Body_insert uses both to replace
' materials in a target. The psm_comm_colodec_* wrappers then rerun
' COLODEC_GORLOVINA_AUTO_PODBORKA on active_Truba and save the segments.
' Picture_Project_DynamicModify shifts heights according to ModeMove. PBox_MouseUp commits the
' change through Picture_Project_PostOperation before Picture_Project_AnimateReset sets ModeMove
' to -2, so that order must be kept. Other helpers hit-test column bounds, draw highlight bands
' and undo scale steps.
Option Strict Off
Imports obmevel.psm_knl
Imports obmevel.psm_knl.psm_acad_Global
Imports obmevel.psm_knl.psm_colodec_konstructor
Imports obmevel.psm_knl.psm_Global
Imports obmevel.psm_knl.psm_Kernel

Imports psm_atm.obmevel
Imports psm_atm.psm_sys

Partial Public Class FrmMain
    Inherits System.Windows.Forms.Form

    Private Sub psm_sel_colod_Opening(sender As Object, e As System.ComponentModel.CancelEventArgs)

    End Sub

    Private Sub psm_sel_colod_Closed(sender As Object, e As System.Windows.Forms.ToolStripDropDownClosedEventArgs)

    End Sub

    Sub Colodeс_Body_clear(ByRef Col As DataColdec, ByVal Specificator_Elems As String)
        ' "all" empties the list. Otherwise the text is a ";"-separated list of Forma numbers, and
        ' every material with a listed Forma is removed. For example, "2;x;5" removes Forma 2 and
        ' 5 and skips the token "x" because it does not parse.
        If Specificator_Elems = "all" Then
            Col.Materials.Clear()
        ElseIf Specificator_Elems.IndexOf("sel") <> -1 Then
            
        ElseIf Specificator_Elems IsNot Nothing Then
            Dim arraySpecif() As String = Specificator_Elems.Split(";")
            
            Dim itm As String
            Dim ival, i As Integer
            For Each itm In arraySpecif
                ival = -1
                If Integer.TryParse(itm, ival) Then
                    ' Walks backwards so RemoveAt does not shift materials that have not been
                    ' checked yet, which lets several adjacent matches all be removed.
                    For i = Col.Materials.Count - 1 To 0 Step -1
                        If Col.Materials.Item(i).Forma = ival Then Col.Materials.RemoveAt(i)
                    Next i
                End If
            Next itm
        End If
    End Sub

    Sub Colodeс_Body_copy(Col As DataColdec, ByVal Specificator_Elems As String)
        ' The buffer is a shared field that is reset on each copy, so only the latest copy is kept
        ' for Colodeс_Body_insert.
        If BuferMamerials Is Nothing Then BuferMamerials = New List(Of Colodec_Izdelie) Else BuferMamerials.Clear()
        If Specificator_Elems = "all" Then
            For Each mat As Colodec_Izdelie In Col.Materials
                BuferMamerials.Add(mat)
            Next
        ElseIf Specificator_Elems IsNot Nothing Then
            For Each mat As Colodec_Izdelie In Col.Materials
                ' With a non-"all" specificator, isCriteriaMaterial decides membership using the
                ' same ";" separator that Colodeс_Body_clear splits on.
                If mat.isCriteriaMaterial(Specificator_Elems, ";") Then BuferMamerials.Add(mat)
            Next
        End If
    End Sub

    '//копировать все элементы колодца из соотвествующего буфера
    Sub Colodeс_Body_insert(ByRef Col As DataColdec) '//не совсем вставка, то есть в наличии удаление элеметов, а затем перезапись
        ' With no buffer yet, the target is left untouched.
        If BuferMamerials Is Nothing Then Exit Sub
        Dim Specificator_Elems As String = Nothing
        ' Gathers the distinct Forma values of the buffer. For buffer forms 3, 3 and 7, the loop
        ' below builds "3;7".
        Dim formas As New HashSet(Of Integer)
        For Each itm As Colodec_Izdelie In BuferMamerials
            formas.Add(itm.Forma)
        Next
        For i As Integer = 0 To formas.Count - 1
            Specificator_Elems &= formas(i).ToString
            If i < formas.Count - 1 Then Specificator_Elems &= ";"
        Next
        ' An empty buffer leaves the specificator as Nothing, so nothing is removed or added.
        If Specificator_Elems IsNot Nothing Then
            ' Materials of the buffered forms are removed first, so the re-added buffer items
            ' replace them instead of duplicating them.
            Colodeс_Body_clear(Col, Specificator_Elems)
            For Each mat As Colodec_Izdelie In BuferMamerials
                If mat.isCriteriaMaterial(Specificator_Elems, ";") Then Col.Materials.Add(mat)
            Next
        End If
    End Sub

    Private Sub psm_comm_colodec_delete_elems(ByRef CurrCol As DataColdec, dataDels As String, asRight As Boolean)
        If CurrCol Is Nothing Then Exit Sub
        Colodeс_Body_clear(CurrCol, dataDels)
        ' The bottom y of CurrCol is passed as the starting height for the automatic selection.
        ' asRight picks which side of active_Truba is recalculated.
        Dim gorl As Double = CurrCol.pDno.y
        COLODEC_GORLOVINA_AUTO_PODBORKA(psm_Vars.ActiveTrassa, active_Truba, asRight, gorl, "")
        ' Saves the segments only after the recalculation, so the stored data includes the updated
        ' body.
        psm_Global.psm_Vars.ActiveTrassa.SaveLocal_Data_Segments(True, True)
    End Sub

    Private Sub psm_comm_colodec_copy_elems(ByRef CurrCol As DataColdec, dataCopy As String, asRight As Boolean)
        If CurrCol Is Nothing Then Exit Sub
        ' Only fills the buffer, so no recalculation or save is needed here.
        Colodeс_Body_copy(CurrCol, dataCopy)
    End Sub


    Private Sub psm_comm_colodec_copy_insert(ByRef CurrCol As DataColdec, asRight As Boolean)
        If CurrCol Is Nothing Then Exit Sub
        ' Follows the same recalculate-then-save sequence as psm_comm_colodec_delete_elems,
        ' because insert also removes materials first.
        Colodeс_Body_insert(CurrCol)
        Dim gorl As Double = CurrCol.pDno.y
        COLODEC_GORLOVINA_AUTO_PODBORKA(psm_Vars.ActiveTrassa, active_Truba, asRight, gorl, "")
        psm_Global.psm_Vars.ActiveTrassa.SaveLocal_Data_Segments(True, True)
    End Sub


    ''' <summary>
    ''' Returns 0 when the constructor mode is off, there is no active trassa, or nothing is hit
    ''' (the default Integer result). Returns -1 when the x falls inside a pipe's left column, and 1
    ''' when it falls inside the right column of a pipe with no next pipe. On a hit, active_Truba is
    ''' set.
    ''' </summary>
    Private Function Find_Colodec(ByVal realPnt As piket) As Integer
        If Not (Colodec_Constructor.Checked) Then Return 0
        If psm_Vars.ActiveTrassaIndex = -1 Then Return 0
        ' ms.x scales the axis x values into the same horizontal units as realPnt.
        Dim RZR As Double = psm_Vars.ActiveTrassa.ms.x
        Dim r As Double
        For Each trb As Communic In psm_Vars.ActiveTrassa.Trubs
            If trb.IsColVis(False) Then
                ' The half-width is cDia/2000. With cDia 1000, AXE.x 10 and ms.x 1, the column
                ' spans 9.5 to 10.5, and a click at 10.2 returns -1.
                r = trb.dtColLeft.cDia / 2000
                ' Rect_Col is reused between calls. Its x holds the left bound and base.x the
                ' right bound.
                If Rect_Col Is Nothing Then
                    Rect_Col = New piket((trb.AXE.x - r) * RZR, 0, Nothing, Nothing, Nothing, Nothing, "")
                    Rect_Col.Add(New piket((trb.AXE.x + r) * RZR, 0, Nothing, Nothing, Nothing, Nothing, ""))
                Else
                    Rect_Col.x = (trb.AXE.x - r) * RZR
                    Rect_Col.base.x = (trb.AXE.x + r) * RZR
                End If
                ' The comparisons are strict, so a point exactly on a bound is not a hit.
                If realPnt.x > Rect_Col.x And realPnt.x < Rect_Col.base.x Then
                    active_Truba = trb
                    Return -1
                End If
            End If
            ' Right columns are tested only on the last pipe of the trassa.
            If trb.GetNextTrb(1) Is Nothing And trb.IsColVis(True) Then
                r = trb.dtColRight.cDia / 2000
                If Rect_Col Is Nothing Then
                    Rect_Col = New piket((trb.AXE.base.x - r) * RZR, 0, Nothing, Nothing, Nothing, Nothing, "")
                    Rect_Col.Add(New piket((trb.AXE.base.x + r) * RZR, 0, Nothing, Nothing, Nothing, Nothing, ""))
                Else
                    Rect_Col.x = (trb.AXE.base.x - r) * RZR
                    Rect_Col.base.x = (trb.AXE.base.x + r) * RZR
                End If
                If realPnt.x > Rect_Col.x And realPnt.x < Rect_Col.base.x Then
                    active_Truba = trb
                    Return 1
                End If
            End If
        Next
    End Function

    Private Sub PBox_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles pBox.MouseUp
        ' Resets all drag and selection flags when the mouse button is released.
        CanFndTruba = True
        If psm_Vars.ActiveSecIndex <> -1 Then
            If ActiveSecTrbFlag Then
                Call SetPositionText()
                Call _ShowEditText(True)
            End If
        Else
            Call _ShowEditText(False)
        End If
        FlSetUG = False '//новый наиболее неудобный трубопровод не найден
        ' If the _UGor line was being dragged, the dynamic value is committed and written back
        ' through acadnet_Trassa_SetXdata.
        If FLMoveStUG Then
            psm_Vars.ActiveTrassa._UGor = DinamicUG
            ObjAcfNet.acadnet_Trassa_SetXdata(psm_Vars.ActiveTrassa, "", Nothing)
        End If
        FLMoveStUG = False

        GetVin = False
        flStartMove = False
        PntOldCentr = PntCentr
        '//если нужно перемещать,то перемещаем
        If Not (FL_USER_SELECT) And psm_Vars.ActiveTrassaIndex <> -1 Then
            ' Saving must run before Picture_Project_AnimateReset, because
            ' Picture_Project_PostOperation checks ModeMove, which the reset sets to -2.
            If Not (okMid) And CanMovePrObj Then
                Call Picture_Project_PostOperation()
            End If
            Call Picture_Project_AnimateReset()
        End If
        okMid = False
    End Sub

    ''' <summary>
    ''' ModeMove selects what moves. 4 moves the joint between Coltrb1's end and Coltrb2's start. -1
    ''' moves the left end of SelectPrObject, 1 its right end, and 0 both ends, or H2 for a camera.
    ''' Any other value does nothing.
    ''' </summary>
    Private Sub Picture_Project_DynamicModify()
        Dim RasZnc As Double = psm_Vars.ActiveTrassa.ms.y
        Dim Lev As Communic
        Dim Prev As Communic
        If ModeMove = 4 Then
            ' The vertical mouse offset is divided by the vertical scale ms.y. An offset of 0.5
            ' with ms.y of 10 lowers the height by 0.05 from the value captured at drag start.
            DY_move = realGetMouse.y - Picture_Sys_PointToPiket(PntMouse, False).y
            DY_move = DY_move / RasZnc
            ' Each pipe is updated in its own Try, so an exception for Coltrb1 (for example, when
            ' it is Nothing) still lets Coltrb2 move.
            Try
                Coltrb1.AXE.base.H1.H = Project_Get_LeftAxeY - DY_move
                If Coltrb1.GetPrevTrb(1) Is Nothing Then
                    ' When the pipe is the first or last in the trassa, the trassa start or end
                    ' height follows it. The height is formatted to two decimals with "." replaced
                    ' by "," before _CDBL.
                    psm_Vars.ActiveTrassa.TrassaPiket.x = _CDBL(Replace(Coltrb1.AXE.H1.FH(True, "000.00"), ".", ","))
                End If
                If Coltrb1.GetNextTrb(1) Is Nothing Then
                    psm_Vars.ActiveTrassa.TrassaPiket.y = _CDBL(Replace(Coltrb1.AXE.base.H1.FH(True, "000.00"), ".", ","))
                End If
            Catch ex As Exception
                Exit Try
            End Try
            Try
                Coltrb2.AXE.H1.H = Project_Get_RightAxeY - DY_move
                If Coltrb2.GetPrevTrb(1) Is Nothing Then
                    psm_Vars.ActiveTrassa.TrassaPiket.x = _CDBL(Replace(Coltrb2.AXE.H1.FH(True, "000.00"), ".", ","))
                End If
                If Coltrb2.GetNextTrb(1) Is Nothing Then
                    psm_Vars.ActiveTrassa.TrassaPiket.y = _CDBL(Replace(Coltrb2.AXE.base.H1.FH(True, "000.00"), ".", ","))
                End If
            Catch ex As Exception
                Exit Try
            End Try
            Exit Sub
        End If

        If ModeMove < -1 Or ModeMove > 1 Then Exit Sub
        DY_move = realGetMouse.y - Picture_Sys_PointToPiket(PntMouse, False).y
        DY_move = DY_move / RasZnc
        If ModeMove = -1 Then SelectPrObject.AXE.H1.H = Project_Get_LeftAxeY - DY_move
        If ModeMove = 1 Then SelectPrObject.AXE.base.H1.H = Project_Get_RightAxeY - DY_move
        If ModeMove = 0 Then
            ' A camera with an H2 level moves only that level. Otherwise both axis ends shift by
            ' the same offset.
            If SelectPrObject.AXE.H2 IsNot Nothing And SelectPrObject.IsKamera Then
                SelectPrObject.AXE.H2.H = Project_Get_KamY - DY_move
            Else
                SelectPrObject.AXE.H1.H = Project_Get_LeftAxeY - DY_move
                SelectPrObject.AXE.base.H1.H = Project_Get_RightAxeY - DY_move
            End If
        End If
        Prev = psm_Vars.ActiveTrassa.GetPrevObj(1)
        Lev = psm_Vars.ActiveTrassa.GetNextObj(1)

        ' With no previous object, the left side links to the trassa start height, TrassaPiket.x.
        If Prev Is Nothing Then
            ' In tbRazr mode, a left-end drag with no connector creates one from the trassa start
            ' height to the object's left height.
            If tbRazr.Checked And ModeMove = -1 Then
                If SelectPrObject.LV_Trb Is Nothing Then
                    Dim pnBeg As New piket(0, 0, New descrH(psm_Vars.ActiveTrassa.TrassaPiket.x, "не определен"), Nothing, Nothing, Nothing, "")
                    pnBeg.Add(New piket(0, 0, SelectPrObject.AXE.H1, Nothing, Nothing, Nothing, ""))
                    SelectPrObject.LV_Trb = New Communic(pnBeg, "")
                End If
            End If
            If SelectPrObject.LV_Trb IsNot Nothing Then
                SelectPrObject.LV_Trb.AXE.base.H1.H = SelectPrObject.AXE.H1.H
                SelectPrObject.LV_Trb.Dia_project = SelectPrObject.GetProjectDia()
            End If
            '========привязка участка=========================
            psm_Vars.ActiveTrassa.TrassaPiket.x = _CDBL(Replace(SelectPrObject.AXE.H1.FH(True, "000.00"), ".", ","))
        ElseIf ModeMove = -1 Or ModeMove = 0 Then
            '//если касание в левом секторе
            '=================================================
            If SelectPrObject.LV_Trb Is Nothing Then
                ' fl is True when there is no next object or the next object has no visible left
                ' column.
                Dim fl As Boolean = True : If Lev IsNot Nothing Then fl = Lev.LColVis = False
                Dim flSmot As Boolean = psm_Vars.ActiveTrassa.IsSamotek() And fl
                ' A non-samotek trassa outside tbRazr mode, or a samotek trassa with fl True,
                ' simply moves the previous object's end. Otherwise a separate connector pipe is
                ' built between the two objects.
                If (Not (psm_Vars.ActiveTrassa.IsSamotek()) And Not (tbRazr.Checked)) Or flSmot Then
                    Prev.AXE.base.H1.H = SelectPrObject.AXE.H1.H
                Else
                    Dim pnFromLev As piket
                    pnFromLev = Prev.AXE.base.Copy(True)
                    pnFromLev.Add(SelectPrObject.AXE.Copy(True))
                    SelectPrObject.LV_Trb = New Communic(pnFromLev, "")
                    Prev.RV_Trb = SelectPrObject.LV_Trb
                End If
            Else
                ' An existing connector is rebuilt from the current copied axis points on every
                ' move, so it follows the drag. The same connector is assigned to the previous
                ' object's RV_Trb.
                Dim pnFromLev As piket
                pnFromLev = Prev.AXE.base.Copy(True)
                pnFromLev.Add(SelectPrObject.AXE.Copy(True))
                SelectPrObject.LV_Trb = New Communic(pnFromLev, "")
                Prev.RV_Trb = SelectPrObject.LV_Trb
            End If
        End If
        ' Mirrors the left side using the trassa end height, TrassaPiket.y.
        If Lev Is Nothing Then
            If tbRazr.Checked And ModeMove = 1 Then
                If SelectPrObject.RV_Trb Is Nothing Then
                    Dim pnEnd As New piket(SelectPrObject.AXE.base.x, 0, SelectPrObject.AXE.base.H1, Nothing, Nothing, Nothing, "")
                    pnEnd.Add(New piket(SelectPrObject.AXE.base.x, 0, New descrH(psm_Vars.ActiveTrassa.TrassaPiket.y, "не определен"), Nothing, Nothing, Nothing, ""))
                    SelectPrObject.RV_Trb = New Communic(pnEnd, "")
                End If
            End If
            If SelectPrObject.RV_Trb IsNot Nothing Then
                SelectPrObject.RV_Trb.AXE.H1.H = SelectPrObject.AXE.base.H1.H
                SelectPrObject.RV_Trb.Dia_project = SelectPrObject.GetProjectDia()
            End If
            '===============================================
            psm_Vars.ActiveTrassa.TrassaPiket.y = _CDBL(Replace(SelectPrObject.AXE.base.H1.FH(True, "000.00"), ".", ","))
        ElseIf ModeMove = 1 Or ModeMove = 0 Then
            '//если касание в правом секторе
            '===============================================
            If SelectPrObject.RV_Trb Is Nothing Then
                ' Without samotek or tbRazr, the next object's start height is set directly.
                ' Otherwise a connector is created and shared as Lev.LV_Trb.
                If Not (psm_Vars.ActiveTrassa.IsSamotek()) And Not (tbRazr.Checked) Then
                    Lev.AXE.H1.H = SelectPrObject.AXE.base.H1.H
                Else
                    Dim pnFromLev As piket
                    pnFromLev = SelectPrObject.AXE.base.Copy(True)
                    pnFromLev.Add(Lev.AXE.Copy(True))
                    SelectPrObject.RV_Trb = New Communic(pnFromLev, "")
                    Lev.LV_Trb = SelectPrObject.RV_Trb
                End If
            Else
                Dim pnFromLev As piket
                pnFromLev = SelectPrObject.AXE.base.Copy(True)
                pnFromLev.Add(Lev.AXE.Copy(True))
                SelectPrObject.RV_Trb = New Communic(pnFromLev, "")
                Lev.LV_Trb = SelectPrObject.RV_Trb
            End If
        End If

        If SelectPrObject.LV_Trb IsNot Nothing Then
            ' A connector with no project diameter inherits the object's diameter, except on the
            ' side opposite a single-end drag.
            If SelectPrObject.LV_Trb.Dia_project = 0 Then
                If ModeMove <> 1 Then
                    SelectPrObject.LV_Trb.Dia_project = SelectPrObject.GetProjectDia()
                End If
            End If
        End If
        If SelectPrObject.RV_Trb IsNot Nothing Then
            If SelectPrObject.RV_Trb.Dia_project = 0 Then
                If ModeMove <> -1 Then
                    SelectPrObject.RV_Trb.Dia_project = SelectPrObject.GetProjectDia()
                End If
            End If
        End If
        ' tbRazr acts once: it is cleared after a single modification.
        If tbRazr.Checked Then tbRazr.Checked = False

    End Sub

    Private Sub Picture_Project_AnimateReset()
        SelectPrObject = Nothing
        CanMovePrObj = False
        ' -2 lies outside every range that Picture_Project_DynamicModify and
        ' Picture_Project_PostOperation act on, so both become no-ops until a new drag sets
        ' ModeMove.
        ModeMove = -2
    End Sub

    Private Sub Picture_Project_PostOperation()
        If psm_Vars.ActiveTrassa Is Nothing Then Exit Sub
        ' Saves only for the modes that Picture_Project_DynamicModify actually changes.
        If ModeMove = 4 Or (ModeMove >= -1 And ModeMove <= 1) Then
            psm_Vars.ActiveTrassa.SaveLocal_MainData()
            psm_Vars.ActiveTrassa.SaveLocal_Data_Segments(True, True)
        End If
    End Sub

    Private Sub pbox_MouseDoubleClick(sender As Object, e As MouseEventArgs) Handles pBox.MouseDoubleClick
        Call Picture_Draw_Fit_All(False)
    End Sub

    Private Sub PBox_Resize(sender As Object, e As EventArgs) Handles bPlan.Resize, pBox.Resize
        Call Picture_Sys_SetSizeWindowOut()
    End Sub

    Private Sub Picture_Sys_CorrectError_m(ByVal forplan As Boolean, ByVal msgErr As String)
        ' Undoes or repeats one scale step by the factor k: mp for the plan view, mas_Global
        ' otherwise. A negative ScaleDelta divides. With k 2 and mp 8, a negative ScaleDelta gives
        ' 4.
        If forplan Then
            If ScaleDelta < 0 Then
                mp = mp / k
            Else
                mp = mp * k
            End If
        Else
            If ScaleDelta < 0 Then
                mas_Global = mas_Global / k
            Else
                mas_Global = mas_Global * k
            End If
        End If
    End Sub

    Public Sub Picture_Peres_indicate_Select(ByVal peres As psm_knl.psm_Kernel.Communic, ByVal gr As System.Drawing.Graphics)
        Dim zn As Double = psm_Global.psm_Vars.ActiveTrassa.ms.y
        Dim zz As piket = peres.ProfPos
        ' Converts the crossing's profile position to screen coordinates. y is flipped around
        ' PntCentr.Y and exaggerated by ms.y.
        Dim Zx As Double = PntCentr.X + zz.x * mas_Global
        Dim Zy As Integer = CInt(PntCentr.Y - peres.ProfPos.y * mas_Global * zn)

        ' The band normally runs down to 60 pixels above the bottom of the window. If the world
        ' height there is below _UGor, it stops at the _UGor line instead.
        Dim ph As piket = Picture_Sys_PointToPiket(New System.Drawing.Point(0, WH.Y - 60), False)
        Dim h As Integer = WH.Y - 60 - Zy
        If ph.y < psm_Vars.ActiveTrassa._UGor Then h = CInt((PntCentr.Y - psm_Vars.ActiveTrassa._UGor * mas_Global * zn) - Zy)

        ' Alpha 100 out of 255 keeps the band semi-transparent over the drawing.
        Dim br As New System.Drawing.SolidBrush(System.Drawing.Color.FromArgb(100, Color.Magenta))

        ' The band is 0.05 world units wide and centered on the crossing x. At mas_Global 100 it
        ' is 5 pixels wide.
        gr.FillRectangle(br, New RectangleF(CSng(Zx - 0.025 * mas_Global), CSng(PntCentr.Y - peres.ProfPos.y * mas_Global * zn), CSng(0.05 * mas_Global), CSng(h)))

        br.Dispose()

    End Sub

    Public Sub Picture_Peres_indicate_Select(ByVal Pov As psm_knl.psm_Kernel.ObjPoverh, ByVal gr As System.Drawing.Graphics)
        If Pov Is Nothing Then Exit Sub
        Dim zn As Double = psm_Global.psm_Vars.ActiveTrassa.ms.y
        Dim zx, zy0, zy1, yzv As Double
        Dim bz0, bz1 As Double
        Dim zz As piket = Pov.ProfPos
        ' The band is centered on the midpoint of the surface segment, whichever end has the
        ' smaller x.
        zx = PntCentr.X + Math.Min(zz.x, zz.base.x) * mas_Global + Math.Abs(zz.x - zz.base.x) / 2 * mas_Global
        bz0 = Pov.ProfPos.H1.H
        bz1 = Pov.ProfPos.base.H1.H
        ' The band starts at the higher of the segment's two end heights, so it covers the whole
        ' segment.
        yzv = Math.Max(bz0, bz1)
        zy0 = PntCentr.Y - yzv * mas_Global * zn
        zy1 = CInt(zy0)
        Dim ph As piket = Picture_Sys_PointToPiket(New System.Drawing.Point(0, WH.Y - 60), False)
        Dim h As Integer = WH.Y - 60 - zy1
        If ph.y < psm_Vars.ActiveTrassa._UGor Then h = CInt((PntCentr.Y - psm_Vars.ActiveTrassa._UGor * mas_Global * zn) - zy1)
        Dim br As New System.Drawing.SolidBrush(System.Drawing.Color.FromArgb(100, Color.Magenta))

        gr.FillRectangle(br, New RectangleF(CSng(zx - 0.025 * mas_Global), CSng(zy1), CSng(0.05 * mas_Global), CSng(h)))

        br.Dispose()

    End Sub

    Private Function MouseInPlanBox() As Boolean
        ' AndAlso skips the cursor test when the plan box is hidden. The cursor's screen position
        ' is converted into bPlan's client coordinates before testing.
        Return bPlan.Visible AndAlso bPlan.ClientRectangle.Contains(bPlan.PointToClient(Cursor.Position))
    End Function
End Class
