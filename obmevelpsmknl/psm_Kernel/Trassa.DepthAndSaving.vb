Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.EditorInput
Imports obmevel.psm_acad_pc.psm_AutoCAD
Imports System.Collections.Generic

Imports System.Security.Permissions
Imports obmevel.psm_atm
Imports obmevel.psm_knl.psm_u_data
Imports obmevel.psm_knl.psm_mat_functions
Imports System.Runtime.InteropServices
Imports obmevel.psm_knl.psm_Global

Namespace psm_Kernel

    Partial Public Class Trassa
        Inherits sys_filter_propertyBase

#Region "Paket Inform"

        Public Function IsNVKTel() As Boolean
            IsNVKTel = TypeComm = "Водопровод" Or _
                TypeComm = "Бытовая канализация" Or _
                TypeComm = "Напорная канализация" Or _
                TypeComm = "Дождевая канализация" Or _
                TypeComm = "Дренаж" Or _
                TypeComm = "Телефонная канализация" Or _
                TypeComm = "Кабельная канализация"
        End Function

        Public Function isNVK() As Boolean
            isNVK = TypeComm = "Водопровод" Or _
            TypeComm = "Напорная канализация" Or _
            TypeComm = "Бытовая канализация" Or _
            TypeComm = "Дождевая канализация" Or _
            TypeComm = "Дренаж"
        End Function

        ''' <summary>
        ''' Краная точка по поверхности грунта
        ''' </summary>
        Public Function GetRedH_ByXpos(ByVal X As Double) As piket
            ' Walks the axis segments from a reset shared cursor and returns the first red ground
            ' point that any segment's red profile lines give at X. X is used as given and is not
            ' scaled by ms.x. Nothing is returned when no line matches or when a step throws.
            With Me.AXE
                .Reset()
                While .MoveNext
                    Try
                        If .Current.RedProfLines IsNot Nothing Then
                            For i = 0 To .Current.RedProfLines.Count - 1
                                Dim redZem As piket = .Current.RedProfLines(i).pGetCurrentH(X, False)
                                If redZem IsNot Nothing Then Return redZem
                            Next
                        End If
                    Catch ex As Exception
                        Return Nothing
                    End Try
                End While
            End With
            Return Nothing
        End Function

        ''' <summary>
        ''' Like GetRedH_ByXpos, but keeps every hit from every segment in cursor order. No hit
        ''' gives an empty list, while a thrown step gives Nothing, so callers must handle both.
        ''' </summary>
        Public Function GetRedsH_ByXpos(ByVal X As Double) As List(Of piket)
            Dim XX As New List(Of piket)
            Dim msX As Double = ms.x
            With Me.AXE
                .Reset()
                While .MoveNext
                    Try
                        If .Current.RedProfLines IsNot Nothing Then
                            For i = 0 To .Current.RedProfLines.Count - 1
                                Dim redZem As piket = .Current.RedProfLines(i).pGetCurrentH(X, False)
                                If redZem IsNot Nothing Then XX.Add(redZem)
                            Next
                        End If
                    Catch ex As Exception
                        Return Nothing
                    End Try
                End While
            End With
            Return XX
        End Function

        ''' <summary>
        ''' Counts the pipes whose Selected flag is set. The result is 0 for an empty route.
        ''' </summary>
        Function getSelTrbCount() As Integer
            getSelTrbCount = 0
            For i = 0 To Me.Trubs.Count - 1
                If Me.Trubs(i).Selected Then getSelTrbCount += 1
            Next
        End Function

        ''' <summary>
        ''' Copies only the plan x and y of each axis vertex into new points. The loop does not test
        ''' MoveNext's result and ends only when a step throws.
        ''' </summary>
        Private Function GetAxePlanCoord() As arrPikets
            GetAxePlanCoord = New arrPikets
            Me.AXE.Reset()
            While True
                Try
                    Me.AXE.MoveNext()
                    GetAxePlanCoord.Add(New piket(AXE.Current.x, AXE.Current.y, Nothing, Nothing, Nothing, Nothing, ""))
                Catch ex As Exception
                    Exit While
                End Try
            End While
        End Function

        ''' <summary>
        ''' The route counts as visible when the drawing layer named after SolutionName is visible.
        ''' </summary>
        Public Function IsVisibleAxe() As Boolean
            Return ObjAcfNet.acadnet_Layer_isVisible(Me.SolutionName)
        End Function

        ''' <summary>
        ''' Созданиние пикетов вставок!!!
        ''' и заложения коммуникаций
        ''' </summary>
        ''' <param name="SelCount">Количество выделенных</param>
        ''' <param name="ind">Индексы выделенных труб idex(0) и index(1)</param>
        ''' <param name="vZal">заложение конкретной трубы</param>
        Public Sub SET_ZLOJENIE(ByVal SelCount As Integer, ByVal ind() As Integer, ByVal vZal As Double)
            ' With one selected pipe the range collapses to ind(0)..ind(0), so ind must always
            ' have at least two elements.
            If SelCount = 1 Then ind(1) = ind(0)

            ' Puts the route into the property grid before its heights change.
            If Fmain_ IsNot Nothing Then Fmain_.PropObj.SelectedObject = Me

            ' The range ind(0)..ind(1) is inclusive. Each pipe runs in its own Try, so one failing
            ' pipe does not stop the rest.
            For i = ind(0) To ind(1)
                With Trubs
                    Try
                        ' vRdcZal shifts the set height by the pipe radius according to Type_Otm.
                        ' For "лоток" or "низ" the radius is added, for "верх" it is subtracted,
                        ' and any other value adds nothing. Example: ground 100, vZal -2, radius
                        ' 0.3, "низ" gives 100 - 2 + 0.3 = 98.3.
                        Dim DPipe As Double = .Item(i).GetProjectRadius()
                        Dim vRdcZal As Double = 0 'Радиус для корректировки заложения
                        If Type_Otm = "лоток" Or Type_Otm = "низ" Then
                            vRdcZal = DPipe
                        ElseIf Type_Otm = "верх" Then
                            vRdcZal = -DPipe
                        End If

                        Dim redZem As piket = Nothing 'Красная точка по пр. земли 
                        Dim redZemWITHRad As piket = Nothing 'Красная точка по пр. земли с поправкой на заложение и радиус трубы

                        Dim PS As piket = Nothing 'Текущая точка пр. земли
                        Dim PS2 As piket = Nothing 'Текущая точка пр. земли с поправкой на заложение и радиус трубы

                        '1.Получение  точек земли
                        Dim CurrRelLine = RelefLines
                        Dim msX As Double = ms.x

                        ' The pipe's start and end chainages are scaled by ms.x into the profile's
                        ' x units, which GetRedZemPiket and the relief line both expect.
                        Dim thX As Double = .Item(i).AXE.x * msX 'Текущий X точки оси
                        Dim thX_NEXT As Double = .Item(i).AXE.base.x * msX 'Текущий X точки оси

                        ' Red ground is looked up at the pipe start and end. If the end misses, it
                        ' is retried 0.001 before the rounded end, so a point lying on a line's
                        ' far end is still found.
                        redZem = Me.GetRedZemPiket(thX)
                        redZemWITHRad = Me.GetRedZemPiket(thX_NEXT)

                        If redZemWITHRad Is Nothing Then redZemWITHRad = Me.GetRedZemPiket(Math.Round(thX_NEXT, 3) - 0.001)
                        ' The first relief line gives the black ground at the same two positions,
                        ' with the same retry at the end.
                        PS = CurrRelLine.item(0).pGetCurrentH(thX, False)
                        PS2 = CurrRelLine.item(0).pGetCurrentH(Math.Round(thX_NEXT, 3), False)
                        If PS2 Is Nothing Then PS2 = CurrRelLine.item(0).pGetCurrentH(Math.Round(thX_NEXT, 3) - 0.001, False)

                        ' Red ground, when found, takes the place of the black ground. If both are
                        ' missing, reading PS.H1 throws and the error message for this pipe is
                        ' shown.
                        If redZem IsNot Nothing Then PS = redZem
                        If redZemWITHRad IsNot Nothing Then PS2 = redZemWITHRad

                        'Lв
                        If psm_User.functions.CanEditPrev(.Item(i)) And Not .Item(i).isLock Then .Item(i).AXE.H1.H = PS.H1.H + vZal + vRdcZal
                        'Lн
                        If psm_User.functions.CanEditNext(.Item(i)) And Not .Item(i).isLock Then .Item(i).AXE.base.H1.H = PS2.H1.H + vZal + vRdcZal
                        ' TrassaPiket keeps the start height of the first pipe in x and the end
                        ' height of the last pipe in y. They are set only when those pipes fall
                        ' inside the edited range.
                        If i = 0 Then TrassaPiket.x = .Item(i).AXE.H1.H
                        If i = .Count - 1 Then TrassaPiket.y = .Item(i).AXE.base.H1.H

                        ' Gravity networks leave their neighbours alone. Other networks also carry
                        ' the new height across the joints at both ends of the range.
                        If Me.IsSamotek Then 'Если это самотек

                        Else
                            ' At the first pipe of the range, a previous pipe without a riser gets
                            ' its end set to the same ground-based height. With a left riser, the
                            ' riser's far end is set to this pipe's start height plus vRdcZal.
                            If i = ind(0) Then
                                If .Item(i).LV_Trb Is Nothing Then
                                    Dim TRS_ As Communic = .Item(i).GetPrevTrb(1)
                                    If TRS_ IsNot Nothing Then TRS_.AXE.base.H1.H = PS.H1.H + vZal + vRdcZal
                                Else
                                    .Item(i).LV_Trb.AXE.base.H1.H = .Item(i).AXE.H1.H + vRdcZal
                                End If
                            End If
                            ' Mirrors the left side at the last pipe of the range. The next pipe's
                            ' start, or the right riser's start, follows the pipe's end height.
                            If i = ind(1) Then
                                If .Item(i).RV_Trb Is Nothing Then
                                    Dim TRS_ As Communic = .Item(i).GetNextTrb(1)
                                    If TRS_ IsNot Nothing Then TRS_.AXE.H1.H = PS2.H1.H + vZal + vRdcZal
                                Else
                                    .Item(i).RV_Trb.AXE.H1.H = .Item(i).AXE.base.H1.H + vRdcZal
                                End If
                            End If
                        End If
                    Catch ex As Exception
                        ' The pipe number shown is 1-based. With SelCount 0 the error is silent,
                        ' and the loop goes on to the next pipe.
                        If SelCount > 0 Then psm_Msg_Box("Ошибка задания заложения трубы " & (i + 1).ToString & vbNewLine & "Описание ошибки: " & ex.Message, MsgBoxStyle.OkOnly, "ПС Профиль")
                    End Try
                End With
            Next

        End Sub

        ''' <summary>
        ''' Collects the profile x of every surface whose name matches NamePov, each as a point with
        ''' y 0. When withSort is set and there are at least two points, they are sorted by x. An
        ''' error gives Nothing, while no match gives an empty collection.
        ''' </summary>
        Public Function getArrPiksFromPoverhes(ByVal NamePov As String, ByVal withSort As Boolean) As arrPikets
            getArrPiksFromPoverhes = New arrPikets
            Try
                With Poverhes
                    For i = 0 To .Count - 1
                        If Str_FindSubStr(.Item(i).Name, NamePov, True, 0) Then getArrPiksFromPoverhes.Add(New piket(.Item(i).ProfPos.x, 0, Nothing, Nothing, Nothing, Nothing, ""))
                    Next
                End With
                If getArrPiksFromPoverhes.Count > 1 And withSort Then psm_User.functions.SortLineX(getArrPiksFromPoverhes, 0, getArrPiksFromPoverhes.Count - 1)
            Catch ex As Exception
                Return Nothing
            End Try
        End Function

        ''' <summary>
        ''' Sets both the left and the right well of every pipe to the same visibility.
        ''' </summary>
        Public Sub SetVisColodec(ByVal Vis As Boolean)
            With Me
                For i = 0 To .Trubs.Count - 1
                    .Trubs.Item(i).LColVis = Vis
                    .Trubs.Item(i).RColVis = Vis
                Next
            End With
        End Sub

        ''' <summary>
        ''' The array has Count + 2 entries. Entry i holds pipe i's left well, and entry Count holds
        ''' the last pipe's right well. The final entry stays False. Example: 3 pipes give 5
        ''' entries, where 0 to 2 are left wells, 3 is the last right well and 4 is False. With no
        ''' pipes the result is two False entries.
        ''' </summary>
        Public Function GetVisColodec() As Boolean()
            With Me
                GetVisColodec = New Boolean(.Trubs.Count + 1) {}
                For i = 0 To .Trubs.Count - 1
                    GetVisColodec(i) = .Trubs(i).LColVis
                    If i = .Trubs.Count - 1 Then GetVisColodec(i + 1) = .Trubs.Item(i).RColVis
                Next
            End With
        End Function

        ''' <summary>
        ''' Reads the layout that GetVisColodec writes. Each pipe's right well takes entry i + 1,
        ''' the same entry as the next pipe's left well. If the array is too short, the out-of-range
        ''' read throws and is swallowed, so the pipes it does not reach keep their old state.
        ''' </summary>
        Public Sub SetVisColodec(ByVal Vis() As Boolean)
            With Me
                For i = 0 To .Trubs.Count - 1
                    Try
                        .Trubs.Item(i).LColVis = Vis(i)
                        If i = .Trubs.Count - 1 Then
                            .Trubs.Item(i).RColVis = Vis(i + 1)
                        Else
                            .Trubs.Item(i).RColVis = Vis(i + 1)
                        End If

                    Catch ex As Exception

                    End Try

                Next
            End With
        End Sub

        ''' <summary>
        ''' Makes a separate copy by converting the route to its history string and back. A failure
        ''' shows error 191 and gives Nothing.
        ''' </summary>
        Public Function trsCopy() As Trassa
            Try
                Dim TRSstr = psm_History.TrsToString(Me)
                Return psm_History.StringToTrs(TRSstr)
            Catch ex As Exception
                psm_Msg_Box("Ошибка 191: Копирование сети" & vbNewLine & "Описание ошибки: " & ex.Message, MsgBoxStyle.OkOnly, "ПС Профиль")
                Return Nothing
            End Try
        End Function

        ''' <summary>
        ''' Serializes the whole route with XmlSerializer into a string writer formatted with the
        ''' invariant culture. SaveXML and SaveBIN both use this text. A failure shows error 50 and
        ''' gives Nothing.
        ''' </summary>
        Function XmlToString_Trassa() As String
            Try
                Dim xmlTRS As New System.Xml.Serialization.XmlSerializer(GetType(Trassa))
                Dim sb_trs As New Text.StringBuilder
                Dim sw_trs As New IO.StringWriter(sb_trs, System.Globalization.CultureInfo.InvariantCulture)
                xmlTRS.Serialize(sw_trs, Me)

                Return sb_trs.ToString()
            Catch ex As Exception
                psm_Msg_Box("Ошибка №50" & vbNewLine & ex.Message, MsgBoxStyle.OkOnly, "ПС Профиль")
                Return Nothing
            End Try
        End Function

        ''' <summary>
        ''' Сериализация обьекта трассы
        ''' </summary>
        Sub Trassa_To_Bin(ByVal fn As String)
            ' FileMode.Create replaces any existing file. The Using block closes the stream even
            ' when serialization throws.
            Try
                Dim serial As New System.Runtime.Serialization.Formatters.Binary.BinaryFormatter 'создаём сериализатор
                Using FS As New System.IO.FileStream(fn, IO.FileMode.Create) 'создаём файловый поток
                    serial.Serialize(FS, Me) 'сериализуем объект
                End Using
            Catch ex As Exception
                Call psm_Msg_Box("Ошибка записи данных в файл " & fn & "." & vbNewLine & ex.Message, MsgBoxStyle.OkOnly, "ПС Профиль")
            End Try
        End Sub

        ''' <summary>
        ''' Деренализация трассы
        ''' </summary>
        Public Function Bin_To_Trassa(ByVal fn As String) As Trassa 'Дсериализация обьекта трассы
            ' The binder limits which types the file may create, and any other type throws while
            ' reading. The same happens when DirectCast meets a root that is not a Trassa. Either
            ' way the user sees error 887 and the result is Nothing.
            Try
                Dim desial As New System.Runtime.Serialization.Formatters.Binary.BinaryFormatter With {.Binder = New TrassaBinder} 'создаём десериализатор
                Dim trsFromBin As Trassa = Nothing
                Using FS As New System.IO.FileStream(fn, IO.FileMode.Open) 'Открываем поток
                    trsFromBin = DirectCast(desial.Deserialize(FS), Trassa) 'десериализуем объект
                End Using
                Return trsFromBin
            Catch ex As Exception
                MsgBox("Ошибка 887: Дсериализация обьекта трассы " & vbNewLine & ex.Message)
                Return Nothing
            End Try
        End Function

        ''' <summary>
        ''' Types a route file may hold: the route, the kernel types its fields reach (with their
        ''' serializable subclasses) and the framework types those fields name. Any other type
        ''' stops the reading. Names are compared without assembly versions.
        ''' </summary>
        Private NotInheritable Class TrassaBinder
            Inherits System.Runtime.Serialization.SerializationBinder

            ''' <summary>
            ''' Built once and shared by every read, because walking the assembly is costly.
            ''' </summary>
            Private Shared ReadOnly Allowed As Dictionary(Of String, Type) = RouteTypes()

            ''' <summary>
            ''' Removes the Version, Culture and PublicKeyToken parts wherever they occur, including
            ''' inside generic argument brackets. For example "[[T, A, Version=…, Culture=…]]"
            ''' becomes "[[T, A]]". Both the stored keys and the names looked up pass through this,
            ''' so they match across builds.
            ''' </summary>
            Private Shared Function Plain(ByVal typeName As String) As String
                Return System.Text.RegularExpressions.Regex.Replace(typeName, ", (Version|Culture|PublicKeyToken)=[^,\]]*", "")
            End Function

            ''' <summary>
            ''' Builds the closure of types reachable from Trassa and the support type, using a
            ''' stack as the work list. Each type popped is recorded once under its plain name.
            ''' </summary>
            Private Shared Function RouteTypes() As Dictionary(Of String, Type)
                Dim own As Reflection.Assembly = GetType(Trassa).Assembly
                Dim res As New Dictionary(Of String, Type)
                ' A pipe section keeps its support in a field of type Object.
                Dim todo As New Stack(Of Type)({GetType(Trassa), GetType(psm_uni_Sec.TrbOpora)})
                While todo.Count > 0
                    Dim t As Type = todo.Pop()
                    ' Generic parameters, which have no FullName, primitives, String and already
                    ' recorded names are skipped. The check on duplicates keeps cyclic references
                    ' from looping forever.
                    If t.FullName Is Nothing OrElse t.IsPrimitive OrElse t Is GetType(String) OrElse res.ContainsKey(Plain(t.FullName)) Then Continue While
                    res.Add(Plain(t.FullName), t)
                    ' Array element types and generic arguments are followed, so a field such as a
                    ' list of pipes admits the pipe type too.
                    If t.IsArray Then todo.Push(t.GetElementType())
                    For Each a As Type In t.GetGenericArguments()
                        todo.Push(a)
                    Next
                    ' A delegate type is named by its field only; its instances are not admitted.
                    If t.Assembly IsNot own OrElse t.IsSubclassOf(GetType([Delegate])) Then Continue While
                    ' A field declared as a base type may hold any serializable subclass from this
                    ' assembly, so those subclasses are queued as well.
                    For Each d As Type In own.GetTypes()
                        If d.IsSerializable AndAlso t.IsAssignableFrom(d) Then todo.Push(d)
                    Next
                    ' DeclaredOnly along the base chain picks up the private fields of every base
                    ' class. Fields marked NonSerialized are never written, so they are not
                    ' followed.
                    Dim b As Type = t
                    While b IsNot Nothing
                        For Each f As Reflection.FieldInfo In b.GetFields(Reflection.BindingFlags.Instance Or Reflection.BindingFlags.Public Or Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.DeclaredOnly)
                            If Not f.IsNotSerialized Then todo.Push(f.FieldType)
                        Next
                        b = b.BaseType
                    End While
                End While
                Return res
            End Function

            ''' <summary>
            ''' The assembly name is ignored, and only the plain type name decides.
            ''' </summary>
            Public Overrides Function BindToType(ByVal assemblyName As String, ByVal typeName As String) As Type
                Dim t As Type = Nothing
                If Allowed.TryGetValue(Plain(typeName), t) Then Return t
                Throw New System.Runtime.Serialization.SerializationException("Недопустимый тип: " & typeName)
            End Function
        End Class


        ''' <summary>
        ''' A parse failure shows error 999 with the document and solution name. Any failure gives
        ''' Nothing.
        ''' </summary>
        Function FromXmlString(ByVal xmlStr As String) As Trassa
            Try
                Dim xmlTRS As New System.Xml.Serialization.XmlSerializer(GetType(Trassa))
                Dim sr_trs As New IO.StringReader(xmlStr)
                Try
                    Return xmlTRS.Deserialize(sr_trs)
                Catch ex As Exception
                    MsgBox("Ошибка 999 " & vbCr & ex.Message & vbNewLine & "Документ:" & vbNewLine & PublicFile & vbNewLine & SolutionName)
                End Try
            Catch ex As Exception

            End Try
            Return Nothing
        End Function

        ''' <summary>
        ''' Nothing is written when the main form was loaded from the standalone exe. Otherwise the
        ''' route's data goes into the drawing's extended data.
        ''' </summary>
        Public Sub SaveLocal_MainData()
            If Fmain_ IsNot Nothing Then If Fmain_.FromExeLoad Then Exit Sub 'Если из exe то не выполнять
            ObjAcfNet.acadnet_Trassa_SetXdata(Me, "", Nothing)
        End Sub

        Public Sub Clear_Data_Segments()
        End Sub

        ''' <summary>
        ''' Handles only the wells whose change flag is set, and clears the flag first so each
        ''' change is processed once. The bottom follows the lower of the two pipe heights meeting
        ''' at the well. Example: this pipe starts at 98.4 and the previous one ends at 98.1, so
        ''' 98.1 is used. The neck is then picked from that value.
        ''' </summary>
        Public Sub RECALC_COLODEC(ByVal trs As Trassa)
            For Each TRB As Communic In trs.Trubs
                Dim ColCant As Double 'Величина засыпки выбранного колодца.
                If TRB.IsLeft_Colodec_Change Then 'Лв-расчет заложения
                    TRB.IsLeft_Colodec_Change = False 'Дизейблим апдейт
                    Dim thisTrbH = TRB.AXE.H1.H
                    ColCant = thisTrbH
                    Dim PREV_TRB = TRB.GetPrevTrb(1)
                    If PREV_TRB IsNot Nothing Then
                        Dim prevH As Double = PREV_TRB.AXE.base.H1.H
                        If prevH < thisTrbH Then ColCant = prevH
                    End If
                    ' The bottom of the well follows the lower pipe at it, unless it is fixed.
                    If TRB.dtColLeft.FixedDno <> "Да" Then TRB.dtColLeft.cDno = ColCant
                    COLODEC_GORLOVINA_AUTO_PODBORKA(Me, TRB, False, ColCant, "")
                End If

                If TRB.IsRight_Colodec_Change Then 'Лн-расчет заложения
                    TRB.IsRight_Colodec_Change = False 'Дизейблим апдейт
                    Dim thisTrbH = TRB.AXE.base.H1.H
                    ColCant = thisTrbH
                    Dim NEXT_TRB = TRB.GetNextTrb(1)
                    If NEXT_TRB IsNot Nothing Then
                        Dim nextH As Double = NEXT_TRB.AXE.H1.H
                        If nextH < thisTrbH Then ColCant = nextH
                    End If
                    If TRB.GetRightCol().FixedDno <> "Да" Then TRB.GetRightCol().cDno = ColCant
                    COLODEC_GORLOVINA_AUTO_PODBORKA(Me, TRB, True, ColCant, "")
                End If
            Next
        End Sub

        ''' <summary>
        ''' Order matters. Depths are recalculated first, even when the form came from the exe.
        ''' After that come the volume data, the wells, the save to the drawing record and the reset
        ''' of the drawn diameters.
        ''' </summary>
        Public Sub SaveLocal_Data_Segments(Optional ByVal WithHistory As Boolean = True, Optional ByVal WithStatistic As Boolean = False,
                                           Optional ByVal WithRecalcColodec As Boolean = True)
            Me.Calc_Zalojenie()
            If Fmain_ IsNot Nothing Then If Fmain_.FromExeLoad Then Exit Sub 'Если из exe то не выполнять
            If Fmain_ IsNot Nothing Then
                If Fmain_.pos_show_butt().Checked Then
                    If CurrPOS_uch IsNot Nothing Then
                        Me.POS_CALC_V(CurrPOS_uch)
                        ' If the volume calculation leaves no current section, the method returns
                        ' here, and neither the wells nor the saved data are updated.
                        If CurrPOS_uch Is Nothing Then Exit Sub
                        ' The volumes are copied into the active route's data, which is then shown
                        ' in the volume grid.
                        ActiveTrassa.POS_DATA._pos_v = CurrPOS_uch._pos_v
                        ActiveTrassa.POS_DATA._pos_vkreplenie = CurrPOS_uch._pos_vkreplenie
                        Fmain_.POS_Props.SelectedObject = ActiveTrassa.POS_DATA
                        Fmain_.POS_Props.ExpandAllGridItems()
                    End If
                End If
            End If
            ' Callers that have just set the wells themselves leave their necks as they are.
            If WithRecalcColodec Then RECALC_COLODEC(Me)

            ObjAcfNet.acadnet_Project_XRec_Save(Me, WithHistory, WithStatistic)

            ResetDrawDia()
        End Sub

        ''' <summary>
        ''' The zipped form is GZip-compressed in code page 1251 and written to a name in which
        ''' ".XML" is replaced by ".PSL", ignoring case. For example "a.xml" becomes "a.PSL", and a
        ''' name without ".XML" is kept as it is. The plain form writes the XML text unchanged.
        ''' </summary>
        Public Sub SaveXML(ByVal xmlFileName As String, ByVal ziptext As Boolean)
            Try
                If ziptext Then
                    Dim trsXmlstr_zip = StringExtension.GZipCompress(Me.XmlToString_Trassa, System.IO.Compression.CompressionMode.Compress, System.Text.Encoding.GetEncoding(1251))
                    Dim fn_psl As String = System.Text.RegularExpressions.Regex.Replace(xmlFileName, "\.XML", ".PSL", System.Text.RegularExpressions.RegexOptions.IgnoreCase)
                    System.IO.File.WriteAllText(fn_psl, trsXmlstr_zip, System.Text.Encoding.GetEncoding(1251))
                Else
                    System.IO.File.WriteAllText(xmlFileName, Me.XmlToString_Trassa, System.Text.Encoding.GetEncoding(1251))
                End If

            Catch ex As Exception
                Call psm_Msg_Box("Ошибка записи данных в файл " & xmlFileName & "." & vbNewLine & ex.Message, MsgBoxStyle.OkOnly, "ПС Профиль")
            End Try
        End Sub

        ''' <summary>
        ''' Writes the same uncompressed XML text that SaveXML writes, in code page 1251.
        ''' </summary>
        Public Sub SaveBIN(ByVal biary_FileName As String)
            Try
                System.IO.File.WriteAllText(biary_FileName, Me.XmlToString_Trassa, System.Text.Encoding.GetEncoding(1251))
            Catch ex As Exception
                Call psm_Msg_Box("Ошибка записи данных в файл " & biary_FileName & ".", MsgBoxStyle.OkOnly, "ПС Профиль")
            End Try
        End Sub

        ''' <summary>
        ''' Clears every pipe's selection, then asks the main form to redraw it. Any error from that
        ''' call, including a missing form, is swallowed.
        ''' </summary>
        Public Sub ResetSelected()
            For i = 0 To Trubs.Count - 1
                Trubs.Item(i).Selected() = False
            Next
            Try
                Call Fmain_.SetShowSelect()
            Catch ex As Exception
            End Try

        End Sub

        ''' <summary>
        ''' Selects every pipe and refreshes the form in the same way as ResetSelected.
        ''' </summary>
        Public Sub TrbSelectAll()
            With Trubs
                For i = 0 To .Count - 1
                    .Item(i).Selected() = True
                Next
            End With
            Try
                Call Fmain_.SetShowSelect()
            Catch ex As Exception
            End Try
        End Sub

        ''' <summary>
        ''' Removes every pipe's slab and insulation type.
        ''' </summary>
        Public Sub ResetPlits()
            For i = 0 To Trubs.Count - 1
                Trubs.Item(i).Plita = Nothing
                Trubs.Item(i).TpIzo = Nothing
            Next
        End Sub

        ''' <summary>
        ''' Drops every riser link. Len_Stoak then returns 0 for all pipes, and the depth setting no
        ''' longer carries heights through risers.
        ''' </summary>
        Public Sub ResetStoak()
            For i = 0 To Trubs.Count - 1
                Trubs(i).LV_Trb = Nothing
                Trubs(i).RV_Trb = Nothing
            Next
        End Sub

        ''' <summary>
        ''' Clears the chamber flag on every pipe. Any error stops the loop without notice.
        ''' </summary>
        Private Sub ResetAllKamera()
            Try
                With Trubs
                    For i = 0 To .Count - 1
                        .Item(i).IsKamera() = False
                    Next
                End With
            Catch ex As Exception
            End Try
        End Sub

#End Region

    End Class
End Namespace
