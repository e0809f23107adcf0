' Reloads the plugin's shared data and its tree view from several sources: solutions other users
' published in a server folder, triangles read from drawing primitives, trasses read from the open
' drawing or from a separate DWG file, and geology marks. Loaded data goes into shared psm_Vars
' collections (SvTrasses, PrTrasses, Treangles), and the tree builders read those collections
' afterwards, so a load has to run before its tree refresh. COMM_RELOAD_PROJAXE fills PrTrasses
' and then calls COMM_RELOAD_TRASSES_TREE_ITEMS. That method sorts the list by SolutionName with a
' recursive quicksort and groups it by TypeComm. Both the server load and the project refresh end
' by passing their trass list, together with its communication collection, to
' COMM_LOAD_COLLECTION_PROJECT_TRASSES.
Imports System.Linq
Imports obmevel.psm_dc.psm_pskgRedactor
Imports obmevel.psm_knl
Imports obmevel.psm_knl.psm_Global
Imports obmevel.psm_knl.psm_Kernel
Imports Autodesk.AutoCAD.DatabaseServices

Namespace psm_Cmd

    Partial Public Class psm_commads

        ''' <summary>
        ''' Does nothing unless the main form exists and a current plan order is set. For each
        ''' subfolder of ROOT_PUBLIC_SERVER\CURR_PLAN_ZAKAZ it reads the folder's info file to get
        ''' plan names and drops the current plan. It then loads every XML or PSL file in each
        ''' remaining plan folder as a remote Trassa. asRemote is passed unchanged to
        ''' psm_Server_Solution_load.
        ''' </summary>
        Public Shared Sub COMM_RELOAD_SERVER_SOLUTION_SELECT_OLD(ByVal asRemote As Boolean)

            'функции AutoCAD2014
            If Not Fmain_ Is Nothing AndAlso psm_Vars.CURR_PLAN_ZAKAZ <> "" Then
                Fmain_.Lst_Comms_Add(Now.ToString & "  ________________________________")
                Fmain_.Lst_Comms_Add("Загрузка 3d-решений других пользователей")
                ' Clearing first means a reload replaces the earlier server solutions instead of
                ' adding to them.
                psm_Vars.SvTrasses.Clear()
                Dim _fold As String = psm_Vars.psmSettings.ROOT_PUBLIC_SERVER & "\" & psm_Vars.CURR_PLAN_ZAKAZ
                Dim PatPRO As String = "*.XML"
                Dim PatPROLEG As String = "*.PSL"
                ' CountAllSolutions counts every file tried. AllCountSolution and
                ' CountNeLoadSolutions both grow only for solutions that have a Trubs list, so the
                ' two always end equal.
                Dim CountAllSolutions As Integer = 0
                Dim AllCountSolution As Integer = 0
                Dim failedFiles As String = ""
                Dim CountNeLoadSolutions As Integer = 0
                For Each _folder As String In System.IO.Directory.GetDirectories(_fold)
                    Dim folder As String = _folder & "\"
                    Dim plName As String = ObjAcfNet.GET_GUID_FILE_PLAN 'Функция LOADPL() может изменять переменную текущего проекта на чужой(Чисто не знаю почему!) - 14.11.2013.
                    ' The plan name is read again and stored for every folder, so each folder's
                    ' own-plan exclusion uses a fresh value.
                    psm_Vars.PLAN_NAME = plName
                    'чтение информации чужого проекта
                    Dim infData As System.Collections.Generic.HashSet(Of String)
                    infData = Load_Info_File_plan(folder)
                    Dim FoldersPlanOtherUsers As New List(Of String)
                    If Not infData Is Nothing Then
                        'список папок проектов пользователей пользователей, ину за исключением текущего
                        For Each nm As String In infData
                            FoldersPlanOtherUsers.Add(folder & nm)
                        Next
                        ' Removing folder & plName skips the user's own plan folder. If the info
                        ' file does not list that name, Remove leaves the list unchanged.
                        FoldersPlanOtherUsers.Remove(folder & plName)
                        If FoldersPlanOtherUsers.Count <> 0 Then
                            For Each f1 As String In FoldersPlanOtherUsers
                                Dim lst_PRO As System.Collections.ObjectModel.ReadOnlyCollection(Of String) = Nothing
                                Try
                                    ' Only the top level is searched, with both patterns. On
                                    ' failure the folder is created and the listing is tried once
                                    ' more. If that also fails, lst_PRO stays Nothing and the plan
                                    ' folder is skipped.
                                    lst_PRO = FileIO.FileSystem.GetFiles(f1, FileIO.SearchOption.SearchTopLevelOnly, PatPRO, PatPROLEG)
                                Catch ex As Exception
                                    PSM_CREATE_DIRECTORY(f1)
                                    Try
                                        lst_PRO = FileIO.FileSystem.GetFiles(f1, FileIO.SearchOption.SearchTopLevelOnly, PatPRO, PatPROLEG)
                                    Catch ex2 As Exception

                                    End Try
                                End Try
                                If Not lst_PRO Is Nothing Then
                                    Try
                                        psm_Vars.CurrTypeObjLoad = "пр. сетей с сервера"
                                        For i13 As Integer = 0 To lst_PRO.Count - 1
                                            Try
                                                ' With fewer than 10 files, progress is reported for
                                                ' each one. Otherwise it is reported only at i13 =
                                                ' 0, 10, 20 and so on. Progress errors are swallowed
                                                ' so they cannot stop the load.
                                                If lst_PRO.Count < 10 Then
                                                    psm_Vars.prog_load.OutCurrent_(i13, lst_PRO.Count)
                                                ElseIf i13 Mod 10 = 0 Then
                                                    psm_Vars.prog_load.OutCurrent_(i13, lst_PRO.Count)
                                                End If
                                            Catch ex As Exception

                                            End Try
                                            Dim ff As String = lst_PRO(i13)
                                            'прогрузка трасс в случае если трасса уже загружена в этот проект то и не прогружать ее
                                            CountAllSolutions += 1
                                            Dim srvTrs As Trassa = psm_Server_Solution_load(ff, asRemote)
                                            If Not srvTrs Is Nothing Then
                                                srvTrs.PublicFile = ff
                                                srvTrs.RemoteSolution = True
                                                ' A loaded solution with no Trubs list is counted as
                                                ' tried, but it is neither added nor written to
                                                ' failedFiles. It shows up only as a gap between the
                                                ' two counts.
                                                If Not srvTrs.Trubs Is Nothing Then
                                                    For Each cm As Communic In srvTrs.Trubs
                                                        ' The back-link lets each communication reach its
                                                        ' owning trass once it is in the shared collection.
                                                        cm.MyTrassa = srvTrs
                                                    Next
                                                    psm_Vars.SvTrasses.Add(srvTrs)
                                                    CountNeLoadSolutions += 1
                                                    AllCountSolution += 1
                                                End If
                                            Else
                                                ' Only files for which the loader returned Nothing
                                                ' are listed, one per line.
                                                failedFiles &= ff & vbCrLf
                                            End If
                                        Next
                                        psm_Vars.CurrTypeObjLoad = ""
                                    Catch ex As Exception

                                    End Try
                                End If
                            Next
                        End If
                    End If
                Next

                ' The summary appears only in test mode (ForTets = "Да") and only when some files
                ' did not yield a solution. For example, 12 tried and 10 loaded shows "10 из 12".
                If CountAllSolutions <> AllCountSolution And psm_Vars.psmSettings.ForTets = "Да" Then
                    psm_Msg_Box("Загруженно 3d-решений других участников " & AllCountSolution.ToString & " из " & CountAllSolutions.ToString & "." & vbCr & "Файлы, из которых не были загружены решения:" & vbCrLf & failedFiles, MsgBoxStyle.OkOnly, "ПС Профиль")
                End If

                Try
                    ' Fetches or creates the SV_TRS root, empties it and refills it from
                    ' SvTrasses. When the "Проектные решения" category is active, the node is also
                    ' removed from dTree and passed to MoveNode. Errors here are swallowed, so the
                    ' log line and the collection load below still run.
                    Dim Nd = Fmain_.Forms_CreateOrGetRoot("SV_TRS", "Профили других пользователей[" & CountNeLoadSolutions & "]", "trs (2).bmp")
                    Nd.Nodes.Clear()
                    For i As Integer = 0 To psm_Vars.SvTrasses.Count - 1
                        COMM_ADD_ITEM_TRASSES_TREE(Nd, psm_Vars.SvTrasses.Item(i), True)
                    Next

                    Fmain_.EditText_Node("SV_TRS", "Профили других пользователей", CountNeLoadSolutions)

                    If psm_Vars.CAT_CURR = "Проектные решения" Then
                        CType(Fmain_.dTree, TreeView).Nodes.RemoveByKey("SV_TRS")
                        Fmain_.MoveNode(Fmain_.dTree, "SV_TRS", False)
                    End If

                Catch ex As Exception

                End Try

                Fmain_.Lst_Comms_Add("Загружено: " & psm_Vars.SvTrasses.Count & " решений")
                Fmain_.ME_REFRESH

                ' Runs even when nothing was found, so the communication collection is rebuilt
                ' from whatever SvTrasses now holds.
                COMM_LOAD_COLLECTION_PROJECT_TRASSES(psm_Vars.SvTrasses, psm_Vars.SvComms)

            End If
        End Sub

        ''' <summary>
        ''' Replaces prog_load with a new two-step progress object before reading triangles, and
        ''' resets the bar to zero before the marker pass.
        ''' </summary>
        Public Shared Sub COMM_RELOAD_TREANGS()
            'RELOAD_TREANGRES
            psm_Vars.prog_load = New psm_Service_Progress(Fmain_.Progress, 2)
            acad_Load_Treangs_FromPrimitive()
            Fmain_.Lst_Comms_Add("Считано: " & CStr(psm_Vars.Treangles.Count) & " элементов")

            Fmain_.Progress.Value = 0

            '19.04.2013. Изменения (Хрень какая-то!!!)
            COMM_BLACK_TREANG_MARKER_2PIKET()

        End Sub

        ''' <summary>
        ''' TrgDataErr is passed ByRef so the loader can return error text to the caller.
        ''' </summary>
        Public Shared Sub COMM_RELOAD_RED_TREANGS(ByRef TrgDataErr As String)
            'RELOAD_TREANGRES
            psm_Vars.prog_load = New psm_Service_Progress(Fmain_.Progress, 2)
            acad_Load_RedTreangs_FromPrimitive(TrgDataErr)
        End Sub

        ''' <summary>
        ''' Returns Nothing when the file is missing, when the DWG cannot be read (a message is
        ''' shown first), or when reading trasses throws. Otherwise it returns the trasses read from
        ''' a side database that is not tied to an open document.
        ''' </summary>
        Public Shared Function COMM_LOAD_SOLUTION_FROM_DWG(ByVal dwgFile As String) As Trasses
            If System.IO.File.Exists(dwgFile) = False Then
                Return Nothing
            End If

            ' The constructor arguments request no default drawing and no document, which leaves
            ' an empty database ready for ReadDwgFile.
            Dim acDd As Database = New Database(False, True)
            Try
                acDd.ReadDwgFile(dwgFile, System.IO.FileShare.Read, False, Nothing)
            Catch ex As System.Exception
                psm_Msg_Box("Файл" & " " & dwgFile & vbCrLf & "не соответствует текущей версии AutoCAD или испорчен." & vbCrLf & ex.Message, MsgBoxStyle.OkOnly, "ПС Профиль")
                acDd.Dispose()
                Return Nothing
            End Try

            Dim rTrss As Trasses = Nothing
            Try
                rTrss = acad_Load_Trasses_FromPrimitive(False, False, acDd)
            Catch ex As Exception
                ' Finally still runs after this Return, so the database is disposed on the error
                ' path too.
                Return Nothing
            Finally
                acDd.Dispose()
            End Try

            Return rTrss
        End Function

        'Загрузка проектируемых сетей
        Public Shared Sub COMM_RELOAD_PROJAXE(ByVal WithAddHistory As Boolean, ByVal withReLoadUchastky As Boolean, Optional ByVal oldLoad As Boolean = True)
            ' Exits when there is no main form. With oldLoad False, PrTrasses is not re-read and
            ' the tree is rebuilt from its current contents. A load error is shown and the
            ' previous PrTrasses is kept.
            If Fmain_ Is Nothing Then Exit Sub

            If oldLoad Then
                Try
                    psm_Vars.PrTrasses = acad_Load_Trasses_FromPrimitive(WithAddHistory, False, Nothing)
                Catch ex As Exception
                    MessageBox.Show("acad_Load_Trasses_FromPrimitive = " & ex.Message)
                End Try
            End If

            ' The root label carries the trass count in square brackets, and
            ' COMM_RELOAD_TRASSES_TREE_ITEMS rewrites it.
            COMM_RELOAD_TRASSES_TREE_ITEMS(Fmain_.Forms_CreateOrGetRoot("PR_TRS", "Профили проектируемых сетей[" & psm_Vars.PrTrasses.Count & "]", "trs (2).bmp"))

            Fmain_.ME_REFRESH()

            ' Runs after the tree is built and refreshed. Its errors are shown in a message, not
            ' thrown.
            If withReLoadUchastky Then
                Try
                    COMM_REFRESH_FROM_ACADXREC_TRUBS_DATA_ALL_LOCAL_PROJECT_TRASSES()
                Catch ex As Exception
                    MessageBox.Show("Ошибка 003" & ex.Message)
                End Try
            End If
        End Sub

        ''' <summary>
        ''' Sorts trss in place by SolutionName between First and Last inclusive, partitioning
        ''' around the middle element and recursing on each side. Example: [C, A, B] with 0..2 takes
        ''' pivot A. The first pass swaps C and A, giving [A, C, B], and stops with i2 = 1, j2 = 0.
        ''' Recursing on 1..2 with pivot C swaps C and B, giving [A, B, C]. For an empty list the
        ''' pivot read throws, the exception is swallowed, and the list is left unchanged.
        ''' </summary>
        Public Shared Sub sorted_trassa_ByName(ByRef trss As Trasses, ByVal First As Integer, ByVal Last As Integer)
            Try
                Dim i2, j2 As Integer
                Dim pivot2 As Trassa

                i2 = First
                j2 = Last
                pivot2 = trss((First + Last) \ 2)
                Do
                    While trss(i2).SolutionName < pivot2.SolutionName
                        i2 = i2 + 1
                    End While
                    While trss(j2).SolutionName > pivot2.SolutionName
                        j2 = j2 - 1
                    End While
                    If i2 <= j2 Then
                        psm_User.functions.SwapTrs(trss(i2), trss(j2))
                        i2 = i2 + 1
                        j2 = j2 - 1
                    End If
                Loop Until i2 > j2
                If (First < j2) Then
                    sorted_trassa_ByName(trss, First, j2)
                End If
                If (i2 < Last) Then
                    sorted_trassa_ByName(trss, i2, Last)
                End If
                Return
            Catch ex As Exception

            End Try
        End Sub

        ''' <summary>
        ''' Rebuilds the project-network tree under nds. It sorts PrTrasses, sets each trass's
        ''' MyTreeNode to a group node, adds the trass items under those groups, and finally
        ''' attaches the groups to nds.
        ''' </summary>
        Public Shared Sub COMM_RELOAD_TRASSES_TREE_ITEMS(ByVal nds As TreeNode)
            nds.Text = "Профили проектируемых сетей[" & psm_Vars.PrTrasses.Count & "]"

            nds.Nodes.Clear()

            '- сортировка проектов по имени
            Try
                sorted_trassa_ByName(psm_Vars.PrTrasses, 0, psm_Vars.PrTrasses.Count - 1)
            Catch ex As Exception

            End Try

            Dim NeNodes_ As List(Of TreeNode) = Nothing
            '- Создание групп проектируемый сетей
            For Each prTrs As Trassa In psm_Vars.PrTrasses
                ' Dropping "_AUTO" puts a type and its _AUTO variant into the same group.
                Dim ff As String = prTrs.TypeComm.Replace("_AUTO", "")

                ' The group list is created lazily. If PrTrasses is empty, NeNodes_ stays Nothing
                ' and nds ends up with no children. Groups appear in the order of their first
                ' trass in the sorted list.
                If NeNodes_ Is Nothing Then
                    NeNodes_ = New List(Of TreeNode)
                    Dim NewPRTRS As New TreeNode(ff, 31, 31)
                    NeNodes_.Add(NewPRTRS)
                    prTrs.MyTreeNode = NewPRTRS
                Else
                    Dim FlCrt As Boolean = True
                    For Each nn In NeNodes_
                        If nn.Text = ff Then
                            prTrs.MyTreeNode = nn
                            FlCrt = False
                            Exit For
                        End If
                    Next
                    If FlCrt Then
                        Dim NewPRTRS As New TreeNode(ff, 31, 31)
                        NeNodes_.Add(NewPRTRS)
                        prTrs.MyTreeNode = NewPRTRS
                    End If
                End If
            Next

            '- Формирование дерева проектируемых сетей
            For Each pr As Trassa In psm_Vars.PrTrasses
                ' Items are added before the group labels change, so the counts written below
                ' include them.
                COMM_ADD_ITEM_TRASSES_TREE(pr.MyTreeNode, pr, False)
            Next

            If Not NeNodes_ Is Nothing Then
                For Each nn As TreeNode In NeNodes_
                    ' Chr(91) and Chr(93) are square brackets, so a group "X" holding 3 items
                    ' becomes "X[3]".
                    nn.Text = nn.Text & Chr(91) & nn.Nodes.Count & Chr(93)
                    nds.Nodes.Add(nn)
                Next
            End If
        End Sub

        ''' <summary>
        ''' Calls acadnet_Project_XRec_Load on each project trass in index order, then rebuilds
        ''' PrComms from PrTrasses. The collection load therefore reads the updated trasses.
        ''' </summary>
        Public Shared Sub COMM_REFRESH_FROM_ACADXREC_TRUBS_DATA_ALL_LOCAL_PROJECT_TRASSES()
            For i As Integer = 0 To PrTrasses.Count - 1
                acadnet_Project_XRec_Load(PrTrasses(i))
            Next
            COMM_LOAD_COLLECTION_PROJECT_TRASSES(PrTrasses, PrComms)
        End Sub

        'RELOAD_REALWORLD_DOXISA
        Public Shared Sub COMM_RELOAD_GEOLOGY()
            ' Writes a timestamped header and the current size of GeologyPikes to the command log.
            ' The count is whatever that collection already holds.
            If Fmain_ Is Nothing Then Exit Sub

            Fmain_.Lst_Comms_Add(Now.ToString & "  ________________________________")
            Fmain_.Lst_Comms_Add("Считывание объектов для геологии с чертежа AutoCAD")

            Fmain_.Lst_Comms_Add("Считано:")
            Fmain_.Lst_Comms_Add("Отметок " & CStr(GeologyPikes.Count) & " объектов")
        End Sub

    End Class
End Namespace
