' Handles segment selection on the active route in psm_Vars.ActiveTrassa, copying one segment's
' pipe properties onto others, hit-testing crossings and pits in the profile view, the ruler
' readout, crossing callout editing and the UG level marker. Copying takes several steps that
' share the psm_Vars.Trub_copy* globals and the CanCopyTrb field. Project_Selector_Set first
' records the selected segment as the source and sets CanCopyTrb. CopyCopy then applies or rolls
' back those values per segment as its selection changes. The two reset methods clear the
' per-segment flags that this process leaves behind.
Imports obmevel.psm_knl.psm_Kernel
Imports obmevel.psm_knl.psm_Global
Imports obmevel.psm_knl.psm_User
Imports obmevel.psm_knl.psm_user_Wind
Imports obmevel.psm_knl.psm_function_system
Imports obmevel.psm_knl.psm_tub_file_prepare
Imports obmevel.psm_knl.psm_trubl_tr
Imports obmevel.psm_knl.psm_acad_Global
Imports psm_atm

Partial Public Class FrmMain
    Inherits System.Windows.Forms.Form


#Region "Выбран участок"

    ''' <summary>
    ''' Вгляд выделеного участка
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub Project_Selector_Set()
        ' Rebuilds EditorObjs from scratch. It holds the edit control of each selected segment, in
        ' an order set by which side is fixed.
        Dim mTrubs As Communics = psm_Vars.ActiveTrassa.Trubs
        EditorObjs = Nothing
        Dim cnt As Integer = 0
        ' With "слева" the walk runs forward, otherwise backward. For 5 segments that is 0..4 step
        ' 1 or 4..0 step -1. With 0 segments both ranges are empty, so the loop never runs.
        Dim start As Integer = IIf(psm_Vars.FixatorSize = "слева", 0, mTrubs.Count - 1)
        Dim last As Integer = IIf(psm_Vars.FixatorSize = "слева", (mTrubs.Count - 1), 0)
        Dim stp As Integer = IIf(psm_Vars.FixatorSize = "слева", 1, -1)
        Dim IsSec As Boolean = (psm_Vars.ActiveTrassa.TypeComm = "Теплосеть")
        For i As Integer = start To last Step stp
            If mTrubs(i).Selected = True Then
                ReDim Preserve EditorObjs(cnt)
                EditorObjs(cnt) = mTrubs(i).EditColtrol
                '------------------------------------------------------------
                If (tbTrbCopy.Checked = True) And (CanCopyTrb = False) Then
                    If IsSec Then
                        psm_Vars.Trub_copySec = mTrubs(i).prSecSt
                        ' A heat network segment without its own start section falls back to the
                        ' route's default section. SourceForCopy is then true only if that default
                        ' exists.
                        If psm_Vars.Trub_copySec Is Nothing Then psm_Vars.Trub_copySec = psm_Vars.ActiveTrassa.prdefSec
                        mTrubs(i).SourceForCopy = (Not (psm_Vars.Trub_copySec Is Nothing))
                    Else
                        psm_Vars.Trub_copyDia = mTrubs(i).Dia_project
                        psm_Vars.Trub_copyMat = mTrubs(i).Mater
                        psm_Vars.Trub_copySw = mTrubs(i).SelectSW()
                        psm_Vars.Trub_copyTP = mTrubs(i).TrbTypeProkl
                        ' A non-heat-network segment counts as a copy source only when its design
                        ' diameter is positive.
                        mTrubs(i).SourceForCopy = (psm_Vars.Trub_copyDia > 0)

                    End If
                    ' The laying type is captured for both kinds of route, so this repeats the
                    ' assignment made in the Else branch.
                    psm_Vars.Trub_copyTP = mTrubs(i).TrbTypeProkl

                End If
                '----------------------------
                cnt = cnt + 1
            End If
        Next
        ' Zone editing is available only when at least one segment is selected.
        tb_EditZal.Enabled = (cnt > 0)
        ' Switching into the target phase depends on the globals already holding a valid source,
        ' possibly from an earlier call. This method never sets CanCopyTrb back to False.
        Dim _CanCopyTrb As Boolean = False
        If IsSec Then
            _CanCopyTrb = (tbTrbCopy.Checked = True) And (Not psm_Vars.Trub_copySec Is Nothing)
        Else
            _CanCopyTrb = (tbTrbCopy.Checked = True) And (psm_Vars.Trub_copyDia > 0)
        End If

        If _CanCopyTrb Then
            L_Spec.Text = "Укажите участок в который будете копировать данные выбранного участка"
            CanCopyTrb = True
        End If

        mTrubs = Nothing

    End Sub
    ''' <summary>
    ''' Сбрасывает признак исходного участка для копирования
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub Picture_Selector_ResetSourceForCopy()
        ' Exceptions are swallowed, so with no active route this does nothing.
        Try
            Dim mTrubs As Communics = psm_Vars.ActiveTrassa.Trubs
            For i = 0 To mTrubs.Count - 1
                mTrubs(i).SourceForCopy = False
            Next
            mTrubs = Nothing

        Catch ex As Exception

        End Try
    End Sub
    ''' <summary>
    ''' Сбрасывает флаг принадлежности участка буфреному списку   
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub Picture_Selector_ResetBufferFlag()
        ' This only clears the flag and leaves the Bufer* fields alone. Afterwards CopyCopy will
        ' no longer restore a deselected segment's original values, so the copied values stay.
        Try
            Dim mTrubs As Communics = psm_Vars.ActiveTrassa.Trubs
            For i = 0 To mTrubs.Count - 1
                mTrubs(i).GetBuff = False
            Next
            mTrubs = Nothing

        Catch ex As Exception

        End Try

    End Sub
#End Region


#Region "Курсор"


#End Region

#Region "Если в режиме Выдалить участок или Вставить участок"
    ''' <summary>
    ''' Если клик произошел на разъединене
    ''' </summary>
    ''' <param name="retExComm"></param>
    ''' <param name="retPeres"></param>
    ''' <param name="retPosPlan"></param>
    ''' <param name="ObjPov"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function Picture_Peres_FindExComm_ForSelect(ByRef retExComm As Communic, ByRef retPeres As Communic, ByRef retPosPlan As Point3d, ByRef ObjPov As ObjPoverh) As Boolean
        Dim result As Boolean
        ' Both early exits return the default False and leave the ByRef outputs untouched.
        If psm_Vars.ActiveTrassa Is Nothing Then Exit Function
        If (tbSelected.Checked = True) Then Exit Function

        ' Hit-testing runs only when no profile pipe is selected (index -1).
        If psm_Vars.ActiveTrassa.SelectIndexPrTruba = -1 Then

            ' ms.y is the vertical profile scale. hp is the scaled UG level, which serves as the
            ' bottom of every hit strip below.
            Dim Ugpr As Double = psm_Vars.ActiveTrassa.ms.y
            Dim hp = psm_Vars.ActiveTrassa._UGor * Ugpr
            result = False
            With psm_Vars.ActiveTrassa.Pereses
                For i As Integer = 0 To .Count - 1
                    If Not (.Item(i).ProfPos Is Nothing) Then
                        Dim PerTrb As piket
                        With .Item(i).ProfPos
                            ' Each crossing gets a strip 0.05 wide, centred on its profile x,
                            ' running from the UG level up to the crossing height scaled by ms.y.
                            PerTrb = MakeLine(New piket(.x - 0.025, hp, Nothing, Nothing, Nothing, Nothing), New piket(.x + 0.025, .y * Ugpr, Nothing, Nothing, Nothing, Nothing))
                        End With
                        ' The loop does not stop on a hit. A later crossing whose strip also holds
                        ' the point overwrites result and the outputs, so the last hit wins.
                        If PerTrb.InRect(realPnt) Then
                            ' A hit counts only if an external communication with the same AXE.ID
                            ' exists. CanSelectPeresID records that ID for later selection.
                            retExComm = psm_Vars.ExComms.FindByHandelID(.Item(i).AXE.ID)
                            If Not retExComm Is Nothing Then
                                retPosPlan = .Item(i).CrossPlan
                                retPeres = .Item(i)
                                psm_Vars.ActiveTrassa.CanSelectPeresID = .Item(i).AXE.ID
                            Else
                                For prtrI As Integer = 0 To psm_Vars.PrTrasses.Count - 1
                                    If psm_Vars.PrTrasses.Item(prtrI).AXE.ID = .Item(i).AXE.ID Then Exit For
                                Next
                            End If
                            result = Not retExComm Is Nothing
                        End If
                    End If
                Next
            End With
            ' Pits are tried only when no crossing matched. Only surfaces whose name contains
            ' "Котлован" are tested.
            If result = False Then
                For Each pov As ObjPoverh In psm_Vars.ActiveTrassa.Poverhes
                    If psm_sys.Str_FindSubStr(pov.Name, "Котлован", True) Then
                        With pov
                            Try
                                Dim x As Double = .ProfPos.x, x1 As Double = .ProfPos.base.x
                                ' The pit's strip sits at the midpoint of its two ends. For x=10
                                ' and base.x=14, xmid = 10 + 4/2 = 12.
                                Dim xmid As Double = Math.Min(x, x1) + Math.Abs(x - x1) / 2

                                Dim H11 As Double = .ProfPos.H1.H, H21 As Double = .ProfPos.base.H1.H
                                ' The top of the strip is the lower of the two end heights minus
                                ' Hpodval. For heights 5 and 6 with Hpodval 1, h = 4.
                                Dim h As Double = IIf(H11 < H21, H11 - .Hpodval, H21 - .Hpodval)
                                Dim PerTrb = MakeLine(New piket(xmid - 0.025, hp, Nothing, Nothing, Nothing, Nothing), New piket(xmid + 0.025, h * Ugpr, Nothing, Nothing, Nothing, Nothing))
                                ' The first pit hit sets ObjPov and stops the scan. A surface that
                                ' lacks ProfPos or base throws, and that exception is swallowed,
                                ' so it is skipped.
                                If PerTrb.InRect(realPnt) Then
                                    ObjPov = pov
                                    result = True
                                    Exit For
                                End If
                            Catch ex As Exception

                            End Try
                        End With

                    End If


                Next
            End If
        End If
        Return result
    End Function

#End Region
#Region "Линейка"
#End Region

#Region "Вынос сержания перехода"

#End Region
#Region "Переход"
#End Region
    ''' <summary>
    ''' Сбрасывает режим линейки
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub Picture_lineyka_reset()

        ' Ruler mode, the status text and both ruler objects are cleared together, so the next
        ' ruler starts with no previous segment.
        OnLineyka = False
        procTxt.Text = ""
        pLineyka = Nothing
        Me.oldlineyka = Nothing
    End Sub
    ''' <summary>
    ''' Распечатывает в строке состояния параметры проложенной ушедшей линии
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub picture_lineyka_out_val()
        Try
            ' The length is shown in metres with two decimals and in whole centimetres. Commas are
            ' replaced by dots for comma-decimal cultures. For Len=1.234 the text is "длина =
            ' 1.23, м.  123, см.". If pLineyka is Nothing the exception is swallowed and the text
            ' stays as it was.
            procTxt.Text = "длина = " & Format(Me.pLineyka.Len, "##0.00").Replace(",", ".") & ", м.  " & Format((Me.pLineyka.Len * 100), "#").Replace(",", ".") & ", см."
        Catch ex As Exception

        End Try

    End Sub


    ''' <summary>
    ''' Returns True only when the route is not self-flowing and the immediately previous segment
    ''' exists and is locked.
    ''' </summary>
    Private Function IsPrevLoock(trb As Communic) As Boolean

        If psm_Vars.ActiveTrassa.IsSamotek() Then Return False
        Dim tr As Communic = trb.GetPrevTrb(1)
        If (Not tr Is Nothing) Then
            If tr.isLock Then
                Return True
            Else
                Return False
            End If

        End If
        Return False

    End Function
    ''' <summary>
    ''' Mirrors IsPrevLoock for the immediately following segment.
    ''' </summary>
    Private Function IsNextLoock(trb As Communic) As Boolean

        If psm_Vars.ActiveTrassa.IsSamotek() Then Return False
        Dim tr As Communic = trb.GetNextTrb(1)
        If (Not tr Is Nothing) Then
            If tr.isLock Then
                Return True
            Else
                Return False
            End If
        End If
        Return False
    End Function
    ''' <summary>
    ''' Сбрасывает признак копирования участков
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub CopyCopy(ByRef trb As Communic)
        ' A segment not attached to a route is left unchanged.
        Dim Trsss As Trassa = trb.MyTrassa
        If (Trsss Is Nothing) Then Exit Sub

        Dim IsSec As Boolean = (Trsss.TypeComm = "Теплосеть")
        ' Acts as a toggle. A newly selected, unbuffered segment saves its own values into the
        ' Bufer* fields before taking the copied ones. A deselected, buffered segment gets its
        ' saved values back. Any other combination changes nothing, so repeated calls are
        ' harmless.
        If Not trb.GetBuff And trb.Selected = True Then
            trb.GetBuff = True
            If IsSec Then
                trb.BuferSec = trb.prSecSt
                trb.prSecSt = psm_Vars.Trub_copySec
                trb.prSecEn = psm_Vars.Trub_copySec
                ' Height offsets at both ends are zeroed whenever a section is applied or
                ' restored.
                trb.DHLeft = 0
                trb.DHRight = 0
            Else
                trb.BuferDia = trb.Dia_project
                trb.BuferMater = trb.Mater
                trb.BuferSw = trb.SelectSW()

                trb.Dia_project = psm_Vars.Trub_copyDia
                trb.sw = psm_Vars.Trub_copySw
                trb.Mater = psm_Vars.Trub_copyMat
            End If
            trb.Buf_TrbTypeProkl = trb.TrbTypeProkl
            trb.TrbTypeProkl = psm_Vars.Trub_copyTP
        ElseIf trb.GetBuff And trb.Selected = False Then
            trb.GetBuff = False
            If IsSec Then
                ' Only the start section was saved, so both ends are restored to the original
                ' start section.
                trb.prSecSt = trb.BuferSec
                trb.prSecEn = trb.BuferSec
                trb.DHLeft = 0
                trb.DHRight = 0
            Else
                trb.Dia_project = trb.BuferDia
                trb.Mater = trb.BuferMater
                trb.sw = trb.BuferSw
            End If
            trb.TrbTypeProkl = trb.Buf_TrbTypeProkl
        End If

    End Sub
    ''' <summary>
    ''' показать сколько выделено и можно ли выделять объекты
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub SetShowSelect()
        ' Nothing is shown while no route is active.
        If psm_Vars.ActiveTrassa Is Nothing Then Exit Sub
        If psm_Vars.ActiveTrassaIndex = -1 Then Exit Sub

        Dim sel As Integer = psm_Vars.ActiveTrassa.getSelTrbCount

        LSelectObj.Text = "выбрано участков: " & CStr(sel) & " из " & psm_Vars.ActiveTrassa.Trubs.Count


    End Sub
#Region "Выноска"
    ''' <summary>
    ''' перерисовка выноски
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub Picture_Vinoska_move(ByVal withSave As Boolean)
        ' Text equal to the default callout text is not stored. In that case only the hiding on
        ' save at the end still runs.
        Dim tx = multiEdit.Text
        If (tx IsNot Nothing) Then
            If Not (tx = defTExtVin) Then
                If Not psm_Vars.ActiveTrassa.GetEditPeres Is Nothing Then

                    ' The offset record is looked up by the edited crossing's ID together with its
                    ' plan position.
                    Dim ofs As profil_per_offset = (psm_Vars.ActiveTrassa.offSets.FindById(psm_Vars.ActiveTrassa.GetEditPeresID, psm_Vars.ActiveTrassa.GetEditPlanPos))

                    If Not ofs Is Nothing Then
                        ' CR-LF pairs are stored as bare LF.
                        ofs.profVinoska = tx.Replace(Chr(13) & Chr(10), Chr(10))
                        If Not withSave Then
                            Dim pr = psm_Vars.ActiveTrassa.GetEditPeres
                            Dim _hp = pr.ProfPos.H1.H
                            ' The anchor height is the crossing's H1.H, or its profile y when H1.H
                            ' is 0.
                            Dim hp As Double = IIf(_hp = 0, pr.ProfPos.y, _hp)
                            Dim tpnt As piket = New piket((Me.realPnt.x - Me.VinDmove.x), Me.realPnt.y - Me.VinDmove.y, Nothing, Nothing, Nothing, Nothing)
                            ' The stored offset is the dragged point relative to the crossing. For
                            ' realPnt (20,5), VinDmove (2,1), ProfPos.x 15 and anchor 3 it is
                            ' (18-15, 4-3) = (3,1).
                            ofs.offsetVin = New Point3d(tpnt.x - pr.ProfPos.x, tpnt.y - hp, 1)
                        End If
                    End If
                    If withSave Then
                        ObjAcfNet.acadnet_Oformlenie_Peres_Xrec_Save(psm_Vars.ActiveTrassa)
                    End If
                End If
            End If
        End If
        ' Saving always closes the editor and clears vRect, even when nothing was stored.
        If withSave Then
            multiEdit.Visible = False
            vRect = Nothing
        End If
    End Sub
#End Region

#Region "Переходы"

    ''' <summary>
    ''' снимать выделение при связывании участков или оформлении перехода
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub Picture_Peres_ResetSelect()
        If Not (psm_Vars.ActiveTrassaIndex = -1) Then

            Try
                PropObj.SelectedObject = functions.ActiveTrassaE()
                If Not FL_USER_SELECT Then
                    ' The segment selection is kept while FL_USER_SELECT is set.
                    psm_Vars.ActiveTrassa.Trubs.SelectedReset()
                End If

            Catch ex As Exception

            End Try

            ' These sentinel resets sit outside the Try, so they happen even if updating the
            ' property grid fails.
            psm_Vars.ActiveTrassa.CanSelectPeresID = "-1"
            psm_Vars.ActiveTrassa.GetEditPeresID = "-1"
        End If
    End Sub
#End Region
    ''' <summary>
    ''' окраска текста на унице при клике на участок 
    ''' </summary>
    ''' <param name="mousePos"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Function Find_text_Komm(ByVal mousePos As Point) As String
        ' ActiveIndTRect is the index of the first text rectangle containing the mouse point, or
        ' -1 when the result is "-1".
        ActiveIndTRect = -1
        For i As Integer = 0 To TextRects.Count - 1
            If TextRects.Item(i).InRect(New piket(mousePos.X, mousePos.Y, Nothing, Nothing, Nothing, Nothing)) Then
                ActiveIndTRect = i
                Return (TextRects.Item(i).ID)
            End If
        Next
        Return "-1"
    End Function

#Region "Маркер приведения УГ"
    ''' <summary>
    ''' Рисует маркер приведения УГ
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub Picture_draw_ugMarker(ByRef gr As Graphics)
        ' The marker is drawn only while UG setting mode is on and a route is active.
        If Not FlSetUG Then Exit Sub
        If psm_Vars.ActiveTrassaIndex > -1 Then
            Dim posY As Integer
            ' Converts the dynamic UG level to a screen Y, so the marker follows DinamicUG.
            Dim pnt As Point = Picture_Sys_PiketToPoint(New piket(0, DinamicUG, Nothing, Nothing, Nothing, Nothing), False)
            posY = pnt.Y
            ' The shared global_BlackPen is reconfigured for each stroke. A 4-pixel tick is drawn
            ' at x 54–66, then a 1-pixel dashed line runs to WH.X.
            SetPen(Color.Red, 4)
            gr.DrawLine(psm_Vars.global_BlackPen, 54, posY, 66, posY)
            SetPen(Color.Red, 1)
            psm_Vars.global_BlackPen.DashStyle = System.Drawing.Drawing2D.DashStyle.Dash
            gr.DrawLine(psm_Vars.global_BlackPen, 66, posY, WH.X, posY)
            ' The dash style is set back to Solid so later drawing with the shared pen is not
            ' dashed.
            psm_Vars.global_BlackPen.DashStyle = System.Drawing.Drawing2D.DashStyle.Solid
        End If
    End Sub
#End Region

End Class
