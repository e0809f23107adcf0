' Interactive AutoCAD commands and helpers for elevation pickets (plain-terrain and red/planned)
' and the triangle edges drawn between them. COMM_SET_OTMETKA_H and COMM_FIND_HVALS_PIKETS both
' rely on acad_Primitive_IsPiket to decide whether an entity counts as a picket, and then store
' elevations and pointer lines through the piket Xdata helpers. COMM_ADD_GRAN_TRG draws an edge
' polyline and tags it with acad_TrgGrani_SetXdata. acad_primitive_isGraniTrg and
' acad_primitive_GetPikets_ByGrani read that tag back to reach the two pickets. HRedGrn is shared
' between COMM_ADD_GRAN_TRG, which fills it, and ResetRedGran, which recolours it.
Imports Autodesk.AutoCAD.ApplicationServices

Imports obmevel.psm_knl
Imports obmevel.psm_knl.psm_Global
Imports obmevel.psm_knl.psm_Kernel
Imports obmevel.psm_knl.psm_function_system
Imports obmevel.psm_knl.psm_User
Imports obmevel.psm_knl.psm_GUI

Imports milevo.acad_Func

Imports psm_intf
Imports milania
Imports milania.vector2D
Imports psm_sys

Imports psm_knl.ebd
Imports psm_atm

Imports psm_Cmd

Imports Autodesk.AutoCAD
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.Geometry, Point3d = Autodesk.AutoCAD.Geometry.Point3d
Imports acad_function


Namespace psm_Cmd

Partial Public Class psm_commads

#Region "корректировка с модели заданной отметки"

    ''' <summary>
    ''' Hides the main form and repeats pick-position / pick-text pairs until the user cancels or a
    ''' check fails. Every Exit Do lands on Fmain_.Show, so the form always comes back. Nothing
    ''' happens at all when Fmain_ is Nothing.
    ''' </summary>
    Public Shared Sub COMM_SET_OTMETKA_H(asRed As Boolean, Optional setH2 As Boolean = False)
        If Not Fmain_ Is Nothing Then
            Fmain_.Hide()
            Do While True
                Dim hval As Double = 0
                Dim hObj As String = ""
                Dim hPikObj As String = ""

                If Not acadnet_Primitive_GetUserEnt(hObj, "Укажите элемент положения отметки (окружность, эллипс, дугу, блок или полилинию)", "", False, False) Then Exit Do
                Dim Obj = acadnet_Primitive_GetByHandle(hObj, Nothing, False)
                ' ForRedObj switches the layer test and block list to the planned set; asBlock
                ' stays False, so a block only qualifies if its name is in the black list.
                If Not acad_Primitive_IsPiket(Obj, "Указанный элемент не является: " & vbCrLf &
                                                   "'окружностью', 'эллипсом', 'дугой', 'блоком', 'точкой', 'полилинией'.", ForRedObj:=asRed) Then Exit Do
                If Not acadnet_Primitive_GetUserEnt(hPikObj, "Укажите элемент  ('текст') со значением отметки", "", False, False) Then Exit Do
                Dim objH = acadnet_Primitive_GetByHandle(hPikObj, Nothing, False)

                ' hval receives the elevation parsed from the text; on failure the message is
                ' shown and the loop ends.
                If Not acad_Primitive_IsPiketHval(objH, hval, "Указанный элемент не содержит значение отметки", asRed) Then Exit Do
                ' The line runs from the picket centre to the text centre and is handed to the
                ' updater as the pointer geometry.
                Dim ln As piket = MakeLine(acadnet_primitive_GetCentr(hObj), acadnet_primitive_GetCentr(hPikObj))


                If asRed Then
                    ' The picket is found in the global collection by its handle, so it must
                    ' already have been loaded there; red and black use different collections and
                    ' a different last argument (-1 vs 3).
                    Dim LnRed As piket = RedPiketsAll.FindById(hObj)
                    acadnet_Piket_UpdateH(LnRed, ln, hval, setH2, hPikObj, asRed, -1)
                Else
                    Dim Lnblk As piket = mggtPiketsAll.FindById(hObj)
                    acadnet_Piket_UpdateH(Lnblk, ln, hval, setH2, hPikObj, False, 3)
                End If

            Loop

            Fmain_.Show()
        End If
    End Sub

    ''' <summary>
    ''' Returns True only for a recognised primitive, picket text or listed block that also passes
    ''' the layer check (the layer check is skipped when asBlock is set). With an empty ErrMsg a
    ''' failure is silent; otherwise it is reported in a message box.
    ''' </summary>
    Public Shared Function acad_Primitive_IsPiket(acadObj As Object, ErrMsg As String, Optional asBlock As Boolean = False, Optional ForRedObj As Boolean = False, Optional H As String = "", Optional ByRef ObjPik As piket = Nothing) As Boolean
        ' проверка, является ли объект пикетом (примитив, текст или блок из списка)
        Dim isPik As Boolean = TypeOf acadObj Is Circle Or TypeOf acadObj Is Ellipse Or TypeOf acadObj Is Arc Or TypeOf acadObj Is DBPoint Or TypeOf acadObj Is Polyline Or TypeOf acadObj Is Hatch
        Dim msgObj As String = ""
        Dim blkNames As String = IIf(ForRedObj, psmSettings.wsBlkNames_RED, psmSettings.wsBlkNames)

        ' A text that resolves to picket info returns immediately through ObjPik and skips the
        ' layer test below.
        If TypeOf acadObj Is DBText Then
            ObjPik = acadnet_piket_GetPiketInfoFromText(CType(acadObj, Entity).Handle.ToString())
            If ObjPik IsNot Nothing Then
                Return True
            End If
        End If

        ' Black mode checks block names against the black list even when asBlock is False. A match
        ' is filtered by the picket code filter using ';' as the separator.
        If Not isPik And Not ForRedObj AndAlso TypeOf acadObj Is BlockReference Then
            Dim blkName As String = OriginalNameBlock(CType(acadObj, BlockReference)).ToUpper()
            isPik = str_FindAnyStringFromList(psmSettings.wsBlkNames, blkName, psmSettings.FilterPiketCode(), ";"c)
            msgObj = "Был выбран объект """ & blkName & """." & vbCrLf
        End If

        ' Only reached with asBlock; here blkNames picks the red or black list according to
        ' ForRedObj.
        If Not isPik And asBlock AndAlso TypeOf acadObj Is BlockReference Then
            Dim blkName As String = OriginalNameBlock(CType(acadObj, BlockReference)).ToUpper()
            isPik = str_FindAnyStringFromList(blkNames, blkName, psmSettings.FilterPiketCode(), ";"c)
            msgObj = "Был выбран объект """ & blkName & """." & vbCrLf
        End If

        If Not isPik And ErrMsg <> "" Then
            psm_Msg_Box(msgObj & ErrMsg, MsgBoxStyle.OkOnly, "ПС Профиль")
            Return isPik
        Else
            ' A recognised object must sit on the add-picket layer or on a picket layer of the
            ' requested kind; otherwise it is rejected.
            If isPik And Not asBlock Then
                isPik = acad_Primitive_IsLayer(CType(acadObj, Entity), psmSettings.wsAddPiket)
                If Not isPik Then
                    isPik = acad_Piket_isLayer(CType(acadObj, Entity), "", ForRedObj)
                End If
            End If
            Return isPik
        End If
    End Function
#End Region


#Region "Характерные точки ситуации. Поиск отметок по пикетам (ВЫСОТЫ)"
    ''' <summary>
    ''' BufferPiket is late-bound and only needs Count and Item. For each usable picket it loads
    ''' Xdata and, when Find_Hval is "Да", either searches for a missing elevation or writes an
    ''' existing one back. It then redraws the pointer line, and the counters it keeps feed the
    ''' summary messages.
    ''' </summary>
    Public Shared Sub COMM_FIND_HVALS_PIKETS(ByRef BufferPiket As Object, asRed As Boolean)
        ' нужно определить тип и загрузить в оперативный буфер

        If BufferPiket Is Nothing Then
            Exit Sub
        End If

        If Fmain_ Is Nothing Then
            Exit Sub
        End If

        Fmain_.Lst_Comms_Add(Now.ToString() & "  ________________________________")
        Fmain_.Lst_Comms_Add("Поиск значений высот для отметок")

        Dim cntfnd, cntnewvect As Integer
        cntnewvect = 0
        cntfnd = 0
        CurrTypeObjLoad = "поиск высот для отметок (или загрузка найденных) "
        ' Search source for elevation texts: the red or black contour set according to asRed; if
        ' it is Nothing no search is attempted.
        Dim CurrentContour As Object = IIf(asRed, Source_PiketHVal_Red, Source_PiketHVal_Black)

        Dim Doc As HostMgd.ApplicationServices.Document = acadnet_document_Get()
        If Doc Is Nothing Then
            Exit Sub
        End If


        Dim DocBase As Database = Doc.Database
        ' The document lock covers all Xdata writes and redraws in the loop.
        Using DocumentLock As DocumentLock = Doc.LockDocument()
            For cnt As Integer = 0 To BufferPiket.Count - 1
                Dim pik As piket = BufferPiket.Item(cnt)

                Dim Obj = acadnet_Primitive_GetByHandle(pik.ID, Nothing, False)
                Dim l As Long = Convert.ToInt64(pik.ID, 16)
                Dim handle As New Handle(l)
                Dim O As ObjectId
                O = DocBase.GetObjectId(False, handle, 0)

                If Not Obj Is Nothing Then
                    ' Progress is reported every 100 items, or every 1000 when there are more than
                    ' 1000 (e.g. 2500 items → updates at 0, 1000, 2000).
                    Dim cn As Integer = IIf(BufferPiket.Count > 1000, 1000, 100)
                    If cnt Mod cn = 0 Then prog_load.OutCurrent_(cnt, BufferPiket.Count)


                    ' Points are excluded even though acad_Primitive_IsPiket accepts them; an
                    ' empty ErrMsg keeps rejections silent.
                    If acad_Primitive_IsPiket(Obj, "", False, asRed) And Not TypeOf (Obj) Is DBPoint Then

                        ' вот тут мы определяем только пикеты, и только используемые в ситуации - из этого дальнейшие упрощения ++++++++++++++++
                        ' это делать опционально

                        ' заполняем поле Х2 (ID следующей отметки для линии)
                        If asRed Then
                            ' Reading Xdata first fills H1 and the next-mark ID, so the H1 test
                            ' below sees values stored earlier.
                            acadnet_RedPiket_GetXdata(pik)
                        Else
                            acadnet_Piket_GetXdata(pik, "")
                        End If

                        If psmSettings.Find_Hval = "Да" Then
                            If pik.H1 Is Nothing Then


                                ' тут поиск отметок +++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++
                                If Not CurrentContour Is Nothing Then

                                    Dim hFound As Boolean = False
                                    ' The search radius grows in 0.5 steps from 2 up to
                                    ' DistFndText and stops at the first hit; e.g. DistFndText =
                                    ' 3.2 tries 2, 2.5 and 3. If DistFndText is below 2, no radius
                                    ' is tried.
                                    For cnRad As Double = 2 To psmSettings.DistFndText Step 0.5
                                        If cnRad > psmSettings.DistFndText Then Exit For
                                        Dim pikH = Piket_find_HVal(BufferPiket.Item(cnt), CurrentContour, asRed, cnRad)

                                        If pikH <> "" Then
                                            hFound = True
                                            Exit For
                                        End If
                                    Next


                                    If hFound Then cntfnd += 1
                                End If
                            Else
                                ' или существующих - записываем в XDATA 
                                'если ранее не было таковых +++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++

                                If asRed Then
                                    acadnet_RedPiket_SetXdata(pik)
                                Else
                                    acadnet_Piket_SetXdata(pik)
                                End If

                            End If

                            ' Pointer redrawing happens only inside the Find_Hval branch, so with
                            ' the option off nothing is searched or drawn.
                            If acadnet_Piket_Redraw_Vector(BufferPiket.Item(cnt), asRed) Then
                                cntnewvect += 1
                            End If

                        End If
                    End If
                End If

            Next
        End Using

        CurrTypeObjLoad = ""
        Dim StrRed As String = IIf(asRed, "планировки", "")
        Fmain_.Lst_Comms_Add("Найдено и установлено " & cntfnd & " значений " & StrRed)
        Fmain_.Lst_Comms_Add("Создано " & cntnewvect & " линий-указателей на высоты")

    End Sub

    Public Shared Sub COMM_DELETE_VECTORS()
        ' Removes every LINE on the vector layer, iterating from the end of the selection.
        Dim sel = acadnet_primitive_Select(psmSettings.wsVector, "LINE", "", Nothing)
        If Not sel Is Nothing Then
            For cnt As Integer = sel.Count - 1 To 0 Step -1
                acadnet_Primitive_DeleteByID(sel(cnt).ObjectId, Nothing)
            Next
        End If
    End Sub

#End Region

#Region "новая идея - суммировать грани треугольников"

    ''' <summary>
    ''' Draws one triangle edge along ln on the red or black edge layer and tags it with the handles
    ''' of ln and ln.base. The colour is 6 unless LastColor is given; colour 1 edges are remembered
    ''' in HRedGrn so ResetRedGran can restore them.
    ''' </summary>
    Public Shared Sub COMM_ADD_GRAN_TRG(ln As piket, ForRedObj As Boolean, Optional LastColor As Integer = -1)
        ' ставим граньтреугольника по заданной линии - и устанавливаем ей свойства с парой ID пикетов для поиска по треугольнику и его удаления

        Dim NewColor As Integer = IIf(LastColor = -1, 6, LastColor)

        Dim Hobj As String = acadnet_add_polyLine2d(ln, False, False, "", "0", NewColor, 1, 0, 0)


        If ForRedObj Then
            acadnet_primitive_SetLayer(Hobj, "_PSM_TRG_GRANI_RED")
        Else
            acadnet_primitive_SetLayer(Hobj, "_PSM_TRG_GRANI_BLK")
        End If


        acadnet_primitive_SetLineWeight(Hobj, LineWeight.ByLayer)

        If LastColor = 1 Then
            HRedGrn.Add(Hobj)
        End If

        ' These two handles are what acad_primitive_GetPikets_ByGrani later returns as H1 and H2.
        acad_TrgGrani_SetXdata(Hobj, ln.ID, ln.base.ID, ForRedObj)

        If ForRedObj Then
            acadnet_Layer_DrawToTop("_PSM_TRG_GRANI_RED")
        Else
            acadnet_Layer_DrawToTop("_PSM_TRG_GRANI_BLK")
        End If


    End Sub

    ''' <summary>
    ''' The first Xdata item is written with the application code and holds the kind tag, so the
    ''' readers look the data up by that same tag. Write failures are swallowed, leaving the edge
    ''' untagged.
    ''' </summary>
    Public Shared Sub acad_TrgGrani_SetXdata(Hobj As String, Hp1 As String, Hp2 As String, forRedObj As Boolean)
        ' запись данных в Xdata - тип объекта (грань) и ID пикетов
        Dim aryIds(2) As Int32
        Dim ObjStr As String = ""

        If acadnet_Primitive_GetByHandle(Hobj, Nothing, False) Is Nothing Then
            Exit Sub
        End If

        aryIds(0) = XD_APP
        aryIds(1) = XD_STR
        aryIds(2) = XD_STR

        ObjStr = IIf(forRedObj, "ГРАНЬ ПЛ.З", "ГРАНЬ НТ.З")

        Dim xdat(2) As Object
        xdat(0) = ObjStr
        xdat(1) = Hp1
        xdat(2) = Hp2

        Try
            acadnet_primitive_write_Xdata(Hobj, aryIds, xdat, True)
        Catch ex As Exception
        End Try

    End Sub

    ''' <summary>
    ''' Tries the black tag first and falls back to the red tag only when the first read throws (for
    ''' example when there is no such Xdata and indexing fails). forRedObj is only ever set to True,
    ''' so the caller must pass it as False.
    ''' </summary>
    Public Shared Function acad_primitive_isGraniTrg(Hobj As String, ByRef forRedObj As Boolean) As Boolean
        Dim retXdata As Object = Nothing

        Try
            acadnet_primitive_read_Xdata(Hobj, retXdata, "ГРАНЬ НТ.З", Nothing)

            ' A black read that succeeds with a different first item returns False without trying
            ' the red tag.
            If retXdata(0) = "ГРАНЬ НТ.З" Then
                DefinTypeZem = True


                Return True
            End If

        Catch ex As Exception
            Try
                acadnet_primitive_read_Xdata(Hobj, retXdata, "ГРАНЬ ПЛ.З", Nothing)

                If retXdata(0) = "ГРАНЬ ПЛ.З" Then
                    forRedObj = True
                    DefinTypeZem = True

                    Return True
                End If

            Catch exeption As Exception

                Return False

            End Try
        End Try

        Return False

    End Function

    ''' <summary>
    ''' Recovers the two picket handles from an edge's Xdata and resolves them to entities. It
    ''' succeeds only when both still exist. H1/H2 and DefinTypeZem are set even when an entity is
    ''' missing.
    ''' </summary>
    Public Shared Function acad_primitive_GetPikets_ByGrani(objGrn As String, ByRef objp1 As Entity, ByRef objp2 As Entity, ByRef forRedObj As Boolean, ByRef H1 As String, ByRef H2 As String) As Boolean
        ' находим объекты - пикеты по выбранному объекту 
        Dim retXdata As Object = Nothing

        Try
            acadnet_primitive_read_Xdata(objGrn, retXdata, "ГРАНЬ НТ.З", Nothing)
            H1 = retXdata(1)
            H2 = retXdata(2)

            objp1 = acadnet_Primitive_GetByHandle(retXdata(1), Nothing, False)
            objp2 = acadnet_Primitive_GetByHandle(retXdata(2), Nothing, False)

            DefinTypeZem = True

            Return objp1 IsNot Nothing And objp2 IsNot Nothing

        Catch ex As Exception
            Try
                acadnet_primitive_read_Xdata(objGrn, retXdata, "ГРАНЬ ПЛ.З", Nothing)
                H1 = retXdata(1)
                H2 = retXdata(2)

                objp1 = acadnet_Primitive_GetByHandle(retXdata(1), Nothing, False)
                objp2 = acadnet_Primitive_GetByHandle(retXdata(2), Nothing, False)

                DefinTypeZem = True

                ' In the red branch, forRedObj becomes True only when both pickets were found.
                If Not objp1 Is Nothing And Not objp2 Is Nothing Then
                    forRedObj = True

                    Return True
                End If

            Catch exeption As Exception

                Return False

            End Try
        End Try

        Return False

    End Function

    ''' <summary>
    ''' Recolours recorded red edges back to 6, leaving the last WithOutLast entries unchanged; e.g.
    ''' Count 5, WithOutLast 1 resets indices 0–3. A deleted edge throws on .ObjectId and silently
    ''' ends the loop, leaving later entries unchanged.
    ''' </summary>
    Public Shared Sub ResetRedGran(WithOutLast As Integer)
        Try
            For i As Integer = 0 To HRedGrn.Count - 1 - WithOutLast
                acadnet_Primitive_SetColorByID(acadnet_Primitive_GetByHandle(HRedGrn.Item(i), Nothing, False).ObjectId, 6)
            Next
        Catch ex As Exception
            Return
        End Try

    End Sub

    Public Shared Function psm_isRemote(trs As Trassa, forActiveTrs As Boolean) As Boolean
        ' возвращает признак RemoteSolution: выполнена ли проектируемая сеть на удаленном компьютере
        Return trs.RemoteSolution
    End Function

    ''' <summary>
    ''' Keeps adding triangles while COMM_ADD_TREANG returns True. After each one it sends the
    ''' triangle layer to the bottom so that edges drawn on top remain visible.
    ''' </summary>
    Public Shared Sub COMM_DO_TRG(forRedObj As Boolean)

        Do While COMM_ADD_TREANG()
            If forRedObj Then
                acadnet_Layer_DrawToBottom("_PSM_RED_TREANG")

            Else
                acadnet_Layer_DrawToBottom("_PSM_TREANGS")

            End If
        Loop

    End Sub

#End Region

End Class

End Namespace
