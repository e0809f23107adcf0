' Registers polylines from the AutoCAD drawing as axes of designed networks (Trassa objects), and
' reloads road-boundary primitives. COMM_ADD_TRASSES_AXE is the main path. It takes an entity
' either from a user pick through COMM_SET_LWPOLYLINE_ENT or from a given handle, and it can
' optionally gather every LWPOLYLINE on the same layer. It then asks for a name in Frm_Add_Trs,
' moves the entity onto a layer of that name and builds a Trassa from the polyline coordinates.
' State is shared through psm_Vars (PrTrasses, Dorogs, settings, working document) and
' psm_acad_Global (main form, and the SELECT_ML multileader selection that FindMLByPos reads to
' name networks).
Imports System.Data.OleDb
Imports System.Linq
Imports Autodesk.AutoCAD.Runtime
Imports Autodesk.AutoCAD.ApplicationServices
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.Geometry, Point3d = Autodesk.AutoCAD.Geometry.Point3d
Imports obmevel
Imports obmevel.psm_knl
Imports obmevel.psm_knl.psm_Kernel
Imports obmevel.psm_dc.dc
Imports obmevel.psm_intf
Imports obmevel.psm_knl.psm_Global
Imports Autodesk.AutoCAD.EditorInput
Imports obmevel.psm_knl.psm_User

Namespace psm_Cmd

    Partial Public Class psm_commads

        Public Shared Sub COMM_RELOAD_DOROGS()
            ' Dorogs is cleared before the form check, so when no main form exists the road list
            ' stays empty rather than keeping its old contents.
            psm_Vars.Dorogs.Clear()
            If (Not psm_acad_Global.Fmain_ Is Nothing) Then
                psm_acad_Global.Fmain_.Lst_Comms_Add(Now.ToString & "  ________________________________")
                psm_acad_Global.Fmain_.Lst_Comms_Add("Загрузка примитивов элементов границ дорог с чертежа AutoCAD")
                ' acad_load_Dorogs_FromPrimitive refills psm_Vars.Dorogs, and the count logged
                ' next is read only after this call.
                acad_load_Dorogs_FromPrimitive()
                psm_acad_Global.Fmain_.Lst_Comms_Add("Считано: " & psm_Vars.Dorogs.Count & " элементов")
            End If
        End Sub

        ''' <summary>
        ''' Prompts for an object and passes its handle back through H. The entity is returned only
        ''' when acadnet_Primitive_IsPolyLine accepts it. A nonzero selection result returns Nothing
        ''' at once and leaves retID unassigned.
        ''' </summary>
        Public Shared Function COMM_SET_LWPOLYLINE(ByVal msg As String, ByRef H As String, ByRef retID As ObjectId) As Polyline
            Dim ObjNewID As ObjectId
            If acadnet_Primitive_UserSelectObjID(msg, ObjNewID, H) <> 0 Then
                Return Nothing
            End If
            Dim TT As Entity
            TT = acadnet_Primitive_GetByHandle(H, Nothing, False)
            ' retID is set before the polyline test, so a caller can receive a valid ObjectId
            ' together with a Nothing result.
            retID = ObjNewID
            If Not acadnet_Primitive_IsPolyLine(TT, "не является полилинией") Then
                ' For a plain Line, MakeLine is called with two newly created pikets, and the
                ' function still returns Nothing afterwards.
                If TypeOf TT Is Line Then
                    Dim LL As Line = TT
                    Dim pL As New piket
                    Dim pR As New piket
                    MakeLine(pL, pR)
                End If
                Return Nothing
            End If
            Return TT
        End Function

        ''' <summary>
        ''' Same steps as COMM_SET_LWPOLYLINE, but the result is typed as Entity, so no conversion
        ''' to Polyline happens on return. COMM_ADD_TRASSES_AXE uses this variant.
        ''' </summary>
        Public Shared Function COMM_SET_LWPOLYLINE_ENT(ByVal msg As String, ByRef H As String, ByRef retID As ObjectId) As Entity
            Dim ObjNewID As ObjectId
            If acadnet_Primitive_UserSelectObjID(msg, ObjNewID, H) <> 0 Then
                Return Nothing
            End If
            Dim TT As Entity
            TT = acadnet_Primitive_GetByHandle(H, Nothing, False)
            retID = ObjNewID
            If Not acadnet_Primitive_IsPolyLine(TT, "не является полилинией") Then
                If TypeOf TT Is Line Then
                    Dim LL As Line = TT
                    Dim pL As New piket
                    Dim pR As New piket
                    MakeLine(pL, pR)
                End If
                Return Nothing
            End If
            Return TT
        End Function

        ''' <summary>
        ''' Linear search of the global SELECT_ML set. It returns the first MLeader whose vertex 0
        ''' of leader 0 lies strictly closer than raz to pos in the XY plane, with Z ignored. For
        ''' example, vertex (10,10) and pos (10.3,10.4) give R = 0.5, which matches when raz is 0.7.
        ''' </summary>
        Public Shared Function FindMLByPos(ByVal pos As Point2d, ByVal raz As Double) As MLeader
            ' The TypeOf test is also False when SELECT_ML is Nothing, so the function then
            ' returns Nothing without looping.
            If (TypeOf psm_acad_Global.SELECT_ML Is SelectionSet) Then
                For Each ob As SelectedObject In psm_acad_Global.SELECT_ML
                    Dim objID As ObjectId = ob.ObjectId
                    Dim tmp As Entity = acadnet_Primitive_GetByID(objID, Nothing, "", Nothing)
                    If (Not tmp Is Nothing) Then
                        If (TypeOf (tmp) Is MLeader) Then
                            Dim ML As MLeader = tmp
                            Dim pointML As Point3d = ML.GetVertex(0, 0)
                            Dim xx As Double = pointML.X - pos.X
                            Dim yy As Double = pointML.Y - pos.Y
                            Dim R As Double = Math.Sqrt(xx * xx + yy * yy)
                            If (R < raz) Then
                                Return ML
                            End If
                        End If
                    End If
                Next
            End If
            Return Nothing
        End Function

        ''' <summary>
        ''' Returns True when at least one axis was added. RetNewName is filled only on the
        ''' single-axis path at the end.
        ''' </summary>
        Public Shared Function COMM_ADD_TRASSES_AXE(ByVal Virtual As Boolean, ByVal NewH As String, ByVal DefName As String, _
                                                    ByRef RetNewName As String, ByVal isaddmulti As Boolean) As Boolean
            Dim TT As Entity = Nothing
            Dim retID, tID As ObjectId
            retID = Nothing
            ' An empty NewH means interactive selection. NewH is passed ByRef, so it receives the
            ' picked handle, which the later layer assignment and coordinate loading rely on.
            If NewH = "" Then
                TT = COMM_SET_LWPOLYLINE_ENT("Укажите примитив оси проектируемой сети", NewH, retID)
            Else
                TT = acadnet_Primitive_GetByHandle(NewH, retID, False)
            End If
            If TT Is Nothing Then Return False
            Dim Selection As SelectionSet = Nothing
            ' With isaddmulti, every LWPOLYLINE on the chosen entity's layer is selected.
            ' Otherwise Selection stays Nothing and only the single-entity path below runs.
            If isaddmulti Then Selection = acadnet_primitive_Select(TT.Layer, "LWPOLYLINE", "", Nothing)
            If (Not Selection Is Nothing) Then
                If Selection.Count > 0 Then
                    Dim NewCollectionNEWAXE As New ObjectIdCollection()
                    Dim NewCollectionCHANGEAXE As New ObjectIdCollection()
                    Dim nChange As Integer = 0
                    For Each ob As SelectedObject In Selection
                        Dim typeO As Integer
                        ' Objects that acadnet_Primitive_IsAnyObjAsPolyLine already recognises go
                        ' into the change collection, and all others into the new collection.
                        If acadnet_Primitive_IsAnyObjAsPolyLine(ob.ObjectId, typeO) Then
                            NewCollectionCHANGEAXE.Add(ob.ObjectId)
                            nChange += 1
                        Else
                            NewCollectionNEWAXE.Add(ob.ObjectId)
                        End If
                    Next
                    If nChange > 0 Then
                        ' Already-defined objects join the new collection only when the user
                        ' answers Yes; otherwise they are left out of the batch.
                        If MsgBox(CStr(nChange) & " трасс уже определены системой " & vbCr & "Переопределить их снова?", _
                                  MsgBoxStyle.YesNo) = MsgBoxResult.Yes Then
                            ' имеются ось которые нужно переопределить - поэтому помещаем в коллекцию 
                            For Each o As Object In NewCollectionCHANGEAXE
                                tID = o
                                NewCollectionNEWAXE.Add(tID)
                            Next
                        End If
                    End If
                    ' The batch path runs only for two or more candidates and a Yes answer. With
                    ' one or zero candidates, or a No answer, control falls through to the
                    ' single-axis path using TT.
                    If NewCollectionNEWAXE.Count > 1 Then
                        If MsgBox("На плане найдено " & CStr(NewCollectionNEWAXE.Count) & " осей сетей " & vbCr & "Ваше действие: " & vbCr & _
                                  "Да - все оси сетей" & vbCr & "Нет - только одну ось сети", MsgBoxStyle.YesNo) = MsgBoxResult.Yes Then
                            Dim num_axe As Integer = 0
                            Dim MultiAxe_name As String = TT.Layer
                            If (DefName <> "") Then
                                MultiAxe_name = DefName
                            End If
                            Dim frmAddMulti As Frm_Add_Trs = New Frm_Add_Trs(MultiAxe_name, psm_Vars.psmSettings.defTypeComm, FL_LastCheckAutoPublic)
                            frmAddMulti.ShowDialog()
                            ' Cancelling the dialog aborts the whole batch before any entity is
                            ' touched.
                            If (frmAddMulti.POST = False) Then
                                Return False
                            End If
                            MultiAxe_name = frmAddMulti.t_Comm_Name.Text
                            Dim TekTrassName As String
                            Dim tmpLwPolys As Entity
                            Dim tmpLwPolys1 As Polyline
                            Dim hCurr As String
                            Dim tobjID As ObjectId
                            Dim i As Integer
                            For i = 0 To NewCollectionNEWAXE.Count - 1
                                ' The default name is the base, then "_сеть_", then a two-digit
                                ' 1-based index. For example, base "K1" and i = 2 give
                                ' "K1_сеть_03".
                                TekTrassName = MultiAxe_name & "_сеть_" & Format((i + 1), "00")
                                tobjID = NewCollectionNEWAXE.Item(i)
                                hCurr = ""
                                Dim tmp_tag As piket = Nothing
                                tmpLwPolys = acadnet_Primitive_GetByID(tobjID, Nothing, hCurr, tmp_tag)
                                If (Not tmpLwPolys Is Nothing) Then
                                    ' может нужно прочитать номер точки - воцелом-то это не обязательно
                                    tmpLwPolys1 = tmpLwPolys
                                    If (Not psm_acad_Global.SELECT_ML Is Nothing) Then
                                        ' If a multileader vertex lies within 0.7 units of the
                                        ' polyline's first vertex, its MText text replaces the
                                        ' numbered suffix, giving base & "_" & text.
                                        Dim posML As MLeader = FindMLByPos(tmpLwPolys1.GetPoint2dAt(0), 0.7)
                                        If (Not posML Is Nothing) Then
                                            ' имеется номер пункта примечания
                                            TekTrassName = MultiAxe_name & "_" & posML.MText.Text
                                        End If
                                    End If

                                    ' все найдено - приступаем к формированию трассы
                                    ' УСТАНОВЛИВАЕМ СЛОЙ ОСИ НА ТЕКУЩЕЕ ИМЯ ПРОЕКТИРУЕМОЙ СЕТИ
                                    hCurr = tmpLwPolys.Handle.ToString
                                    Try
                                        ' Layer renaming is skipped when ModeSetName equals the
                                        ' user-defined option string. Any exception from creating
                                        ' or assigning the layer is swallowed, so one failing
                                        ' entity does not stop the loop.
                                        If psm_Vars.psmSettings.ModeSetName <> "Задано пользователем (не зависит от имени слоя оси сети)" Then
                                            ' The entity is moved only when acadnet_add_Layer
                                            ' returns True.
                                            If acadnet_add_Layer(TekTrassName) Then
                                                ' слой создан - запускаем его на текущий примитив
                                                acadnet_primitive_SetLayer(hCurr, TekTrassName)
                                            End If
                                        End If

                                    Catch e As Exception
                                    End Try
                                    Dim AddTekPR As Boolean = True
                                    ' The first existing route for which Str_FindSubStr reports a
                                    ' match against the new name sets AddTekPR to False. That
                                    ' entity is then skipped silently and not counted.
                                    For n As Integer = 0 To psm_Vars.PrTrasses.Count - 1
                                        ' проверяем - чтобы не было дублей
                                        If Not psm_function_system.Str_FindSubStr(psm_Vars.PrTrasses.Item(n).SolutionName, TekTrassName, True, 3) Then
                                            ' нет - не найдено - значит можно добавлять архивариус
                                        Else
                                            Dim Htmp As String = psm_Vars.PrTrasses.Item(n).SolutionName
                                            AddTekPR = False
                                            Exit For
                                        End If
                                    Next
                                    ' добавляем в коллекцию трассу
                                    If AddTekPR Then
                                        Dim addedTrs As psm_knl.psm_Kernel.Trassa = Nothing
                                        ' LOAD_AXE_PR_TRASSA builds the route from the handle
                                        ' using the dialog's choices. Only successful loads
                                        ' increase num_axe.
                                        If LOAD_AXE_PR_TRASSA(hCurr, frmAddMulti, addedTrs) Then num_axe += 1
                                    End If
                                End If
                            Next
                            If (num_axe > 0) Then
                                MsgBox("В проект добавлены " & CStr(num_axe) & " объектов осей проектируемых сетей " & vbCr & "из " & CStr(NewCollectionNEWAXE.Count) & " найденных на плане")
                            End If
                            ' The batch path ends here, and RetNewName is left unchanged.
                            Return (num_axe > 0)
                        End If
                    End If
                End If
            End If

            Dim flag_exists_saved As Boolean = False
            Dim typeO1 As Integer
            ' A type of 1 means the entity is already a designed network, and the user may choose
            ' to redefine it. Any other recognised type is rejected outright.
            If acadnet_Primitive_IsAnyObjAsPolyLine(retID, typeO1) Then
                If typeO1 = 1 Then
                    If psm_function_system.psm_Msg_Box("Выбранный элемент уже определен ПС ""Профиль"" как проектируемая сеть." & vbCrLf _
                        & "Нет - отменить дейтвие" & vbCrLf _
                        & "Да - переопределить сеть заново", MsgBoxStyle.YesNo, "ПС Профиль") = MsgBoxResult.No Then Return False
                    Dim retColl As Collection = Nothing
                    ' flag_exists_saved becomes True when no saved axis list exists or when NewH
                    ' is found in it. It later skips the duplicate-name check, the ID save and the
                    ' tree refresh.
                    Dim nColection As Collection = COMM_XREC_LOAD_ID_AXE(retColl)
                    If (nColection Is Nothing) Then
                        flag_exists_saved = True
                    Else
                        ' найдены ранее сохраненные осевые линии проектируемой сети
                        Dim i As Integer
                        ' The VB Collection is 1-based, hence the loop from 1 to Count.
                        For i = 1 To nColection.Count
                            If nColection.Item(i) = NewH Then
                                flag_exists_saved = True
                                Exit For
                            End If
                        Next
                    End If
                Else
                    psm_function_system.psm_Msg_Box("Указанный примитив уже определен системой ""Профиль"".", MsgBoxStyle.OkOnly, "ПС Профиль")
                    Return False
                End If
            End If
            Dim Axe_name As String = TT.Layer
            If (DefName <> "") Then
                Axe_name = DefName
            End If
            Dim frmAdd As Frm_Add_Trs = New Frm_Add_Trs(Axe_name, psm_Vars.psmSettings.defTypeComm, FL_LastCheckAutoPublic)
            frmAdd.ShowDialog()
            If (frmAdd.POST = False) Then
                Return False
            End If
            Axe_name = frmAdd.t_Comm_Name.Text
            ' устанавливаем слой оси
            Try
                ' This is the same layer rule as the batch path, applied to the single handle
                ' NewH, with failures swallowed.
                If psm_Vars.psmSettings.ModeSetName <> "Задано пользователем (не зависит от имени слоя оси сети)" Then
                    If acadnet_add_Layer(Axe_name) Then
                        ' слой создан - запускаем его на текущий примитив
                        acadnet_primitive_SetLayer(NewH, Axe_name)
                    End If
                End If

            Catch e As Exception
            End Try
            ' For a redefined axis the name check is skipped, because its own existing entry would
            ' carry the same name.
            If (Not flag_exists_saved) Then
                For n As Integer = 0 To psm_Vars.PrTrasses.Count - 1
                    ' проверяем - чтобы не было дублей
                    If psm_function_system.Str_FindSubStr(psm_Vars.PrTrasses.Item(n).SolutionName, Axe_name, True, 3) Then
                        Dim Htmp As String = psm_Vars.PrTrasses.Item(n).SolutionName
                        psm_function_system.psm_Msg_Box("Ось сети с именем """ & Axe_name & """ уже добавлена в систему Профиль", MsgBoxStyle.OkOnly, "ПС Профиль")
                        Return False
                    End If
                Next
            End If

            ' формируем трассу
            Dim nPnt As Integer
            Dim pNachAxe As piket = Nothing
            Try
                ' Loads the polyline coordinates for NewH with a 0.01 tolerance, and nPnt receives
                ' the point count. An exception is reported and leaves pNachAxe as Nothing, so the
                ' next check returns False.
                pNachAxe = acadnet_Primitive_Load_CoordPolyLine2D_FOR_TRASSA(NewH, 0.01, nPnt, True, False, "", Nothing)
            Catch ex As Exception
                psm_function_system.psm_Msg_Box("Ошибка 404. В агрузке координат полилинии " & vbCrLf & ex.Message, MsgBoxStyle.OkOnly, "ПС Профиль")
            End Try

            If pNachAxe Is Nothing Then
                Return False
            End If
            ' The Trassa is built from the starting piket. An AXE of Nothing means no axis could
            ' be formed from those coordinates.
            Dim newTrass As New psm_knl.psm_Kernel.Trassa(0, 0, pNachAxe)
            If newTrass.AXE Is Nothing Then
                psm_function_system.psm_Msg_Box("Координаты оси сети не загружены." & vbCrLf & "Обратитесь к разработчику ", MsgBoxStyle.OkOnly, "ПС Профиль")
                Return False
            End If
            ' ListIndex is set to the current count, which is the position the route takes if
            ' appended to PrTrasses.
            newTrass.ListIndex = psm_Vars.PrTrasses.Count
            newTrass.AutoUpdate = frmAdd.Server_Auto_Refresh
            newTrass.Server_Lock = frmAdd.Server_Lock_solution

            ' The dialog type gets an "_AUTO" suffix. For example, a type "K" is stored as
            ' "K_AUTO".
            newTrass.TypeComm = frmAdd.Type_TRS & "_AUTO"
            newTrass.SaveLocal_MainData()
            ' The main data is saved locally first and then written to the project xrecord. This
            ' happens for both new and redefined axes.
            acadnet_Project_XRec_Save(newTrass, False, False)
            If Not flag_exists_saved Then
                ' The handle list is saved only for new axes. PrTrasses is then reloaded from the
                ' drawing primitives rather than having newTrass appended, and the tree root is
                ' relabelled with the count, for example "[5]".
                COMM_XREC_SAVE_ID_AXE(newTrass)
                If Not psm_acad_Global.Fmain_ Is Nothing Then
                    psm_acad_Global.Fmain_.Lst_Comms_Add(Now.ToString & "  ________________________________")
                    psm_acad_Global.Fmain_.Lst_Comms_Add("Добавление оси проектируемой сети с чертежа плана")
                    psm_Vars.PrTrasses = acad_Load_Trasses_FromPrimitive(False, True, Nothing)
                    Dim tmpPR_TRS As Object = psm_acad_Global.Fmain_.Forms_CreateOrGetRoot("PR_TRS", "Профили проектируемых сетей", "trs.bmp")
                    tmpPR_TRS.Text = "Профили проектируемых сетей" & "[" & psm_Vars.PrTrasses.Count & "]"
                    COMM_RELOAD_TRASSES_TREE_ITEMS(tmpPR_TRS)
                    psm_acad_Global.Fmain_.Lst_Comms_Add("Добавлена ось проктируемой сети " & Chr(34) & newTrass.SolutionName & Chr(34))
                    psm_acad_Global.Fmain_.ME_REFRESH()
                    ' The added-axes counter is incremented and the settings are saved only when
                    ' the main form exists.
                    psm_Vars.psmSettings.AxeAdd += 1
                    psm_Vars.psmSettings.Save()
                End If
            End If
            ' Server publication runs only when AutoUpdate equals this exact option string and a
            ' working document is open. The public file name is derived from CURR_PLAN_ZAKAZ, the
            ' document name and the "_" separator.
            If newTrass.AutoUpdate = "Обновлять автоматически (при каждом изменении сети)" Then
                ' задан параметр автомоатического обновления данных сети на сервере
                If Not psm_Vars.__WorkDoc Is Nothing Then
                    Dim LocFilename As String = psm_Vars.__WorkDoc.Name
                    Dim FileNamePublic As String = newTrass.SetPublicFile(psm_Vars.CURR_PLAN_ZAKAZ, LocFilename, "_")
                    psm_acad_Global.ObjAcCmd.COMM_PUBLIC_TO_SERVER(newTrass, FileNamePublic, psm_Vars.CURR_PLAN_ZAKAZ, psm_Vars.psmSettings.PROJ_USER, LocFilename, "_")
                End If
            End If
            ' The returned name is the one the Trassa reports through SolutionName after saving.
            RetNewName = newTrass.SolutionName
            Return True
        End Function
    End Class
End Namespace
