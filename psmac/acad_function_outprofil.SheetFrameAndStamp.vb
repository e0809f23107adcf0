' Outputs the active route's profile into a new AutoCAD document, then stretches the insert named
' psm_ramka and its layered lines to fit the drawn profile. COMM_PROFIL_OUT_ONE_OLD drives the
' sequence: it recalculates the profile, creates the document, and draws the relief, crossings and
' route. It then scales the whole drawing by OUT_SCALE, sizes the frame with COMM_FORMATKA_MAKE,
' and returns to the plan document. COMM_FORMATKA_MAKE calls COMM_FORMATKA_SET_Y for height, then
' COMM_FORMATKA_SET_X for width. Results pass through shared psm_Global.psm_Vars state, notably
' ResFormatka, which feeds the size label. Frame parts are recognised only by layer name, compared
' case-insensitively.
Imports obmevel.psm_knl
Imports obmevel.psm_knl.psm_Kernel
Imports obmevel.psm_knl.psm_Global
Imports System.Runtime.InteropServices
Imports psm_ac.psm_Cmd
Imports System.Drawing

Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.Geometry, Point3d = Autodesk.AutoCAD.Geometry.Point3d
Imports Autodesk.AutoCAD.Colors
Imports Autodesk.AutoCAD.EditorInput
Imports obmevel.psm_knl.psm_function_system
Imports System.Math
Partial Public Class acad_function_outprofil
    ''' <summary>
    ''' Dimension style names whose scale factors COMM_SCALE_ALL_DRAWING resets after scaling, so
    ''' dimension text keeps reporting unscaled profile values.
    ''' </summary>
    Public Const DMSTYLE_X As String = "psm_dim_profil_X"
    Public Const DMSTYLE_Y As String = "psm_dim_profil_Y"

    ''' <summary>
    ''' The whole body depends on the main form existing; with no form, or when trassa_Correct_sec
    ''' rejects the route, nothing is drawn and Timer1 is left as it was.
    ''' </summary>
    Public Sub COMM_PROFIL_OUT_ONE_OLD()
        If Not (obmevel.psm_knl.psm_acad_Global.Fmain_ Is Nothing) Then
            psm_Cmd.psm_commads.DEF_HTXT = psm_Cmd.psm_commads.Get_acad_txtH()
            If trassa_Correct_sec(psm_Global.psm_Vars.ActiveTrassa, True) Then

                psm_Cmd.psm_commads.COMM_STATISTIC_ADD(PSTAT_PROFIL_SENDTOACAD)
                psm_Cmd.psm_commads.COMM_RELOAD_PROJAXE(False, True, True)
                ' A missing header only shows the message, but Timer1 is still re-enabled below
                ' because that line sits outside this If.
                If (psm_Global.psm_Vars.ActiveTrassa.MyShapka Is Nothing) Then
                    psm_Msg_Box("Шапка профильной таблицы не выбрана!", vbOKOnly, "ПС Профиль")
                Else
                    Dim countrepeat As Integer = 0
                    If psm_Global.psm_Vars.ActiveTrassa.OutShapka = "справа" Then
                    End If
                    psm_Global.psm_Vars.ActiveTrassa.AXE = acadnet_Primitive_Load_CoordPolyLine2D_FOR_TRASSA(psm_Global.psm_Vars.ActiveTrassa.AXE.ID, 0.01, countrepeat, True, False, "", Nothing)
                    ' This exit and the one after COMM_CREATE_DOCUMENT_AND_ACTIVATE skip re-enabling
                    ' Timer1 at the end of the method.
                    If (psm_Global.psm_Vars.ActiveTrassa.AXE Is Nothing) Then Exit Sub
                    obmevel.psm_knl.psm_acad_Global.Fmain_.L_Spec.Visible = True
                    psm_Global.psm_Vars.WAIT_CALC_PROFIL = True
                    ' The loop ends only when WAIT_CALC_PROFIL becomes False, which nothing in
                    ' this method does, so COMM_CALC_PROFIL or something it triggers must clear
                    ' the flag.
                    Do While psm_Global.psm_Vars.WAIT_CALC_PROFIL
                        psm_Cmd.psm_commads.COMM_CALC_PROFIL(False, False)
                    Loop


                    ' The route colour is kept in shared state before drawing starts.
                    psm_Global.psm_Vars.CurrPrTrsColor = psm_Global.psm_Vars.ActiveTrassa.color

                    ' The plan document is kept here and restored after the regen, so the user is returned
                    ' to the plan after the profile drawing is built.
                    psm_Global.psm_Vars.PlanDoc = psm_Cmd.psm_commads._WorkDoc
                    If COMM_CREATE_DOCUMENT_AND_ACTIVATE() = False Then Exit Sub

                    obmevel.psm_knl.psm_acad_Global.Fmain_.L_Spec.Text = "Ожидайте вывода профиля в AutoCAD"
                    obmevel.psm_knl.psm_acad_Global.Fmain_.ME_REFRESH()
                    ''==== Формирование геозем
                    COMM_DRAW_BLK_RELEF(psm_Global.psm_Vars.ActiveTrassa, Nothing)
                    COMM_DRAW_PERES(Nothing, Nothing)
                    ''пересечения
                    COMM_DRAW_TRASSA(Nothing) ''Трасса
                    ' Zoom commands are queued on the profile document's command line; the leading
                    ' apostrophe makes them transparent.
                    psm_Cmd.psm_commads._WorkDoc.SendStringToExecute("'_.zoom _e ", True, False, False)

                    ' Everything already drawn is scaled about the origin before the frame is
                    ' sized, so the frame is fitted to scaled geometry.
                    COMM_SCALE_ALL_DRAWING(psm_Global.psm_Vars.psmSettings.OUT_SCALE)

                    ' Profile width in drawing units, e.g. full length 500, OUT_SCALE 1 and ms.x 2
                    ' give 1000, which becomes maxx in COMM_FORMATKA_MAKE.
                    Dim LenBlok As Double = psm_Global.psm_Vars.ActiveTrassa.Get_Len_Full * psm_Global.psm_Vars.psmSettings.OUT_SCALE * psm_Global.psm_Vars.ActiveTrassa.ms.x
                    psm_Cmd.psm_commads._WorkDoc.SendStringToExecute("'_.zoom _e ", True, False, False)
                    COMM_FORMATKA_MAKE(LenBlok, psm_Global.psm_Vars.psmSettings.OUT_SCALE)
                    psm_Cmd.psm_commads._WorkDoc.SendStringToExecute("'_.zoom _e ", True, False, False)

                    psm_Cmd.psm_commads._WorkDoc.SendStringToExecute("(command ""regen"") ", True, False, False)


                    ' The regen string above was sent while _WorkDoc was still the profile
                    ' document; only after that is the plan document made active again.
                    psm_Cmd.psm_commads._WorkDoc = psm_Global.psm_Vars.PlanDoc
                    PanelCommands.Commander.COMM_DOCUMENT_SET_ACTIVATE(psm_Cmd.psm_commads._WorkDoc)


                    obmevel.psm_knl.psm_acad_Global.Fmain_.Forms_SetLatsItems()
                    obmevel.psm_knl.psm_acad_Global.Fmain_.L_Spec.Text = "Профиль выведен в AutoCAD"
                    obmevel.psm_knl.psm_acad_Global.Fmain_.ME_REFRESH()
                End If

                obmevel.psm_knl.psm_acad_Global.Fmain_.Timer1.Enabled = True
            End If
        End If
    End Sub
    ''' <summary>
    ''' Sizes the frame for a profile maxx units wide, or deletes the frame insert when frame output
    ''' is switched off.
    ''' </summary>
    Public Sub COMM_FORMATKA_MAKE(ByVal maxx As Double, ByVal Scale_out As Double)
        Dim A3Width As Double
        Dim A3Height As Double
        Dim dx As Double
        Dim countlistpr As Integer
        If psm_Global.psm_Vars.oformlenie_Ramka_Out = False Then

            ' Errors are swallowed, so a drawing without a psm_ramka insert (sel(0) failing) is
            ' simply left alone.
            Try
                Dim sel As SelectionSet

                sel = acadnet_primitive_Select("psm_ramka", "INSERT", "", Nothing)
                Dim ID As ObjectId = sel(0).ObjectId
                Dim idstr As String = ""
                Dim ent1 As Entity = acadnet_database_GetEntity(Nothing, ID, idstr)
                Call acadnet_Primitive_Delete(idstr)
            Catch e11 As Exception

            End Try
        Else
            ' Label position and frame height are preset here; COMM_FORMATKA_SET_Y and the Y1 scan
            ' below may overwrite ResFormatka.y and set H2.
            psm_Global.psm_Vars.ResFormatka.x = 841 - 100
            psm_Global.psm_Vars.ResFormatka.H1 = New descrH(594, "не определен")

            COMM_FORMATKA_SET_Y()
            Dim PNTREF3 As New piket(-12 * Scale_out, psm_Global.psm_Vars.ActiveTrassa.RangeBlackGround.H2.H * Scale_out + (5 * Scale_out), Nothing, Nothing, Nothing, Nothing, "", False)
            ' Base frame width is 841 less a scaled margin, e.g. 831 at Scale_out 1; the sheet
            ' count divisor is 594.
            A3Width = 841 - (10 * Scale_out)
            A3Height = 594
            dx = 0
            countlistpr = 0
            If (psm_Global.psm_Vars.prof_AutoFormatWithList) Then
                Dim lastlistpr As Integer = 0
                ' A positive dx means the profile plus 185 units of reserve does not fit the base
                ' width.
                dx = maxx - A3Width + 185
                ' When the profile fits (dx <= 0), dx keeps this non-positive value and is still
                ' applied by COMM_FORMATKA_SET_X, so the frame moves left or shrinks by that amount.
                If dx > 0 Then
                    ' Ceiling yields the sheet count, e.g. maxx 1000 at Scale_out 1 gives
                    ' Ceiling(1010 / 594) = 2.
                    lastlistpr = Ceiling((maxx + (10 * Scale_out)) / A3Height)
                    ' The format checks run in order, so for A4 a count above 7 first sets 1 and
                    ' is then overridden to 2; counts matching no rule leave countlistpr at 0.
                    If (psm_Global.psm_Vars.prof_Format = "A1") And (lastlistpr = 3) Then
                        countlistpr = 1
                    End If
                    If (psm_Global.psm_Vars.prof_Format = "A1") And (lastlistpr = 4) Then
                        countlistpr = 2
                    End If
                    If (psm_Global.psm_Vars.prof_Format = "A2") And (lastlistpr = 3) Then
                        countlistpr = 1
                    End If
                    If (psm_Global.psm_Vars.prof_Format = "A2") And (lastlistpr > 3) Then
                        countlistpr = 2
                    End If
                    If (psm_Global.psm_Vars.prof_Format = "A3") And (lastlistpr > 3) Then
                        countlistpr = 1
                    End If
                    If (psm_Global.psm_Vars.prof_Format = "A4") And (lastlistpr > 3) Then
                        countlistpr = 1
                    End If
                    If (psm_Global.psm_Vars.prof_Format = "A4") And (lastlistpr > 7) Then
                        countlistpr = 2
                    End If
                    ' The frame width becomes lastlistpr*594 - 10*Scale_out + countlistpr. For
                    ' maxx 1000: 2*594 - 10 + 0 - 831 = 347, so width grows from 831 to 1178.
                    dx = lastlistpr * A3Height - (10 * Scale_out) + countlistpr - A3Width
                End If
            Else
                ' Without auto format the width shift is taken directly from the user format width
                ' against the base 841.
                dx = psm_Global.psm_Vars.prof_UserFormat.x - 841
            End If
            ' SET_X runs after SET_Y, so Y1 lines already lengthened in height are then shifted
            ' sideways by dx.
            COMM_FORMATKA_SET_X(dx, HostApplicationServices.WorkingDatabase)
            Try
                Dim sel As SelectionSet = acadnet_primitive_Select("psm_str_Y1", "LINE", "", Nothing)
                If Not (sel Is Nothing) Then
                    Dim lin As Line

                    Dim yl As Double = 0
                    ' ys starts at Integer.MaxValue so the first line's lower Y always replaces
                    ' it, while yl starts at 0 and can only grow.
                    Dim ys As Double = Integer.MaxValue
                    For i = 0 To sel.Count - 1
                        lin = acadnet_primitive_GetLine(sel(i).ObjectId)
                        yl = Max(yl, Abs(lin.EndPoint.Y - lin.StartPoint.Y))
                        ys = Min(ys, Min(lin.StartPoint.Y, lin.EndPoint.Y))
                        ' ResFormatka is rewritten on each pass; after the loop it holds the
                        ' lowest Y and the longest vertical extent across all psm_str_Y1 lines.
                        psm_Global.psm_Vars.ResFormatka.y = ys
                        psm_Global.psm_Vars.ResFormatka.H2 = New descrH(yl, "не определен")
                    Next

                End If
                SelSet_Dispose(sel)
                ' The label shows H2 (measured line height) first, then H1 (594), e.g. "Формат
                ' A3(297x594)" style text; a missing H2 throws and is swallowed, leaving no label.
                Dim S As String = "Формат " & psm_Global.psm_Vars.prof_Format & "(" & CInt(psm_Global.psm_Vars.ResFormatka.H2.H).ToString & "x" & CInt(psm_Global.psm_Vars.ResFormatka.H1.H).ToString & ")"
                Call acadnet_add_text(psm_Global.psm_Vars.ResFormatka, S, 3, 0, "formatList", TextHorizontalMode.TextRight, TextVerticalMode.TextBottom, 192)
            Catch e1 As Exception
            End Try
        End If
    End Sub

    ''' <summary>
    ''' Fills title block MText in model space: any MText containing "&amp;" has its whole contents
    ''' replaced by the value of the last tag it matches, then is coloured.
    ''' </summary>
    Public Shared Sub COMM_FROMATKA_SHTAM_FILL(ByVal sh As obmevel.psm_knl.psm_Kernel.OsnStamp, ByRef db As Database)

        ''==типа '_.string      "'_.string "            """; При заполнении штампа использовать клавишь &f1-&f5 + &d1-&d5 + ORG форма, чертил,рдк,лк
        ''==          REPLACE "&f1            "
        Dim year, month As String


        ' Indexes 0–12 here are what the tag checks below refer to, so the order must stay in step
        ' with them.
        Dim stroka() As String = {sh.f1, sh.f2, sh.f3, sh.f4, sh.f5, sh.Firma, sh.A, sh.B, sh.Cf, sh.D, sh.Stadition, sh.L, sh.LL}

        Dim i As Integer
        ' The date string is "MM.YY", e.g. month 3 of a year ending in 24 gives "03.24".
        month = Format(Now.Month, "00")
        year = Now.Year.ToString
        year = Mid(year, 3, 2)
        Dim dat As String = month & "." & year

        ' Nothing or blank entries become "нет значения". That lets the colour test on mtext.Contents
        ' catch them.
        For i = 0 To stroka.Length - 1
            ' Nothing is replaced before the Trim test, so Trim never runs on a null entry.
            If stroka(i) Is Nothing Then
                stroka(i) = "нет значения"
            End If
            If stroka(i).Trim = "" Then
                stroka(i) = "нет значения"
            End If
        Next
        Using tr2 As Transaction = db.TransactionManager.StartTransaction()

            Dim tb As BlockTable = tr2.GetObject(db.BlockTableId, OpenMode.ForRead)
            Dim ms As BlockTableRecord = tr2.GetObject(tb.Item(BlockTableRecord.ModelSpace), OpenMode.ForWrite)
            Dim enm2 As BlockTableRecordEnumerator = ms.GetEnumerator()
            Dim obj As DBObject

            Dim objectID As ObjectId
            enm2.Reset()
            Do While enm2.MoveNext()
                objectID = enm2.Current
                obj = tr2.GetObject(objectID, OpenMode.ForWrite)

                If TypeOf obj Is MText Then
                    Dim mtext As MText = obj

                    If Str_FindSubStr(mtext.Contents, "&", True, 0) = True Then
                        mtext.UpgradeOpen()
                        Dim CODEStamp As String = mtext.Contents

                        ' Every test looks at the original CODEStamp rather than the current
                        ' contents, so later matches override earlier ones; e.g. "&LL" also
                        ' contains "&L", and the &LL line, run last, wins.
                        If Str_FindSubStr(CODEStamp, "&f1", True, 0) = True Then mtext.Contents = stroka(0)
                        If Str_FindSubStr(CODEStamp, "&f2", True, 0) = True Then mtext.Contents = stroka(1)
                        If Str_FindSubStr(CODEStamp, "&f3", True, 0) = True Then mtext.Contents = stroka(2)
                        If Str_FindSubStr(CODEStamp, "&f4", True, 0) = True Then mtext.Contents = stroka(3)
                        If Str_FindSubStr(CODEStamp, "&f5", True, 0) = True Then mtext.Contents = stroka(4)
                        Try

                            If Str_FindSubStr(CODEStamp, "&d1", False, 0) = True Then mtext.Contents = dat
                            If Str_FindSubStr(CODEStamp, "&d2", False, 0) = True Then mtext.Contents = dat
                            If Str_FindSubStr(CODEStamp, "&d3", False, 0) = True Then mtext.Contents = dat
                            If Str_FindSubStr(CODEStamp, "&d4", False, 0) = True Then mtext.Contents = dat
                            If Str_FindSubStr(CODEStamp, "&d5", False, 0) = True Then mtext.Contents = dat

                        Catch e1 As Exception

                        End Try

                        If Str_FindSubStr(CODEStamp, "&ORG", True, 0) = True Then mtext.Contents = stroka(5)
                        If Str_FindSubStr(CODEStamp, "&A", True, 0) = True Then mtext.Contents = stroka(6)
                        If Str_FindSubStr(CODEStamp, "&B", True, 0) = True Then mtext.Contents = stroka(7)
                        If Str_FindSubStr(CODEStamp, "&C", True, 0) = True Then mtext.Contents = stroka(8)
                        If Str_FindSubStr(CODEStamp, "&D", False, 0) = True Then mtext.Contents = stroka(9)
                        If Str_FindSubStr(CODEStamp, "&S", True, 0) = True Then mtext.Contents = stroka(10)
                        If Str_FindSubStr(CODEStamp, "&L", True, 0) = True Then mtext.Contents = stroka(11)
                        If Str_FindSubStr(CODEStamp, "&LL", True, 0) = True Then mtext.Contents = stroka(12)

                        ' ACI colour 1 (red) marks unfilled fields and 3 (green) marks filled
                        ' ones, including MText with "&" that matched no tag.
                        If mtext.Contents = "нет значения" Then
                            mtext.ColorIndex = 1
                        Else
                            mtext.ColorIndex = 3
                        End If
                    End If
                End If
            Loop
            tr2.Commit()
        End Using
    End Sub
    ''' <summary>
    ''' Changes the frame height by Hy = user format height / 10 - 59.4, e.g. 594 gives 0 (no
    ''' change) and 841 gives 24.7.
    ''' </summary>
    Public Sub COMM_FORMATKA_SET_Y()
        Dim _Hy As Double = 59.4
        Dim Hy As Double = 0

        Hy = (psm_Global.psm_Vars.prof_UserFormat.y / 10) - _Hy
        If Hy <> 0 Then

            Dim ents As DBObjectCollection
            Dim acRefDef As BlockReference
            Dim llpoint As Point3d

            Try

                acRefDef = acadnet_primitive_GetBlockReference(acadnet_primitive_Select("psm_ramka", "INSERT", "", Nothing)(0).ObjectId)
                ents = acadnet_primitive_getCollection_fromBlockReference(acRefDef)
                Dim maxy As Double = 0
                Dim miny As Double = 0
                ' Works on the entities returned for the frame reference; each Line has its points
                ' reset, and only psm_str_Y and psm_str_Y1 lines get their end point raised by Hy.
                For i = 0 To ents.Count - 1

                    Dim id As ObjectId = ents(i).ObjectId
                    Dim str As String = ""
                    Dim ent1 As Entity = acadnet_database_GetEntity(acRefDef.Database, id, str)
                    If TypeOf ent1 Is Line Then
                        Dim lin As Line = ent1
                        llpoint = New Point3d(lin.EndPoint.X, lin.EndPoint.Y, 0)

                        If ent1.Layer.ToUpper = ("psm_str_Y").ToUpper Or ent1.Layer.ToUpper = ("psm_str_Y1").ToUpper Then
                            llpoint = New Point3d(llpoint.X, llpoint.Y + Hy, 0)
                        End If
                        acadnet_Primitive_LineSetPoints(lin.ObjectId, lin.StartPoint, llpoint, acRefDef.Database)
                        If ent1.Layer.ToUpper = ("psm_str_Y1").ToUpper Then
                            maxy = Max(maxy, lin.EndPoint.Coordinate(1) - lin.StartPoint.Coordinate(1))
                            ' miny starts at 0, so the stored ResFormatka.y is never above 0.
                            miny = Min(miny, lin.StartPoint.Coordinate(1))
                            psm_Global.psm_Vars.ResFormatka.y = miny
                            psm_Global.psm_Vars.ResFormatka.H2 = New descrH(maxy, "не определен")
                        End If
                    End If
                    ' Entities on psm_str_X1 (lines or not) are moved up by Hy so they stay at the
                    ' new top edge.
                    If ent1.Layer.ToUpper = ("psm_str_X1").ToUpper Then
                        Dim pnt As New piket(0, Hy, Nothing, Nothing, Nothing, Nothing, "", False)
                        acadnet_Primitive_move(str, pnt, acRefDef.Database)
                    End If
                Next
            Catch e1 As Exception

            End Try

        End If
    End Sub
    ''' <summary>
    ''' Widens the frame in model space: entities on PSM_DX or PSM_STR_Y1 move right by dx, while
    ''' lines on PSM_STR_X or PSM_STR_X1 keep their start and extend their end X by dx; a negative
    ''' dx shrinks or moves left.
    ''' </summary>
    Public Shared Sub COMM_FORMATKA_SET_X(ByVal dx As Double, ByVal db As Database)
        Using acTrans As Transaction = db.TransactionManager.StartTransaction()
            ' open the block table
            Dim acBlkTbl As BlockTable = acTrans.GetObject(db.BlockTableId, OpenMode.ForRead)
            Dim acBlkTblRec As BlockTableRecord = acTrans.GetObject(acBlkTbl(BlockTableRecord.ModelSpace), OpenMode.ForRead)
            Dim enm As BlockTableRecordEnumerator = acBlkTblRec.GetEnumerator()
            Dim objectID As ObjectId
            enm.Reset()
            Do While enm.MoveNext()

                objectID = enm.Current
                Dim X As Entity = acTrans.GetObject(objectID, OpenMode.ForWrite)

                If TypeOf X Is Entity Then
                    Dim txtObj As Entity = X
                    If (txtObj.Layer.ToUpper = ("PSM_DX").ToUpper) Or (txtObj.Layer.ToUpper = ("PSM_STR_Y1").ToUpper) Then


                        Dim pnt As New piket(dx, 0, Nothing, Nothing, Nothing, Nothing, "", False)
                        acadnet_Primitive_move_ByID(objectID, pnt, db)

                    End If
                    If (txtObj.Layer.ToUpper = ("PSM_STR_X").ToUpper) Or (txtObj.Layer.ToUpper = ("PSM_STR_X1").ToUpper) _
                        Then
                        If TypeOf X Is Line Then
                            Dim line1 As Line = X
                            Dim relmin As New Point3d(line1.EndPoint.X + dx, line1.EndPoint.Y, 0)
                            acadnet_Primitive_LineSetPoints(objectID, line1.StartPoint, relmin, db)
                        End If
                    End If
                End If
            Loop
            acTrans.Commit()
        End Using
    End Sub
    ''' <summary>
    ''' Moves the first psm_ramka insert in db so its extents corner (x, base.y) lands on _ToPnt,
    ''' then scales it about _ToPnt, so that corner stays fixed; any failure, including no frame, is
    ''' ignored.
    ''' </summary>
    Public Shared Sub COMM_FORMATKA_MOVE(ByVal _ToPnt As piket, ByVal db As Database, ByVal scale As Double)
        Try

            Dim sscur As ObjectId = acadnet_primitive_SelectFromDataBase("psm_ramka", "INSERT", "", db)(0)
            Dim ent As Entity = acadnet_Primitive_GetByID(sscur, db, "", Nothing)
            Dim range1 As piket = acadnet_Primitive_GetExtents_ByID_or_Ent(sscur, True, ent)
            Dim pnt2 As New piket(_ToPnt.x - range1.x, _ToPnt.y - range1.base.y, Nothing, Nothing, Nothing, Nothing, "", False)
            Call acadnet_Primitive_move_ByID(sscur, pnt2, db)
            Call acadnet_Primitive_ScaleByID(sscur, scale, db, _ToPnt)
        Catch e1 As Exception

        End Try
    End Sub
    ''' <summary>
    ''' Scales every selected entity about the origin by scaleOut, then sets dimension scale factors
    ''' to 1/(ms*scaleOut), e.g. ms.x 1 and scaleOut 0.5 give 2. db reaches only the dimension style
    ''' calls.
    ''' </summary>
    Public Sub COMM_SCALE_ALL_DRAWING(ByVal scaleOut As Double, Optional ByVal db As Database = Nothing)
        Dim sel As SelectionSet = acadnet_primitive_Select("", "", "", Nothing)
        Dim masscal(2) As Double
        Dim x, y, Set_scale As Double

        For i = 0 To sel.Count - 1
            Call acadnet_Primitive_ScaleByID(sel(i).ObjectId, scaleOut, Nothing, New piket(0, 0, Nothing, Nothing, Nothing, Nothing, "", False))
        Next
        Set_scale = psm_Global.psm_Vars.psmSettings.OUT_SCALE
        x = 1 / (psm_Global.psm_Vars.ActiveTrassa.ms.x * scaleOut)
        y = 1 / (psm_Global.psm_Vars.ActiveTrassa.ms.y * scaleOut)
        Call acadnet_dimention_setScaleFactor(DMSTYLE_X, x, Set_scale, db)
        Call acadnet_dimention_setScaleFactor(DMSTYLE_Y, y, Set_scale, db)
    End Sub

    ''' <summary>
    ''' Draws the first relief line as a 2D polyline on layer _PSM_GEO_ZEM_BLACK with vertical
    ''' factor ms.y; trs must have at least one relief line, and the created primitive is appended
    ''' to ents only when a list is given.
    ''' </summary>
    Public Shared Sub COMM_DRAW_BLK_RELEF(ByVal trs As Trassa, Optional ByVal ents As List(Of acad_ImageDataPrimitive) = Nothing)

        Dim kp As Double = trs.ms.y
        Dim imgdat As acad_ImageDataPrimitive
        imgdat = acadnet_createImage_polyLine2d(trs.RelefLines.Item(0), False, True, "_PSM_GEO_ZEM_BLACK", 0, kp, LineWeight.ByLayer, 0, 0, -1)
        If ents IsNot Nothing Then ents.Add(imgdat)

    End Sub

End Class
