' Loads picket points and ground-surface elements from AutoCAD drawing layers into the plugin's
' shared collections, and lets the user add surface elements interactively. The picket loader
' splits a comma-separated layer list and checks which entity kinds each layer may hold. It
' selects the matching entities per type and appends each one's centre to the caller's buffer.
' Surface elements come from user-picked points or polylines, are tagged with XData, added to
' Poverhs and shown in the main form's tree; the reload command rebuilds that collection and tree
' from polylines on one layer. Smaller helpers parse the text height, find the assembly folder,
' rename a layer, resolve hex handles and record usage statistics.
Imports obmevel
Imports obmevel.psm_knl.psm_Kernel
Imports obmevel.psm_knl.psm_Global
Imports obmevel.psm_knl.psm_function_system
Imports Autodesk.AutoCAD.ApplicationServices
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.EditorInput
Imports obmevel.psm_knl

Namespace psm_Cmd

    Partial Public Class psm_commads

        ''' <summary>
        ''' Loads entities for every non-blank layer name in the comma-separated list, one
        ''' acadnet_piket_Load_Params call per allowed layer and type pair, so the same buffer
        ''' accumulates results across layers and types.
        ''' </summary>
        Public Shared Sub acadnet_piket_multi_load(ByRef BufferPik As arrPikets, sSloysParamSettings As String, asRed As Boolean)
            Dim aSLOYS As String() = sSloysParamSettings.Split(","c)
            If (aSLOYS Is Nothing) = False Then
                For i = 0 To aSLOYS.Length - 1
                    If Trim(aSLOYS(i)) <> "" Then
                        Dim resType = False
                        ' resType is True when wsacadTypes is Nothing or only whitespace, in which
                        ' case the layer is skipped entirely; loading happens only when a type
                        ' list is configured.
                        If (psmSettings.wsacadTypes Is Nothing) = False Then resType = psmSettings.wsacadTypes.Trim.Length = 0 Else resType = True
                        If resType = False Then
                            ' Index order matters: 0 circle, 1 arc, 2 ellipse, 3 point, 4
                            ' polyline, matching the checks inside the loop below.
                            Dim flagsLoad As Boolean() =
            New Boolean() {acad_function_net.isLoadSloy(aSLOYS(i), psmSettings.SL_Circle),
            acad_function_net.isLoadSloy(aSLOYS(i), psmSettings.SL_Arc),
            acad_function_net.isLoadSloy(aSLOYS(i), psmSettings.SL_Ellipce),
            acad_function_net.isLoadSloy(aSLOYS(i), psmSettings.SL_Point),
            acad_function_net.isLoadSloy(aSLOYS(i), psmSettings.SL_Poly)}
                            ' wsacadTypes is a semicolon-separated list of Russian type names
                            ' compared exactly, without trimming, so "Круг; Дуга" leaves " Дуга"
                            ' unmatched and arcs are not loaded.
                            Dim aSettings As String() = psmSettings.wsacadTypes.Split(CChar(";"))
                            For k As Integer = 0 To aSettings.Length - 1
                                CurrTypeObjLoad = "окружность"
                                If flagsLoad(0) And (aSettings(k) = "Круг") Then acadnet_piket_Load_Params(BufferPik, "CIRCLE", aSLOYS(i), asRed)

                                CurrTypeObjLoad = "дуга"
                                If flagsLoad(1) And (aSettings(k) = "Дуга") Then acadnet_piket_Load_Params(BufferPik, "ARC", aSLOYS(i), asRed)

                                CurrTypeObjLoad = "эллипс"
                                If flagsLoad(2) And (aSettings(k) = "Эллипс") Then acadnet_piket_Load_Params(BufferPik, "ELLIPSE", aSLOYS(i), asRed)

                                CurrTypeObjLoad = "точка"
                                If flagsLoad(3) And (aSettings(k) = "Точка") Then acadnet_piket_Load_Params(BufferPik, "POINT", aSLOYS(i), asRed)

                                CurrTypeObjLoad = "ломаная"
                                If flagsLoad(4) And (aSettings(k) = "Поли") Then acadnet_piket_Load_Params(BufferPik, "LWPOLYLINE", aSLOYS(i), asRed)
                            Next
                        End If
                    End If
                Next
            End If
        End Sub
        ''' <summary>
        ''' Selects entities of one DXF type on the given layers and appends each entity's centre
        ''' point to ret, skipping entities for which no centre is returned.
        ''' </summary>
        Public Shared Sub acadnet_piket_Load_Params(ByRef ret As arrPikets, TypeObj As String, asloys As String, forRedObj As Boolean)
            Dim SelSet = acad_function_net.acadnet_primitive_Select(asloys, TypeObj, "", Nothing)
            Dim doc = acad_function_net.acadnet_document_Get()
            If (SelSet Is Nothing) = False Then
                ' Progress is reported every 1000th entity for selections above 1000, otherwise
                ' every 100th; for 2500 entities the progress call runs at 0, 1000 and 2000.
                Dim istep As Integer = CInt(IIf(SelSet.Count > 1000, 1000, 100))

                For j = 0 To SelSet.Count - 1
                    If j Mod istep = 0 Then prog_load.OutCurrent_(j, SelSet.Count)
                    Dim pik = acad_function_net.acadnet_primitive_GetCentr_ByID(SelSet.Item(j).ObjectId)
                    If (pik Is Nothing) = False Then ret.Add(pik)
                Next
            End If
            ' Dispose is called after the Nothing check, so it also runs when the selection came
            ' back empty.
            acad_function_net.SelSet_Dispose(SelSet)

        End Sub


        ''' <summary>
        ''' Returns the configured text height, falling back to 0.25 whenever the setting cannot be
        ''' parsed.
        ''' </summary>
        Public Shared Function Get_acad_txtH() As Double
            Try
                Dim uzeline As String = Globalization.CultureInfo.CurrentCulture.NumberFormat.NumberDecimalSeparator
                ' Both comma and dot are replaced by the current culture's decimal separator
                ' before CDbl, so "0,5" and "0.5" both parse as one half regardless of regional
                ' settings.
                Return CDbl(psmSettings.acadHtxt.Replace(",", uzeline).Replace(".", uzeline))
            Catch ex As Exception
                Return 0.25
            End Try

        End Function
        ''' <summary>
        ''' Returns the folder of the running assembly without a trailing backslash, for example a
        ''' location ending in "\lib\app.dll" yields the path ending in "\lib"; it relies on the
        ''' location containing a backslash.
        ''' </summary>
        Public Shared Function _sys_GetAppPath() As String
            Dim APath As String = System.Reflection.Assembly.GetExecutingAssembly.Location
            Dim Lng As Long = APath.Length - 1
            Do While APath.Substring(CInt(Lng), 1) <> "\"
                Lng -= 1
            Loop
            APath = APath.Substring(0, CInt(Lng))
            Return APath
        End Function


        ''' <summary>
        ''' Renames the layer named after the active trassa's SolutionName to NewName; it returns
        ''' True only when the layer rename succeeds. An empty new name, or one equal to the current
        ''' name ignoring case and surrounding spaces, returns False with no message.
        ''' </summary>
        Public Shared Function COMM_TRASSA_RENAME(oldName As String, NewName As String) As Boolean
            If ActiveTrassa Is Nothing Then Return False
            With ActiveTrassa
                If NewName <> "" Then
                    If NewName.Trim.ToUpper <> (.SolutionName.ToUpper.Trim) Then
                        If acad_function_net.acadnet_Layer_Rename(.SolutionName, NewName) Then
                            Return True
                        Else
                            psm_Msg_Box("Не могу переименовать слой AutoCAD.", MsgBoxStyle.OkOnly, "ПС Профиль")
                        End If
                    End If
                End If
            End With
            Return False
        End Function


        ''' <summary>
        ''' Asks the user to pick a closed outline polyline and returns its coordinates as a piket,
        ''' or Nothing when nothing is picked, the polyline is already registered as a
        ''' characteristic object, its area is zero or loading throws.
        ''' </summary>
        Public Shared Function COMM_ADD_KONTUR_OBJ(sMsg As String) As piket
            Dim axe__ As Polyline
            Dim o As New ObjectId
            Dim strHh As String = ""
            axe__ = COMM_SET_LWPOLYLINE("Укажите на полилинию, описывающую контур " & sMsg, strHh, o)
            If axe__ Is Nothing Then
                Return Nothing
            End If

            Dim Entype As Integer = 0
            If acad_function_net.acadnet_Primitive_IsAnyObjAsPolyLine(axe__.ObjectId, Entype) Then
                MsgBox("Выбранный вами элемент уже определен ПС ""Профиль""," & vbCrLf & "как характерный объект.")
                Return Nothing
            End If

            If axe__.Area = 0 Then
                psm_Msg_Box("Площадь контура = 0.", MsgBoxStyle.OkOnly, "ПС Профиль")
                Return Nothing
            End If

            ' The picked polyline is moved to the surface-elements layer before its coordinates
            ' are read.
            If axe__ IsNot Nothing Then acad_function_net.acadnet_primitive_SetLayer(strHh, psmSettings.wsPoverh) Else Return Nothing

            Try
                Dim iError As Integer = 0
                Return acad_function_net.acad_Primitive_Load_CoordPolyLine2D(strHh, 0.1, iError, True, False, False, False, False)
            Catch ex As Exception
                Return Nothing
            End Try

        End Function


        ''' <summary>
        ''' Converts a hexadecimal handle string to an ObjectId, for example "2A3" becomes handle
        ''' 675. An empty string or any failure (bad hex, unknown handle, erased object) returns a
        ''' default ObjectId.
        ''' </summary>
        Public Shared Function acadnet_Primitive_GetIDByHandle(H As String) As ObjectId
            If H <> "" Then
                Dim doc As Document = Nothing
                doc = acad_function_net.acadnet_document_Get()
                If (doc Is Nothing) = False Then
                    Dim db As Database = doc.Database
                    ' The document lock lets the transaction open objects when this is called from
                    ' a modeless form rather than from inside a command.
                    Using docLock As DocumentLock = doc.LockDocument()
                        Using Trans = db.TransactionManager.StartTransaction()
                            Try
                                Dim _lng = Convert.ToInt64(H, 16)
                                Dim _handle As New Handle(_lng)
                                Dim ObjID As ObjectId = db.GetObjectId(False, _handle, 0)
                                ' Opening the object for read confirms the handle resolves to a
                                ' live object; returning here leaves the transaction without a
                                ' commit, which the Using block disposes.
                                Return Trans.GetObject(ObjID, OpenMode.ForRead).ObjectId
                            Catch ex As Exception
                            End Try
                            Trans.Commit()
                        End Using
                    End Using
                End If

            End If
            Return Nothing
        End Function


        ''' <summary>
        ''' Creates or edits a ground-surface element. Codes 0, 1 and 3 produce a line element
        ''' (fence, surface boundary, rail); every other code produces an outline, with 4 meaning a
        ''' pit and anything else a building. Returns True once an element has been registered.
        ''' </summary>
        Public Shared Function COMM_ADD_POVERH(CodeObj As Integer, EditElemPov As Boolean) As Boolean
            Dim idEditElem As ObjectId
            Dim curPov As ObjPoverh = Nothing
            If CodeObj = 0 Or CodeObj = 1 Or CodeObj = 3 Then     'забор, дорога      
                Dim axe__ As piket = Nothing
                Dim sPov As String
                If EditElemPov Then
                    Dim ent As Entity = Nothing
                    Dim strHL As String = ""
                    acad_function_net.acadnet_Primitive_GetUserEnt(strHL, "Укажите элемент поверхности",
                                             "Элемент не указан", False,
                                             False)
                    Dim hh As String = ""
                    ent = Acad_Function_net.acadnet_Primitive_GetByHandle(strHL, New ObjectId, False)
                    idEditElem = acadnet_Primitive_GetIDByHandle(strHL)
                    ' In edit mode the picked entity must carry "ПОВ. ОБ." XData whose second
                    ' carriage-return-separated line, after removing "[1]", reads "Граница
                    ' поверхностей"; a blank value or a too-short value (caught as an exception)
                    ' rejects the pick.
                    acad_function_net.COMM_SERVICE_GET_XDATA("ПОВ. ОБ.", idEditElem, hh, False, 1)

                    Try
                        If hh IsNot Nothing Then
                            If hh.Trim <> "" Then
                                If hh.Split(vbCr)(1).Replace("[1]", "").Trim = "Граница поверхностей" Then
                                Else
                                    psm_Msg_Box("Выбранный элемент не является границей поверхностей",
                                                MsgBoxStyle.OkOnly, "ПС Профиль")
                                    Return False
                                End If
                            Else
                                psm_Msg_Box("Выбранный элемент не является границей поверхностей",
                                            MsgBoxStyle.OkOnly, "ПС Профиль")
                                Return False
                            End If
                        End If
                    Catch ex As Exception
                        psm_Msg_Box("Выбранный элемент не является границей поверхностей",
                                    MsgBoxStyle.OkOnly, "ПС Профиль")
                        Return False
                    End Try


                    Call acad_function_net.acadnet_primitive_LOAD_2D_POINTS_PL(DirectCast(ent, Polyline), 0, 0, axe__, False)
                    axe__.ID = strHL
                Else
                    ' Without edit mode the user supplies two points; p1 becomes the element's
                    ' point list, p2 is appended, and a two-vertex polyline is drawn on the
                    ' surface layer with its handle stored as the ID.
                    Dim p1 = acad_function_net.acadnet_GetPoint("Укажите положение(x;y) 1 точки", "Точка не указана.", True)
                    If p1 Is Nothing Then Return False
                    Dim p2 = acad_function_net.acadnet_GetPoint("Укажите положение(x;y) 2 точки", "Точка не указана.", True)
                    If p2 Is Nothing Then Return False
                    axe__ = p1
                    axe__.Add(p2)
                    Dim ID As String = acad_function_net.acadnet_add_polyLine2d(axe__, False, False, "", psmSettings.wsPoverh, 0, 1, 0, 0)
                    axe__.ID = ID
                End If

                ' Code 0 gives "Забор", codes 1 and 3 give "Граница поверхностей", and code 3 is
                ' then overridden to the rail name.
                sPov = IIf(CodeObj = 0, "Забор", "Граница поверхностей")
                If CodeObj = 3 Then sPov = "рельса ж/д путей"

                If EditElemPov Then
                    ' Editing reuses the already registered element found by the picked entity's
                    ' handle instead of creating a new one.
                    curPov = Poverhs.FindById(axe__.ID)
                Else
                    curPov = New ObjPoverh(axe__, sPov, Nothing, "")
                End If
            Else
                Dim axe__ As piket = COMM_ADD_KONTUR_OBJ(IIf(CodeObj = 4, "котлована", "стен здания"))
                ' When no outline is picked, the fallback inserts elements along a trassa, using
                ' the active one or asking for an axis.
                If axe__ Is Nothing Then
                    Dim Trx As Trassa = ActiveTrassa
                    If Trx Is Nothing Then Trx = COMM_GET_AXE_TRASSA()
                    If Trx Is Nothing Then Return False

10:                 Dim ret As String = ""

                    ' Each pass inserts one outline, loads its coordinates, writes XData and
                    ' registers it, then jumps back to label 10; the loop ends, returning False,
                    ' only when the insert yields no handle or the coordinates fail to load.
                    COMM_PLAN_INSERT_FUTLAR(Trx, True, ret, "")
                    If ret = "" Then Return False

                    Dim db As Database = acad_function_net.acadnet_document_GetDatabase()

                    acad_function_net.acadnet_Primitive_GetByHandle(ret, db)

                    Dim IsEror As Integer = 0
                    axe__ = acad_function_net.acad_Primitive_Load_CoordPolyLine2D(ret, 0.1, IsEror, True, False, False, False, False)
                    If axe__ Is Nothing Then Return False
                    axe__.ID = ret
                    Dim curType As String = IIf(CodeObj = 4, "Котлован", "Здание")
                    curPov = New ObjPoverh(axe__, curType, Nothing, "")
                    acad_function_net.acadnet_Poverh_SetXData(curPov)
                    Poverhs.Add(curPov)
                    GoTo 10
                End If


                Dim curTypeEl = IIf(CodeObj = 4, "Котлован", "Здание")
                curPov = New ObjPoverh(axe__, curTypeEl, Nothing, "Котлован")

            End If

            If curPov Is Nothing Then Return False

            ' Only surface boundaries open the data dialog; LastEditPov is set before it and is
            ' the object whose XData is written afterwards. In edit mode the element is already in
            ' Poverhs, so it is only recoloured instead of being added again.
            If curPov.Name = "Граница поверхностей" Then
                LastEditPov = curPov
                Dim fm As New FrmPovData
                fm.ShowDialog()
                fm.Dispose()
                acad_function_net.acadnet_Poverh_SetXData(LastEditPov)
                If Not EditElemPov Then Poverhs.Add(LastEditPov)
                If EditElemPov Then acad_function_net.acadnet_Primitive_SetColorByID(idEditElem, 7)
            Else
                acad_function_net.acadnet_Poverh_SetXData(curPov)
                Poverhs.Add(curPov)
            End If

            ' Tree nodes are added only for new elements, keyed by the polyline handle so they can
            ' be looked up by ID later.
            If Not (Fmain_ Is Nothing) AndAlso Not EditElemPov Then
                Dim ci As TreeNode = CType(Fmain_.Forms_CreateOrGetRoot("POV", "Элементы на поверхности земли", "pov.bmp").Nodes.Add(curPov.AXE.ID, curPov.Name & "  [id=" & curPov.AXE.ID & "]"), TreeNode)
                psm_User.functions.SetNodeImage(ci, "")
                Fmain_.ME_REFRESH()
            End If

            MsgStart = True
            Return True
        End Function
        ''' <summary>
        ''' Rebuilds surface elements from all lightweight polylines on the layer, appending to the
        ''' passed collection rather than clearing it, then refreshes the main form's tree when the
        ''' form exists.
        ''' </summary>
        Public Shared Sub COMM_RELOAD_POVERHS(ByRef Poverhs As ObjPoverhs, sloy As String)
            Dim SelSet = acad_function_net.acadnet_primitive_Select(sloy, "LWPOLYLINE", "", Nothing)
            If (SelSet Is Nothing) = False Then
                CurrTypeObjLoad = "эл. на поверхности"
                For i = 0 To SelSet.Count - 1
                    Try
                        ' Progress is shown every 100th polyline when more than 200 are selected,
                        ' otherwise every 10th; the Try keeps a progress failure from stopping the
                        ' load.
                        Dim istep As Integer = CInt(IIf(SelSet.Count > 200, 100, 10))
                        If i Mod istep = 0 Then prog_load.OutCurrent_(i, SelSet.Count)
                    Catch ex As Exception
                    End Try
                    Dim Elem As New ObjPoverh
                    Dim ErrorLoad As Integer = 0
                    Dim ID As String = ""
                    acad_function_net.acadnet_Primitive_GetByID(SelSet(i).ObjectId, Nothing, ID, Nothing)
                    ' A polyline becomes an element only if its coordinates load and its surface
                    ' XData is read successfully; other polylines on the layer are ignored.
                    Elem.AXE = acad_function_net.acad_Primitive_Load_CoordPolyLine2D(ID, 0.01, ErrorLoad, False, False, False, False, False)
                    If Elem.AXE Is Nothing = False Then
                        If acad_function_net.acad_Poverh_GetXData(Elem, "") Then Poverhs.Add(Elem)
                    End If
                Next

                If (Fmain_ Is Nothing) = False Then

                    With Fmain_
                        .Lst_Comms_Add("________________________________")
                        With .Forms_CreateOrGetRoot("POV", "Элементы на поверхности земли", "pov.bmp")
                            ' The tree root is cleared and refilled from the whole collection, so
                            ' elements added before this call also reappear.
                            .Nodes.Clear()
                            For i = 0 To Poverhs.Count - 1
                                Dim sImage As String = "pov_Zabor.bmp"
                                ' Icons are chosen by name substring with later checks overriding
                                ' earlier ones, so a name containing both "Здание" and "Опора"
                                ' gets Opora.bmp; names matching nothing keep the fence icon.
                                If Str_FindSubStr(Poverhs.Item(i).Name, "Граница поверхности", True, 0) Or
                        Str_FindSubStr(Poverhs.Item(i).Name, "Граница поверхностей", True, 0) Then sImage = "pov_dor.bmp"
                                If Str_FindSubStr(Poverhs.Item(i).Name, "Здание", True, 0) Then sImage = "pov_home.bmp"
                                If Str_FindSubStr(Poverhs.Item(i).Name, "Котлован", True, 0) Then sImage = "pov_kotlovan.bmp"
                                If Str_FindSubStr(Poverhs.Item(i).Name, "рельс", True, 0) Then sImage = "pov_relsa.bmp"
                                If Str_FindSubStr(Poverhs.Item(i).Name, "Опора", True, 0) Then sImage = "Opora.bmp"
                                With .Nodes.Add(Poverhs.Item(i).AXE.ID, Poverhs.Item(i).Name, sImage, sImage)
                                    ' The node tag holds the polyline handle, the same value used
                                    ' as the node key.
                                    .Tag = Poverhs.Item(i).AXE.ID
                                End With
                            Next
                        End With
                        .Lst_Comms_Add("Загружено: " & Poverhs.Count & " элементов на поверхности")
                        .ME_REFRESH()
                    End With
                End If
            End If

        End Sub

        Public Shared Sub QUERY_ADD_LIC()

        End Sub
        ''' <summary>
        ''' Records the given event code in the usage statistics and saves them; any exception is
        ''' swallowed so a statistics failure never interrupts the calling command.
        ''' </summary>
        Public Shared Sub COMM_STATISTIC_ADD(code As Integer)
            Try
                QUERY_ADD_LIC()

                uStat.SetEveDay()
                uStat.GetLastDay.AddEve(code)
                uStat.Save()
            Catch ex As Exception

            End Try
        End Sub

    End Class

End Namespace
