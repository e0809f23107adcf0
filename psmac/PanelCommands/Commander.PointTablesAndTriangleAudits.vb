' Registers AutoCAD commands on the shared Commander class for point, triangle and elevation work.
' They repeatedly add triangles, ring numeric texts with ellipses, and build coordinate tables
' from multileader labels. They also move objects inside a picked contour to another layer, draw
' bounding rectangles, start background audits of loaded triangle and elevation sets, and open a
' dialog. The audit commands read collections held in psm_Vars and call CorrectCollection on them
' before any background work starts. The dialog is kept in the shared FrmPosDia field, so later
' calls reuse the same window.
Imports obmevel.psm_knl.psm_Kernel
Imports obmevel.psm_knl
Imports Autodesk.AutoCAD.Geometry, Point3d = Autodesk.AutoCAD.Geometry.Point3d
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.Runtime
Imports obmevel.psm_knl.psm_acad_Global
Imports psm_ac.psm_acad_utils
Imports Autodesk.AutoCAD.ApplicationServices
Imports Autodesk.AutoCAD.EditorInput
Imports obmevel.psm_knl.psm_stubs
Imports obmevel.psm_knl.psm_function_system
Imports obmevel.psm_knl.psm_acad
Imports obmevel.psm_knl.psm_ac_primitives
Imports obmevel.psm_knl.psm_Hydro_Calculation
Imports obmevel.psm_knl.psm_Doc
Imports obmevel.psm_knl.psm_cad
Imports obmevel.psm_knl.psm_Global
Imports System.Windows.Forms
Imports psm_sys = obmevel.psm_knl.psm_sys
Imports obmevel.psm_knl.psm_Kernel.psm_point2d

Namespace PanelCommands
Partial Public Class Commander

    ''' <summary>
    ''' Shared so that one dialog instance lives across command calls. COMM_POS_SHOW creates it
    ''' again when it is Nothing or has been disposed.
    ''' </summary>
    Public Shared FrmPosDia As obmevel.Frm_POS_Piktes


    ''' <summary>
    ''' Calls COMM_ADD_TRG_2 again and again until it returns False, so the user can add triangles
    ''' one after another in a single command run.
    ''' </summary>
    <CommandMethod("PSM_T2R")>
    Public Sub COMM_TRG_2_RED()
        Dim PBASE2 As psm_Kernel.piket = Nothing
        ' Reset once per command run, before the first addition, and not between the additions of
        ' the loop.
        psm_Vars.LastFixedValPiketH1orH1 = -1
        Do While True
            If psm_Cmd.psm_commads.COMM_ADD_TRG_2(True, PBASE2) = False Then
                Exit Do
            End If
        Loop
    End Sub


    ''' <summary>
    ''' The user picks one text, and the command then processes every TEXT entity on that text's
    ''' layer. Each text whose string reads as a number gets an ellipse drawn at its insertion point
    ''' on layer _PSM_GORIZONTALI.
    ''' </summary>
    <CommandMethod("PSM_TXT_EPS")>
    Public Sub COMM_TEXT_ELLIPSE()
        Dim ident As String = ""

        If (psm_ac.acad_function_net.acadnet_Primitive_GetUserEnt(ident, "Укажите текст", "", False, False) = True) Then

            Dim db As Database = acad_function_net.acadnet_document_GetDatabase()
            Dim DOC As Document = acad_function_net.acadnet_document_Get()

            Dim ent As Entity = acad_function_net.acadnet_Primitive_GetByHandle(ident, db)
            If ent Is Nothing Then Exit Sub
            ' Only single-line DBText is accepted as the pick. Any other entity, such as MText,
            ' ends the command without drawing anything.
            If TypeOf (ent) Is DBText = False Then Exit Sub
            ' Selection is by the picked text's layer, so one pick covers all texts on that layer,
            ' including the picked one.
            Dim st As SelectionSet = acad_function_net.acadnet_primitive_Select(ent.Layer, "TEXT", "", DOC)
            If st Is Nothing Then Exit Sub
            For i = 0 To st.Count - 1
                Dim NewEntText As Entity
                Dim idEntNewText As ObjectId = st(i).ObjectId
                Dim idEntNew As String = ""
                Dim PBASE2 As piket = Nothing
                NewEntText = acad_function_net.acadnet_Primitive_GetByID(idEntNewText, Nothing, idEntNew, PBASE2)
                If NewEntText Is Nothing Then Continue For
                Dim txt As DBText = NewEntText

                Dim position As Point3d = txt.Position
                ' Any failure while reading or drawing for one text is caught, and the loop moves
                ' on to the next text.
                Try
                    Dim curentSep As String = Globalization.CultureInfo.CurrentCulture.NumberFormat.NumberDecimalSeparator
                    ' Both '.' and ',' are replaced with the current culture's decimal separator
                    ' before the numeric test. For example, with a ',' culture the text "12.5"
                    ' becomes "12,5" and parses, and "12,5" is left as it is.
                    Dim strT As String = txt.TextString.Replace(".", curentSep).Replace(",", curentSep)
                    If psm_sys.IsNumeric(strT) Then
                        Dim dbl As Double = CDbl(strT)
                        Dim pt1 As New piket(position.X, position.Y, New descrH(dbl, "не определен"), Nothing, Nothing, Nothing, "", False)

                        Dim idEnt1 As String = ""
                        Dim ptcentr As New piket(position.X, position.Y, Nothing, Nothing, Nothing, Nothing, "", False)
                        idEntNew = ""
                        acad_function_net.acadnet_add_Ellipse(ptcentr, 0.2, 6, idEnt1, 1, idEntNew, "_PSM_GORIZONTALI", 0, 0)

                        pt1.ID = idEnt1

                    End If

                Catch ex As Exception

                End Try

            Next

        End If


    End Sub

    ''' <summary>
    ''' The user picks one multileader. All MultiLeaders on its layer are parsed and grouped by
    ''' label, and one three-column coordinate table is placed per group, optionally with lines from
    ''' each table to its points.
    ''' </summary>
    <CommandMethod("PSM_TAB_PNT")>
    Public Sub COMM_GET_POINTS_PLAN()
        ' Nothing happens unless Get_ActiveFile reports success.
        If Get_ActiveFile() = False Then Exit Sub

        Dim idEntOut As String
        Dim entODT As Entity
        Dim setODT As SelectionSet

        Dim oneTable As List(Of GEO_TABLE)
        idEntOut = ""
        If acad_function_net.acadnet_Primitive_GetUserEnt(idEntOut, "Укажите выноску", "", False, False) = True Then
            entODT = acad_function_net.acadnet_Primitive_GetByHandle(idEntOut, Nothing, False)
            If TypeOf entODT Is MLeader Then
                setODT = acad_function_net.acadnet_primitive_Select(entODT.Layer, "MultiLeader", "", Nothing)
                If setODT IsNot Nothing Then
                    oneTable = New List(Of GEO_TABLE)
                    Dim countRec As Integer = 0
                    For i = 0 To setODT.Count - 1
                        Dim idBlock As ObjectId =
                            setODT.Item(i).ObjectId
                        Dim idEnt7 As String = ""


                        Dim PBASE2 As piket = Nothing
                        ' The selection is filtered to MultiLeader, so the result is read directly
                        ' as MLeader.
                        Dim Gen_ENT As MLeader = acad_function_net.acadnet_Primitive_GetByID(idBlock, Nothing, idEnt7, PBASE2)


                        If Gen_ENT.MText IsNot Nothing Then

                            Dim MTxt As String = Gen_ENT.MText.Text
                            If MTxt IsNot Nothing AndAlso MTxt.Trim <> "" Then

                                ' The first vertex of the first leader line is taken as the
                                ' point's position.
                                Dim ptVertex As Point3d = Gen_ENT.GetVertex(0, 0)
                                Dim PODT As New piket(ptVertex.X, ptVertex.Y, Nothing, Nothing, Nothing, Nothing, "", False)
                                Dim VODT As String()
                                ' A label must have exactly one '.' and, after it, exactly one
                                ' '-'. For example, "12.3-7" splits into "12" and "3-7", then into
                                ' "3" and "7", and it is grouped under table "3". Labels with more
                                ' or fewer separators are ignored.
                                VODT = MTxt.Split(New Char() {"."c})
                                If VODT IsNot Nothing AndAlso VODT.Length = 2 Then
                                    Dim VNTP As String()
                                    VNTP = VODT(1).Split(New Char() {"-"c})
                                    If VNTP IsNot Nothing AndAlso VNTP.Length = 2 Then
                                        countRec += 1
                                        ' Both parts must convert to Integer. Labels whose parts
                                        ' do not are skipped.
                                        Dim kp_str As Integer
                                        Dim nt_str As Integer
                                        If Not Integer.TryParse(VNTP(0).Trim, kp_str) OrElse Not Integer.TryParse(VNTP(1).Trim, nt_str) Then Continue For
                                        ' Converting back from Integer normalises the group key,
                                        ' so labels such as "12.03-7" and "12.3-7" land in the
                                        ' same table "3".
                                        Dim kp_str_norm As String = kp_str
                                        Dim nt_str_norm As String = nt_str

                                        Dim newodt As GEO_TABLE = Nothing
                                        ' Looks for an existing table with the same Name and
                                        ' creates one when none is found. Tables therefore keep
                                        ' the order in which their groups were first met.
                                        If oneTable.Count = 0 Then

                                            newodt = New GEO_TABLE(kp_str_norm)
                                            oneTable.Add(newodt)

                                        Else
                                            Dim IsEndPos As Boolean = True
                                            For j = 0 To oneTable.Count - 1
                                                If oneTable(j).Name = kp_str_norm Then
                                                    newodt = oneTable(j)
                                                    IsEndPos = False
                                                    Exit For
                                                End If
                                            Next
                                            If IsEndPos = True Then

                                                newodt = New GEO_TABLE(kp_str_norm)
                                                oneTable.Add(newodt)

                                            End If
                                        End If

                                        ' The whole label text, not only its parts, becomes the
                                        ' point name shown in the first column.
                                        PODT.Name = MTxt

                                        If newodt.recs Is Nothing Then

                                            newodt.recs = New List(Of piket)

                                        End If
                                        newodt.recs.Add(PODT)


                                    End If
                                End If

                            End If
                        End If

                    Next
                    Dim vstPoint = acad_function_net.acadnet_GetPoint("Укажите точку вставки таблиц (верхний левый угол)", "", False)
                    ' Cancelling the insertion point ends the command with no tables or lines
                    ' created.
                    If vstPoint Is Nothing Then Exit Sub

                    Dim tableX As Double = vstPoint.x
                    ' The question is asked once and applies to all tables.
                    Dim msg = MsgBox("Выводить контрольные линии к точкам?", MsgBoxStyle.YesNo)
                    For Each mod_t In oneTable

                        If mod_t.recs IsNot Nothing Then
                            Dim tabl As Table = New Table()

                            tabl.IsHeaderSuppressed = False
                            tabl.IsTitleSuppressed = False
                            tabl.NumColumns = 3
                            ' Row 0 holds the column headers. With N points, rows 1..N take
                            ' points 0..N-1.
                            tabl.NumRows = mod_t.recs.Count + 1

                            Dim GripPoint As New Point3d(tableX, vstPoint.y, 0)
                            tabl.Position = GripPoint
                            ' Each following table is shifted 170 units right. Three columns of 50
                            ' give 150, which leaves a 20-unit gap between tables.
                            tableX += 170
                            SetColmWidth(tabl, 0, 50)
                            SetColmWidth(tabl, 1, 50)
                            SetColmWidth(tabl, 2, 50)
                            SetTextTabl(tabl, 0, 0, "Номер точки")
                            SetTextTabl(tabl, 0, 1, "X")
                            SetTextTabl(tabl, 0, 2, "Y")
                            Dim idTable As String
                            For j = 1 To mod_t.recs.Count
                                Dim curPiketTable As piket = mod_t.recs(j - 1)
                                tabl.Cells(j, 0).TextString = curPiketTable.Name
                                ' The "X" column is filled from the point's y and the "Y" column
                                ' from its x, each with three decimals.
                                tabl.Cells(j, 1).TextString = Format(CType(curPiketTable, psm_point2d).y, "0.000")
                                tabl.Cells(j, 2).TextString = Format(CType(curPiketTable, psm_point2d).x, "0.000")
                                If msg = MsgBoxResult.Yes Then
                                    ' Control lines start at the top left corner of this table.
                                    Dim line_P1 As New piket(GripPoint.X, GripPoint.Y, Nothing, Nothing, Nothing, Nothing, "", False)
                                    Dim entLine As Entity = Nothing
                                    Dim idLine As String = ""
                                    acad_function_net.acadnet_add_Line(line_P1, curPiketTable, 5, LineWeight.ByLayer, "_PSM_LINE_TABLE", "", entLine, idLine)
                                End If
                            Next
                            idTable = ""
                            ' The table is added to the drawing only after all its rows are
                            ' filled. Groups without records produce no table.
                            acad_function_net.acadnet_add_entity(tabl, idTable, "")
                        End If
                    Next

                Else
                    Exit Sub
                End If


            Else
                Exit Sub
            End If

        Else
            Exit Sub
        End If

    End Sub

    ''' <summary>
    ''' Returns True only when the collection is not Nothing and holds at least one item. Otherwise
    ''' it shows ErrMsg in a message box and returns False, so callers can simply exit.
    ''' </summary>
    Public Shared Function CorrectCollection(ByRef coll As arrPikets, ErrMsg As String) As Boolean
        CorrectCollection = True
        If coll Is Nothing Then
            CorrectCollection = False
        Else
            CorrectCollection = coll.Count > 0
        End If
        If CorrectCollection = False Then
            psm_function_system.psm_Msg_Box(ErrMsg, vbOKOnly, "ПС Профиль")
        End If
    End Function

    ''' <summary>
    ''' The user selects objects and then picks an LWPOLYLINE contour. Each selected object whose
    ''' centre lies inside the contour is moved to layer _PSM_IN_CONTUR; nothing is deleted.
    ''' </summary>
    <CommandMethod("PSM_REMOVE_FROM_POLYGONE")>
    Public Sub COMM_REM_FROM_POLY()
        Dim SLE As SelectionSet
        Dim idSel As String = ""
        SLE = acadnet_getSelectUserSet("Укажите объект", "ANY", "*", idSel)
        If SLE IsNot Nothing Then
            Dim idEnt As String
            Dim Netp As Integer
            Dim pb2 As piket

            Dim ID As ObjectId
            idEnt = ""
            If acad_function_net.acadnet_Primitive_GetUserEnt(idEnt, "Укажите контур", "LWPOLYLINE", False, False) = True Then
                Netp = 0
                ' The polyline's vertices are loaded as a piket chain. When loading fails, the
                ' selected objects are left untouched.
                pb2 = acad_function_net.acad_Primitive_Load_CoordPolyLine2D(idEnt, 0, Netp, False, False, False, False, False)

                If pb2 IsNot Nothing Then

                    For Each selObj As SelectedObject In SLE
                        ID = selObj.ObjectId
                        idSel = ""
                        Dim pikEnt As piket = Nothing
                        Dim ent As Entity = acad_function_net.acadnet_Primitive_GetByID(ID, Nothing, idSel, pikEnt)
                        If ent IsNot Nothing Then
                            Dim pcentr = acad_function_net.acadnet_primitive_GetCentrByEnt(ent, "")
                            If pcentr IsNot Nothing Then

                                ' Only the centre point is tested, so an object that sticks out of
                                ' the contour but has its centre inside is still moved.
                                If pb2.InPolygon(pcentr.x, pcentr.y) = True Then
                                    acad_function_net.acadnet_primitive_SetLayer(ent.Handle.ToString, "_PSM_IN_CONTUR")
                                End If
                            End If
                        End If
                    Next

                End If
            End If

        End If
    End Sub

    ''' <summary>
    ''' Shows FrmReg as a modal dialog.
    ''' </summary>
    <CommandMethod("PSM_REG")>
    Public Sub PSM_REG()
        Dim DD As New FrmReg
        DD.ShowDialog()

    End Sub

    ''' <summary>
    ''' Draws a closed rectangle on layer _RECT around each picked object and keeps asking until the
    ''' pick returns an empty handle.
    ''' </summary>
    <CommandMethod("PSM_ELEM_RECT")>
    Public Sub COMM_BNDS()
        Dim ID_res As String
        Dim ID_SEL As ObjectId
        Do While True
            ID_res = ""
            acad_function_net.acadnet_Primitive_UserSelectObjID("Укажите объект", ID_SEL, ID_res)
            If ID_res = "" Then Exit Sub
            Dim ent As Entity = acad_function_net.acadnet_Primitive_GetByHandle(ID_res, Nothing, False)
            ' An entity that cannot be loaded does not end the command; the user is simply asked
            ' again.
            If ent Is Nothing Then Continue Do
            If TypeOf ent Is MText Then
                Dim vrp = acad_function_net.acadnet_primitive_GetCentr_ByEnt(ent)
                Dim ms As MText = ent
                ' For MText the rectangle is the centre plus or minus half the actual width and
                ' height. For example, centre (10,5), width 8 and height 2 give corners (6,4),
                ' (6,6), (14,6) and (14,4).
                Dim vsm As piket = New piket(ms.ActualWidth / 2, ms.ActualHeight / 2, Nothing, Nothing, Nothing, Nothing, "", False)
                Dim rect As piket = New piket(vrp.x - vsm.x, vrp.y - vsm.y, Nothing, Nothing, Nothing, Nothing, "", False)

                rect.Add(New piket(vrp.x - vsm.x, vrp.y + vsm.y, Nothing, Nothing, Nothing, Nothing, "", False))
                rect.Add(New piket(vrp.x + vsm.x, vrp.y + vsm.y, Nothing, Nothing, Nothing, Nothing, "", False))
                rect.Add(New piket(vrp.x + vsm.x, vrp.y - vsm.y, Nothing, Nothing, Nothing, Nothing, "", False))
                acad_function_net.acadnet_add_polyLine2d(rect, True, False, "", "_RECT", 1, 1, 0, 0)
            Else
                ' For other entities the extents supply one corner in x/y and the opposite corner
                ' in base. The four points go round the box in order, so the closed polyline does
                ' not cross itself.
                Dim bases = acad_function_net.acadnet_Primitive_GetExtents_ByID_or_Ent(ID_SEL, False, ent)


                Dim rect As piket = New piket(bases.x, bases.y, Nothing, Nothing, Nothing, Nothing, "", False)
                rect.Add(New piket(bases.x, bases.base.y, Nothing, Nothing, Nothing, Nothing, "", False))
                rect.Add(New piket(bases.base.x, bases.base.y, Nothing, Nothing, Nothing, Nothing, "", False))
                rect.Add(New piket(bases.base.x, bases.y, Nothing, Nothing, Nothing, Nothing, "", False))
                acad_function_net.acadnet_add_polyLine2d(rect, True, False, "", "_RECT", 1, 1, 0, 0)
            End If

        Loop
    End Sub

    ''' <summary>
    ''' Builds the same extents rectangle as COMM_BNDS for a given entity and returns what
    ''' acadnet_add_polyLine2d returns. It returns "" for Nothing or when an exception is thrown.
    ''' </summary>
    Function GET_ELEM_RECT(ByVal ent As Entity) As String
        If ent IsNot Nothing Then
            Try
                Dim bases = acad_function_net.acadnet_Primitive_GetExtents_ByID_or_Ent(Nothing, False, ent)
                Dim rect As piket = New piket(bases.x, bases.y, Nothing, Nothing, Nothing, Nothing, "", False)
                rect.Add(New piket(bases.x, bases.base.y, Nothing, Nothing, Nothing, Nothing, "", False))
                rect.Add(New piket(bases.base.x, bases.base.y, Nothing, Nothing, Nothing, Nothing, "", False))
                rect.Add(New piket(bases.base.x, bases.y, Nothing, Nothing, Nothing, Nothing, "", False))
                Return acad_function_net.acadnet_add_polyLine2d(rect, True, False, "", "_RECT", 1, 1, 0, 0)
            Catch ex As Exception
                Return ""
            End Try

        Else
            Return ""
        End If
    End Function

    ''' <summary>
    ''' Hides the main form, then requires both the triangle set and the elevation set to be loaded
    ''' before it starts the background audit.
    ''' </summary>
    <CommandMethod("PSM_TRG_AUDIT")>
    Public Shared Sub COMM_TREANGS_REMONT()
        If Fmain_ IsNot Nothing Then
            Fmain_.visible = False
        End If

        ' Triangles are checked first. If they are missing, only their message is shown and the
        ' elevation set is not checked.
        If CorrectCollection(psm_Vars.Treangles, "Нет набора треугольников или набор" + vbCrLf +
                                                 "не загружен в память программы Профиль") = False Then
            Exit Sub
        End If

        If CorrectCollection(psm_Vars.mggtPiketsAll, "Нет набора отметок или набор" + vbCrLf +
                                                     "не загружен в память программы Профиль") = False Then
            Exit Sub
        End If

        Dim LDO As New BackgroundProcess.Commands
        LDO.ProcessBackground()
    End Sub

    ''' <summary>
    ''' Same flow as COMM_TREANGS_REMONT, but it uses the RedTreangles and RedPiketsAll collections
    ''' and ProcessBackground_RED. A single message text serves both checks.
    ''' </summary>
    <CommandMethod("PSM_TRG_AUDIT_RED")>
    Public Shared Sub COMM_TREANGS_REMONT_RED()
        Dim ErrMsg As String = "Нет набора треугольников или набор" + vbCrLf +
                               "не загружен в память программы Профиль"

        If Fmain_ IsNot Nothing Then
            Fmain_.visible = False
        End If

        If CorrectCollection(psm_Vars.RedTreangles, ErrMsg) = False Then
            Exit Sub
        End If
        If CorrectCollection(psm_Vars.RedPiketsAll, ErrMsg) = False Then
            Exit Sub
        End If

        Dim LDO As New BackgroundProcess.Commands
        LDO.ProcessBackground_RED()
    End Sub

    ''' <summary>
    ''' Rebuilds Source_Piket_Vectors from the LINE entities on the layer named in
    ''' psmSettings.wsVector, then starts Process_piket_remont. If mggtPiketsAll is Nothing, the
    ''' command does nothing and shows no message.
    ''' </summary>
    <CommandMethod("PSM_PIK_REF")>
    Public Shared Sub COMM_PIK_REMONT()

        If psm_Vars.mggtPiketsAll IsNot Nothing Then

            If psm_Vars.mggtPiketsAll.Count = 0 Then
                psm_function_system.psm_Msg_Box("Ошибка 155. Отметки не загружены в память программы ПС Профиль", vbOKOnly, "ПС Профиль")
                Exit Sub
            End If
            ' The list is cleared rather than appended to, so each run holds only the lines
            ' currently in the drawing.
            If psm_Vars.Source_Piket_Vectors Is Nothing Then
                psm_Vars.Source_Piket_Vectors = New List(Of piket)
            Else
                psm_Vars.Source_Piket_Vectors.Clear()
            End If
            Dim sed As SelectionSet = _
                acad_function_net.acadnet_primitive_Select(psm_Vars.psmSettings.wsVector, "LINE", "", Nothing)
            If sed Is Nothing Then
                psm_function_system.psm_Msg_Box("Ошибка 156. Набор отрезков-указателей на высоты отметок пуст.", vbOKOnly, "ПС Профиль")
                Exit Sub
            End If
            For Each id As SelectedObject In sed
                Dim idLine As String = ""
                Dim pikLine As piket = Nothing
                Dim nl As Line = _
                    acad_function_net.acadnet_Primitive_GetByID(id.ObjectId, Nothing, idLine, pikLine)
                If nl IsNot Nothing Then
                    Dim np As piket = _
                        psm_User.functions.MakeLine(New piket(nl.StartPoint.X, nl.StartPoint.Y, Nothing, Nothing, Nothing, Nothing, "", False), _
                                 New piket(nl.EndPoint.X, nl.EndPoint.Y, Nothing, Nothing, Nothing, Nothing, "", False))
                    ' The line's handle is kept as the ID.
                    np.ID = nl.Handle.ToString
                    ' Lines with color index 5 get MasterH 1, and all others get 0.
                    np.MasterH = IIf(nl.ColorIndex = 5, 1, 0)
                    psm_Vars.Source_Piket_Vectors.Add(np)
                End If
            Next
            ' This second check covers a selection that was not empty but in which no item loaded
            ' as a Line.
            If psm_Vars.Source_Piket_Vectors IsNot Nothing AndAlso _
                psm_Vars.Source_Piket_Vectors.Count = 0 Then
                psm_function_system.psm_Msg_Box("Ошибка 156. Набор отрезков-указателей на высоты отметок пуст.", vbOKOnly, "ПС Профиль")
                Exit Sub
            End If
            Dim LDO As New BackgroundProcess.Commands
            LDO.Process_piket_remont()
        End If
    End Sub

    ''' <summary>
    ''' Initialises the POS commands, makes sure a live dialog exists, loads the project into it and
    ''' shows it modelessly. Reusing the shared field keeps one window open across calls.
    ''' </summary>
    <CommandMethod("PSM_POS_DIALOG")>
    Public Shared Sub COMM_POS_SHOW()
        Dim POS As New psm_ac.Panel_POS_Commands.acad_pos_commands
        POS.COMM_POS_INIT()
        If FrmPosDia Is Nothing Then
            FrmPosDia = New obmevel.Frm_POS_Piktes
        End If
        If FrmPosDia.IsDisposed = True Then
            FrmPosDia = New obmevel.Frm_POS_Piktes
        End If
        If FrmPosDia IsNot Nothing Then
            psm_ac.Panel_POS_Commands.acad_pos_commands.COMM_POS_LOAD_PROJECT(FrmPosDia)
        End If


        ' UpdateActive is False while Show runs and set to True right after.
        FrmPosDia.UpdateActive = False
        FrmPosDia.Show()
        FrmPosDia.UpdateActive = True
    End Sub

End Class
End Namespace
