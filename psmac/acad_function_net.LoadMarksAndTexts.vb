' Loads drawing primitives into the program's piket collections, and reads and rewrites texts that
' the user picks. acad_Primitive_Load_Params selects entities by layer, name and block, then
' converts each one according to its type. Circles, points, ellipses, arcs and numeric single-line
' texts become pikets. 2D polylines on triangle layers go to the triangle loader, and polylines or
' lines on road layers are added to the shared Dorogs list. acad_ExComm_GetValues lets the user
' pick an entity, copies its layer name and color into a communication record, rewrites its texts
' through acad_Primitive_Replace_multiText, and then gathers the text with
' acad_Primitive_Get_Texts, which descends into block references. The last pair of methods writes
' and reads an extended-data record that holds the area and level of a face.
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.Geometry, Point3d = Autodesk.AutoCAD.Geometry.Point3d
Imports Autodesk.AutoCAD.EditorInput
Imports obmevel
Imports obmevel.psm_knl
Imports obmevel.psm_knl.psm_Kernel
Imports obmevel.psm_knl.psm_Global
Imports obmevel.psm_knl.psm_Global.psm_Vars
Imports obmevel.psm_knl.psm_function_system
Imports obmevel.psm_knl.psm_acad_Global

Partial Public Class acad_function_net


'--НОВЫЕ ФУНКЦИИ NET
'Пикеты
    Public Shared Sub acad_Primitive_Load_Params(ByRef ret As psm_Kernel.arrPikets, _
                                                      ByVal OBJName As String, _
                                                      ByVal OBJSLOY As String, _
                                                      ByVal forRedObj As Boolean, _
                                                      ByVal BlockName As String, _
                                                      ByRef dataErr As String, ByVal onlyTrg As Boolean)
        Dim arrprim As SelectionSet
        Dim acadObj As Entity
        Dim pt1 As Piket
        Dim I As Integer
        Dim retHandle As String
        Dim myProgress As psm_Service_Progress

        ' Nothing is loaded without the main form, because progress output and refresh go through
        ' it. Results are appended to ret, which this method does not clear; road lines go to
        ' psm_Vars.Dorogs instead. dataErr is overwritten for every processed entity, so it holds
        ' the center of the last entity reached.
        If Not Fmain_ Is Nothing Then

            'заполнение возвращаемого значения
            arrprim = acadnet_primitive_Select(OBJSLOY, OBJName, BlockName, Nothing)
            ' When the selection comes back Nothing, the progress bar and the status text are left
            ' untouched.
            If Not arrprim Is Nothing Then

                psmSettings.FilterPiketCode()
                myProgress = New psm_Service_Progress(Fmain_.Progress, 1)
                For I = 0 To arrprim.Count - 1


                    retHandle = ""
                    ' The lookup fills retHandle, which then keys every later call and becomes the
                    ' ID of the resulting piket, so it is reset before each entity.
                    acadObj = acadnet_Primitive_GetByID(arrprim(I).ObjectId, Nothing, retHandle, Nothing)


                    If Not acadObj.IsErased Then

                        ' pt1 is used only to build the dataErr text with the entity's center
                        ' coordinates.
                        pt1 = acadnet_primitive_GetCentr(retHandle)

                        dataErr = "центр прямоугольной области примитива" & Chr(13) & Chr(10) & "x= " & pt1.x.ToString & Chr(13) & Chr(10) & "y = " & pt1.y.ToString
                        Dim k As Integer
                        ' k sets the progress stride. A set of fewer than 1000 entities updates
                        ' only at I = 0, since 0 is the only index below 1000 divisible by 1000. A
                        ' set of 2500 updates at 0, 100, …, 2400. Failures in the progress output
                        ' are swallowed so they never stop loading.
                        k = IIf(arrprim.Count < 1000, 1000, 100)
                        Try
                            If I Mod k = 0 Then
                                Try

                                    myProgress.OutCurrent_(I, arrprim.Count)
                                Catch ex As Exception
                                End Try
                                Fmain_.ME_REFRESH()
                            End If

                        Catch ex As Exception

                        End Try

                        ' Circles and DBPoints are taken here only when forRedObj is False; with
                        ' forRedObj True they fall through to the later branches. A circle gives X
                        ' and Y from its center and no height.
                        If TypeOf acadObj Is Circle And Not forRedObj Then
                            'кружок
                            Dim acadCircle As Circle = CType(acadObj, Circle)
                            Dim pikOut As psm_Kernel.piket
                            pikOut = New psm_Kernel.piket(acadCircle.Center(0), acadCircle.Center(1), Nothing, Nothing, Nothing, Nothing, "", False)
                            pikOut.ID = retHandle


                            ret.Add(pikOut)
                        ElseIf TypeOf acadObj Is DBPoint And Not forRedObj Then
                            Dim acadDBPoint As DBPoint
                            Dim pikOut As psm_Kernel.piket
                            Try
                                acadDBPoint = CType(acadObj, DBPoint)

                                ' The point's Z becomes the height. acadnet_Piket_SetXdata is
                                ' applied before the piket is added, and any exception here skips
                                ' only this point.
                                pikOut = New psm_Kernel.piket(acadDBPoint.Position.X, acadDBPoint.Position.Y, New psm_Kernel.descrH(acadDBPoint.Position.Z, "не определен"), Nothing, Nothing, Nothing, "", False)
                                pikOut.ID = retHandle
                                Call acadnet_Piket_SetXdata(pikOut)
                                ret.Add(pikOut)

                            Catch ex As Exception

                            End Try


                        ElseIf TypeOf acadObj Is Ellipse Then
                            Dim acadCircle As Ellipse = CType(acadObj, Ellipse)
                            Dim pikOut As psm_Kernel.piket
                            pikOut = New psm_Kernel.piket(acadCircle.Center(0), acadCircle.Center(1), Nothing, Nothing, Nothing, Nothing, "", False)
                            pikOut.ID = retHandle
                            ' Ellipses load in both modes; acadnet_RedPiket_SetXdata is applied
                            ' only for red objects.
                            If forRedObj Then Call acadnet_RedPiket_SetXdata(pikOut)
                            ret.Add(pikOut)

                        ElseIf TypeOf acadObj Is Circle And Not forRedObj Then
                            'кружок
                            Dim acadCircle As Circle = CType(acadObj, Circle)
                            Dim pikOut As psm_Kernel.piket
                            pikOut = New psm_Kernel.piket(acadCircle.Center.X, acadCircle.Center.Y, New psm_Kernel.descrH(acadCircle.Center.Z, "не определен"), Nothing, Nothing, Nothing, "", False)
                            pikOut.ID = retHandle
                            If forRedObj Then Call acadnet_RedPiket_SetXdata(pikOut)
                            ret.Add(pikOut)

                        ElseIf TypeOf acadObj Is DBText Then
                            Dim AcadMText As DBText = CType(acadObj, DBText)
                            ' The text must pass the numeric test after each dot is replaced by a
                            ' comma, so "125.40" qualifies. The height is converted by _CDBL from
                            ' the unmodified text, and the position is the center returned by
                            ' acadnet_primitive_GetCentr.
                            If psm_sys.IsNumeric(Replace(AcadMText.TextString, ".", ",")) Then
                                Dim pl As psm_Kernel.piket
                                pl = acadnet_primitive_GetCentr(retHandle)
                                pl.H1 = New psm_Kernel.descrH(_CDBL(AcadMText.TextString), "не определен")
                                pl.ID = retHandle
                                ret.Add(pl)

                            End If

                        ElseIf TypeOf acadObj Is Arc Then
                            ' Arcs contribute their center with no height, whatever forRedObj is.
                            Dim acadArc As Arc = CType(acadObj, Arc)
                            Dim pikOut As psm_Kernel.piket
                            pikOut = New psm_Kernel.piket(acadArc.Center.X, acadArc.Center.Y, Nothing, Nothing, Nothing, Nothing, "", False)
                            pikOut.ID = retHandle
                            ret.Add(pikOut)

                        ElseIf TypeOf acadObj Is BlockReference And Not forRedObj Then


                        ElseIf TypeOf acadObj Is BlockReference And forRedObj Then

                        Else
                            ' Everything else is sorted by layer. A 2D polyline on the triangles
                            ' layer, on _PSM_RED_TREANG, or on a layer accepted by
                            ' IsOterSloys_treang goes to acad_Treang_Load_to_collecton with the
                            ' same ret and mode. Block references never get here, because the
                            ' empty branches above absorb them.
                            If acad_Primitive_Is2dPoly(acadObj, "") And _
                            (OBJSLOY = psmSettings.wsTreangles Or OBJSLOY = "_PSM_RED_TREANG" Or IsOterSloys_treang(OBJSLOY)) Then

                                acad_Treang_Load_to_collecton(ret, retHandle, forRedObj, 0)


                            ElseIf acad_Primitive_Is2dPoly(acadObj, "") And _
                                    psm_function_system.Str_FindSubStr(psmSettings.wsPikets, OBJSLOY, True, 0) Then
                                Dim pikout As psm_Kernel.piket
                                ' A 2D polyline on a layer listed in wsPikets yields one piket at
                                ' its center; the ID is set only when a piket came back.
                                pikout = acadnet_primitive_GetCentr(retHandle)
                                If Not pikout Is Nothing Then
                                    pikout.ID = retHandle
                                End If
                                ret.Add(pikout)

                            ElseIf psm_function_system.Str_FindSubStr(psmSettings.wsDorogs, OBJSLOY, True, 0) Then
                                Dim pikout As psm_Kernel.piket = Nothing
                                ' Road layers accept 2D polylines and lines. The result goes to
                                ' the shared psm_Vars.Dorogs list rather than ret, and other
                                ' entity types on those layers are dropped.
                                If acad_Primitive_Is2dPoly(acadObj, "") Then pikout = acad_Primitive_Load_CoordPolyLine2D(retHandle, 0, 0, False, False, False, False, False)
                                If TypeOf acadObj Is Line Then pikout = acad_Primitive_load_Line(retHandle)
                                If Not pikout Is Nothing Then psm_Vars.Dorogs.Add(pikout)

                            End If
                        End If
                    End If
                Next
                ' Resets the progress bar and status text once every entity has been handled.
                Fmain_.Progress.Value = Fmain_.Progress.Minimum
                Fmain_.procTxt.Text = ""
            End If
        End If
    End Sub
    Public Shared Function IsOterSloys_treang(ByVal Sloy As String) As Boolean


    End Function
    Public Shared Function acad_Primitive_load_Line(ByVal H As String) As Piket
        ' Anything other than a Line returns Nothing. Only the X and Y of both ends are kept,
        ' heights are left empty, and MakeLine builds the result from the two pikets.
        Dim acadobj As Object = acadnet_Primitive_GetByHandle(H, Nothing, False)
        If TypeOf acadobj Is Line Then
            Dim acadLine = CType(acadobj, Line)

            Dim ptbegin As New Piket(acadLine.StartPoint.X, acadLine.StartPoint.Y, Nothing, Nothing, Nothing, Nothing, "", False)
            Dim ptEnd As New Piket(acadLine.EndPoint.X, acadLine.EndPoint.Y, Nothing, Nothing, Nothing, Nothing, "", False)
            acad_Primitive_load_Line = psm_User.functions.MakeLine(ptbegin, ptEnd)


        End If

    End Function
 '  Функция acad_ExComm_GetValues - Ввод текста 
    Public Shared Function acad_ExComm_GetValues(ByVal InfoMsg As String, _
               ByRef comm As psm_Kernel.Communic, _
               ByVal ErrMsg As String, _
                        ByRef t As Entity, _
                        ByVal withcanExplode As Boolean, ByRef retIsMtext As Boolean) As String

        ' Returns the picked text trimmed, with comm, t and retIsMtext as outputs. Every step sits
        ' inside a Try, so a failure only empties the result and never raises to the caller.
        acad_ExComm_GetValues = Nothing

        Try
            'функция устанавливает информацию о коммуникации при вводе текста

            Dim H As String = ""
            Dim objId As ObjectId


            ' Unless ModeSelMText is "Нет", the user picks any object directly. Otherwise
            ' GetMLinesNorm is cleared first, so the multi-line check further down sees only lines
            ' gathered by this pick.
            If psmSettings.ModeSelMText <> "Нет" Then
                Call acadnet_Primitive_UserSelectObjID(InfoMsg, objId, H)
            Else
                GetMLinesNorm.Clear()
                Call acadnet_Primitive_GetUserEnt(H, InfoMsg, ErrMsg, withcanExplode, retIsMtext)
            End If

            t = acadnet_Primitive_GetByHandle(H, Nothing, False)
            Try
                Dim cnt_rep As Integer = 0
                If Not comm Is Nothing Then
                    ' Everything up to and including the first "$0$" is cut from the layer name.
                    ' For "PLAN$0$GAS", "$" is found at I = 5 and Mid(…, 8, 3) leaves "GAS". A
                    ' name without the marker is kept whole.
                    Dim layername As String = t.Layer
                    Try
                        For I = 1 To layername.Length
                            If Mid(layername, I, 3) = "$0$" Then
                                layername = Mid(layername, I + 3, layername.Length - I - 2)
                                Exit For
                            End If
                        Next
                    Catch ex As Exception

                    End Try
                    comm._FullName = psm_User.functions.Set_comm_Name_ByLaeyr(layername)
                    ' ColorIndex is tried first. If reading it throws, the ARGB value of the true
                    ' color is stored instead, so acadColor can hold either kind of number.
                    Try
                        comm.acadColor = t.ColorIndex
                    Catch ex As Exception


                        comm.acadColor = t.Color.ColorValue.ToArgb
                    End Try
                End If

                ' The picked entity's texts are rewritten in the drawing through str_repl_pr
                ' before they are read, so the returned string already carries the replacement;
                ' for a block reference, the edit lands in its block definition.
                acad_Primitive_Replace_multiText(t, cnt_rep)

            Catch ex As Exception

            End Try


            Dim s As String




            ' When the pick split an MText into lines, the user chooses among them in
            ' FrmSelLineMtext and the choice is read from the shared SSelectS; otherwise the text
            ' is collected from t.
            If retIsMtext And GetMLinesNorm.Count > 0 Then
                Dim F As New FrmSelLineMtext
                F.ShowDialog()
                s = SSelectS
            Else
                acad_Primitive_Get_Texts(t, s)

            End If


            If s.Length > 0 Then
                ' Every text is appended with CR LF, and this drops the last character of the
                ' accumulated string and any carriage return left before it. If nothing was appended, s is still Nothing, and the
                ' exception that follows is caught, leaving the result Nothing.
                acad_ExComm_GetValues = Trim(Mid(s, 1, s.Length - 1).TrimEnd(Chr(13)))
            End If

        Catch ex As Exception

        End Try

        ' In VB string comparison an empty string equals Nothing, so a Nothing result passes
        ' silently and only an empty string shows ErrMsg.
        If Not acad_ExComm_GetValues Is Nothing Then

            If acad_ExComm_GetValues = Nothing Then
                If ErrMsg <> "" Then Call psm_Msg_Box(ErrMsg, MsgBoxStyle.OkOnly, "ПС Профиль")
            End If
        End If


        ' Trim turns a Nothing result into an empty string, so callers receive "" rather than
        ' Nothing.
        Return Trim(acad_ExComm_GetValues)
    End Function
    Public Shared Sub acad_Primitive_Get_Texts(ByVal acadobj As Entity, ByRef s As String)
        ' Each text is appended as one trimmed line ending in CR LF, so repeated calls build a
        ' multi-line string in s. MText contributes its raw Contents, formatting codes included,
        ' and other entity types add nothing.
        If TypeOf acadobj Is DBText Then


            s = s & Trim(CType(acadobj, DBText).TextString) & Chr(13) & Chr(10)

        ElseIf TypeOf acadobj Is MText Then


            s = s & Trim(CType(acadobj, MText).Contents) & Chr(13) & Chr(10)
        ElseIf TypeOf acadobj Is BlockReference Then
            Dim blk = CType(acadobj, BlockReference)
            Call acad_Primitive_Load_TextfromBlkRef(blk, s)

        End If
    End Sub
    Public Shared Sub acad_Primitive_Load_TextfromBlkRef(ByVal blkref As BlockReference, ByRef rets As String, Optional ByRef retblk As BlockReference = Nothing)

        ' Explode produces new objects that are not in the database. Each one is read through
        ' acad_Primitive_Get_Texts, which recurses into nested block references, and the Finally
        ' disposes all of them even when reading fails. Each object starts with a fresh s, so only
        ' objects that yield text append to rets.
        Dim acadobjs As New DBObjectCollection
        Try
            Dim acadblkref As BlockReference = blkref
            acadblkref.Explode(acadobjs)
            For Each acadobj As DBObject In acadobjs
                Dim s As String = Nothing
                Dim t As Entity = CType(acadobj, Entity)
                If Not t Is Nothing Then

                    acad_Primitive_Get_Texts(t, s)
                    If Not s Is Nothing Then
                        rets = rets & s
                    End If

                End If
            Next

        Catch ex As Exception

        Finally
            For Each acadobj As DBObject In acadobjs
                If Not acadobj Is Nothing Then acadobj.Dispose()
            Next
        End Try


    End Sub
    Public Shared Sub acad_Primitive_Replace_multiText(ByRef acadObj As Entity, ByRef rCount As Integer)
        ' DBText and MText are rewritten in place. A block reference has its definition rewritten,
        ' so the change appears in every reference to that block. rCount grows by one for each
        ' text that changed.
        If TypeOf acadObj Is DBText Then
            Call acad_Primitive_Replace_rus(acadObj, rCount)
        ElseIf TypeOf acadObj Is MText Then
            Call acad_Primitive_Replace_rus(acadObj, rCount)
        ElseIf TypeOf acadObj Is BlockReference Then
            Dim blkref As BlockReference = CType(acadObj, BlockReference)
            Call acad_Primitive_ReplaceTextsInBlkRef(blkref, rCount)
            acadObj = blkref
        End If
    End Sub
    Public Shared Function acad_Primitive_Replace_rus(ByRef acadObj As Entity, ByRef rCount As Integer) As Boolean

        ' Writes the str_repl_pr version of the text back through the ObjectId, then reports a
        ' change by comparing the text read afterwards with the original. A failed write leaves
        ' the result False. Entities of other types also return False and leave rCount unchanged.
        acad_Primitive_Replace_rus = False

        Dim acadDBText As DBText
        If TypeOf acadObj Is DBText Then
            acadDBText = CType(acadObj, DBText)
            Try
                Dim ts As String = acadDBText.TextString
                Dim ners As String = str_repl_pr(acadDBText.TextString)
                acadnet_Primitive_SetText(acadObj.ObjectId, ners, Nothing)

                acad_Primitive_Replace_rus = acadDBText.TextString <> ts
            Catch ex As Exception

            End Try
            acadDBText = Nothing

        End If
        If TypeOf acadObj Is MText Then
            Dim acadMText As MText
            acadMText = CType(acadObj, MText)
            Try
                Dim ts As String = acadMText.Contents
                Dim ners As String = str_repl_pr(acadMText.Contents)
                acadnet_primitive_SetMtext(acadObj.ObjectId, ners, Nothing)
                acad_Primitive_Replace_rus = acadMText.Contents <> ts


            Catch ex As Exception

            End Try
            acadMText = Nothing


        End If

        If acad_Primitive_Replace_rus Then rCount += 1

    End Function
    Public Shared Sub acad_Primitive_ReplaceTextsInBlkRef(ByRef blkref As BlockReference, ByRef rCount As Integer)
        If Not blkref Is Nothing Then
            Try
                ' Opens a transaction on the reference's database and walks the entities of its
                ' definition read-only. Each entity goes to acad_Primitive_Replace_multiText, so
                ' nested block references are handled recursively. Any exception silently abandons
                ' the remaining entities.
                Using tr As Transaction = blkref.Database.TransactionManager.StartTransaction()
                    Dim btr As BlockTableRecord = CType(tr.GetObject(blkref.BlockTableRecord, OpenMode.ForRead), BlockTableRecord)
                    For Each id As ObjectId In btr
                        Dim acadobj As Entity = TryCast(tr.GetObject(id, OpenMode.ForRead), Entity)
                        If Not acadobj Is Nothing Then
                            acad_Primitive_Replace_multiText(acadobj, rCount)

                        End If
                    Next
                    tr.Commit()
                End Using
            Catch ex As Exception

            End Try
        End If
    End Sub

    Public Shared Function acadnet_Primitive_GetUserEnt( _
                  ByRef H As String, _
                   ByVal InfoMsg As String, _
                   Optional ByVal ErrMsg As String = "", _
                   Optional ByVal WithCANExplode As Boolean = False, Optional ByRef retIsMtext As Boolean = False) As Boolean

        Dim objId As ObjectId
        Try
            If WithCANExplode Then
                retIsMtext = False

                ' Here the selection may split an MText. A True retIsMtext means the lines were
                ' collected for the caller to read from GetMLinesNorm, so H is cleared and the
                ' function returns False.
                H = acadnet_primitive_Select_And_CanExplode(InfoMsg, retIsMtext)
                If retIsMtext Then H = ""

            Else
                Dim retH As String = ""
                ' A return of 0 from the pick means success; any other code returns False and
                ' leaves H unchanged.
                If acadnet_Primitive_UserSelectObjID(InfoMsg, objId, retH) = 0 Then
                    H = retH
                Else
                    Return False
                End If

            End If
            acadnet_Primitive_GetUserEnt = H <> ""


        Catch ex As Exception
            ' Any exception during selection shows ErrMsg when one is given and returns False.
            If ErrMsg <> "" Then Call psm_Msg_Box(ErrMsg, MsgBoxStyle.OkOnly, "ПС Профиль")
            acadnet_Primitive_GetUserEnt = False
        End Try
    End Function


    Public Shared Sub acadnet_BIM_POV_SetXdata(ByVal H As String, ByVal Lev As Double)
        ' Each of the face's four corners is inserted at index 0, so the polyline holds them in
        ' reverse order. Its Area is stored together with Lev under the application name
        ' СУЩ.ЗЕМЛЯ.
        Dim pl As New Polyline
        Dim pl1 As New Polyline
        Dim F As Face = CType(acadnet_Primitive_GetByHandle(H, Nothing, False), Face)

        For I = 0 To 3
            pl.AddVertexAt(0, New Teigha.Geometry.Point2d(F.GetVertexAt(I).X, F.GetVertexAt(I).Y), 0, 0, 0)
        Next
        Dim acarea As Double = pl.Area
        Dim Dat(2) As Object
        Dat(0) = "СУЩ.ЗЕМЛЯ"
        Dat(1) = acarea
        Dat(2) = Lev
        ' DatTyp gives each Dat entry its DXF group code by index: one application name followed
        ' by two reals. Both arrays must keep the same length and order.
        Dim DatTyp(2) As Integer
        DatTyp(0) = DxfCode.ExtendedDataRegAppName
        DatTyp(1) = DxfCode.ExtendedDataReal
        DatTyp(2) = DxfCode.ExtendedDataReal


        Call acadnet_primitive_write_Xdata(H, DatTyp, Dat, True)
    End Sub
    Public Shared Function acadnet_BIM_POV_GetXdata(ByVal H As String) As psm_Global.info_zem
        Try
            Dim Dat() As Object

            ' Reads the record written by acadnet_BIM_POV_SetXdata, where index 1 is the area and
            ' index 2 the base level. A missing record or a failed conversion returns Nothing.
            Call acadnet_primitive_read_Xdata(H, Dat, "СУЩ.ЗЕМЛЯ", Nothing)

            acadnet_BIM_POV_GetXdata = New psm_Global.info_zem

            acadnet_BIM_POV_GetXdata.Area = _CDBL(Dat(1))
            acadnet_BIM_POV_GetXdata.BaseOtm = _CDBL(Dat(2))
        Catch ex As Exception
            Return Nothing
        End Try

    End Function

End Class
