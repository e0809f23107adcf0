' Shared helpers that fill string lists for choice controls and pick catalog entries for the
' active route and its pipe elements. Most routines either append fixed entries or copy entries
' from the global database psm_Vars.GlobalDB_, the active route psm_Vars.ActiveTrassa and its
' material lists, so that state must be loaded before they are called. Catalog records are
' colon-separated text, and global catalogs keep a name at each even index with its data block in
' the next slot. Several routines assign a different list to their ByRef argument instead of
' filling the one passed in. Errors during catalog lookups are mostly swallowed, which leaves the
' list empty or partly filled.
Imports System
Imports System.Collections.Generic
Imports System.Linq
Imports System.Text
Imports obmevel.psm_knl.psm_Kernel
Imports obmevel.psm_knl.psm_uni_Sec
Imports obmevel.psm_knl.Sec_Clsses
Imports System.Windows.Forms
Imports Microsoft.VisualBasic.FileIO
Imports obmevel.psm_knl.psm_Global

Namespace psm_User
Partial Public Class functions

    ''' <summary>
    ''' Lists every other route whose axis Lastbase point matches the active axis point in 2D as
    ''' judged by PntEqual2D. Each entry is the total length in brackets followed by the solution
    ''' name, so a length of 12.34 gives "[ 012.3 ] name". The function returns Nothing only when no
    ''' route is active; otherwise the list may be empty.
    ''' </summary>
    Public Shared Function GET_LIST_CONN_PIKET() As List(Of String)
        If psm_Vars.ActiveTrassa Is Nothing Then Return Nothing
        Dim AXE As piket = psm_Vars.ActiveTrassa.AXE
        Dim out As New List(Of String)
        For Each trb As Trassa In psm_Vars.PrTrasses
            ' Skips the active route itself, identified by its axis ID.
            If trb.AXE.ID = psm_Vars.ActiveTrassa.AXE.ID Then Continue For
            Dim lastB As piket = trb.AXE.Lastbase
            If lastB.PntEqual2D(AXE, 0, 0.0) Then
                Dim LEn As Double = trb.Get_Len_Full
                out.Add("[ " + Format(LEn, "000.0") + " ] " + trb.SolutionName)
            End If
        Next
        Return out
    End Function

    ''' <summary>
    ''' When a route is active, the ByRef str is replaced by the new list, so entries already in the
    ''' caller's list are dropped. An empty result still takes the Else branch, so the not-found
    ''' message appears only when no route is active. The trailing "(не выбрана)" entry is added in
    ''' both cases.
    ''' </summary>
    Public Shared Sub COMM_GET_CONNECT_LEN_LIST(ByRef str As List(Of String))
        Dim NotFoundMsg As String = "Нет подключаемых трасс"
        Dim List As List(Of String) = GET_LIST_CONN_PIKET()
        If List Is Nothing Then
            str.Add(NotFoundMsg)
        Else
            str = List
        End If
        str.Add("(не выбрана)")
    End Sub

    ''' <summary>
    ''' Slope format patterns ordered by increasing decimal places; a '#' marks an optional digit.
    ''' </summary>
    Public Shared Sub LOAD_FORMAT_UKLON(ByRef str As List(Of String))
        str.Add("#0.00")
        str.Add("#0.000")
        str.Add("#0.000#")
        str.Add("#0.0000")
    End Sub

    Public Shared Sub LOAD_FORMAT_POS_V(ByRef str As List(Of String))
        str.Add("#0")
        str.Add("#0.0")
        str.Add("#0.00")
        str.Add("#0.000")
    End Sub

    ''' <summary>
    ''' Elevation patterns: '0' forces a digit, so 5.1 under "00.000" gives "05.100", while "00.00#"
    ''' shows a third decimal only when it is nonzero.
    ''' </summary>
    Public Shared Sub LOAD_FORMAT_OTMETKA(ByRef str As List(Of String))
        str.Add("00.00")
        str.Add("00.000")
        str.Add("00.00#")
        str.Add("000.00")
        str.Add("000.000")
        str.Add("000.00#")
        str.Add("#0.00")
        str.Add("#0.000")
        str.Add("#0.00#")
    End Sub

    ''' <summary>
    ''' Clears str, then keeps entries from the "Ст.тр.ППУ" catalog whose third colon field is a tee
    ''' code inside the range listed for the branch's main diameter. Any parse or lookup error ends
    ''' the routine silently, keeping whatever entries were already added.
    ''' </summary>
    Public Shared Sub LOAD_PPU_OTV_DIAMETRS(ByRef str As List(Of String), ByRef otv As Troinik_otvetvlenie)
        str.Clear()
        Dim db As psm_dbCatalog = Get_DB_Catalog_ByName("КАТАЛОГИ ЭЛЕМЕНТОВ ПРЕДИЗОЛИРОВАННЫХ ТРУБОПРОВОДОВ")

        Dim name_cat As String = Get_DB_SubCatalog_ByName("Тройниковые ответвления (90-45)", db.RecordsCatalog)

        ' Each subcatalog line is read as "name : range"; a line "159 : T3-T6" yields the codes
        ' T3, T4, T5 and T6.
        Dim LINE() As String = name_cat.Split(vbLf)

        '----Найдем наименование диаметра-------
        Try
            ' The main diameter name is the third colon field of Dmain_troinik; a value with fewer
            ' fields throws and lands in the Catch.
            Dim D_main As String = otv.Dmain_troinik.Split(":")(2).Trim
            Dim TMP_LIST As New List(Of String)
            ' Passing False cuts each catalog entry down to at most its first three colon fields.
            LOAD_LIST_TRUB_DIAMETRS_BYCATOLOGNAME(TMP_LIST, "Ст.тр.ППУ", False)
            Dim m As String
            For i = 0 To LINE.Length - 1
                m = LINE(i).Split(":")(0)
                If m.Trim.ToUpper = D_main.Trim.ToUpper Then
                    Dim Trub As String = LINE(i).Split(":")(1).Replace(" ", "").Replace("T", "")
                    '---найдем тройники
                    Dim T_mas() As String = Trub.Split("-")
                    '---сформируем список тройников--
                    Dim Trs_List As New List(Of String)
                    ' The range bounds are converted implicitly from strings, so non-numeric
                    ' bounds throw and end the routine.
                    For J As Integer = T_mas(0).Trim To T_mas(1).Trim
                        Trs_List.Add("T" + J.ToString)
                    Next
                    '----выберем только нужные тройники---
                    For k = 0 To TMP_LIST.Count - 1
                        ' Entries with fewer than three fields carry no tee code and cannot match.
                        If TMP_LIST(k).Split(":").Length < 3 Then Continue For
                        For r = 0 To Trs_List.Count - 1
                            Dim tr As String = TMP_LIST(k).Split(":")(2).Trim
                            If tr.ToUpper = Trs_List(r).Trim.ToUpper Then
                                If TMP_LIST(k).Trim = "" Then Exit For
                                str.Add(TMP_LIST(k))
                                Exit For
                            End If
                        Next
                    Next
                    ' Only the first subcatalog line matching the diameter is used.
                    Exit Sub
                End If
            Next
        Catch ex As Exception

        End Try

    End Sub

    Public Shared Sub LOAD_POSMODE(ByRef str As List(Of String))
        str.Add("снизу")
        str.Add("сверху")
        str.Add("сверху вниз")
    End Sub


    ''' <summary>
    ''' type_prokladky_AutoSelect returns some of these exact strings, so their spelling must stay
    ''' identical.
    ''' </summary>
    Public Shared Sub LOAD_TC_TYPE_PROKL(ByRef str As List(Of String))
        str.Add("открытая")
        str.Add("бурошнек")
        str.Add("закрытая")
        str.Add("в футляре")
        str.Add("бесканально")
        str.Add("в разруз. плитах")
        str.Add("в гильзах")
        str.Add("в канале")
        str.Add("в канале засыпном")
        str.Add("в канале на опорах")
        '---Новый вид прокладки---
        str.Add("наземно на низк. опорах")
        str.Add("наземно на выс. опорах")

        str.Add("в футлярах")
        str.Add("в обойме")
        str.Add("в щите")
        str.Add("в микротоннеле")
        str.Add("в коллекторе")

    End Sub

    ''' <summary>
    ''' Chooses a default laying type from the section object of a communication whose route type is
    ''' "Теплосеть". The flags are checked in the order Log_Grunt, Log_KanOp, Log_KanZap, Log_Pov,
    ''' and the first true one wins. Chambers, routes of other types, a missing route or section, or
    ''' no set flag all give an empty string.
    ''' </summary>
    Public Shared Function type_prokladky_AutoSelect(ByRef trb As Communic) As String
        If trb.IsKamera Then Return ""
        Dim f As Boolean = False
        If Not trb.MyTrassa Is Nothing Then f = trb.MyTrassa.TypeComm = "Теплосеть"

        If f Then
            Dim sec As psm_Universal_Sec = trb.GetSecObj
            If Not sec Is Nothing Then
                If sec.Log_Grunt Then
                    Return "бесканально"
                ElseIf sec.Log_KanOp Then
                    Return "в канале на опорах"
                ElseIf sec.Log_KanZap Then
                    Return "в канале засыпном"
                ElseIf sec.Log_Pov Then
                    Return "наземно на низк. опорах"
                End If
            End If
        End If

        Return ""
    End Function

    ''' <summary>
    ''' Replaces str with the material list of the first UsedMaterials entry whose type is
    ''' "Теплосеть" when asSec is set, or otherwise the active route's type. With no match, no
    ''' database, or (for the second case) no active route, str is left as passed.
    ''' </summary>
    Public Shared Sub LOAD_MATERIAL(ByRef str As List(Of String), Optional asSec As Boolean = False)
        If asSec Then
            If (Not psm_Vars.GlobalDB_ Is Nothing) Then
                For Each m As UsedMaterials In psm_Vars.GlobalDB_.UsedMaterials
                    If m.CommNameType = "Теплосеть" Then
                        str = m.ListMaters
                        Exit Sub
                    End If
                Next
            End If
        Else
            If psm_Vars.ActiveTrassa Is Nothing Then Exit Sub
            If Not psm_Vars.GlobalDB_ Is Nothing Then
                For Each m As UsedMaterials In psm_Vars.GlobalDB_.UsedMaterials
                    If m.CommNameType = psm_Vars.ActiveTrassa.TypeComm Then
                        str = m.ListMaters
                        Exit Sub
                    End If
                Next
            End If
        End If
    End Sub
    ''' <summary>
    ''' Reads materials one per line from the server profile DATABASE folder using the Windows-1251
    ''' encoding, which sys_Save_Materials also uses. A missing file is created empty, and an empty
    ''' list is returned. I/O errors are swallowed, and an empty list is returned then too.
    ''' </summary>
    Public Shared Function sys_Load_Materials_() As List(Of String)
        Dim out As New List(Of String)
        Dim PATH As String = psm_Vars.psmSettings.ROOT_PROFIL_SERVER + "\DATABASE\psm_Materials.txt"


        Try
            If Not FileSystem.FileExists(PATH) Then
                'Чтоб не было ошибки ...создадим файл
                FileSystem.WriteAllText(PATH, "", False, System.Text.Encoding.GetEncoding(1251))
            Else
                Dim Str() As String = System.IO.File.ReadAllLines(PATH, System.Text.Encoding.GetEncoding(1251))
                For i = 0 To Str.Length - 1
                    out.Add(Str(i))
                Next
            End If
        Catch ex As Exception

        End Try

        Return out
    End Function
    ''' <summary>
    ''' Overwrites the same file with psm_Vars.trb_Maters in the same encoding and reports any
    ''' failure in a message box.
    ''' </summary>
    Public Shared Sub sys_Save_Materials()
        Dim out As New List(Of String)
        Dim PATH As String = psm_Vars.psmSettings.ROOT_PROFIL_SERVER + "\DATABASE\psm_Materials.txt"

        Try
            Dim S() As String = psm_Vars.trb_Maters.ToArray
            System.IO.File.WriteAllLines(PATH, S, System.Text.Encoding.GetEncoding(1251))
        Catch ex As Exception
            psm_function_system.psm_Msg_Box("Не удалось сохранить материалы: " + ex.Message, MsgBoxStyle.OkOnly, "ПС Профиль")

        End Try
    End Sub

    ''' <summary>
    ''' Sections without Log_Pov get a new list of 1 to 6, which replaces the caller's list. Log_Pov
    ''' sections only have "2" appended to the existing list.
    ''' </summary>
    Public Shared Sub LOAD_U_TCOUNT(ByRef str As List(Of String), sec As psm_Universal_Sec)
        If Not sec.Log_Pov Then
            str = New sValues("1", "2", "3", "4", "5", "6").List
        Else
            str.Add("2")
        End If
    End Sub

    ''' <summary>
    ''' Looks up the record named NamePPUELE in the global catalog at indexGlobalCatalog and returns
    ''' the first data line whose second colon field equals the pipe's project diameter; a line like
    ''' "x : 159" matches diameter 159. The result is Nothing when the name or diameter is not
    ''' found, or on any error.
    ''' </summary>
    Public Shared Function AutoSelect_PPU_ELE_byName_Catalog(db As psm_db, indexGlobalCatalog As Integer, NamePPUELE As String, trb As Communic) As String
        Dim TrubDia As Integer = trb.GetProjectDia
        Try
            Dim cat As psm_dbCatalog = psm_Vars.GlobalDB_.GetListGlobalCatalogs(indexGlobalCatalog)

            Dim index As Integer = -1
            Dim Str As String = ""
            ' Step 2 walks only the name slots; the matching data block is at index + 1.
            For i = 0 To cat.RecordsCatalog.Count - 1 Step 2
                Str = cat.RecordsCatalog(i)
                If Str = NamePPUELE Then
                    index = i
                    Exit For
                End If
            Next
            ' If no name matches, Nothing is returned.
            If index = -1 Then Return Nothing
            Dim data_ As String = cat.RecordsCatalog(index + 1)
            Dim DIA() As String = data_.Split(vbLf)

            Dim diam As String

            '---Найдем элемент с таким диаметром---
            For i = 0 To DIA.Count - 1
                diam = DIA(i).Split(":")(1).Trim
                ' A non-numeric second field makes CDbl throw, so the Catch returns Nothing even
                ' if a later line would have matched.
                If CDbl(diam) = TrubDia Then Return DIA(i)
            Next

            cat = Nothing
            Return Nothing

        Catch ex As Exception
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' Collects only the names (even slots); on error it returns the names gathered so far.
    ''' </summary>
    Public Shared Function Load_PPU_ELE_Names_Catalog_From_psmDB(db As psm_db, indexGlobalCatalog As Integer) As List(Of String)
        Dim out As New List(Of String)
        Try
            Dim cat As psm_dbCatalog = psm_Vars.GlobalDB_.GetListGlobalCatalogs(indexGlobalCatalog)
            For i = 0 To cat.RecordsCatalog.Count - 1 Step 2
                out.Add(cat.RecordsCatalog(i))
            Next
            cat = Nothing
        Catch ex As Exception

        End Try
        Return out
    End Function

    ''' <summary>
    ''' Gathers materials from every UsedMaterials entry whose type matches the active route's type,
    ''' ignoring case. With asFutlar set, only entries containing "{фут}" are kept.
    ''' </summary>
    Public Shared Function LOAD_LIST_TRUB_CATALOG_BYNAME(ByVal asFutlar As Boolean) As List(Of String)
        Dim L As New List(Of String)
        Try
            If psm_Vars.ActiveTrassa Is Nothing Then Return L

            For Each MATER As UsedMaterials In psm_Vars.GlobalDB_.UsedMaterials
                If MATER.CommNameType.ToUpper = psm_Vars.ActiveTrassa.TypeComm.ToUpper Then
                    If asFutlar Then
                        For Each s As String In MATER.ListMaters
                            If s.IndexOf("{фут}") <> -1 Then
                                L.Add(s)
                            End If
                        Next
                    Else
                        For Each s As String In MATER.ListMaters
                            L.Add(s)
                        Next
                    End If
                End If
            Next

        Catch ex As Exception

        End Try
        Return L

    End Function
    ''' <summary>
    ''' With Full set, str is replaced by the catalog's Dias list. Otherwise each entry is cut to
    ''' its first three colon fields ("a:b:c:d" becomes "a:b:c"). An entry with two fields is kept
    ''' as two fields, and one with no colon is kept whole; the index errors thrown in those cases
    ''' drive the fallbacks. An unknown catalog name leaves str empty.
    ''' </summary>
    Public Shared Sub LOAD_LIST_TRUB_DIAMETRS_BYCATOLOGNAME(ByRef str As List(Of String), ByVal catName As String, ByVal Full As Boolean)
        str.Clear()
        Try
            Dim WORK_TRUB_CATALOG As TrubCatalog = psm_Vars.GlobalDB_.TrbCatalogs.FindByName(catName)

            If Full Then
                str = WORK_TRUB_CATALOG.Dias
                Exit Sub
            End If

            Dim PDvr() As String

            For i = 0 To WORK_TRUB_CATALOG.Dias.Count - 1
                PDvr = WORK_TRUB_CATALOG.Dias(i).Split(":")
                Try
                    str.Add(PDvr(0) + ":" + PDvr(1) + ":" + PDvr(2))
                Catch ex As Exception
                    Try
                        str.Add(PDvr(0) + ":" + PDvr(1))
                    Catch ex2 As Exception
                        str.Add(WORK_TRUB_CATALOG.Dias(i))
                    End Try
                End Try

            Next

        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Keeps only non-blank entries whose colon fields are all IsNumeric, so "10:2.5" is kept and
    ''' "10:abc" is dropped.
    ''' </summary>
    Public Shared Sub LOAD_LIST_PARAMS_RESERVUAR(ByRef ParamList As List(Of String), ByVal catName As String)
        ParamList.Clear()

        Try
            Dim WORK_TRUB_CATALOG As TrubCatalog = psm_Vars.GlobalDB_.TrbCatalogs.FindByName(catName)
            For Each PRM As String In WORK_TRUB_CATALOG.Dias
                If PRM.Trim = "" Then Continue For
                Try
                    Dim PDvr() As String = PRM.Split(":")
                    Dim IsNum As Boolean = True
                    For Each nu As String In PDvr
                        If Not IsNumeric(nu) Then
                            IsNum = False
                            Exit For
                        End If
                    Next
                    If IsNum Then
                        ParamList.Add(PRM)
                    End If
                Catch ex As Exception

                End Try
            Next

        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Uses the same field trimming and Full behaviour as LOAD_LIST_TRUB_DIAMETRS_BYCATOLOGNAME.
    ''' </summary>
    Public Shared Sub LOAD_LIST_TELEPHONE_COLODEC(ByRef str As List(Of String), ByVal catName As String, ByVal Full As Boolean)
        str.Clear()
        Try
            Dim WORK_TRUB_CATALOG As TrubCatalog = psm_Vars.GlobalDB_.TrbCatalogs.FindByName(catName)

            If Full Then
                str = WORK_TRUB_CATALOG.Dias
                Exit Sub
            End If

            Dim PDvr() As String

            For i = 0 To WORK_TRUB_CATALOG.Dias.Count - 1
                PDvr = WORK_TRUB_CATALOG.Dias(i).Split(":")
                Try
                    str.Add(PDvr(0) + ":" + PDvr(1) + ":" + PDvr(2))
                Catch ex As Exception
                    Try
                        str.Add(PDvr(0) + ":" + PDvr(1))
                    Catch ex2 As Exception
                        str.Add(WORK_TRUB_CATALOG.Dias(i))
                    End Try
                End Try

            Next

        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' A GNB route gets the two well entries, but a "Теплосеть" route then overrides them. Any
    ''' other route leaves str unchanged.
    ''' </summary>
    Public Shared Sub LOAD_LIST_SUB_TRASSES(ByRef str As List(Of String))
        If psm_Vars.ActiveTrassa Is Nothing Then Exit Sub
        Dim tr As Trassa = psm_Vars.ActiveTrassa
        If tr.IsGNB Then
            str = New sValues("Скважина №1", "Скважина №2").List
        End If
        If tr.TypeComm = "Теплосеть" Then
            str = New sValues("Теплосеть", "Дренаж").List
        End If
        tr = Nothing
    End Sub

    ''' <summary>
    ''' Replaces str with the full catalog list. As a side effect, it stores the first recommended
    ''' branch diameter in otv.D_otv_list; when there are no recommendations, D_otv_list is left
    ''' untouched.
    ''' </summary>
    Public Shared Sub LOAD_LIST_TRUB_DIAMETRS_BYCATOLOGNAME_OTV(ByRef str As List(Of String), ByVal catName As String, ByRef otv As Troinik_otvetvlenie)
        str.Clear()
        Try
            Dim WORK_TRUB_CATALOG As TrubCatalog = psm_Vars.GlobalDB_.TrbCatalogs.FindByName(catName)
            str = WORK_TRUB_CATALOG.Dias

            '---- Дополнительно загрузим рекомендуемые диаметры ------
            Dim RecDias As New List(Of String)
            LOAD_PPU_OTV_DIAMETRS(RecDias, otv)
            If RecDias.Count > 0 Then otv.D_otv_list = RecDias(0)

        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' FindTypeSec searches these labels for a "WxH" size, so the bracketed sizes must keep that
    ''' form.
    ''' </summary>
    Public Shared Sub LOAD_TYPE_SEC(ByRef str As List(Of String))
        str.Add("4 отв. (310x240)")
        str.Add("4 отв. (600x150)")
        str.Add("6,8 отв. (630x240)")
        str.Add("12 отв. (640x360)")
        str.Add("24 отв. (900x480)")
        str.Add("36 отв. (900x720)")
        str.Add("48 отв. (1180x720)")
    End Sub
    Public Shared Sub LOAD_TYPE_OSN(ByRef str As List(Of String))
        str.Add("бетон")
        str.Add("гравий")
        str.Add("песок")
    End Sub

    ''' <summary>
    ''' Appends the names (even slots) of global catalog 3.
    ''' </summary>
    Public Shared Sub LOAD_GROUPE_NAME(ByRef str As List(Of String))
        Try
            Dim cat As psm_dbCatalog = psm_Vars.GlobalDB_.GetListGlobalCatalogs(3)

            For i = 0 To cat.RecordsCatalog.Count - 1 Step 2
                str.Add(cat.RecordsCatalog(i))
            Next

            cat = Nothing

        Catch ex As Exception

        End Try
        Return
    End Sub

    ''' <summary>
    ''' Builds "w x h" from the size without spaces, so w 600 and h 150 match "4 отв. (600x150)".
    ''' With no match or on an error, the function ends without Return and yields the Boolean
    ''' default, False.
    ''' </summary>
    Public Shared Function FindTypeSec(gb As Gabarit) As Boolean
        Dim TypeSecs As New List(Of String)
        LOAD_TYPE_SEC(TypeSecs)
        Try
            For i = 0 To TypeSecs.Count - 1
                If psm_atm.psm_sys.Str_FindSubStr(TypeSecs(i), gb.w + "x" + gb.h, True, 0) Then
                    Return True
                End If
            Next
        Catch ex As Exception

        End Try
    End Function

    Public Shared Sub LOAD_LEFT_RIGHT(ByRef str As List(Of String))
        str.Add("слева")
        str.Add("справа")
    End Sub

    ''' <summary>
    ''' The optional "(не выбрано)" entry goes ahead of the shape names, which follow in library
    ''' order.
    ''' </summary>
    Public Shared Sub LOAD_SHAP_NAME(ByRef str As List(Of String), with_Not_val As Boolean)
        If with_Not_val Then str.Add("(не выбрано)")
        For i = 0 To psm_Vars.Libs_Shaps.Count - 1
            str.Add(psm_Vars.Libs_Shaps(i).Name)
        Next
    End Sub

    Public Shared Sub LOAD_MASX(ByRef str As List(Of String))
        str.Add("100")
        str.Add("200")
        str.Add("250")
        str.Add("500")
        str.Add("1000")
        str.Add("2000")
        str.Add("5000")

    End Sub

    ''' <summary>
    ''' The extra "50" appears first only for the 110 kV network type. With no active route, the
    ''' access throws, is caught, and only 100 and 200 are added.
    ''' </summary>
    Public Shared Sub LOAD_MASY(ByRef str As List(Of String))
        Try
            If psm_Vars.ActiveTrassa.TypeComm = "Сеть электроснабжения от 110 кВ" Then
                str.Add("50")
            End If
        Catch ex As Exception

        End Try

        str.Add("100")
        str.Add("200")
    End Sub

    Public Shared Sub LOAD_INVERT(ByRef str As List(Of String))
        str.Add("Прямое")
        str.Add("Обратное")
    End Sub

    Public Shared Sub LOAD_TYPE_KABEL(ByRef str As List(Of String))
        str.Add("Низкого напряжения (до 110 kB)")
        str.Add("Высокого напряжения")
    End Sub

    ''' <summary>
    ''' The labels are padded with spaces to line up in the list, so any code that compares against
    ''' them must use the exact padded text.
    ''' </summary>
    Public Shared Sub LOAD_FILTERS(ByRef str As List(Of String))
        str.Add("содержит <Ключевое имя блока>")
        str.Add("в начале <Ключевое имя блока>")
        str.Add("в конце  <Ключевое имя блока>")
        str.Add("равно    <Ключевое имя блока>")
    End Sub


End Class
End Namespace
