' Builds the drawing primitives for one well on a longitudinal profile and attaches solid hatches
' to them. acadnet_Colodec_draw reads the well's point chains (pleft, pDno, pRight, pContur),
' whose points are linked through .base. It appends polylines, text and a multileader to the
' caller's ents list instead of writing to the database. Hatches are only described here:
' acadnet_CreateImage_Hatch_obj stores the hatch settings and a new Hatch on a primitive, and
' acadnet_CreateImage_Hath_LoopsObj later gives a database hatch its boundary from object ids and
' evaluates it.
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.Geometry, Point3d = Autodesk.AutoCAD.Geometry.Point3d
Imports Autodesk.AutoCAD.Colors
Imports Autodesk.AutoCAD.ApplicationServices

Imports psm_ac.psm_Cmd
Imports obmevel.psm_knl.psm_Kernel
Imports obmevel.psm_knl.psm_Global.psm_Vars
Imports obmevel.psm_knl.psm_function_system
Imports obmevel.psm_knl.psm_Log4Net_Error
Imports psm_ac.psm_acad
Imports obmevel.psm_knl.psm_function_classes


Partial Public Class psm_out

    ''' <summary>
    ''' Does nothing when col is Nothing. Otherwise it appends primitives to ents in drawing order:
    ''' diameter label, left wall, bottom, right wall, bottom slab, drop device. For cable sewer
    ''' blocks it appends the pit outline and contour instead. flLastCol is not read here.
    ''' </summary>
    Public Shared Sub acadnet_Colodec_draw(trs As Trassa, col As DataColdec, ByRef ents As List(Of acad_ImageDataPrimitive), flLastCol As Boolean)
        If Not IsNothing(col) Then
            ' Horizontal profile scale. Pipe axis x values are multiplied by it, while the well's
            ' own chains (pDno, pContur) are used as already scaled.
            Dim ms As Double = trs.ms.x
            With col

                ' Any exception ends drawing of this well with a line in the command line, and
                ' primitives already added stay in ents.
                Try
                    ' Cable sewer blocks take the Else branch and are drawn from pContur only.
                    If Not trs.isBlockKabKanaliz Then
                        ' All three chains must exist before anything in this branch is drawn.
                        Dim Fl_psm_KOLODEC_PROPERTY As Boolean = Not IsNothing(.pleft) And Not IsNothing(.pRight) And Not IsNothing(.pDno)
                        ' Bottom level of the drawn floor. It starts as the second bottom point's
                        ' y and is lowered below when a gap is applied. The slab further down is
                        ' drawn under it.
                        Dim dnoY As Double = .pDno.base.y
                        If Fl_psm_KOLODEC_PROPERTY Then
                            'создаем отметку диаметра колодца

                            If psmSettings.DistDiamCol > 0 Then
                                ' The label sits DistDiamCol above ground level and is rotated a
                                ' quarter turn so the text runs vertically.
                                Dim TopZemY As Double = .TopZem
                                Dim LeftComm = ._LeftTrb
                                Dim RightComm = ._RightTrb
                                Dim ColX As Double = 0
                                ' If both pipes exist, the right pipe's first axis x wins over the
                                ' left pipe's second axis x. If neither exists, the label stays at
                                ' x = 0.
                                If LeftComm IsNot Nothing Then ColX = LeftComm.AXE.base.x
                                If RightComm IsNot Nothing Then ColX = RightComm.AXE.x


                                Dim txt = "∅" & .cDia.ToString
                                Dim p = New piket(ColX * ms, TopZemY + psmSettings.DistDiamCol)
                                Dim ColorIndex As Integer = trs.Color
                                ents.Add(acadnet_CreateImage_Text(p, txt, DEF_HTXT, Math.PI / 2, Teigha.DatabaseServices.TextHorizontalMode.TextLeft, Teigha.DatabaseServices.TextVerticalMode.TextVerticalMid, ColorIndex, "_PSM_TRASSA_COLODEС_DIAM", True, True))
                            End If

                            'Левая стенка колодца
                            .pleft = Stenka_Gorlovinа_Make(col, False, trs.ms.x)
                            ' The wall chain is rebuilt from the well data and the scale, and it
                            ' replaces .pleft before it is drawn.
                            ents.Add(acadnet_createImage_polyLine2d(.pleft, False, False, "_PSM_TRASSA_COLODEC", .Color, 1, LineWeight.ByLineWeight, 0, 0, -1))

                            'Дно
                            Dim zz As Double = .cZazor / 1000
                            ' cZazor is divided by 1000, so 200 gives a 0.2 lowering. A fixed
                            ' bottom ("Да") cancels it.
                            If .FixedDno = "Да" Then zz = 0
                            If zz > 0 And trs.TypeComm <> "Водопровод" Then
                                Dim pline As New piket(.pDno.x, .pDno.y)
                                ' pDno holds four chained points. The two middle points are moved
                                ' down by zz and the ends keep their own levels. Example: base.y
                                ' 10.0 with zz 0.2 gives a floor at 9.8.
                                dnoY = (.pDno.base.y - zz)
                                pline.Add(New piket(.pDno.base.x, dnoY))
                                pline.Add(New piket(.pDno.base.base.x, dnoY))
                                pline.Add(New piket(.pDno.base.base.base.x, .pDno.base.base.base.y))
                                ents.Add(acadnet_createImage_polyLine2d(pline, False, False, "_PSM_TRASSA_COLODEC", .Color, 1, LineWeight.ByLineWeight, 0, 0, -1))

                            Else
                                ' With no gap, or for the "Водопровод" type, the bottom chain is
                                ' drawn unchanged.
                                ents.Add(acadnet_createImage_polyLine2d(.pDno, False, False, "_PSM_TRASSA_COLODEC", .Color, 1, LineWeight.ByLineWeight, 0, 0, -1))
                            End If

                            'Правая стенка колодца
                            .pRight = Stenka_Gorlovinа_Make(col, True, trs.ms.x)
                            ents.Add(acadnet_createImage_polyLine2d(.pRight, False, False, "_PSM_TRASSA_COLODEC", .Color, 1, LineWeight.ByLineWeight, 0, 0, -1))

                            ' Дно
                            If trs.TypeComm <> "Водопровод" Then
                                ' The slab is a closed rectangle 0.15 deep under dnoY, spanning
                                ' from the first to the third bottom point's x, so it follows the
                                ' lowered floor when a gap was applied.
                                Dim d As Double = 0.15
                                Dim pline As New piket(.pDno.x, dnoY)
                                pline.Add(New piket(.pDno.x, dnoY - d))
                                pline.Add(New piket(.pDno.base.base.x, dnoY - d))
                                pline.Add(New piket(.pDno.base.base.x, dnoY))
                                Dim DonLine = acadnet_createImage_polyLine2d(pline, True, False, "_PSM_DNO_COLODEC", 0, 1, LineWeight.ByLineWeight, 0, 0, -1)
                                ' The solid hatch is only recorded on the primitive here, so it
                                ' must happen before the primitive is handed over through ents.
                                acadnet_CreateImage_Hatch_obj("SOLID", "_PSM_TRASSA_DNOCOL_STRIHOVKA", DonLine, 0, 0.99, 0)
                                ents.Add(DonLine)
                            End If

                            ' Перепад
                            If trs.IsSamotek(False) And trs.isNVK Then
                                ' First and last bottom points give the two levels whose
                                ' difference is the drop height.
                                Dim SverchuY As Double = .pDno.y
                                Dim NizY As Double = .pDno.base.base.base.y
                                Dim RightComm = col._RightTrb
                                Dim LeftComm = col._LeftTrb
                                If RightComm IsNot Nothing Then

                                    If psmSettings.Oforml_OUT_PEREPAD = "Да" Then
                                        ' The device is drawn only when the levels differ by more
                                        ' than 0.5.
                                        If Math.Abs(SverchuY - NizY) > 0.5 Then
                                            Dim e As Double = 0.3
                                            Dim dx As Double = 0.1
                                            Dim xRostverk As Double = RightComm.AXE.x * ms
                                            Dim xTruba As Double = .pDno.x
                                            Dim xRightDno As Double = .pDno.base.base.x

                                            ' Example: levels 12.0 and 10.8 give a top at 12.3.
                                            ' With a 200 right pipe diameter the lower line sits
                                            ' at 10.8 + 0.2 = 11.0.
                                            Dim yTruba As Double = Math.Max(SverchuY, NizY) + e ' Верхняя точка трубы перепадного устройства
                                            Dim l As Double = 0.2 * ms
                                            Dim yNizLine As Double = Math.Min(SverchuY, NizY) + RightComm.GetProjectDia(False) / 1000
                                            ' When the last point is higher, the drop is mirrored
                                            ' and the left pipe's diameter sets the lower line if
                                            ' that pipe exists.
                                            Dim ToLeft = NizY > SverchuY

                                            If ToLeft Then
                                                If LeftComm IsNot Nothing Then
                                                    yNizLine = Math.Min(SverchuY, NizY) + LeftComm.GetProjectDia(False) / 1000
                                                End If
                                            End If

                                            ' The riser stands 0.3 scaled units inside the well:
                                            ' left of the third bottom point when mirrored,
                                            ' otherwise right of the first.
                                            Dim xTruba2 As Double = IIf(ToLeft, xRightDno - 0.3 * ms, xTruba + 0.3 * ms)
                                            ' Path of the device: a cap of width 2·l at the top,
                                            ' back to the centre, down to 0.1 above the lower
                                            ' line, then across to the right pipe axis x.
                                            Dim pOF As New piket(xTruba2 - l, yTruba)
                                            pOF.Add(New piket(xTruba2 + l, yTruba))
                                            pOF.Add(New piket(xTruba2, yTruba))
                                            pOF.Add(New piket(xTruba2, yNizLine + dx))
                                            pOF.Add(New piket(xRostverk, yNizLine))

                                            Dim Layer As String = "_PSM_COL_PEREPAD"
                                            Dim PERE As acad_ImageDataPrimitive = acadnet_createImage_polyLine2d(pOF, False, False, Layer, 7, 1, LineWeight.LineWeight040, 0, 0, -1)
                                            ents.Add(PERE)

                                            ' The height is rounded to one decimal, and the same
                                            ' rounded value positions the label. Example: 1.2
                                            ' gives a label y of (11.0 + 0.6)·10 = 116.
                                            Dim t1 As String = Format(Math.Abs(SverchuY - NizY), "#0.0")
                                            Dim t = "Перепадное " & vbNewLine & " устройство " & vbNewLine & "h=" & t1 & "м"

                                            ' The multileader point is given at ten times the
                                            ' profile coordinates in both x and y.
                                            Dim p As New piket(xTruba2 * 10, (yNizLine + CDbl(t1) / 2) * 10)
                                            Dim PpX1 = acad_function_outprofil.acadnet_CreateImage_MLeader(t, p, Layer, 1.5, 1, 10, 10, True, Nothing, "_NONE")
                                            ents.Add(PpX1)
                                        End If
                                    End If

                                End If
                            End If
                        End If
                    Else
                        ' The pit outline is offset outward by 0.4 scaled units on each side and
                        ' runs 0.1 below the contour's fifth point.
                        Dim e As Double = 0.4 * trs.ms.x
                        Dim dx As Double = 0.1
                        ' Any exception here skips only the pit outline, and the contour is still
                        ' drawn below.
                        Try
                            Dim KotlovanY As Double = .pContur.base.base.base.base.y
                            ' U shape open at the top: from the third contour point's x at the
                            ' first point's level, down to the pit depth, across to the fifth
                            ' point's x, and back up.
                            Dim [OF] As New piket(.pContur.base.base.x - e, .pContur.y)
                            [OF].Add(New piket(.pContur.base.base.x - e, KotlovanY - dx))
                            [OF].Add(New piket(.pContur.base.base.base.base.x + e, KotlovanY - dx))
                            [OF].Add(New piket(.pContur.base.base.base.base.x + e, .pContur.y))

                            Dim PekangleLine = acadnet_createImage_polyLine2d([OF], False, False, "_PSM_COLODEC_KOTLOVAN", 7, 1, LineWeight.ByLineWeight, 0, 0, -1)
                            ents.Add(PekangleLine)
                        Catch ex As Exception

                        End Try

                        Dim ImgCol_Obj = acadnet_createImage_polyLine2d(.pContur, True, False, "_PSM_COLODEC_STRIHOVKA", .Color, 1, LineWeight.ByLineWeight, 0, 0, -1)
                        ' Only a status of "Существующий" gets a solid fill.
                        If .Status = "Существующий" Then acadnet_CreateImage_Hatch_obj("SOLID", "_PSM_TEL_ZALIVKA", ImgCol_Obj, 0, 0.99, 0)
                        ents.Add(ImgCol_Obj)
                    End If

                Catch ex As Exception
                    Dim ed = acadnet_document_GetEditor()
                    If ed IsNot Nothing Then ed.WriteMessage(vbLf & "Ошибка вывода колодца " & .Col_Number & ": " & ex.Message)
                End Try
            End With
        End If
    End Sub

    ''' <summary>
    ''' Stores the hatch type, scale, layer and angle on ParentImg. It attaches a new Hatch carrying
    ''' only the colour index, with no boundary yet. HScale and Angel defaults match what
    ''' acadnet_Colodec_draw passes.
    ''' </summary>
    Public Shared Sub acadnet_CreateImage_Hatch_obj(HName As String, Layer As String, ByRef ParentImg As acad_ImageDataPrimitive, Optional IColor As Int32 = 0, Optional HScale As Double = 0.99, Optional Angel As Double = 0)

        ParentImg.HatchTypeName = HName
        ParentImg.HatchScale = HScale
        ParentImg.HatchLayerName = Layer
        ParentImg.Ang = Angel

        Dim entH As Hatch = acadnet_Hatch_create(0)
        entH.ColorIndex = IColor
        ParentImg.HatchEnt = (entH)

    End Sub
    ''' <summary>
    ''' Opens the hatch for write and makes it associative, so it follows the boundary objects in
    ''' IDColl. The loop is appended and the hatch evaluated only when IDColl exists.
    ''' </summary>
    Public Shared Sub acadnet_CreateImage_Hath_LoopsObj(ByRef entH As Hatch, IDColl As ObjectIdCollection, Optional mode As HatchLoopTypes = HatchLoopTypes.Default)
        entH.UpgradeOpen()
        entH.Associative = True
        Try
            If Not IsNothing(IDColl) Then

                entH.AppendLoop(mode, IDColl)
                entH.EvaluateHatch(True)

            End If
        Catch ex As Exception
            ' Failures from appending or evaluating are reported in a message box and not passed
            ' on to the caller.
            psm_Msg_Box("Ошибка 47" & vbNewLine & ex.Message, MsgBoxStyle.OkOnly, "ПС Профиль")
        End Try

    End Sub

End Class
