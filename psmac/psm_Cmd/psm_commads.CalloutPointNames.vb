' Collects named points from selected drawing entities and gives those names to the vertices of
' the active Trassa axis. COMM_READ_ALLPNT_NAME_FROMPLAN turns each selected block reference,
' DBText or MText into a piket and returns them as arrPikets. COMM_PROJECT_TRASSA_SVERKA_PNT then
' matches that list by 2D position against the axis vertices. Progress is shown in Fmain_.procTxt,
' which each pass clears at its end. Other helpers take a point from the lines of an exploded
' block and look up entities by handles kept in the axis names of trs.Trubs.
Imports Autodesk.AutoCAD.ApplicationServices
Imports Autodesk.AutoCAD.EditorInput
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.Geometry, Point3d = Autodesk.AutoCAD.Geometry.Point3d
Imports HostMgd.Colors
Imports Autodesk.AutoCAD.Colors
Imports obmevel.psm_knl.psm_Kernel
Imports obmevel.psm_knl.psm_Global
Imports obmevel.psm_knl.psm_acad_Global
Imports obmevel.psm_knl.acad_function_net
Imports obmevel.psm_knl.psm_apbase
Imports obmevel.psm_knl.psm_Engine
Imports obmevel.psm_knl.psm_Cross
Imports obmevel.psm_knl.psm_function_system
Imports System.Linq.Enumerable
Imports System.Windows.Forms
Imports psm_dc.psm_dc
Namespace psm_Cmd
Partial Public Class psm_commads
    Public Shared Sub COMM_PRIMITIVE_REPLACE_ATTR_BYINDEX(ByVal obj As Entity, ByVal attrIndex As Integer, ByVal Val As String)
        Try
            Dim arrB As DBObjectCollection = acadnet_primitive_getCollection_fromBlockReference(obj)
            For i As Integer = 0 To arrB.Count - 1
                If TypeOf arrB(i) Is AttributeDefinition Then
                    Dim attrdef As AttributeDefinition = arrB(i)
                Else
                End If
            Next
        Catch er As Exception
            ' Any exception raised while reading the block's collection is shown to the user in a
            ' message box and not passed on.
            psm_Msg_Box("err set attrb  =  " & er.Message, MsgBoxStyle.OkOnly, "ПС Профиль")
        End Try
    End Sub
    ''' <summary>
    ''' Returns a boxed Point3d, or Nothing if neither checked slot holds a Line or if the explode
    ''' fails.
    ''' </summary>
    Public Shared Function visnoska_GetPntForVodoprovod(ByVal blk As BlockReference, ByVal index As Integer)
        Dim arr As DBObjectCollection = New DBObjectCollection
        Try
            blk.Explode(arr)
            Dim cnt As Integer = 0
            ' cnt counts every exploded object, whatever its type, so slots are by position: in
            ' [Line, DBText, Line] slot 0 gives the first line's StartPoint at once, while in
            ' [DBText, Circle, Line] slot 2 gives the EndPoint.
            For Each en As Entity In arr
                If Not en Is Nothing Then
                    If TypeOf (en) Is Line Then
                        Dim objLn As Line = en
                        If cnt = 0 Then
                            Return objLn.StartPoint
                        ElseIf cnt = 2 Then
                            Return objLn.EndPoint
                        End If
                    End If
                End If
                cnt += 1
            Next
            Return Nothing
        Catch er As Exception
            Return Nothing
        Finally
            ' The exploded objects are never added to the database, so they are disposed here. The
            ' returned Point3d is a value copy and stays valid after disposal.
            For Each o As DBObject In arr
                If o IsNot Nothing Then o.Dispose()
            Next
        End Try
    End Function
    Public Shared Function COMM_READ_ALLPNT_NAME_FROMPLAN(ByVal ssv As SelectionSet) As arrPikets
        Dim psm As arrPikets = New arrPikets
        ' Without the main form nothing is read, and an empty arrPikets is returned.
        If Fmain_ Is Nothing = False Then
            Dim num_obj As Integer = ssv.Count
            For i As Integer = 0 To num_obj - 1
                Try
                    ' The status text is updated about ten times per run. With 45 objects stepFF
                    ' is 4, so it shows "1 из 45", "5 из 45" and so on. With fewer than 10 objects
                    ' stepFF is 0, and the check skips the Mod by zero.
                    Dim stepFF As Integer = (num_obj \ 10)
                    If stepFF <> 0 AndAlso i Mod stepFF = 0 Then
                        Fmain_.procTxt.Text = "поиск позиций хар. точек : " & (i + 1).ToString & " из " & num_obj.ToString
                    End If
                Catch er As Exception

                End Try

                Dim hssv As ObjectId = ssv(i).ObjectId
                Dim str_xdata As String = ""
                Dim acadPrim As Entity = Nothing
                Dim num As piket = Nothing
                acadPrim = acadnet_Primitive_GetByID(hssv, Nothing, str_xdata, num)
                Dim numCol As piket = Nothing
                ' Block references are read through acadnet_primitive_getVynoska_dataAsPiket.
                ' DBText and MText are read from the xdata string filled by the lookup. Other
                ' entity types yield no piket and are skipped.
                If TypeOf (acadPrim) Is BlockReference Then
                    numCol = acadnet_primitive_getVynoska_dataAsPiket(acadPrim)
                ElseIf TypeOf (acadPrim) Is Teigha.DatabaseServices.DBText Then
                    numCol = acadnet_NumCol_GetXdata(str_xdata)
                ElseIf TypeOf (acadPrim) Is Teigha.DatabaseServices.MText Then
                    numCol = acadnet_NumCol_GetXdata(str_xdata)
                Else
                End If
                If Not numCol Is Nothing Then
                    psm.Add(numCol)
                End If
            Next
            Fmain_.procTxt.Text = ""
        End If
        Return psm
    End Function
    Public Shared Sub COMM_PROJECT_TRASSA_SVERKA_PNT(ByVal psm As arrPikets)
        Dim cnt As Integer = 0
        Try
            Dim MAIN_TRS As Trassa = psm_Vars.ActiveTrassa
            MAIN_TRS.AXE.Reset()
            ' The loop walks the axis until MoveNext leaves Current as Nothing. Any exception ends
            ' the walk silently, leaving the vertices already handled renamed.
            While True
                MAIN_TRS.AXE.MoveNext()
                If MAIN_TRS.AXE.Current Is Nothing Then Exit While
                Dim trs_point As psm_point2d = MAIN_TRS.AXE.Current
                Dim VirtPNTofTRS As piket = New piket(trs_point.x, trs_point.y, Nothing, Nothing, Nothing, Nothing, "", False)
                For Each pnt As piket In psm
                    ' The first piket in list order that passes PntEqual2D gives its name. Later
                    ' matches for the same vertex are ignored.
                    If VirtPNTofTRS.PntEqual2D(pnt, 2, 0) Then
                        MAIN_TRS.AXE.Current.Name = pnt.Name
                        Exit For
                    End If
                Next
                ' A vertex still without a name gets its 1-based position, so the third vertex
                ' becomes "3NoName".
                If MAIN_TRS.AXE.Current.Name = "" Then
                    MAIN_TRS.AXE.Current.Name = (cnt + 1).ToString & "NoName"
                End If
                cnt += 1
            End While
            MAIN_TRS = Nothing
        Catch ex As Exception
        End Try
        If Fmain_ Is Nothing = False Then
            Fmain_.procTxt.Text = ""
        End If
    End Sub
    Public Shared Sub COMM_LOAD_NUMS_COLODEC(ByVal trs As Trassa)
        Dim Trubs As Communics = trs.Trubs
        For cnt As Integer = 0 To Trubs.Count - 1
            ' Each element's AXE.Name is used as a handle. For the last element, AXE.base.Name is
            ' looked up as well. The DBText casts sit inside Try, so an entity of another type
            ' does not stop the loop.
            Dim objVYK_NUM As Entity = acadnet_Primitive_GetByHandle(Trubs.Item(cnt).AXE.Name, Nothing, False)
            Try
                Dim objVYK_txt As Teigha.DatabaseServices.DBText = objVYK_NUM
            Catch er As Exception
            End Try
            If cnt = Trubs.Count - 1 Then
                objVYK_NUM = acadnet_Primitive_GetByHandle(Trubs.Item(cnt).AXE.base.Name, Nothing, False)
                Try
                    Dim objVYK_txt As Teigha.DatabaseServices.DBText = objVYK_NUM
                Catch er As Exception
                End Try
            End If
        Next
        Trubs = Nothing
    End Sub
End Class
End Namespace
