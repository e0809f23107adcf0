' Tidies and lays out the frame and table texts of a sheet in an AutoCAD drawing database. Table
' texts on five fixed layers are read from model space. Texts with equal strings that sit close
' together horizontally are merged into one at their midpoint, and the spare copies are deleted.
' The frame routines shift or stretch frame geometry by a horizontal offset and measure its lines
' into the shared ResFormatka record, which then positions a sheet-size label.
' COMM_FORMATKA_MAKE_NEW sets ResFormatka.x and H1 to fixed values, so a COMM_FORMATKA_SET_X_NEW
' call made after it replaces them with measured ones. The stamp routine replaces placeholder
' MText contents with stamp fields and a month.year date.
Imports Autodesk.AutoCAD.Colors
Imports Autodesk.AutoCAD.Runtime
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.Geometry, Point3d = Autodesk.AutoCAD.Geometry.Point3d
Imports Autodesk.AutoCAD.EditorInput
Imports psm_ac.acad_function_net
Imports obmevel.psm_knl.psm_Kernel
Imports obmevel.psm_knl.psm_Global.psm_Vars
Imports obmevel.psm_knl.psm_function_system

Partial Public Class psm_out

#Region "Шаблоны форм и документов"
#Region "Таблички (threr double text)"
    ''' <summary>
    ''' The threshold for treating two equal texts as duplicates scales with mas_scale.
    ''' </summary>
    Public Shared Sub COMM_TABL_REPLACE_DOUBLE_TXT(ByVal db As Database, ByVal mas_scale As Double)
        Dim TypeObj As String = "TEXT"

        acad_primitive_del_dupl_text("_PSM_TABL_TXT_BLACK_ZEM", TypeObj, db, mas_scale)
        acad_primitive_del_dupl_text("_PSM_TABL_TXT_TRASSA_NIZ", TypeObj, db, mas_scale)
        acad_primitive_del_dupl_text("_PSM_TABL_TXT_TRASSA_VERH", TypeObj, db, mas_scale)
        acad_primitive_del_dupl_text("_PSM_TABL_TXT_TRASSA_ZAL", TypeObj, db, mas_scale)
        acad_primitive_del_dupl_text("_PSM_TABL_TXT_RED_ZEM", TypeObj, db, mas_scale)

        ' The second pass selects the layers again, so it only sees texts the first pass kept, at
        ' their already shifted positions, and can merge copies left after the first merge.
        acad_primitive_del_dupl_text("_PSM_TABL_TXT_BLACK_ZEM", TypeObj, db, mas_scale)
        acad_primitive_del_dupl_text("_PSM_TABL_TXT_TRASSA_NIZ", TypeObj, db, mas_scale)
        acad_primitive_del_dupl_text("_PSM_TABL_TXT_TRASSA_VERH", TypeObj, db, mas_scale)
        acad_primitive_del_dupl_text("_PSM_TABL_TXT_TRASSA_ZAL", TypeObj, db, mas_scale)
        acad_primitive_del_dupl_text("_PSM_TABL_TXT_RED_ZEM", TypeObj, db, mas_scale)
    End Sub
#End Region

    ''' <summary>
    ''' Returns the model-space entities whose DXF class name equals TypeObj, trimmed and ignoring
    ''' case, and whose layer equals SloyName, ignoring case. For DBText the DXF name is "TEXT",
    ''' which is what the callers pass. An empty layer or no match yields an empty list.
    ''' </summary>
    Public Shared Function acadnet_select_fromDataBase(ByVal SloyName As String, ByVal TypeObj As String, ByVal db As Database) As List(Of Teigha.DatabaseServices.Entity)
        'TypeObj - AcDbText
        Dim res As New List(Of Teigha.DatabaseServices.Entity)

        Using trans As Transaction = db.TransactionManager.StartTransaction()
            Dim bt As BlockTable = trans.GetObject(db.BlockTableId, OpenMode.ForRead)
            Dim btr As BlockTableRecord = trans.GetObject(bt(BlockTableRecord.ModelSpace), OpenMode.ForRead)
            For Each objID As ObjectId In btr
                Dim mObj As DBObject = trans.GetObject(objID, OpenMode.ForRead)
                If TypeOf (mObj) Is Teigha.DatabaseServices.Entity Then
                    Dim mEnt As Teigha.DatabaseServices.Entity = mObj
                    ' CompareTo returns 0 only for equal strings. Both sides are upper-cased, but
                    ' only TypeObj is trimmed.
                    If mEnt.GetRXClass().DxfName.ToUpper().CompareTo(TypeObj.ToUpper().Trim()) = 0 Then
                        If mEnt.Layer.ToUpper = SloyName.ToUpper Then
                            res.Add(mObj)
                        End If
                    End If
                End If
            Next
            trans.Commit()
        End Using
        Return res
    End Function

    ''' <summary>
    ''' Checks every ordered pair of distinct selected texts. When the strings are equal and their x
    ''' positions from acadnet_primitive_GetCentrByEnt differ by at most DEF_HTXT*mas_scale, the
    ''' second text is queued for deletion and the first is moved halfway toward it. The queued
    ''' texts are then deleted by ObjectId.
    ''' </summary>
    Public Shared Sub acad_primitive_del_dupl_text(ByVal Sloy As String, ByVal TypeObj As String, ByVal db As Database, ByVal mas_scale As Double)
        'TypeObj - AcDbText
        Dim arr As List(Of Teigha.DatabaseServices.Entity) = acadnet_select_fromDataBase(Sloy, TypeObj, db)
        Dim DelArr As New List(Of Teigha.DatabaseServices.Entity)
        'трубуется избавиться от дублирующих табличек (3 типа текста по две таблички и повтор трех)!
        For i As Integer = 0 To arr.Count - 1
            For j As Integer = 0 To arr.Count - 1
                If i <> j Then
                    ' These casts assume every selected entity is a DBText, which holds when
                    ' TypeObj is "TEXT".
                    Dim t1 As Teigha.DatabaseServices.DBText = arr(i)
                    Dim t2 As Teigha.DatabaseServices.DBText = arr(j)
                    If t1.TextString = t2.TextString Then
                        Dim FindDelArr As Boolean = True

                        ' A pair is skipped once either text is already queued. The mirrored pair
                        ' (j,i) of a merged pair is therefore ignored, and a deleted copy never
                        ' becomes the kept one.
                        For q As Integer = 0 To DelArr.Count - 1
                            If DelArr(q).Handle.ToString = t1.Handle.ToString Or DelArr(q).Handle.ToString = t2.Handle.ToString Then FindDelArr = False : Exit For
                        Next
                        If FindDelArr Then
                            Dim ent1 As piket
                            Dim ent2 As piket
                            ent1 = acadnet_primitive_GetCentrByEnt(t1, t1.Handle.ToString)
                            ent2 = acadnet_primitive_GetCentrByEnt(t2, t2.Handle.ToString)
                            Dim dx As Double = Math.Abs(ent1.x - ent2.x)
                            If dx <= psm_Cmd.psm_commads.DEF_HTXT * mas_scale Then
                                DelArr.Add(t2)
                                ' dx gets the sign of the direction toward t2. Example: t1.x=10,
                                ' t2.x=14 gives dx=4 and t1 moves +2 to 12. With t2.x=6, dx
                                ' becomes -4 and t1 moves -2 to 8.
                                If ent2.x < ent1.x Then dx = -dx
                                acadnet_Primitive_move_ByID(t1.ObjectId, New piket(dx / 2, 0, Nothing, Nothing, Nothing, Nothing, "", False), db)
                                ' The kept text is recolored to color index 5.
                                acadnet_Primitive_SetColorByID(t1.ObjectId, 5)
                            End If
                        End If

                    End If
                End If
            Next
        Next
        ' del_count only counts deletions that acadnet_Primitive_DeleteByID reports as successful.
        Dim del_count As Integer = 0

        For i As Integer = 0 To DelArr.Count - 1
            If acadnet_Primitive_DeleteByID(DelArr(i).ObjectId, db) Then del_count += 1
        Next
    End Sub

#Region "Автоформатирование форм"

    ''' <summary>
    ''' With dx &gt; 0 it moves the psm_dx and psm_str_Y1 selections right by dx and pushes the end
    ''' point of every psm_str_X and psm_str_X1 line right by dx, keeping the start point. With dx
    ''' &lt;= 0 nothing moves and the psm_str_X lines are only measured. Either branch stores the
    ''' measurements in ResFormatka.
    ''' </summary>
    Public Shared Sub COMM_FORMATKA_SET_X_NEW(ByVal dx As Double)


#Region "для подстройки остальны меток по форматке"
        If dx > 0.0# Then
            Dim arrModif_psm_dx As SelectionSet = acadnet_primitive_Select("psm_dx", "", "", Nothing)
            Dim movVector As piket = New piket(dx, 0, Nothing, Nothing, Nothing, Nothing, "", False)

            For i As Integer = 0 To arrModif_psm_dx.Count - 1
                acadnet_Primitive_move_ByID(arrModif_psm_dx(i).ObjectId, movVector, Nothing)
            Next

            Dim arr_Y1 As SelectionSet = acadnet_primitive_Select("psm_str_Y1", "", "", Nothing)
            For i As Integer = 0 To arr_Y1.Count - 1
                acadnet_Primitive_move_ByID(arr_Y1.Item(i).ObjectId, movVector, Nothing)
            Next

            ' MaxStr1 tracks the largest horizontal extent and minStar the largest end X over the
            ' psm_str_X lines. Both start at 0, so negative values never win.
            Dim arr_X As SelectionSet = acadnet_primitive_Select("psm_str_X", "LINE", "", Nothing)
            Dim MaxStr1 As Double = 0.0
            Dim minStar As Double = 0.0

            For i As Integer = 0 To arr_X.Count - 1
                Dim Layer As String = ""
                Dim l As Teigha.DatabaseServices.Line
                l = acadnet_database_GetEntity(acadnet_document_GetDatabase(), arr_X.Item(i).ObjectId, Layer)
                Dim start As New Teigha.Geometry.Point3d(l.EndPoint.X + dx, l.EndPoint.Y, 0.0)

                acadnet_Primitive_LineSetPoints(l.ObjectId, l.StartPoint, start, Nothing)
                MaxStr1 = Math.Max(MaxStr1, l.EndPoint.X - l.StartPoint.X)
                minStar = Math.Max(minStar, l.EndPoint.X)


                ' ResFormatka is rewritten on each pass, so after the loop it holds the maxima.
                ' With no lines selected it keeps its previous values.
                ResFormatka.x = minStar
                ResFormatka.H1 = New descrH(MaxStr1, "не определен")

            Next

            ' These lines are stretched like the psm_str_X ones but are not measured.
            Dim arr_X1 As SelectionSet = acadnet_primitive_Select("psm_str_X1", "LINE", "", Nothing)
            For i As Integer = 0 To arr_X1.Count - 1
                Dim Layer As String = ""
                Dim l As Teigha.DatabaseServices.Line
                l = acadnet_database_GetEntity(acadnet_document_GetDatabase(), arr_X1.Item(i).ObjectId, Layer)
                Dim start As New Teigha.Geometry.Point3d(l.EndPoint.X + dx, l.EndPoint.Y, 0.0)

                acadnet_Primitive_LineSetPoints(l.ObjectId, l.StartPoint, start, Nothing)
            Next


        Else
            Dim arr_X As SelectionSet = acadnet_primitive_Select("psm_str_X", "LINE", "", Nothing)
            Dim MaxStr1 As Double = 0.0
            Dim minStar As Double = 0.0
            For i As Integer = 0 To arr_X.Count - 1
                Dim Layer As String = ""
                Dim l As Teigha.DatabaseServices.Line
                l = acadnet_database_GetEntity(acadnet_document_GetDatabase(), arr_X.Item(i).ObjectId, Layer)
                MaxStr1 = Math.Max(MaxStr1, l.EndPoint.X - l.StartPoint.X)
                minStar = Math.Max(minStar, l.EndPoint.X)

                'минимальная координата правой стороны формата
                ResFormatka.x = minStar
                ResFormatka.H1 = New descrH(MaxStr1, "не определен")

            Next
        End If
#End Region

    End Sub

    'Формат листа выпускаем как стандартный A3 или A4
    'Формат листа является только информационным полном не влияющим ни на что

    Public Shared Sub COMM_FORMATKA_MAKE_NEW(ByVal maxx As Double, ByVal Scale_out As Double)
        ' Fixed frame values: x = 420*2-100+1 = 741 and width H1 = 297*2 = 594. These stay unless
        ' COMM_FORMATKA_SET_X_NEW later overwrites them.
        ResFormatka.x = 420 * 2 - 100 + 1
        ResFormatka.H1 = New descrH(297 * 2, "не определен")
        Dim mainStationStar As New piket(-12 * Scale_out, (ActiveTrassa.RangeBlackGround.H2.H * Scale_out) + 5 * Scale_out, Nothing, Nothing, Nothing, Nothing, "", False)


        'minCoord - это координаты оси 0 вверху, что находится над форматкой. Сразу за краем
        Dim minCoord As Double = 420 * 2 + 1 - 10 * Scale_out
        Dim w As Double = 297 * 2

        'маштабирование кое-каких объектов по оси OY
        Dim addVerticalStr As Integer = 0


#Region "Новая ем' форматка"
        ' _form is the number of 594-wide strips needed to cover maxx plus a 10*Scale_out margin.
        ' It is only computed when maxx - minCoord + 185 > 0. Example: Scale_out=1 and maxx=1500
        ' give ceiling(1510/594) = 3, so A1 or A2 yields addVerticalStr 1 and A3 or A4 yields 0.
        ' Without auto format, the user format's x is used instead.
        If prof_AutoFormatWithList Then
            Dim _form As Integer = 0
            If (maxx - minCoord + 185) > 0 Then
                _form = Math.Ceiling((maxx + 10 * Scale_out) / w)

                If (prof_Format = "A1") And (_form = 3) Then addVerticalStr = 1
                If (prof_Format = "A1") And (_form = 4) Then addVerticalStr = 2

                If (prof_Format = "A2") And (_form = 3) Then addVerticalStr = 1
                If (prof_Format = "A2") And (_form > 3) Then addVerticalStr = 2

                If (prof_Format = "A3") And (_form > 3) Then addVerticalStr = 1
                If (prof_Format = "A4") And (_form > 3) Then addVerticalStr = 1
                If (prof_Format = "A4") And (_form > 7) Then addVerticalStr = 2
            End If
        Else
            addVerticalStr = prof_UserFormat.x
        End If
#End Region


        ' Any exception in the measuring or labelling is swallowed. Fields written before the
        ' failure stay in ResFormatka, and the label is not added.
        Try

            Dim selArr_Format As SelectionSet = acadnet_primitive_Select("psm_str_Y1", "LINE", "", Nothing)
            Dim MaxStr As Double = 0.0
            ' Starting at Integer.MaxValue lets the first line set the lowest Y. MaxStr keeps the
            ' tallest vertical extent among the psm_str_Y1 lines.
            Dim MaxStr1 As Double = Integer.MaxValue
            For i As Integer = 0 To selArr_Format.Count - 1
                Dim l As Teigha.DatabaseServices.Line
                l = acadnet_primitive_GetLine(selArr_Format.Item(i).ObjectId)
                MaxStr = Math.Max(MaxStr, Math.Abs(l.EndPoint.Y - l.StartPoint.Y))
                MaxStr1 = Math.Min(MaxStr1, Math.Min(l.StartPoint.Y, l.EndPoint.Y))

                ResFormatka.y = MaxStr1
                ResFormatka.H2 = New descrH(MaxStr, "не определен")
            Next
            SelSet_Dispose(selArr_Format)


            ' The label reads height x width, rounded by CInt (halves round to even). For example,
            ' H2=420.4 and H1=594 give "(420x594)".
            Dim _txt As String = "Формат " & prof_Format & "(" & CInt(ResFormatka.H2.H).ToString & "x" & CInt(ResFormatka.H1.H).ToString & ")"
            Dim h As Double = 3.0#
            acadnet_add_text(ResFormatka, _txt, h, 0.0, "formatList", TextHorizontalMode.TextRight, TextVerticalMode.TextBottom, 192)

        Catch ex As Exception

        End Try

    End Sub

    ''' <summary>
    ''' Only psm_dx MText whose contents contain "&amp;" are treated as placeholders. txt holds the
    ''' original contents, so every test below checks the placeholder, not a value already written.
    ''' When several tests match, each match rewrites the MText and the last one to run decides the
    ''' result.
    ''' </summary>
    Public Shared Sub COMM_FROMATKA_SHTAM_FILL_NEW(ByVal sh As OsnStamp)
        Dim arrRau As SelectionSet = acadnet_primitive_Select("psm_dx", "MTEXT", "", Nothing)
        For arrCount As Integer = 0 To arrRau.Count - 1
            Dim modelRau As ObjectId = arrRau.Item(arrCount).ObjectId
            Dim _Mtext As Teigha.DatabaseServices.MText = acadnet_primitive_GetMtext(modelRau)
            If Str_FindSubStr(_Mtext.Contents, "&", True, 0) Then
                Dim txt As String = _Mtext.Contents
                If Str_FindSubStr(txt, "f1", True, 0) Then acadnet_primitive_SetMtext(modelRau, sh.f1) 'Ф.И.О.
                If Str_FindSubStr(txt, "f2", True, 0) Then acadnet_primitive_SetMtext(modelRau, sh.f2) 'Ф.И.О.
                If Str_FindSubStr(txt, "f3", True, 0) Then acadnet_primitive_SetMtext(modelRau, sh.f3) 'Ф.И.О.
                If Str_FindSubStr(txt, "f4", True, 0) Then acadnet_primitive_SetMtext(modelRau, sh.f4) 'Ф.И.О.
                If Str_FindSubStr(txt, "f5", True, 0) Then acadnet_primitive_SetMtext(modelRau, sh.f5) 'Ф.И.О.
                ' Date as two-digit month and the last two digits of the year, e.g. month 7 gives
                ' "07.xx".
                Dim M As String = Format(Now.Month, "00")
                Dim G As String = Mid(Now.Year.ToString, 3, 2)
                Dim dat As String = M & "." & G

                Try
                    If Str_FindSubStr(txt, "d1", True, 0) Then acadnet_primitive_SetMtext(modelRau, dat)
                    If Str_FindSubStr(txt, "d2", True, 0) Then acadnet_primitive_SetMtext(modelRau, dat)
                    If Str_FindSubStr(txt, "d3", True, 0) Then acadnet_primitive_SetMtext(modelRau, dat)
                    If Str_FindSubStr(txt, "d4", True, 0) Then acadnet_primitive_SetMtext(modelRau, dat)
                    If Str_FindSubStr(txt, "d5", True, 0) Then acadnet_primitive_SetMtext(modelRau, dat)

                Catch ex As Exception

                End Try

                If Str_FindSubStr(txt, "ORG", True, 0) Then acadnet_primitive_SetMtext(modelRau, sh.Firma) 'Фирма
                If Str_FindSubStr(txt, "A", True, 0) Then acadnet_primitive_SetMtext(modelRau, sh.A)
                If Str_FindSubStr(txt, "B", True, 0) Then acadnet_primitive_SetMtext(modelRau, sh.B)
                If Str_FindSubStr(txt, "C", True, 0) Then acadnet_primitive_SetMtext(modelRau, sh.Cf)
                If Str_FindSubStr(txt, "D", True, 0) Then acadnet_primitive_SetMtext(modelRau, sh.D)
                If Str_FindSubStr(txt, "S", True, 0) Then acadnet_primitive_SetMtext(modelRau, sh.Stadition)
                If Str_FindSubStr(txt, "L", True, 0) Then acadnet_primitive_SetMtext(modelRau, sh.L)
                ' Any text matching "LL" also passes the "L" test just above, and this later write
                ' replaces the sh.L value with sh.LL.
                If Str_FindSubStr(txt, "LL", True, 0) Then acadnet_primitive_SetMtext(modelRau, sh.LL)


            End If
        Next

    End Sub

#End Region

#End Region

#Region "Плечи планов и трасс"
    'rang - Ширина прокладки трубопровода на 1 участке
    'mas_y - Глубина прокладки трубопровода на 1 участке
    Public Shared Sub COMM_DRAW_RAMKA(ByVal trs As Trassa, ByVal db As Database, ByVal masOut As Double, ByVal Range2d As piket, ByVal dx As Double)
        ' Moves the frame so its reference point sits at x = -12*masOut and 1.5*masOut above
        ' Range2d.base.y. For example, masOut=2 gives (-24, base.y+3).
        acad_function_outprofil.COMM_FORMATKA_MOVE(New piket(-12 * masOut, Range2d.base.y + 1.5 * masOut, Nothing, Nothing, Nothing, Nothing, "", False), db, masOut)
    End Sub
#End Region

End Class
