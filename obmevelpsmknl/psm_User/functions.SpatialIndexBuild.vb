#Region "Imports"

Imports System.Drawing
Imports obmevel.psm_knl.psm_Global.psm_Vars
Imports System.Drawing.Imaging
Imports System.Runtime.InteropServices
Imports obmevel.psm_knl.psm_Kernel
Imports obmevel.psm_knl.psm_Global
Imports System.ComponentModel

#End Region 'Imports

Namespace psm_User

    Partial Public Class functions
        ''' <summary>
        ''' определяет границы ObjakeRectangle по объектам чертежа 
        ''' индексирует все объекты в глобальном пространстве по ObjakeRectangle
        ''' </summary>
        Public Shared Function Index_Create_Global_RegionRects() As Boolean
            ' Seeds sit at opposite ends of the Int32 range, so the extent gathered below starts
            ' empty and grows from the first object compared.
            Dim minpk As New psm_Kernel.piket(Int32.MaxValue - 1, Int32.MaxValue - 1)
            Dim maxpk As New psm_Kernel.piket(-Int32.MaxValue, -Int32.MaxValue)
            '------------------------------------------------------------------
            ' 1 этап  вычисление Min и Max точек выборки всех контейнеров чертежа

            '1 вариант: массив отметок
            Index_SetMaxMin_Piket(mggtPiketsAll, minpk, maxpk)
            '2 вариант: сетевые отметки
            Index_SetMaxMin_Piket(RedPiketsAll, minpk, maxpk)
            ''3 вариант: геодезические точки
            'объединение vprpiketes
            If vPrPikets IsNot Nothing Then
                ' vPrPikets may be Nothing; it only widens the extent when present.
                Index_SetMaxMin_Piket(vPrPikets, minpk, maxpk)
            End If

            '4 вариант: массив треугольников
            Index_SetMaxMin_Figure(Treangles, minpk, maxpk)
            Index_SetMaxMin_Figure(RedTreangles, minpk, maxpk)
            Index_SetMaxMin_Figure(GEO_Treangles_, minpk, maxpk)
            Index_SetMaxMin_Figure(INJ_Treangles, minpk, maxpk)
            '5 вариант: массив участков
            Index_SetMaxMin_ExLine(ExComms, minpk, maxpk)
            Index_SetMaxMin_PrLine(PrComms, minpk, maxpk)
            Index_SetMaxMin_PrLine(SvComms, minpk, maxpk)

            '------------------------------------------------------------------
            '2 этап  - преобразование размерности ObjakeRectangle в разменость xxyy ObjakeRectangle
            Dim sizeObjake As Integer = SizeLocal

            Try
                ' Cell numbers come from flooring coordinate divided by cell size, so negatives
                ' round down: with size 100, x = 250 gives cell 2 and x = -250 gives cell -3.
                Dim newminpk As New psm_Kernel.piket(Math.Floor(minpk.x / sizeObjake), Math.Floor(minpk.y / sizeObjake))
                Dim newmaxpk As New psm_Kernel.piket(Math.Floor(maxpk.x / sizeObjake), Math.Floor(maxpk.y / sizeObjake))

                'cохранение в индекс
                indexRange = New psm_Kernel.piket(newminpk.x, newminpk.y, Nothing, Nothing, newmaxpk)
                ' SizeRange is the extent measured in cells and is not floored: min 0, max 250 and
                ' size 100 give 2.5.
                SizeRange = New psm_Kernel.piket((maxpk.x - minpk.x) / sizeObjake, (maxpk.y - minpk.y) / sizeObjake)


                ' When the grid can't be set up, indexing stops here and no objects are placed.
                If SetRangeToLocalSpace(LocalRange, newminpk, newmaxpk) = False Then Return False
            Catch ex As Exception
                ' Any error while converting the extent is reported only as False; the caller then
                ' exits without indexing.
                Return False
            End Try
            'с этого момента и времени проекта можно выводить на экран чертежа
            Return True

        End Function

        ''' <summary>
        ''' добавляет объекты чертежа в локальное пространство
        ''' </summary>
        ''' <param name="onlyPrTrassaLocaL">только проектные участки сетей</param>
        Public Shared Sub INDEX_ADD_ALL_OBJECTS(ByVal onlyPrTrassaLocaL As Boolean)
            Dim test As Boolean
            Dim t As DateTime = Now
            'создать индексные ящики 
            Try
                ' Objects are placed by indices relative to indexRange, so the grid range has to
                ' exist before any adding starts.
                If Index_Create_Global_RegionRects() = False Then Exit Sub
            Catch ex As Exception
                Exit Sub
            End Try



            'заполнение глобального (LocalRange) и локального (Shapes) пространства 
            test = False

            If onlyPrTrassaLocaL = True Then
                ' Only project segments are placed in this mode; the other containers are not
                ' touched.
                Call index_Add_AnyComm_LocalSpace(PrComms, 2, True, test) 'пересчет всех объектов в индекс

            Else
                ' One exception stops the remaining containers; objects already added stay in
                ' their cells, and the user sees the message.
                Try
                    '1 Добавление объектов piket
                    Call index_Add_Piket_LocalSpace(mggtPiketsAll, 2, test) 'пересчет всех объектов в индекс
                    ' Category here is 1 project, 2 source, 3 plain points.
                    Call index_Add_Piket_LocalSpace(RedPiketsAll, 1, test) 'пересчет всех объектов в индекс
                    '2 Добавление треугольников
                    Call index_Add_Treang_LocalSpace(Treangles, 0, test) 'пересчет всех объектов в индекс
                    ' Surface type is 0 source, 1 project, 2 geology, 3 engineering.
                    Call index_Add_Treang_LocalSpace(RedTreangles, 1, test) 'пересчет всех объектов в индекс
                    Call index_Add_Treang_LocalSpace(GEO_Treangles_, 2, test) 'пересчет всех объектов в индекс
                    Call index_Add_Treang_LocalSpace(INJ_Treangles, 3, test) 'пересчет всех объектов в индекс
                    '3 Добавление участков
                    Call index_Add_AnyComm_LocalSpace(ExComms, 1, True, test) 'пересчет всех объектов в индекс
                    Call index_Add_AnyComm_LocalSpace(PrComms, 2, True, test) 'пересчет всех объектов в индекс
                    Call index_Add_AnyComm_LocalSpace(SvComms, 3, True, test) ' пересчет
                    ' vPrPikets is optional and is placed last, only when it exists.
                    If Not vPrPikets Is Nothing Then
                        index_Add_Piket_LocalSpace(vPrPikets, 3, test)
                    End If

                Catch ex As Exception
                    psm_function_system.psm_Msg_Box("Ошибка при индексировании объектов:" & vbNewLine & ex.Message, vbOKOnly, "ПС Профиль")
                End Try
            End If

            'обнуление
            If psm_acad_Global.Fmain_ IsNot Nothing Then
                ' Progress is reset whether or not indexing raised an error, but not when the grid
                ' could not be created.
                psm_acad_Global.Fmain_.ResetProgress()
            End If

            Dim msg As Boolean = False
            If msg = True Then
                Dim msgTxt As String = "Индексирование:" & vbNewLine & _
                    " 1. натурные отметки - " & mggtPiketsAll.Count.ToString & vbNewLine & _
                    " 2. треугольники - " & Treangles.Count.ToString & vbNewLine & _
                    " 3. треугольники планировки - " & RedTreangles.Count.ToString & vbNewLine & _
                    " 4. сущ. участки сетей - " & ExComms.Count.ToString & vbNewLine & _
                    " 5. пр. участки сетей - " & PrComms.Count.ToString & vbNewLine & _
                    " 6. пр. участки сетей с сервера - " & SvComms.Count.ToString & vbNewLine & _
                    " 7. выноски характерных точек - " & vPrPikets.Count.ToString & vbNewLine & _
                    " начало индексирования:" & CType(t, String) & vbNewLine & _
                    " конец индексирования:" & Now.ToString
                psm_function_system.psm_Msg_Box(msgTxt, vbOKOnly, "ПС Профиль")
            End If

        End Sub
        ''' <summary>
        ''' добавление отметок в локальное пространство
        ''' </summary>
        ''' <param name="category">категория отметки 1- проект, 2- исходная, 3- точки</param>
        Public Shared Sub index_Add_Piket_LocalSpace(ByVal pks As psm_Kernel.arrPikets, ByVal category As Integer, ByVal test As Boolean)
            '--------------------------------------------------------------------------------------------------------
            '1 инициализация локальных переменных
            Dim sizeObjake As Integer = SizeLocal

            CurrTypeObjLoad = "отметки"
            ' Progress is reported every 1000 items for large sets and every 100 otherwise.
            Dim cntPrg = IIf(pks.Count > 1000, 1000, 100)

            '--------------------------------------------------------------------------------------------------------
            For i As Integer = 0 To pks.Count - 1

                ' Index 0 always reports; progress errors are swallowed so a failing progress
                ' display never stops indexing.
                If i Mod cntPrg = 0 Then
                    Try
                        prog_load.OutCurrent_(i, pks.Count)
                    Catch ex As Exception
                    End Try
                End If

                'полигон вокруг точки
                Dim minPk_L As New psm_Kernel.piket(Math.Floor(pks(i).x / sizeObjake), Math.Floor(pks(i).y / sizeObjake))
                ' Subtracting the grid origin indexRange turns cell numbers into array indices
                ' starting at 0: with indexRange.x = -3, cell -3 maps to index 0.
                Dim ind As New psm_Kernel.piket(minPk_L.x - indexRange.x, minPk_L.y - indexRange.y)

                'проверка наличия LocalRangeLoad
                If LocalRange(ind.x, ind.y) Is Nothing Then
                    ' Cells are created only when the first object falls in them; pos is the
                    ' cell's corner in drawing units, cell 2 with size 100 giving 200.
                    LocalRange(ind.x, ind.y) = New LocalRect(New psm_Kernel.piket(minPk_L.x * sizeObjake, minPk_L.y * sizeObjake))
                    With LocalRange(ind.x, ind.y)
                        If category = 1 Then
                            .pPks.clear()
                        End If
                        If category = 2 Then
                            .ePks.clear()
                        End If
                        If category = 3 Then
                            .pPnt.clear()
                        End If
                    End With
                End If

                ' A category outside 1 to 3 adds nothing, though the cell has already been
                ' created.
                With LocalRange(ind.x, ind.y)

                    '****************************************************
                    ' 4 занесение отметки в нужное цветовое пространство
                    If category = 1 Then .pPks.Add(pks(i)) 'проект                   
                    If category = 2 Then .ePks.Add(pks(i)) 'исходный
                    If category = 3 Then .pPnt.Add(pks(i)) 'просто точки с краской
                    '****************************************************
                    If test = True Then psm_acad_Global.ObjAcfNet.acadnet_add_SQRT(LocalRange(ind.x, ind.y).pos, 1, sizeObjake)


                End With
            Next
            '--------------------------------------------------------------------------------------------------------
            'заверщение цикла обновления


            CurrTypeObjLoad = ""

        End Sub
        ''' <summary>
        ''' добавление объектов треугольник в локальное пространство
        ''' </summary>
        ''' <param name="trgs">треугольники</param>
        ''' <param name="typeZem">тип поверхности 0- исходная, 1- проект, 2- геология, 3- инж.</param>
        Public Shared Sub index_Add_Treang_LocalSpace(ByVal trgs As psm_Kernel.arrPikets, typeZem As Integer, ByVal test As Boolean)
            Dim sizeObjake As Integer = SizeLocal

            Dim countInsert As Integer = 0

            CurrTypeObjLoad = "треугольники"

            '--------------------------------------------------------------------------------------------------------
            'основной цикл обновления по контейнеру trgs
            For i As Integer = 0 To trgs.Count - 1

                'прямоугольник вокруг объекта
                Dim rect As psm_Kernel.piket = trgs(i).ClientRect(1)
                ' The triangle's bounding box gives a range of cells from the rect corner to the
                ' rect.base corner; if the base cell is lower, the loops below visit nothing.
                Dim minPk_L As New psm_Kernel.piket(Math.Floor(rect.x / sizeObjake), Math.Floor(rect.y / sizeObjake))
                Dim MinPK_L2 As New psm_Kernel.piket(Math.Floor(rect.base.x / sizeObjake), Math.Floor(rect.base.y / sizeObjake))
                Dim ind As New psm_Kernel.piket(minPk_L.x - indexRange.x, minPk_L.y - indexRange.y, Nothing, Nothing, _
                                  New psm_Kernel.piket(MinPK_L2.x - indexRange.x, MinPK_L2.y - indexRange.y))
                '---------------------------------------
                'проверка всех прямоугольников внутри чертежа
                For i1 As Integer = CInt(ind.x) To CInt(ind.base.x)
                    For i2 As Integer = CInt(ind.y) To CInt(ind.base.y)

                        'проверка наличия LocalRangeLoad  (i1,i2)
                        If LocalRange(i1, i2) Is Nothing Then
                            'новый прямоугольных массив контейнера зоны чертежа
                            LocalRange(i1, i2) = New LocalRect(New psm_Kernel.piket((indexRange.x + i1) * sizeObjake, (indexRange.y + i2) * sizeObjake))
                            With LocalRange(i1, i2)
                                'инициализация всех контейнеров
                                If typeZem = 0 Then .eTrg.Clear()
                                If typeZem = 1 Then .pTrg.Clear()
                                If typeZem = 2 Then .gTrg.Clear()
                                If typeZem = 3 Then .iTrg.Clear()
                            End With
                        End If
                        'проверка пересечения треугольника с прямоугольником
                        Dim reg As New psm_Kernel.piket(LocalRange(i1, i2).pos.x, LocalRange(i1, i2).pos.y)
                        ' reg spans the full cell square, from pos to pos plus one cell size on
                        ' each axis.
                        reg.Add(New psm_Kernel.piket(reg.x + sizeObjake, reg.y + sizeObjake))

                        ' A bounding-box cell need not touch the triangle itself, so only cells
                        ' that pass this test get it; one triangle may land in several cells.
                        If trgs(i).UnionRectAndTrg(reg, sizeObjake) = True Then
                            '****************************************************
                            ' 4 занесение треугольника в цветовое пространство ячейки массива зоны чертежа
                            If typeZem = 0 Then LocalRange(i1, i2).eTrg.Add(trgs(i))
                            If typeZem = 1 Then LocalRange(i1, i2).pTrg.Add(trgs(i))
                            If typeZem = 2 Then LocalRange(i1, i2).gTrg.Add(trgs(i))
                            If typeZem = 3 Then LocalRange(i1, i2).iTrg.Add(trgs(i))
                            '****************************************************

                        End If 'с проверкой пересечения прямоугольника с треугольником
                    Next
                Next
            Next
            '--------------------------------------------------------------------------------------------------------
            'заверщение цикла обновления
            If countInsert > 0 Then

            End If

            CurrTypeObjLoad = ""

        End Sub
    End Class
    'functions
End Namespace
