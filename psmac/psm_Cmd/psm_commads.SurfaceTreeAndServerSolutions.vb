' Rebuilds parts of the main form's tree and some shared global lists from the open drawing and
' from other users' route solutions. Surface items in psm_Vars.Poverhs become tree nodes whose
' icon depends on keywords in their names. Entities selected from fixed layers fill global lists
' such as the tee-branch specification and vPrPikets. COMM_UPDATE_PR_COMMS runs a project reload,
' then the solution tree rebuild, then object indexing. The solution tree groups SvTrasses by
' author, and SvComms is refilled with every pipe of those routes only at the end of that rebuild.
#Region "Imports"
Imports System.Runtime.InteropServices
Imports System.IO
Imports System.Drawing
Imports System.Math
Imports System.Windows.Forms

Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.Geometry, Point3d = Autodesk.AutoCAD.Geometry.Point3d
Imports Autodesk.AutoCAD.Runtime
Imports Autodesk.AutoCAD.GraphicsInterface
Imports psm_intf.dwgDatabase.DWGdatabase

Imports obmevel.psm_knl
Imports obmevel.psm_knl.psm_function_system
Imports obmevel.psm_knl.psm_acad_Global
Imports obmevel.psm_knl.psm_acad_function
Imports obmevel.psm_knl.psm_Kernel
Imports obmevel.psm_field_function

Imports obmevel.psm_db.psm_data_function

Imports psm_proj

#End Region

Namespace psm_Cmd
Partial Public Class psm_commads
#Region "Дополнительные поверхности"

    ''' <summary>
    ''' Clears the POV root and adds one node per surface in Poverhs order, so the tree mirrors the
    ''' current list exactly.
    ''' </summary>
    Public Shared Sub RELOAD_POVERHN_TREE()

        Dim NodeUru = Fmain_.Forms_CreateOrGetRoot("POV", "Элементы на поверхности земли", "pov.bmp")
        NodeUru.Nodes.Clear()

        For i As Integer = 0 To psm_Global.psm_Vars.Poverhs.Count - 1
            Dim s As String = "pov_Zabor.bmp"
            ' The checks run in sequence and a later match overwrites an earlier one. A name
            ' containing both "Здание" and "Опора" gets Opora.bmp, and a name matching nothing
            ' keeps pov_Zabor.bmp.
            If Str_FindSubStr(psm_Global.psm_Vars.Poverhs(i).Name, "Граница поверхности", True, 0) Or Str_FindSubStr(psm_Global.psm_Vars.Poverhs(i).Name, "Граница поверхностей", True, 0) Then
                s = "pov_dor.bmp"
            End If
            If Str_FindSubStr(psm_Global.psm_Vars.Poverhs(i).Name, "Здание", True, 0) Then
                s = "pov_home.bmp"
            End If
            If Str_FindSubStr(psm_Global.psm_Vars.Poverhs(i).Name, "Котлован", True, 0) Then
                s = "pov_kotlovan.bmp"
            End If
            If Str_FindSubStr(psm_Global.psm_Vars.Poverhs(i).Name, "рельс", True, 0) Then
                s = "pov_relsa.bmp"
            End If
            If Str_FindSubStr(psm_Global.psm_Vars.Poverhs(i).Name, "Опора", True, 0) Then
                s = "Opora.bmp"
            End If
            ' The surface's AXE.ID is both the node key and its Tag, so the node can be found by
            ' key or read back from the Tag.
            NodeUru.Nodes.Add(psm_Global.psm_Vars.Poverhs(i).AXE.ID, psm_Global.psm_Vars.Poverhs(i).Name, s, s).Tag = psm_Global.psm_Vars.Poverhs(i).AXE.ID
        Next
    End Sub
#End Region

#Region "Загрузка прокладок"
    Public Shared Sub COMM_SHOW_DB_CONSTRUCTOR(ByVal col As DataColdec)

        ' The dialog gets the active route's network type and the passed well data. Using disposes
        ' the form once the modal dialog closes.
        Using dlg As Form = CType(New milania.FrmLibConstr() With {.NetType = psm_Global.psm_Vars.ActiveTrassa.TypeComm, .data = col}, Form)
            Call dlg.ShowDialog()
        End Using

    End Sub

    Public Shared Sub COMM_LOAD_SPECIFICATION_ALL_OBJECTS()
        COMM_LOAD_SPECIFICATION_PPU_TROINIK_OTV()

    End Sub
    Public Shared Sub COMM_LOAD_SPECIFICATION_PPU_TROINIK_OTV()

        ' The global list is cleared in place rather than replaced, so every holder of the same
        ' reference sees the new contents.
        Dim sset = acadnet_primitive_Select("_PSM_PPU_TROINIK_OTVETVLENIE", "LWPOLYLINE", "", Nothing)
        Dim TrojOtv As List(Of Troinik_otvetvlenie) = psm_Global.psm_Vars.izSpec_TroynikOtvPPU
        TrojOtv.Clear()
        If sset Is Nothing Then
            TrojOtv.Clear()
        Else
            For i = 0 To sset.Count - 1
                ' Each entity is read on its own, and a failure silently skips that entity, so the
                ' list can end up shorter than the selection.
                Try
                    Dim objID As ObjectId = sset.Item(i).ObjectId

                    Dim nameID As String = ""
                    Dim kParam As Troinik_otvetvlenie
                    Dim piket1 As piket = Nothing
                    acadnet_Primitive_GetByID(objID, Nothing, nameID, piket1)
                    ' The specification object comes from the xdata keyed by nameID after the
                    ' primitive lookup.
                    kParam = acad_ppu_function.acadnet_PPU_Troinik_GetXdata(nameID)

                    TrojOtv.Add(kParam)
                Catch EX As Exception

                End Try
            Next
        End If

    End Sub

    Public Shared Sub COMM_UPDATE_PR_COMMS()
        ' The order matters: axes reload first, then the solution tree, then indexing. An
        ' exception in any step silently skips the steps after it.
        Try
            Call COMM_RELOAD_PROJAXE(False, True, True)
            Call COMM_RELOAD_SERVER_SOLUTION_NEW()
            Call psm_User.functions.INDEX_ADD_ALL_OBJECTS(False)

        Catch EX As Exception

        End Try
    End Sub
#End Region

#Region "Загрузка векторной основы"
    Public Shared Sub COMM_LOAD_VINOSKY()
        ' The selection sets are declared outside the Try so that Finally can dispose all three
        ' even when reading fails.
        Dim ArrSS(2) As Object
        Try

            ' Reset so that the list is created only once some selection yields pickets. The check
            ' after the loop and the Catch both ensure it is never Nothing on exit.
            psm_Global.psm_Vars.vPrPikets = Nothing
            Dim Arr(2) As Object
            ' Slot 0 holds callout blocks, and slots 1 and 2 hold TEXT and MTEXT from the
            ' well-number layer. Their pickets are appended in that slot order.
            ArrSS(0) = acadnet_primitive_Select("_PSM_VINOSKA", "INSERT", "", Nothing)
            ArrSS(1) = acadnet_primitive_Select("_PSM_NUMBER_COLODEC_TEXT", "TEXT", "", Nothing)
            ArrSS(2) = acadnet_primitive_Select("_PSM_NUMBER_COLODEC_TEXT", "MTEXT", "", Nothing)
            For j = 0 To ArrSS.Length - 1
                If Not ArrSS(j) Is Nothing Then
                    Arr(j) = COMM_READ_ALLPNT_NAME_FROMPLAN(ArrSS(j))
                    If Not Arr(j) Is Nothing Then
                        If psm_Global.psm_Vars.vPrPikets Is Nothing Then psm_Global.psm_Vars.vPrPikets = New arrPikets
                        For i As Integer = 0 To Arr(j).Count - 1
                            CType(psm_Global.psm_Vars.vPrPikets, List(Of piket)).Add(Arr(j).Item(i))
                        Next
                    End If
                End If
            Next

            If psm_Global.psm_Vars.vPrPikets Is Nothing Then psm_Global.psm_Vars.vPrPikets = New arrPikets

        Catch ex As Exception
            ' On any error, the pickets gathered so far are discarded and an empty list is left
            ' instead.
            psm_Global.psm_Vars.vPrPikets = New arrPikets
        Finally
            acad_function_net.SelSet_Dispose(ArrSS(0))
            acad_function_net.SelSet_Dispose(ArrSS(1))
            acad_function_net.SelSet_Dispose(ArrSS(2))
        End Try
    End Sub
#End Region

#Region "Объединение комуникаций"
    ''' <summary>
    ''' dest is emptied, then gets every pipe of each route in route order, as one flat list.
    ''' </summary>
    Public Shared Sub COMM_LOAD_COLLECTION_PROJECT_TRASSES(ByVal trses As Trasses, ByRef dest As Communics)
        dest.Clear()
        For i1 = 0 To trses.Count - 1
            Dim Sv_trs As Trassa = trses.Item(i1)
            For i2 = 0 To Sv_trs.Trubs.Count - 1
                dest.Add(Sv_trs.Trubs.Item(i2))
            Next
        Next
    End Sub

    Public Shared Sub COMM_RELOAD_SERVER_SOLUTION_NEW()
        ' Runs only with an open plan and loaded settings. Both Select branches make the same
        ' call, so the source setting does not change the result.
        If acadnet_Plan_isWorkState() = eStatePlanWork.Opened_Plan Then
            If psm_Global.psm_Vars.psmSettings IsNot Nothing Then
                Select Case psm_Global.psm_Vars.psmSettings.Source_Data_solution
                    Case "Облачный сервер решений"
                        COMM_RELOAD_SERVER_SOLUTION_SELECT(False)
                    Case Else
                        COMM_RELOAD_SERVER_SOLUTION_SELECT(False)
                End Select
            End If
        End If

    End Sub

    Public Shared Function LIST_FILE_SOLUTION() As List(Of String)
        Dim ListFiles As New List(Of String)

        ' Searches ROOT_PUBLIC_SERVER\CURR_PLAN_ZAKAZ and all its subfolders for .PSL files.
        ' GetFiles throws if that folder does not exist.
        Return System.IO.Directory.GetFiles(psm_Global.psm_Vars.psmSettings.ROOT_PUBLIC_SERVER + "\" + psm_Global.psm_Vars.CURR_PLAN_ZAKAZ, "*.PSL", System.IO.SearchOption.AllDirectories).ToList()


    End Function


    ''' <summary>
    ''' Registers the current order with a header stamped with the current time, but only if the
    ''' active drawing exists on disk. Any exception yields False.
    ''' </summary>
    Public Shared Function EDIT_MAIN() As Boolean
        Try
            Dim FileRoot = System.IO.Path.GetPathRoot(psm_Global.psm_Vars.__GetFullNameActiveDocument())

            If Not IO.Directory.Exists(FileRoot) Then
                MessageBox.Show("Ошибка 0. Для регистрации проекта нужно сохранить dwg-файл")
                Return False
            End If

            ' The root check alone is not enough, because an existing drive does not mean the
            ' drawing itself was saved there.
            If Not IO.File.Exists(psm_Global.psm_Vars.__GetFullNameActiveDocument()) Then
                MessageBox.Show("Ошибка 0. Для регистрации проекта нужно сохранить dwg-файл")
                Return False
            End If
            Dim sp = psm_Global.psm_Vars.psmSettings.ROOT_PUBLIC_SERVER
            Dim pm = New ProjMng
            Dim head = New HeaderProj(psm_Global.psm_Vars.CURR_PLAN_ZAKAZ, System.DateTime.Now)
            Return pm.UpdateListProj(sp, head)
        Catch ex As Exception
            Return False
        End Try
    End Function

    Public Shared Sub COMM_RELOAD_SERVER_SOLUTION_SELECT(asRemote As Boolean)
        If Fmain_ Is Nothing Then Exit Sub

        ' The count is taken before the rebuild and is used in the root caption and in
        ' EditText_Node.
        Dim cntSv_trs As Integer = psm_Global.psm_Vars.SvTrasses.Count
        Try
            Dim NodeTrs As TreeNode = Fmain_.Forms_CreateOrGetRoot("SV_TRS", "Профили других пользователей[" & cntSv_trs & "]", "trs (2).bmp")
            NodeTrs.Nodes.Clear()

            ' The HashSet keeps one entry per author, so two routes by A and one by B give two
            ' user nodes.
            Dim listUser As New HashSet(Of String)
            For Each st As Trassa In psm_Global.psm_Vars.SvTrasses
                listUser.Add(st.AutorName)
            Next
            Dim listNode = New List(Of TreeNode)

            For Each su In listUser
                ' CNT_TRS_USER marks where the child count goes later. The node is keyed by the
                ' author, so the routes below find it, and is added under NodeTrs further down.
                Dim NUser As New TreeNode(su & "CNT_TRS_USER") With {.Name = su, .ImageKey = "trs (2).bmp", .SelectedImageKey = "trs (2).bmp"}
                listNode.Add(NUser)
            Next

            For Each st As Trassa In psm_Global.psm_Vars.SvTrasses
                ' Nodes are matched by Name, which holds the author. Every author comes from this
                ' same collection, so each route finds its node.
                Dim NUser = listNode.Find(Function(c) c.Name = st.AutorName)
                If NUser IsNot Nothing Then
                    COMM_ADD_ITEM_TRASSES_TREE(NUser, st, True)
                End If
            Next

            Dim indx = 0
            For Each Item In listNode
                indx = indx + 1
                ' The marker is replaced by the child count and an ordinal is prefixed. For
                ' example, B with 3 routes in second place becomes "2. B [3]".
                Item.Text = indx.ToString & ". " & Item.Text.Replace("CNT_TRS_USER", " [" & Item.Nodes.Count.ToString & "]")
                NodeTrs.Nodes.Add(Item)
            Next


            Fmain_.EditText_Node("SV_TRS", "Профили других пользователей", cntSv_trs)
            ' In the "Проектные решения" category, the root is removed by key and then handed to
            ' MoveNode.
            If psm_Global.psm_Vars.CAT_CURR = "Проектные решения" Then
                CType(Fmain_.dTree, TreeView).Nodes.RemoveByKey("SV_TRS")
                Fmain_.MoveNode(Fmain_.dTree, "SV_TRS", False)
            End If
        Catch ex As Exception

        End Try


        ' These lines run outside the Try, so the log entry, the refresh and the SvComms refill
        ' happen even if the tree build failed.
        Fmain_.Lst_Comms_Add("Загружено: " & psm_Global.psm_Vars.SvTrasses.Count & " решений")
        Fmain_.ME_REFRESH()
        Call COMM_LOAD_COLLECTION_PROJECT_TRASSES(psm_Global.psm_Vars.SvTrasses, psm_Global.psm_Vars.SvComms)
    End Sub

#End Region
End Class
End Namespace
