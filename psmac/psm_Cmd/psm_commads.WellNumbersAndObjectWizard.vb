' Links well-number and point-label texts on the plan drawing to the axes of designed networks,
' and lists and describes drawing objects for a wizard. Linking is either automatic, matching
' every text on the chosen text's layer to the nearest axis point of the trassas in PrTrasses, or
' manual, where the user picks an axis point and a text in turn. Either way a leader line goes on
' layer _PSM_NUMBER_COLODEC_LINE, extended data ties it to the axis ID and the text handle, and
' the text moves to _PSM_NUMBER_COLODEC_TEXT. Axes are walked with Reset/MoveNext, so enumerator
' position is shared state that each walk must reset first. The wizard methods read the
' Info_Objects list and query selections by layer, type and block name.
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.EditorInput
Imports obmevel.psm_knl
Imports obmevel.psm_knl.psm_Kernel
Imports obmevel.psm_knl.psm_Global
Imports obmevel.psm_knl.psm_Global.psm_Vars
Imports obmevel.psm_knl.psm_function_system
Imports obmevel.psm_knl.psm_User.functions

Namespace psm_Cmd
Partial Public Class psm_commads
    ''' <summary>
    ''' Ввод номера колодца на чертеже (марка или эскиз)
    ''' </summary>
    ''' <remarks></remarks>
    Public Shared Sub COMM_GET_NUM_COLDEC()
        ' The command starts from one user-picked text, or from a newly placed MTEXT if none is
        ' picked. It then either assigns every text of the same layer and type automatically, or
        ' goes to manual linking at LABEL_SELECT_MANUALLY.
        Dim IDOBJ As ObjectId
        Dim idNumColText As ObjectId
        Dim Handle As String = ""
        Dim mess As String = "Укажите текст, содержащий номер колодца, характерной точки, пикета"
        Dim option1 As String = ""
        Dim flag1 As Boolean = False
        Dim ISText As Boolean
        Dim IsMText As Boolean
        Dim flag2 As Boolean = False

        ' When nothing is picked, a new MTEXT is offered. A created text with a handle goes
        ' straight to manual linking; a failed creation exits, and an empty handle is caught by
        ' the check further down.
        If Not acadnet_Primitive_GetUserEnt(Handle, mess, option1, flag1, flag2) Then
            '' предложить добавить объекты номеров колодцев(точек)
            Dim contextFomat As String = "N1^1^"
            ' "N1^1^" is only the prefilled value of the input box. COMM_ADD_MTEXT returns False
            ' when the user cancels the point or leaves the text empty.
            If Not COMM_ADD_MTEXT(contextFomat, IDOBJ) Then
                GoTo LBL_EXIT
            End If
            Dim pt1 As ObjectId = IDOBJ
            acadnet_Primitive_GetByID(pt1, Nothing, Handle, Nothing)
            If Handle <> "" Then GoTo LABEL_SELECT_MANUALLY
        End If

        ISText = False
        IsMText = False
        Dim ChildTypePrimitive As String = ""
        Dim LayerNameSource As String = ""
        Dim NumColSelect As SelectionSet
        Dim MinDistance As Double
        Dim HandleMin As String
        Dim NumTrs As Integer
        Dim NumPrimitive As Integer
        Dim NumberAxeMin As Integer
        Dim NamberTrasseMin As Integer
        Dim NewLine As psm_Kernel.piket
        Dim NewColCaption As String

        ' Here Handle comes from the user's pick; it is empty only if a created MTEXT yielded no
        ' handle.
        If Handle = "" Then GoTo LBL_EXIT
        Dim NumColTEXT As Entity = acadnet_Primitive_GetByHandle(Handle, Nothing, False)
        ' Инфо о номере колодца
        ISText = TypeOf NumColTEXT Is DBText
        IsMText = TypeOf NumColTEXT Is MText
        '' Проверка разрешенных типов
        If Not ISText And Not IsMText Then
            psm_Msg_Box("Выбранный элемент не является однострочным или многострочным текстом.", MsgBoxStyle.OkOnly, "ПС Профиль")
            Exit Sub
        End If
        ' The type name and layer of the picked text become the selection filter, so only texts of
        ' the same kind on the same layer are candidates.
        ChildTypePrimitive = IIf(ISText, "TEXT", "MTEXT")
        LayerNameSource = NumColTEXT.Layer
        NumColSelect = acadnet_primitive_Select(LayerNameSource, ChildTypePrimitive, "", Nothing)
        ' With one candidate or none, no automatic pass is offered and control falls through to
        ' manual linking of the picked text.
        If NumColSelect.Count > 1 Then
            Dim oper As MsgBoxResult = psm_Msg_Box("На чертеже плана имеются " & NumColSelect.Count & " элементов " & ChildTypePrimitive & vbCrLf & "слоя." & LayerNameSource & vbCrLf & "Вы хотите чтобы программа ""ПС Профиль"" попыталась присвоить " & vbCrLf & "эти номера колодцев или точек сетям? ", MsgBoxStyle.YesNo, "ПС Профиль")
            If oper = MsgBoxResult.Yes Then
                Dim Descr As String = ""
                Dim SearchAllTypeDescr As Boolean = True
                Dim SearchAllTrassy As Boolean = True
                ' Both narrowing questions are asked only when an active trassa exists; otherwise
                ' all trassas of all types are searched.
                If Not ActiveTrassa Is Nothing Then
                    Descr = ActiveTrassa.TypeComm
                    If psm_Msg_Box("Искать только для трасс типа" & vbCrLf & Descr & "?", MsgBoxStyle.YesNo, "ПС Профиль") = MsgBoxResult.Yes Then
                        SearchAllTypeDescr = False
                    End If
                    If psm_Msg_Box("Искать только для трассы " & vbCrLf & ActiveTrassa.SolutionName & "?", MsgBoxStyle.YesNo, "ПС Профиль") = MsgBoxResult.Yes Then
                        SearchAllTrassy = False
                    End If
                End If


                Dim NumPrim As Integer
                For NumPrim = 0 To NumColSelect.Count - 1
                    ' MinDistance is reset for each text, so 1000 drawing units is the farthest a
                    ' text may lie from an axis point and still be assigned. The minimum is kept
                    ' across all trassas searched for that text.
                    MinDistance = 1000
                    HandleMin = ""
                    NumberAxeMin = -1 : NamberTrasseMin = -1 : NewColCaption = ""
                    NewLine = Nothing
                    ' Each candidate's handle and entity are fetched by ObjectId, and its centre
                    ' is the point measured against the axes.
                    Dim idPrimitiveNUM As ObjectId = NumColSelect.Item(NumPrim).ObjectId
                    Dim Handle2 As String = ""
                    Dim EntNumText As Entity = acadnet_Primitive_GetByID(idPrimitiveNUM, Nothing, Handle2, Nothing)
                    Dim ptCenterText As psm_Kernel.piket = acadnet_primitive_GetCentr(Handle2)
                    '''' Вычислить коллекцию трасс для этапа поиска
                    Dim TrassesTest As Trasses = Nothing
                    ' The trassa collection is rebuilt for every text; after a Yes to the
                    ' narrowing question it holds only ActiveTrassa.
                    If SearchAllTrassy Then
                        TrassesTest = PrTrasses
                    Else
                        TrassesTest = New Trasses
                        TrassesTest.Add(ActiveTrassa)
                    End If
                    '' цикл по трассам
                    For NumTrs = 0 To TrassesTest.Count - 1
                        If Not TrassesTest(NumTrs) Is Nothing Then
                            ' Only trassas flagged IsNVKTel are searched. With type narrowing,
                            ' their TypeComm must also equal the active trassa's.
                            If TrassesTest(NumTrs).IsNVKTel Then

                                NumPrimitive = 0
                                '' Если надо искать только трассы типа активной
                                Dim bool1 As Boolean = SearchAllTypeDescr
                                If Not SearchAllTypeDescr Then
                                    bool1 = TrassesTest(NumTrs).TypeComm = Descr
                                End If
                                If Not TrassesTest(NumTrs).AXE Is Nothing And bool1 Then
                                    Dim TestPikets As psm_Kernel.piket = TrassesTest(NumTrs).AXE
                                    ' Reset is needed because AXE keeps its position between
                                    ' walks, for example after GetTrassaByPntPlan.
                                    TestPikets.Reset()

                                    While (TestPikets.MoveNext)
                                        ' The walk stops at the first point without a base, so
                                        ' points from there on are never measured.
                                        If TestPikets.Current.base Is Nothing Then Exit While
                                        Dim ptr1 As psm_Kernel.piket = TestPikets.Current
                                        Dim ptr2 As psm_Kernel.piket = TestPikets.Current.base
                                        ' Each point and its base are measured to the text centre,
                                        ' and the nearer of the two counts. Example: l1 = 12 and
                                        ' l2 = 7 at NumPrimitive 3 give L3 = 7 and NumberAxeMin 4,
                                        ' and the leader starts at the base point.
                                        Dim l1 As Double = ptr1.Len(ptCenterText)
                                        Dim l2 As Double = ptr2.Len(ptCenterText)
                                        Dim L3 As Double = Math.Min(l1, l2)
                                        If L3 < MinDistance Then
                                            MinDistance = L3
                                            HandleMin = Handle2
                                            NumberAxeMin = IIf(l2 < l1, NumPrimitive + 1, NumPrimitive)
                                            NamberTrasseMin = NumTrs
                                            NewColCaption = acadnet_prinitive_Get_text_FromEnt(EntNumText)
                                            '
                                            Dim ptNear As Object = IIf(l2 < l1, ptr2, ptr1)
                                            ' ptNear is declared As Object, so x and y are read
                                            ' late-bound. A new piket built from them starts the
                                            ' leader, which ends at the text centre.
                                            NewLine = MakeLine(New psm_Kernel.piket(ptNear.x, ptNear.y, Nothing, Nothing, Nothing, Nothing, "", False), ptCenterText)
                                        End If

                                        ' NumPrimitive counts the points visited in this trassa's
                                        ' walk and is the index later used to find the point to
                                        ' rename.
                                        NumPrimitive += 1

                                    End While
                                    TestPikets = Nothing

                                End If
                            End If
                        End If
                    Next


                    ' A text is linked only when some axis point lay closer than the threshold;
                    ' otherwise it is left untouched.
                    If Not NumberAxeMin = -1 And Not NamberTrasseMin = -1 Then
                        ' The chosen trassa's axis is walked again from the start, and the point
                        ' at position NumberAxeMin takes the text content as its Name. If the
                        ' index lies past the last point, nothing is renamed.
                        Dim AxeTmp As psm_Kernel.piket = TrassesTest.Item(NamberTrasseMin).AXE
                        AxeTmp.Reset()
                        Dim i As Integer = 0

                        While AxeTmp.MoveNext
                            If NumberAxeMin = i Then
                                AxeTmp.Current.Name = NewColCaption
                                Exit While
                            End If
                            i += 1
                        End While

                        Dim idLineNum As String = ""
                        ' The leader line is created first so that its returned handle can carry
                        ' the extended data linking it to the axis ID and the text handle.
                        acadnet_add_Line2(NewLine, 1, idLineNum, False, LineWeight.ByLayer, "_PSM_NUMBER_COLODEC_LINE", "", 1)
                        acadnet_NumCol_SetXdata(idLineNum, AxeTmp.ID, HandleMin)
                        '' покрасить выноску и текст
                        acadnet_primitive_SetLayer(HandleMin, "_PSM_NUMBER_COLODEC_TEXT")
                        AxeTmp = Nothing
                    End If

                Next
            Else
                SelSet_Dispose(NumColSelect)
                GoTo LABEL_SELECT_MANUALLY
            End If
            ' After the automatic pass the command ends without any manual linking.
            SelSet_Dispose(NumColSelect)
            Exit Sub
        End If
        SelSet_Dispose(NumColSelect)

        ' указать номер колодца в ручную
LABEL_SELECT_MANUALLY:

        ' Manual linking: the point must coincide with a main or base point of an axis, as tested
        ' by GetTrassaByPntPlan. The picked or newly created text Handle is joined to that axis.
        Dim ptCol As psm_Kernel.piket = acadnet_GetPoint("Укажите точку на оси сети", "Точка не указана", False)
        If ptCol Is Nothing Then GoTo LBL_EXIT
        Dim TrassaForCol As Trassa = GetTrassaByPntPlan(ptCol)
        If TrassaForCol Is Nothing Then
            psm_Msg_Box("Выбранная точка не лежит на оси проектируемой сети.", MsgBoxStyle.OkOnly, "ПС Профиль")
            Exit Sub
        End If
        Dim idLine As String = ""
        Dim ptNum As psm_Kernel.piket = acadnet_primitive_GetCentr(Handle)
        acadnet_add_Line2(MakeLine(ptCol, ptNum), 1, idLine, False, LineWeight.ByLayer, "_PSM_NUMBER_COLODEC_LINE", "", 1)
        acadnet_NumCol_SetXdata(idLine, TrassaForCol.AXE.ID, Handle)
        '' покрасить выноску и текст
        acadnet_primitive_SetLayer(Handle, "_PSM_NUMBER_COLODEC_TEXT")
        ' Each further round asks for a text and then an axis point. It ends when the user
        ' declines to create a text or gives no point, and the command ends when a point lies off
        ' every axis.
        Do While 1 = 1
            ' далее указание номеров колодцев вручную
            Dim NumHandle As String = GetText_or_Mtext()
            ' An empty handle from GetText_or_Mtext leads to the same offer of a new MTEXT as at
            ' the start.
            If (NumHandle = "") Then
                '' предложить добавить объекты номеров колодцев(точек)
                Dim contextFomat As String = "N1^1^"
                If Not COMM_ADD_MTEXT(contextFomat, idNumColText) Then Exit Do
                Dim pt1 As ObjectId = idNumColText
                acadnet_Primitive_GetByID(pt1, Nothing, NumHandle, Nothing)
                If NumHandle = "" Then Exit Do
            End If

            Dim ptCol2 As psm_Kernel.piket = acadnet_GetPoint("Укажите точку на оси сети", "Точка не указана", False)
            If ptCol2 Is Nothing Then Exit Do
            Dim TrassaForCol2 As Trassa = GetTrassaByPntPlan(ptCol2)
            If TrassaForCol2 Is Nothing Then
                psm_Msg_Box("Выбранная точка не лежит на оси проектируемой сети.", MsgBoxStyle.OkOnly, "ПС Профиль")
                Exit Sub
            End If
            Dim idLine2 As String = ""
            Dim ptNum2 As psm_Kernel.piket = acadnet_primitive_GetCentr(NumHandle)
            acadnet_add_Line2(MakeLine(ptCol2, ptNum2), 1, idLine2, False, LineWeight.ByLayer, "_PSM_NUMBER_COLODEC_LINE", "", 1)
            acadnet_NumCol_SetXdata(idLine2, TrassaForCol2.AXE.ID, NumHandle)
            '' покрасить выноску и текст
            acadnet_primitive_SetLayer(NumHandle, "_PSM_NUMBER_COLODEC_TEXT")
        Loop

LBL_EXIT:
    End Sub
    ''' <summary>
    ''' Вернуть трассу для точки на оси альтбома
    ''' </summary>
    ''' <param name="PntPlan"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared Function GetTrassaByPntPlan(ByVal PntPlan As piket) As Trassa
        ' Returns the first trassa in PrTrasses order whose axis has a main or base point equal in
        ' plan to PntPlan by PntEqual2D, or Nothing. The returned trassa's axis is left positioned
        ' at the matching point, so later walks must Reset it.
        Dim trss As Trasses = PrTrasses
        For i As Integer = 0 To trss.Count - 1
            Dim trs As Trassa = trss(i)
            If trs Is Nothing OrElse trs.AXE Is Nothing Then Continue For
            trs.AXE.Reset()
            While trs.AXE.MoveNext
                '' основных точек
                If trs.AXE.Current.PntEqual2D(PntPlan, 2, 0) Then
                    Return trs
                End If
                '' базисных точек
                If Not trs.AXE.Current.base Is Nothing _
                    AndAlso trs.AXE.Current.base.PntEqual2D(PntPlan, 2, 0) Then
                    Return trs
                End If
            End While
        Next
        trss = Nothing
        Return Nothing
    End Function


    ''' <summary>
    ''' Вернуть трассу для объекта на оси альтбома
    ''' </summary>
    ''' <param name="ObjPlan"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared Function GetTrassaByObjPlan(ByVal ObjPlan As Polyline, ByVal H As String) As Trassa
        ' ObjPlan is only checked for being present and not disposed. The match itself compares H
        ' with each axis ID and returns the first trassa that is equal.
        If ObjPlan Is Nothing Then
            Return Nothing
        End If

        If ObjPlan.IsDisposed Then
            Return Nothing
        End If

        For Each trs As Trassa In PrTrasses
            If trs Is Nothing OrElse trs.AXE Is Nothing Then Continue For
            If trs.AXE.ID = H Then
                Return trs
            End If
        Next
        Return Nothing
    End Function
    ''' <summary>
    ''' Запрашивает точку для вставки многострочного объекта 
    ''' </summary>
    ''' <param name="ContextFormat">Формат MTEXT</param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared Function COMM_ADD_MTEXT(ByRef ContextFormat As String, ByRef idObj As ObjectId) As Boolean
        ' Cancelling the point returns False before any dialog and leaves idObj and ContextFormat
        ' unchanged.
        Dim ptIns As psm_Kernel.piket = acadnet_GetPoint("Укажите точку размещения для многострочного текста", "", False)
        If ptIns Is Nothing Then Return False

        ' InputBox returns an empty string on Cancel, so Cancel and an empty entry both return
        ' False without creating anything.
        Dim NewContextFormat As String = InputBox("Введите содержимое многострочного текста в формате." & vbCrLf & "Пример: N12^a^", "ПС Профиль", ContextFormat)
        Dim height As Double = 1.5
        If NewContextFormat = "" Then
            Return False
        End If
        ' The entry is written back through ByRef so the caller can prefill the next prompt with
        ' it.
        ContextFormat = NewContextFormat
        Dim MIEnt As Entity = acadnet_Create_Mtext(ptIns, NewContextFormat, height, 0, "0.6")
        Dim stHandle As String = ""
        ' idObj receives the new entity's ObjectId, which callers turn into a handle.
        idObj = acadnet_add_entity(MIEnt, stHandle, "")
        Return True
    End Function
    ''' <summary>
    ''' Функция покажет пользователю детально объект и попросит ввести описание, которое он сам решит.
    ''' </summary>
    ''' <remarks></remarks>
    Public Shared Sub COMM_WIZARD_GET_OBJECT_EDESCRIPTION()
        ' Repeats until the selection call returns a nonzero code, and hands each picked entity to
        ' acadnet_primitive_description_add.
        Dim handle As String = ""
        Dim IDOBJ As ObjectId
        Dim ResultObj As Integer ' Код возврата функции acadnet_Primitive_UserSelectObjID

        Do While 1 = 1
            handle = ""
            ResultObj = acadnet_Primitive_UserSelectObjID("Укажите элемент на чертеже", IDOBJ, handle)
            If ResultObj <> 0 Then
                Exit Do
            End If
            acadnet_primitive_description_add(acadnet_Primitive_GetByHandle(handle, Nothing, False))
        Loop
    End Sub


    ''' <summary>
    ''' GRID
    ''' </summary>
    ''' <param name="GRID"></param>
    ''' <remarks></remarks>
    Public Shared Sub COMM_WIZARD_FILL_TABLE_DATA(ByRef GRID As Object)
        ' GRID is late-bound and only needs Rows.Clear and Rows.Add. It gets one row per
        ' Info_Objects entry, in list order.
        GRID.Rows.Clear()
        Dim SelSet1 As SelectionSet
        Dim lenAllChildItems As Integer
        For i As Integer = 0 To Info_Objects.Count - 1
            Dim Inf As Info_primitive = Info_Objects(i)
            SelSet1 = acadnet_primitive_Select(Inf.NameSloy, Inf.TypeObj, Inf.NameBlock, Nothing)
            ' A missing selection shows a message. For non-INSERT entries it stops filling the
            ' table, while block entries go on with a count of zero.
            If SelSet1 Is Nothing Then
                psm_Msg_Box("Программа AutoCAD не смогла предоставить набор элементов по критериям отбора:" & vbCrLf & "- слой:  " & Inf.NameSloy & vbCrLf & "- тип элемента:  " & Inf.TypeObj & vbCrLf & "- имя блока:  " & Inf.NameBlock & vbCrLf & vbCrLf & "Перенесите элементы в другой слой." & vbCrLf & "Для блоков возможно нужно выделить только чаcть имени", MsgBoxStyle.OkOnly, "ПС Профиль")
                If Inf.TypeObj <> "INSERT" Then Exit For
            End If
            lenAllChildItems = 0
            ' The Try keeps a missing selection set from aborting the fill; the count then stays
            ' 0.
            Try
                lenAllChildItems = SelSet1.Count
            Catch ex As Exception
            End Try
            ' Attribute names are joined with "; ", and the END_STRING marker strips the trailing
            ' separator. Example: attributes A and B give "A; B; END_STRING", then "A; B". A block
            ' without attributes shows "нет атрибутов".
            Dim AttrText As String = "(только для блока); "
            If Inf.TypeObj = "INSERT" Then
                AttrText = "нет атрибутов; "
                Dim idAttr As Integer
                For idAttr = 0 To Inf.BlockAttr.Count - 1
                    If idAttr = 0 Then AttrText = ""
                    AttrText &= Inf.BlockAttr.Item(idAttr) & "; "
                Next
            End If
            AttrText &= "END_STRING"
            AttrText = AttrText.Replace("; END_STRING", "")
            ' Each row holds a checked flag, the type, the layer, the block name in two columns,
            ' the attribute text and the selection count as text.
            GRID.Rows.Add(True, Inf.TypeObj, Inf.NameSloy, Inf.NameBlock, Inf.NameBlock, AttrText, lenAllChildItems.ToString)
            Inf = Nothing
        Next
    End Sub
    ''' <summary>
    ''' по объекту index получить GRID
    ''' </summary>
    ''' <param name="index"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared Function COMM_WIZARD_GET_COUNT(ByVal index As Integer, ByVal SubNameBlock As String) As Integer
        ' Counts INSERTs on the entry's layer whose block name contains SubNameBlock, using the
        ' filter "*" & SubNameBlock & "*"; for example, "KOL" gives "*KOL*". Non-INSERT entries, a
        ' bad index or a failed selection all return 0.
        Dim lenAllChildItems As Integer
        Try

            Dim Inf As Info_primitive = Info_Objects.Item(index)
            If Inf.TypeObj = "INSERT" Then
                Dim SelSet1 As SelectionSet = acadnet_primitive_Select(Inf.NameSloy, Inf.TypeObj, "*" & SubNameBlock & "*", Nothing)
                Try
                    lenAllChildItems = SelSet1.Count
                Catch ex As Exception
                    lenAllChildItems = 0
                End Try
            Else
                lenAllChildItems = 0
            End If
        Catch ex As Exception
            lenAllChildItems = 0
        End Try
        Return lenAllChildItems
    End Function
End Class
End Namespace
