' Builds terrain triangles and height markers in the AutoCAD drawing, either from points the user
' picks or from pikets supplied by callers. A triangle is formed by chaining two more pikets onto
' the first one with add, copying each vertex's MasterH along the chain (reached as tt, tt.base,
' tt.base.base). It is then drawn with acadnet_add_Treangle and registered through
' acad_Treang_Load_to_collecton in Treangles or RedTreangles, chosen by the red flag.
' COMM_ADD_GROUPE_TRENGS fans a run of new pikets into triangles through COMM_ADD_TREANG_AUTO, and
' COMM_PIKET_ADD_MODEL inserts a labelled height block and appends the resulting piket to a
' collection.
Imports obmevel.psm_knl
Imports obmevel.psm_knl.psm_function_system
Imports obmevel.psm_knl.psm_User.functions

Imports Autodesk.AutoCAD.Geometry, Point3d = Autodesk.AutoCAD.Geometry.Point3d
Imports obmevel.psm_knl.psm_Kernel
Imports Autodesk.AutoCAD.DatabaseServices
Imports obmevel.psm_knl.psm_Global.psm_Vars
Imports Autodesk.AutoCAD.ApplicationServices
Imports Autodesk.AutoCAD.EditorInput
Namespace psm_Cmd
Partial Public Class psm_commads


#Region "class utitlits"

    ''' <summary>
    ''' Interactive triangle command: collects picked points, previews the edges, then adds one
    ''' triangle, or two when four points were collected, and returns True only if the target
    ''' collection grew.
    ''' </summary>
    Public Shared Function COMM_ADD_TREANG() As Boolean

        '<uxs>
        Dim Pts = New arrPikets
        ' Both flags are filled by the pick routine; Msg ends picking early, and MsgGraph
        ' suppresses the preview edge after two points.
        Dim Msg As Boolean = False
        Dim MsgGraph As Boolean = False
        ' A single pick can add more than one point, so Pts may end with four entries, which the
        ' code after the loop handles.
        Do Until Pts.Count >= 3
            '<uxe>
            acad_primitive_getPiket_OR_Gran(Pts, ForRed, Msg, MsgGraph, False, False)
            If Msg _
            Then

                ' On cancel, the highlighted edges are cleared and the loop exits with fewer than
                ' three points, so no triangle is built and the function returns False.
                ResetRedGran(0)
                HRedGrn.Clear()

                Exit Do

            Else

            End If
            If (Pts.Count = 2) And Not MsgGraph Then
                Dim Gran = Pts(0).Copy(True)
                Gran.add(Pts(1).Copy(True))
                COMM_ADD_GRAN_TRG(Gran, ForRed, -1)
            End If

            ' The marker shows the latest picked point until COMM_DELETE_POINT_MARKER removes it
            ' after the loop.
            If Pts.Count <= 2 _
            Then COMM_CREATE_POINT_MARKER(Pts(Pts.Count - 1))

        Loop
        '<uxe>

        MsgStart = True

        ' With fewer than three points, Pts(2) raises here and the catch skips the preview edges
        ' silently.
        Try

            ResetRedGran(0)
            '<uxs>
            Dim Gran1 = Pts(0).Copy(True)
            Gran1.add(Pts(2).Copy(True))
            COMM_ADD_GRAN_TRG(Gran1, ForRed, -1)
            '<uxe>
            Dim Gran2 = Pts(1).Copy(True)
            Gran2.add(Pts(2).Copy(True))
            Dim HP As Integer

            ' Red-relief edges get 30 and ordinary ones get 1 for the final preview edge; the
            ' first edge always passes -1.
            HP = IIf(ForRed, 30, 1)
            COMM_ADD_GRAN_TRG(Gran2, ForRed, HP)
            MsgStart = True
        Catch errMsg As Exception

        End Try
        COMM_DELETE_POINT_MARKER()
        '<uxs>
        Dim col = IIf(ForRed, RedTreangles, Treangles)
        ' Count before adding; the return value compares against it.
        Dim cnt As Integer = col.Count
        If Not Pts.Count < 3 Then
            Dim tt As piket
            ' The triangle is built on Pts(0) itself, and Pts(1) and Pts(2) are chained without
            ' copying, so those pikets are changed in place.
            tt = Pts(0)
            tt.MasterH = Pts(0).MasterH
            tt.add(Pts(1))
            tt.base.MasterH = Pts(1).MasterH
            tt.add(Pts(2))
            tt.base.base.MasterH = Pts(2).MasterH
            tt.ManualAdd = True
            Dim wC = 0
            Dim FT As arrPikets = col
            acad_Treang_Load_to_collecton(FT, acadnet_add_Treangle(tt, ForRed, False), ForRed, wC)
            col = FT
            If Pts.Count = 4 Then
                Dim IndexMax = 0
                ' Both branches test the same comparison, so IndexMax becomes 1 exactly when
                ' Pts(1) is higher than Pts(0), e.g. heights 10 and 12 give 1; equal heights give
                ' 0.
                If Pts(2).H1.H < Pts(3).H1.H Then
                    If Pts(1).H1.H > Pts(0).H1.H Then IndexMax = 1
                Else
                    If Pts(0).H1.H < Pts(1).H1.H Then IndexMax = 1
                End If
                ' The second triangle uses copies, so the picked pikets are not altered by this
                ' chain.
                tt = Pts(IndexMax).Copy(True)
                tt.MasterH = Pts(IndexMax).MasterH
                tt.add(Pts(2).Copy(True))
                tt.base.MasterH = Pts(2).MasterH
                tt.add(Pts(3).Copy(True))
                tt.base.base.MasterH = Pts(3).MasterH
                FT = col
                acad_Treang_Load_to_collecton(FT, acadnet_add_Treangle(tt, ForRed, False), ForRed, wC)
                col = FT
            End If
        End If

        Return col.Count - cnt > 0

    End Function


    ''' <summary>
    ''' Builds a triangle on p1 (not a copy), draws it and stores it in RedTreangles or Treangles,
    ''' then styles the newly added last entry.
    ''' </summary>
    Public Shared Sub COMM_ADD_TREANG_AUTO(ByVal p1 As piket, ByVal p2 As piket, ByVal p3 As piket, ByVal ForRedObj As Boolean, _
    Optional ByVal manual As Boolean = True, _
    Optional ByVal TColor As Integer = -10, _
    Optional ByVal w As LineWeight = -1)
        Dim tt As piket
        Dim vId As String
        tt = Nothing
        ' Only p1 is checked; the message box reports the missing first vertex and nothing is
        ' drawn.
        If (p1 Is Nothing) Then
            psm_Msg_Box("not p1", MsgBoxStyle.OkOnly, "ПС Профиль")
            Exit Sub
        End If


        tt = p1
        tt.MasterH = p1.MasterH
        tt.add(p2)
        tt.base.MasterH = p2.MasterH
        tt.add(p3)
        tt.base.base.MasterH = p3.MasterH
        tt.ManualAdd = manual
        If ForRedObj Then
            vId = acadnet_add_Treangle(tt, True, False)
            Dim WC = 0
            acad_Treang_Load_to_collecton(RedTreangles, vId, True, WC)
            Dim zt = RedTreangles
            ' Red triangles always get color 1, whatever TColor holds.
            acadnet_Primitive_SetColor(zt(zt.Count - 1).ID_trg, 1, Nothing, Nothing)
        Else
            vId = acadnet_add_Treangle(tt, False, False)
            Dim WC = 0
            acad_Treang_Load_to_collecton(Treangles, vId, False, WC)
            Dim zt = Treangles
            If Not zt Is Nothing Then
                If zt.Count > 0 Then
                    vId = zt(zt.Count - 1).ID_trg
                    ' -10 is the default meaning keep the drawn color; coloring errors are
                    ' ignored.
                    If TColor <> -10 Then
                        Try
                            acadnet_Primitive_SetColor(vId, TColor, Nothing, Nothing)
                        Catch ex As Exception

                        End Try
                    End If

                    ' Line weight is applied every time, with -1 by default.
                    acadnet_primitive_SetLineWeight(vId, w)
                End If
            End If
        End If

    End Sub

    ''' <summary>
    ''' Same chaining as COMM_ADD_TREANG_AUTO but nothing is drawn or stored; returns p1 itself with
    ''' p2 and p3 attached, or Nothing when p1 is Nothing.
    ''' </summary>
    Public Shared Function COMM_TREANG_CREATE_AUTO(ByVal p1 As piket, ByVal p2 As piket, ByVal p3 As piket, _
    Optional ByVal manual As Boolean = True) As piket
        Dim tt As piket
        tt = Nothing
        If (p1 Is Nothing) Then Return Nothing
        tt = p1
        tt.MasterH = p1.MasterH
        tt.add(p2)
        tt.base.MasterH = p2.MasterH
        tt.add(p3)
        tt.base.base.MasterH = p3.MasterH
        tt.ManualAdd = manual
        Return tt
    End Function

    ''' <summary>
    ''' Выбор точки
    ''' </summary>
    ''' <param name="msg"></param>
    ''' <param name="retPnt"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared Function COMM_PIKET_SET_POINT2D(ByVal msg As String, ByRef retPnt As Point3d) As Boolean

        ' Returns True and sets retPnt only on PromptStatus.OK; any other status or an exception
        ' returns False and leaves retPnt as it was.
        Try

            Dim pntRez As PromptPointResult = _
            _WorkDoc.Editor.GetPoint(msg)

            If pntRez.Status = PromptStatus.OK Then
                retPnt = pntRez.Value
                Return True
            Else
                Return False
            End If

        Catch Error_ As Exception
            Return False

        End Try

    End Function

    ''' <summary>
    ''' Выбор точки
    ''' </summary>
    ''' <param name="msg"></param>
    ''' <param name="retPnt"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared Function COMM_PIKET_SET_POINT2D_TO_PIKET(ByVal msg As String,
                                                           ByRef retPnt As piket) As Boolean

        Try
            Dim wDoc = _WorkDoc
            ' The message does not stop the method; the GetPoint call below then raises on the
            ' missing document and the catch returns False.
            If wDoc Is Nothing Then

                MsgBox("Выбор точки. Нет документа")
            End If
            Dim pntRez As PromptPointResult = _WorkDoc.Editor.GetPoint(msg)

            If pntRez.Status = PromptStatus.OK Then
                ' Only X and Y of the picked point are kept; heights and the remaining piket
                ' fields stay empty.
                retPnt = New piket(pntRez.Value.X, pntRez.Value.Y, Nothing, Nothing, Nothing, Nothing, "", False)
                Return True
            Else
                Return False
            End If

        Catch Error_ As Exception
            Return False

        End Try

    End Function

    Public Shared Function COMM_PIKET_SET_POINT2D_FOR_PIKET(ByVal msg As String, _
    ByRef retPnt As piket) As Boolean
        Try

            ' The prompt starts on a new line and ends with ": ".
            Dim pntOpts = New PromptPointOptions(vbCrLf & msg & ": " _
                    )

            Dim pntRez As PromptPointResult = _
            _WorkDoc.Editor.GetPoint(pntOpts)

            If pntRez.Status = PromptStatus.OK Then
                retPnt = New piket(pntRez.Value.X, pntRez.Value.Y, Nothing, Nothing, Nothing, Nothing, "", False)
                Return True
            ElseIf pntRez.Status = PromptStatus.None Then
                Return False
            Else
                Return False
            End If

        Catch Error_ As Exception
            Return False

        End Try

    End Function

    ''' <summary>
    ''' Inserts a piket block at p showing H1 and/or H2, optionally rotated, then replaces p with a
    ''' new piket carrying the heights and the block ID, appends it to pCollection and returns it
    ''' through retOtmetka.
    ''' </summary>
    Public Shared Sub COMM_PIKET_ADD_MODEL(ByRef pCollection As arrPikets, _
    ByRef p As piket, _
    ByVal H1 As Double, _
    ByVal H2 As Double, _
    ByVal asRed As Boolean, _
    ByVal RotatePik As Double, _
    Optional ByVal asAdd As Boolean = False, _
   Optional ByRef retOtmetka As piket = Nothing, _
    Optional ByVal SLOY As String = "")
        '<uxs>
        Dim TSize As Double = IIf(asAdd, 0.1, 0.4)
        ' Sizes for a normal piket are 0.4 and 1 and for an added one 0.1 and 0.25; red pikets
        ' always use 0.2 and 0.25.
        Dim TScale As Double = IIf(asAdd, 0.25, 1)
        If asRed Then
            TSize = 0.2
            TScale = 0.25
        End If
        Dim BName As String = IIf(asRed, "PSM_RED_PIKET", "PSM_PIKET")
        Dim colorID As Integer = IIf(asRed, 40, 6)
        Dim curSloy As String = IIf(asRed, "_PSM_RED_PIKET", psmSettings.wsAddPiket)
        ' A non-empty SLOY overrides the layer chosen above.
        If SLOY <> "" Then
            curSloy = SLOY
        End If
        Dim AttributeColor As Integer
        AttributeColor = IIf(asRed, 40, 6)
        Dim rH1 As descrH = New descrH(H1, "не определен")
        Dim rH2 As descrH = Nothing
        Dim crsize As Double = IIf(asAdd, 0.05, 0.2)
        Dim xOffsetAtrib As Double = TSize
        Dim bm As Integer = Nothing

        acadnet_blocks_GetByName(BName, bm)
        ' When acadnet_blocks_GetByName leaves bm nonzero, a circle of radius crsize (0.2, or 0.05
        ' when asAdd) is added at the block origin with the block's color and layer.
        If bm <> 0 Then
            Dim idCircle = acadnet_add_Circle(New piket(0, 0, Nothing, Nothing, Nothing, Nothing, "", False), crsize, BName)
            acadnet_Primitive_GetByID(idCircle, Nothing, "", Nothing)
            acadnet_Primitive_SetColorByID(idCircle, colorID)
            acadnet_primitive_SetLayerByID(idCircle, curSloy, Nothing)
        End If
        Dim pik As piket = New piket(p.x, p.y, Nothing, Nothing, Nothing, Nothing, "", False)
        Dim vId As ObjectId
        ' A height at or below HErrVAl is treated as undefined; if one is undefined, only the
        ' other is written on the center line, and if both are, no attribute is added.
        If H2 <= psm_function_system.HErrVAl() _
        Or H1 <= psm_function_system.HErrVAl() Then
            If H2 > psm_function_system.HErrVAl() Then _
            acadnet_add_TextAttributeToBlocRef(vId, New piket(xOffsetAtrib, 0, Nothing, Nothing, Nothing, Nothing, "", False), _
                                           curSloy, "H2", New descrH(H2, "не определен").FH(False, "#.00"), TScale, Nothing, AttributeColor, pik, BName)
            If H1 > psm_function_system.HErrVAl() Then _
            acadnet_add_TextAttributeToBlocRef(vId, New piket(xOffsetAtrib, 0, Nothing, Nothing, Nothing, Nothing, "", False), _
                                           curSloy, "H1", rH1.FH(False, "#.00"), TScale, Nothing, AttributeColor, pik, BName)
        Else
            rH2 = New descrH(H2, "не определен")
            ' With both heights valid, H1 goes above and H2 below by (TScale+TSize)/2, e.g.
            ' (1+0.4)/2 = 0.7 for a normal piket and (0.25+0.2)/2 = 0.225 for a red one.
            acadnet_add_TextAttributeToBlocRef(vId, New piket(xOffsetAtrib, (TScale + TSize) / 2, Nothing, Nothing, Nothing, Nothing, "", False), _
                                           curSloy, "H1", rH1.FH(False, "#.00"), TScale, Nothing, AttributeColor, pik, BName)
            acadnet_add_TextAttributeToBlocRef(vId, New piket(xOffsetAtrib, -(TScale + TSize) / 2, Nothing, Nothing, Nothing, Nothing, "", False), _
                                           curSloy, "H2", rH2.FH(False, "#.00"), TScale, Nothing, AttributeColor, pik, BName)
        End If

        Dim sId As String = ""
        ' Looks up the inserted block by vId, yielding the object and its string ID sId used for
        ' rotation, coloring and the piket's ID.
        Dim pr = acadnet_Primitive_GetByID(vId, Nothing, sId, Nothing)

        If pr IsNot Nothing Then
        Dim v As Point3d = CType(pr, BlockReference).Position
        Dim pN As New piket(v.X, v.Y, Nothing, Nothing, Nothing, Nothing, "", False)
        ' Rotation is about the block's insertion point.
        If RotatePik <> 0 Then
            acadnet_Primitive_Rotate(sId, RotatePik, pN)
        End If
        If asAdd Then _
        acadnet_Primitive_SetColor(sId, AttributeColor, Nothing, Nothing)
        End If

        ' rH2 stays Nothing unless both heights were valid, while rH1 is always set from H1.
        Dim rC As New piket(p.x, p.y, rH1, rH2, Nothing, Nothing, "", False)
        rC.ID = sId
        p = rC

        pCollection.Add(p)
        retOtmetka = pCollection(pCollection.Count - 1)
        ' The looked-up block object is disposed only after its position and ID have been used.
        If pr IsNot Nothing Then CType(pr, Teigha.Runtime.DisposableWrapper).Dispose()
        '</uxs>
    End Sub


    ''' <summary>
    ''' Flips MasterH on new pikets whose H2 exceeds H1 (flmax) or is below it, then triangulates
    ''' them against the three base points pnts as non-red triangles.
    ''' </summary>
    Public Shared Sub COMM_ADD_GROUPE_TRENGS(ByRef NewPs As arrPikets, ByVal pnts As arrPikets, ByVal flmax As Boolean)

        '<uxs>
        For i = 0 To NewPs.Count - 1
            If Not NewPs(i).H2 Is Nothing Then
                If flmax Then
                    If NewPs(i).H2.H > NewPs(i).H1.H Then
                        ' MasterH toggles: 0 becomes 1 and any other value becomes 0.
                        If NewPs(i).MasterH = 0 Then
                            NewPs(i).MasterH = 1
                        Else
                            NewPs(i).MasterH = 0
                        End If
                    End If

                Else
                    If NewPs(i).H2.H < NewPs(i).H1.H Then
                        If NewPs(i).MasterH = 0 Then
                            NewPs(i).MasterH = 1
                        Else
                            NewPs(i).MasterH = 0
                        End If
                    End If
                End If
            End If
        Next

        Dim XMaxOrNot As Integer = -1

        ' If pnts(2) shares its ID with both other points, the second test wins and index 1 is
        ' used.
        If pnts(0).ID = pnts(2).ID Then XMaxOrNot = 0
        If pnts(1).ID = pnts(2).ID Then XMaxOrNot = 1
        If XMaxOrNot <> -1 Then
            For i = 0 To NewPs.Count - 2
                ' Fan from the shared base point over consecutive new pikets; copies keep the
                ' originals unchanged because COMM_ADD_TREANG_AUTO builds on its first argument.
                COMM_ADD_TREANG_AUTO(pnts(XMaxOrNot).Copy(True), NewPs(i).Copy(True), NewPs(i + 1).Copy(True), False)

            Next
            ' Closing triangle on the two base points; with three new pikets this branch makes
            ' three triangles in total.
            COMM_ADD_TREANG_AUTO(pnts(0).Copy(True), pnts(1).Copy(True), NewPs(NewPs.Count - 1).Copy(True), False)
        Else
            Dim PC0 = 0
            Dim PC1 = 1
            Dim ptstmp = MakeLine(pnts(0), NewPs(0))
            Dim p(1) As piket
            ' When CrossLine reports 0 for these two segments, the two base points swap roles, so
            ' pnts(1) pairs with NewPs(0) and pnts(0) with the last new piket.
            If ptstmp.CrossLine(pnts(1), NewPs(NewPs.Count - 1), p, 0, True) = 0 Then
                PC0 = 1
                PC1 = 0
            End If
            ' Fan from pnts(2): one triangle at each end plus one per consecutive pair, so three
            ' new pikets give four triangles.
            COMM_ADD_TREANG_AUTO(pnts(2).Copy(True), pnts(PC0).Copy(True), NewPs(0).Copy(True), False)

            For i = 0 To NewPs.Count - 2
                COMM_ADD_TREANG_AUTO(pnts(2).Copy(True), NewPs(i).Copy(True), NewPs(i + 1).Copy(True), False)
            Next
            COMM_ADD_TREANG_AUTO(pnts(2).Copy(True), pnts(PC1).Copy(True), NewPs(NewPs.Count - 1).Copy(True), False)
        End If
        '</uxe>
    End Sub


    '<uxs>
    Public Shared Function pms_Piket_is2(ByVal p As piket) As Boolean
        ' True only when both heights exist and differ; a missing height gives False.
        If p.H1 IsNot Nothing And p.H2 IsNot Nothing Then
            Return Not p.H2.H = p.H1.H
        End If
        Return False
    End Function
    '</uxe>

#End Region


End Class


End Namespace
