' Turns route data and picked drawing entities into piket point lists, and uses them to place tee
' images and vertical text labels on a route profile. Select_PIKTENS_NODE matches a route point
' against loaded pikets within a 2D tolerance, projects it through the route axis onto the
' profile, and appends images to the caller's Ents list. The Normalize routines fill a
' caller-owned list from a SelectionSet and tag each piket with its entity handle. Trassa_invert
' rewrites a polyline's vertices and bulges and then has the matching Trassa invert its pipe data.
' Registered commands set defaults on loaded routes, draw a widened region from picked points and
' look up a multileader style.
Imports System.Windows.Forms

Imports Autodesk.AutoCAD.ApplicationServices
Imports Autodesk.AutoCAD.EditorInput

Imports obmevel.psm_atm.psm_Atom
Imports obmevel.psm_atm.psm_AtomFunction
Imports obmevel.milania

Imports obmevel.psm_intf.psm_Enumes
Imports obmevel.psm_knl.psm_Kernel
Imports obmevel.psm_knl.psm_function_system
Imports obmevel.psm_knl.psm_Enums
Imports obmevel.psm_knl.psm_Function
Imports obmevel.psm_knl.psm_User
Imports obmevel.psm_knl.psm_acad_uitls
Imports obmevel.psm_knl.psm_Global
Imports obmevel.psm_knl.psm_String

Imports acad_function_net

Imports psm_ac.psm_Cmd.psm_commads
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.Geometry, Point3d = Autodesk.AutoCAD.Geometry.Point3d
Imports Autodesk.AutoCAD.Runtime

Imports ed = Autodesk.AutoCAD.EditorInput

Namespace PanelCommands
Partial Public Class Commander
    Public Shared Sub Select_PIKTENS_NODE(ByVal trs As Trassa, ByVal PikTrassa As piket, ByVal Polys As List(Of piket), ByVal R As Double, ByRef ListAddPiketsIDs As IList(Of String), ByVal X0 As Double, ByVal Y0 As Double, ByRef Ents As List(Of acad_ImageDataPrimitive), ByVal withConnect As Boolean, ByVal Y1 As Double)
        ' The query itself is never Nothing, so the check below always passes. Only the first
        ' piket within R of PikTrassa is used; any further matches are ignored.
        Dim vPNT = (From p In Polys Where p.Pnt_Dopusk_2D(PikTrassa, R))
        If vPNT IsNot Nothing Then
            Dim arrPnts = vPNT.ToArray
            If arrPnts IsNot Nothing AndAlso arrPnts.Length > 0 Then
                ' The matched handle is recorded before any image is built, so it is listed even
                ' when image creation later fails or produces nothing.
                ListAddPiketsIDs.Add(arrPnts(0).ID)
                acad_function_net.acadnet_PLAN_Piket_GetXdata(arrPnts(0))
                ' Only X of the projected profile point is kept. Y is replaced by Y0 for a tee, or
                ' by Y0 + 0.02 for text.
                Dim Pik = trs.AXE.PlanToProfil(trs.ms, 0, , PikTrassa)
                If withConnect Then
                    Try

                        Pik = New obmevel.psm_knl.psm_Kernel.piket(Pik.x, Y0)

                        ' The status is first derived from the route point, its base and the
                        ' matched base. If the matched base lies within 0.05 of the route point,
                        ' the matched piket itself replaces its base. Any exception skips the tee
                        ' silently.
                        Dim status = PntStatus1(PikTrassa, PikTrassa.base, arrPnts(0).base)
                        If arrPnts(0).base.Pnt_Dopusk_2D(PikTrassa, 0.05) Then
                            status = PntStatus1(PikTrassa, PikTrassa.base, arrPnts(0))
                        End If
                        Ents.Add(acadnet_CreateImage_Troynik_GAZ(Pik, status, 0))
                    Catch ex As Exception

                    End Try
                Else
                    Pik = New obmevel.psm_knl.psm_Kernel.piket(Pik.x, Y0 + 0.02)
                    ' Only MText gets a label. DBText, or a handle that resolves to nothing, adds
                    ' no entity.
                    Dim dbTxt = acadnet_Primitive_GetByHandle(arrPnts(0).IDtext1)
                    If TypeOf dbTxt Is MText Then

                        '-----------Обработка MText (поиск символа x=)
                        Dim mtt_ctxt As String = "" : Dim Res As New List(Of String) : Dim Idx As New List(Of String)
                        mtt_ctxt = acadnet_primitive_getMtextFragments(dbTxt, , Res, Idx)
                        ' A second, untouched reading is kept for the lower label at Y1, because
                        ' mtt_ctxt is cut down below.
                        Dim mtt_ctxt_copy As String = acadnet_primitive_getMtextFragments(dbTxt, , Res, Idx)
                        ' Latin and Cyrillic x are both checked, in both cases. The text is cut
                        ' before each marker in turn, so "ПК1+20 x=5" becomes "ПК1+20 ".
                        Dim arrCrit() As String = {"x=", "х=", "x=".ToUpper, "х=".ToUpper}
                        For i As Integer = 0 To arrCrit.Length - 1
                            Try
                                mtt_ctxt = Split(mtt_ctxt, arrCrit(i))(0)
                            Catch ex As Exception

                            End Try
                        Next
                        Pik.Name = mtt_ctxt
                        ' The label lands at Pik.X + X0 - 0.35.
                        Dim dX As Double = 0.35 ' Шаг вправо X0
                        Dim PNTPiketMtext As New piket(Pik.X + X0, Pik.Y)
                        ' Line breaks become spaces before parsing. abc.С starts empty, so the
                        ' text is replaced at the check below only when PIKET_GET_ABC returns
                        ' something.
                        mtt_ctxt = mtt_ctxt.Replace(vbCrLf, " ") : Dim abc As PLAN_PIKET : abc.С = ""
                        Dim INDEXPIK As String = trs.INDEX_PIK
                        ' One fragment, or two equal ones, go to PIKET_GET_ABC. Two differing
                        ' fragments, none, or three or more go to Raspredelenie_PIKET.
                        If Res.Count = 2 Then
                            If Res(0) <> Res(1) Then
                                Raspredelenie_PIKET(INDEXPIK, Res, mtt_ctxt)
                            Else
                                abc = PIKET_GET_ABC(mtt_ctxt)
                            End If
                        ElseIf Res.Count = 1 Then
                            abc = PIKET_GET_ABC(mtt_ctxt)
                        Else
                            Raspredelenie_PIKET(INDEXPIK, Res, mtt_ctxt)
                        End If
                        If abc.С <> "" Then
                            mtt_ctxt = abc.С
                        End If
                        Dim mtt = acadnet_CreateImage_Mtext(New piket(PNTPiketMtext.X - dX, PNTPiketMtext.Y), mtt_ctxt, DEF_HTXT, 90, "_PSM_PROFIL_PIKET_MTEXT")
                        Ents.Add(mtt)
                        ' The second label is drawn only when Y1 exceeds HErrVAl(), and only if
                        ' getLocal_lenByIndex returns non-empty text.
                        If Y1 > HErrVAl() Then
                            mtt_ctxt_copy = getLocal_lenByIndex(trs._INDEX_PIK, mtt_ctxt_copy)
                            If mtt_ctxt_copy <> "" Then
                                Dim mttk = acadnet_CreateImage_Mtext(New piket(PNTPiketMtext.X - dX, Y1), mtt_ctxt_copy, DEF_HTXT, 90, "_PSM_PROFIL_PIKET_MTEXT", 40)
                                Ents.Add(mttk)
                            End If
                        End If
                    End If

                End If

            End If
        End If

    End Sub

    ''' <summary>
    ''' Returns, for each "^"-separated piece, the text after its first backslash. For example,
    ''' "a\1^b\2" gives {"1","2"}. A piece without a backslash throws, which ends the loop and
    ''' returns the items gathered so far.
    ''' </summary>
    Public Shared Function GetIndexesFrom_Mtext(ByVal MtextContext As String) As List(Of String)
        Dim res As New List(Of String)
        Try
            Dim arr = MtextContext.Split("^")
            For i As Integer = 0 To arr.Length - 1
                res.Add(arr(i).Split("\")(1))
            Next
        Catch ex As Exception

        End Try

        Return res

    End Function


    ''' <summary>
    ''' DBText becomes its extents piket named by its string, a Line becomes a two-point line, and a
    ''' Polyline loads all its coordinates by handle. Other types are skipped. A failing entity is
    ''' dropped, so Dest can be shorter than the selection.
    ''' </summary>
    Public Shared Sub NormalizePikets_1(ByVal Sourse As SelectionSet, ByRef Dest As List(Of piket))
        For j As Integer = 0 To Sourse.Count - 1
            Try

                Dim newHandle As String = "" : Dim dbOBJ = acadnet_Primitive_GetByID(Sourse(j).ObjectId, , newHandle)
                Dim nPik As piket = Nothing
                If TypeOf dbOBJ Is DBText Then
                    nPik = acadnet_Primitive_GetExtents_ByID_or_Ent(Sourse(j).ObjectId)
                    nPik.Name = CType(dbOBJ, DBText).TextString
                ElseIf TypeOf dbOBJ Is Line Then
                    Dim ln As Line = CType(dbOBJ, Line)
                    nPik = MakeLine(New piket(ln.StartPoint.X, ln.StartPoint.Y), New piket(ln.EndPoint.X, ln.EndPoint.Y))
                    ln = Nothing
                ElseIf TypeOf dbOBJ Is Polyline Then
                    nPik = acad_Primitive_Load_CoordPolyLine2D(newHandle)

                End If
                If nPik IsNot Nothing Then
                    nPik.ID = newHandle
                    Dest.Add(nPik)
                End If
            Catch ex As Exception

            End Try


        Next
    End Sub
    ''' <summary>
    ''' Same as NormalizePikets_1, but reads MText raw Contents (format codes included), and reduces
    ''' a polyline to two points.
    ''' </summary>
    Public Shared Sub NormalizePikets(ByVal Sourse As SelectionSet, ByRef Dest As List(Of piket))
        For j As Integer = 0 To Sourse.Count - 1
            Try

                Dim newHandle As String = "" : Dim dbOBJ = acadnet_Primitive_GetByID(Sourse(j).ObjectId, , newHandle)
                Dim nPik As piket = Nothing
                If TypeOf dbOBJ Is MText Then
                    nPik = acadnet_Primitive_GetExtents_ByID_or_Ent(Sourse(j).ObjectId)
                    nPik.Name = CType(dbOBJ, MText).Contents
                ElseIf TypeOf dbOBJ Is Line Then
                    Dim ln As Line = CType(dbOBJ, Line)
                    nPik = MakeLine(New piket(ln.StartPoint.X, ln.StartPoint.Y), New piket(ln.EndPoint.X, ln.EndPoint.Y))
                    ln = Nothing
                ElseIf TypeOf dbOBJ Is Polyline Then
                    Dim rPoly As Polyline = dbOBJ
                    Dim U0 = rPoly.GetPoint2dAt(0)
                    Dim U1 = rPoly.GetPoint2dAt(1)
                    Try


                        ' Vertex 2 replaces vertex 1 when it exists. For example,
                        ' (0,0),(1,1),(2,0) becomes the line (0,0)-(2,0), while a two-vertex
                        ' polyline keeps vertex 1.
                        U1 = rPoly.GetPoint2dAt(2)
                    Catch ex As Exception

                    End Try


                    nPik = MakeLine(New piket(U0.X, U0.Y), New piket(U1.X, U1.Y))
                    rPoly = Nothing
                End If
                If nPik IsNot Nothing Then
                    nPik.ID = newHandle
                    Dest.Add(nPik)
                End If
            Catch ex As Exception

            End Try


        Next
    End Sub
    ''' <summary>
    ''' Only polylines reach Dest. For any other type nPik stays Nothing, the ID assignment throws,
    ''' and the catch skips the entity.
    ''' </summary>
    Public Shared Sub Load_NormalizePikets(ByVal Sourse As SelectionSet, ByRef Dest As List(Of piket), ByVal maxVertex As Integer)
        For j As Integer = 0 To Sourse.Count - 1
            Try

                Dim newHandle As String = "" : Dim dbOBJ = acadnet_Primitive_GetByID(Sourse(j).ObjectId, , newHandle)
                Dim nPik As piket = Nothing

                If TypeOf dbOBJ Is Polyline Then
                    Dim rPoly As Polyline = dbOBJ
                    Try

                        ' With maxVertex above 2, the first three vertices are used. A polyline
                        ' with fewer vertices than requested throws before MakeLine, so it is
                        ' skipped.
                        If maxVertex > 2 Then
                            Dim U0 = rPoly.GetPoint2dAt(0)
                            Dim U1 = rPoly.GetPoint2dAt(1)
                            Dim U2 = rPoly.GetPoint2dAt(2)
                            nPik = MakeLine(New piket(U0.X, U0.Y), New piket(U1.X, U1.Y))
                            nPik.Add(New piket(U2.X, U2.Y))
                        Else
                            Dim U0 = rPoly.GetPoint2dAt(0)
                            Dim U1 = rPoly.GetPoint2dAt(1)
                            nPik = MakeLine(New piket(U0.X, U0.Y), New piket(U1.X, U1.Y))
                        End If
                    Catch ex As Exception

                    End Try

                    rPoly = Nothing
                End If

                nPik.ID = newHandle
                ' Xdata is read for every maxVertex except exactly 2.
                If maxVertex <> 2 Then
                    acadnet_PLAN_Piket_GetXdata(nPik)
                End If
                Dest.Add(nPik)
            Catch ex As Exception

            End Try


        Next
    End Sub
    ''' <summary>
    ''' Adds a to every TEXT entity on the layer of the picked DBText. When ForOtvod is True,
    ''' nothing is changed.
    ''' </summary>
    Public Shared Sub Add_val_to_text(ByVal a As Double, ByVal sformat As String, ByVal ForOtvod As Boolean)
        If Not Get_ActiveFile() Then Return
        Dim txtEnt As Entity = Nothing : Dim sWidId As String = ""
        If acadnet_Primitive_GetUserEnt(sWidId, "Укажите полилини") Then
            txtEnt = acadnet_Primitive_GetByHandle(sWidId)
            If TypeOf txtEnt Is DBText Then
                Dim SS As SelectionSet = acadnet_primitive_Select(txtEnt.Layer, "TEXT")
                If SS Is Nothing Then
                    psm_Msg_Box("Нет набора элементов",, "ПС Профиль")
                    Return
                End If
                For i As Integer = 0 To SS.Count - 1
                    Dim rId As ObjectId = SS(i).ObjectId
                    Dim AA = DirectCast(acadnet_Primitive_GetByID(rId), DBText).TextString
                    If Not ForOtvod Then
                        Dim sep = System.Globalization.CultureInfo.CurrentCulture.NumberFormat.NumberDecimalSeparator
                        ' Both "," and "." become the current culture's separator before
                        ' conversion. For example, "12,50" with a = 0.3 and format "0.00" gives
                        ' 12.8 and then "12,80", which is written back with a comma and colour 40.
                        Dim d1 As Double = CType(AA.Replace(",", sep).Replace(".", sep), Double)
                        Dim d2 As Double = d1 + a
                        Dim res As String = Format(d2, sformat)
                        ' A message box shows the original, parsed, summed and formatted values
                        ' for the first text only, as a sample.
                        If i = 0 Then
                            psm_Msg_Box(AA & vbCrLf & d1.ToString & vbCrLf & d2.ToString & vbCrLf & res & vbCrLf, ,
                                               "ПС Профиль")
                        End If
                        Dim cs As String = res.Replace(".", ",")
                        acadnet_Primitive_SetText(rId, (cs))
                        acadnet_Primitive_SetColorByID(rId, 40)
                    End If
                Next
                SelSet_Dispose(SS)
            End If
        End If
    End Sub

    <CommandMethod("PSM_INVERT")>
    Public Shared Sub POLY_INVERT()
        Dim sWidId As String = "" : Dim rWidId As ObjectId
        Dim Poly As Entity
        If acadnet_Primitive_GetUserEnt(sWidId, "Укажите полилиню") Then
            rWidId = acadnet_Primitive_GetIDByHandle(sWidId)
            Poly = acadnet_Primitive_GetByID(rWidId)
            If Poly IsNot Nothing AndAlso TypeOf Poly Is Polyline Then
                Trassa_invert(Poly, rWidId)
            End If
        End If


    End Sub
    ''' <summary>
    ''' The route axis polyline is found through the handle stored in trs.AXE.ID.
    ''' </summary>
    Public Shared Sub Trassa_invert_ByTrassa(ByVal trs As Trassa)
        If trs IsNot Nothing AndAlso trs.AXE IsNot Nothing Then
            Dim plID = acadnet_Primitive_GetIDByHandle(trs.AXE.ID)
            Dim pl = acadnet_Primitive_GetByID(plID)
            Trassa_invert(pl, plID)

        End If

    End Sub

    Public Shared Sub Trassa_invert(ByVal pl As Polyline, ByVal id As ObjectId)
        Dim cnt As Integer = pl.NumberOfVertices
        Dim newV As New List(Of Point2d)
        Dim newB As New List(Of Double)
        ' Vertices are collected in reverse before any edit, because writing them back in place
        ' would overwrite positions not yet read. Each segment is then run the other way, so its
        ' bulge goes negated to its new start vertex.
        For i As Integer = cnt - 1 To 0 Step -1
            newV.Add(pl.GetPoint2dAt(i))
            ' New vertex k is old vertex i, and its outgoing segment is the one that ended at i,
            ' which is stored at index i-1. The Mod wraps i = 0 to the last index. For example,
            ' with cnt = 3, old indices 2, 1, 0 take bulges 1, 0, 2.
            newB.Add(-pl.GetBulgeAt((i + cnt - 1) Mod cnt))
        Next
        For i As Integer = 0 To newV.Count - 1
            acadnet_primitive_EditVertex2D_ToPolyLine(i, newV(i), id)
            acadnet_primitive_setBulgeByID(id, i, newB(i))
        Next
        ' The route is looked up by the polyline handle after the geometry is rewritten, so
        ' PipeInvert runs on a reversed axis.
        Dim trs As Trassa = GetTrassaByObjPlan(pl, pl.Handle.ToString)
        If trs IsNot Nothing Then
            trs.PipeInvert()
        End If

    End Sub

    <CommandMethod("PSM_AUTO_DEF")>
    Public Sub SET_AUTO_PIKET()
        If PrTrasses Is Nothing Then Exit Sub
        For Each trs As Trassa In PrTrasses
            If trs.TypeComm = "Газопровод" Then
                trs.Trubs(0).Dia_project = 63
                trs.Trubs(0).Podsypka = 100
                trs.Type_Otm = "верх"
                trs.Trubs(0)._Zal = 1.2
                trs.SaveLocal_Data_Segments()
                Try

                    ' The second space-separated word of SolutionName becomes INDEX_PIK, so
                    ' "Вариант 3" gives 3. Without a second word, or with a non-integer one, main
                    ' data is not saved.
                    Dim si As Integer = CType(trs.SolutionName.Split(" ")(1).Trim, Integer)
                    trs.INDEX_PIK = si
                    trs.SaveLocal_MainData()
                Catch ex As Exception

                End Try


            End If
        Next

    End Sub

    <CommandMethod("PSM_RW")>
    Public Sub REG_W()
        Dim w As Double = 0.3
        Dim rName As String = "_PSM_KABEL_GIDRO_IZO"
        Dim lst As New List(Of piket)
        While True
            Dim Ps As piket = acadnet_GetPoint("Укажите точку")
            If Ps Is Nothing Then Exit While
            lst.Add(Ps)
        End While
        Dim lst_res As arrPikets = Nothing
        Dim NP = acadnet_CreateImage_RegionW(w / 2, lst, lst_res)
        acadnet_add_polyLine2d(NP, True, , , rName)
    End Sub

    <CommandMethod("PSM_MLS")>
    Public Sub psm_test_MLS()
        ' The style lookup runs only when Get_ActiveFile succeeds.
        If Not Get_ActiveFile() Then Return
        acadnet_GetMLeader_StyleID(_WorkDoc.Database, "psm_MLeaderSt")

    End Sub

    ''' <summary>
    ''' Tries each separator in order and returns True at the first whose field at index converts
    ''' through _CDBL. val holds that value. A failed split or conversion moves on to the next
    ''' separator.
    ''' </summary>
    Function loadval(ByVal s As String, ByRef val As Double, ByVal index As Integer) As Boolean
        Dim chs() As String = {"  ", " ", "  "}
        For Each cs In chs
            Try
                val = _CDBL(s.Split(cs)(index))
            Catch ex As Exception
                Continue For
            End Try
            Return True
        Next
        Return False
    End Function

    Function loadpoint(ByVal rec As String) As piket
        Dim X As Double = 0.0#
        Dim Y As Double = 0.0#
        Dim H As Double = 0.0#
        ' Fields 0, 1 and 2 give X, Y and height. And, not AndAlso, evaluates all three, and any
        ' failure yields Nothing.
        If loadval(rec, X, 0) And loadval(rec, Y, 1) And loadval(rec, H, 2) Then
            loadpoint = New piket(X, Y, New descrH(H))
        Else
            loadpoint = Nothing
        End If

    End Function

    <CommandMethod("PSM_PIKET_MAKE_ELPS")>
    Public Sub psm_import_piket_make()
        COMM_PIKET_MAKE_FROM_ELEM("Укажите эллипс", "ELLIPSE")
    End Sub

    <CommandMethod("PSM_PIKET_MAKE_CIR")>
    Public Sub psm_import_piket_make_CIR()
        COMM_PIKET_MAKE_FROM_ELEM("Укажите окружность", "CIRCLE")
    End Sub

End Class
End Namespace
