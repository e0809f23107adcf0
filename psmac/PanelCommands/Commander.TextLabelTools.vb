' Editor commands and helpers that act on selected drawing objects. Most commands follow one path:
' prompt for a selection, open each object through the acad_function_net helpers, keep only one
' entity type (DBText, MText, MLeader, Line or Polyline), then either change it in place or gather
' values into a text report that goes to the clipboard or into a new MText. The geometry helpers
' convert between 2D and 3D points and intersect the end segments of two polylines. The X-position
' sorter is a recursive in-place quicksort over a List(Of Entity).
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.Geometry, Point3d = Autodesk.AutoCAD.Geometry.Point3d
Imports Autodesk.AutoCAD.Runtime
Imports Autodesk.AutoCAD.EditorInput
Imports System.Globalization

Imports obmevel.psm_knl.psm_Kernel
Imports obmevel.psm_knl.psm_Global
Imports Autodesk.AutoCAD.Colors
Imports Autodesk.AutoCAD
Namespace PanelCommands
Partial Public Class Commander
    ''' <summary>
    ''' Returns every model-space Polyline whose layer name contains Layer as a case-sensitive
    ''' substring, so "NET" matches layers "NET_1" and "OLD_NET". An empty Layer matches every
    ''' polyline because IndexOf("") returns 0. Entities of other types are skipped.
    ''' </summary>
    Public Function getEnts_criteria(Layer As String) As List(Of Entity)
        Dim ents As New List(Of Entity)

        Dim doc As HostMgd.ApplicationServices.Document = HostMgd.ApplicationServices.Application.DocumentManager.MdiActiveDocument
        Dim db As Database = HostApplicationServices.WorkingDatabase
        Using Trans As Transaction = db.TransactionManager.StartTransaction()
            Dim Ms As BlockTableRecord = Trans.GetObject(Teigha.DatabaseServices.SymbolUtilityServices.GetBlockModelSpaceId(Db), OpenMode.ForRead)

            For Each objId As ObjectId In Ms
                Dim ent As Entity = Trans.GetObject(objId, OpenMode.ForRead)
                If TypeOf ent Is Polyline Then
                    If ent.Layer.IndexOf(Layer) <> -1 Then
                        ents.Add(ent)
                    End If
                End If
            Next
            Trans.Commit()
        End Using
        Return ents
    End Function
    ''' <summary>
    ''' Lifts a 2D point onto the Z = 0 plane. cross_Ln_2 uses it to build temporary Line entities.
    ''' </summary>
    Public Function pnt2dto3d(ByVal p2d As Point2d) As Point3d
        Dim p3d As New Teigha.Geometry.Point3d(p2d.X, p2d.Y, 0)
        Return p3d
    End Function
    ''' <summary>
    ''' Drops Z, so (3, 4, 7) becomes (3, 4).
    ''' </summary>
    Public Function pnt3dto2d(ByVal p3d As Point3d) As Point2d
        Dim p2d As New Teigha.Geometry.Point2d(p3d.X, p3d.Y)
        Return p2d
    End Function

    ''' <summary>
    ''' Intersects the first segment of axe1 (vertices 0 and 1) with the last segment of axe2 (the
    ''' last two vertices). Both polylines need at least two vertices, or GetPoint2dAt throws. On
    ''' success the point is returned through pik. On failure pik is left untouched.
    ''' </summary>
    Function Get_cnt_otvod(axe1 As Polyline, axe2 As Polyline, ByRef pik As piket) As Boolean
        'ищем пересечение оси ответвления с составной осью
        Dim last As Integer = axe2.NumberOfVertices - 1
        Dim pnt As Point2d

        ' The intersection need not lie on either segment, because cross_Ln_2 also tries extended
        ' lines. Branch and axis ends that stop short of each other still produce a point.
        If cross_Ln_2(axe1.GetPoint2dAt(0), axe1.GetPoint2dAt(1), axe2.GetPoint2dAt(last - 1), axe2.GetPoint2dAt(last), pnt) Then
            pik = New piket(pnt.X, pnt.Y)
            Return True
        Else
            Return False
        End If
    End Function
    ''' <summary>
    ''' Tries the intersection modes in a fixed order and returns the first point found. Example:
    ''' segments (0,0)-(1,0) and (5,-1)-(5,1). ExtendArgument extends only the second line, and the
    ''' result x = 5 lies outside the first segment, so nothing is found. ExtendBoth then gives
    ''' (5,0) and the function returns True. Parallel or collinear-free inputs that never meet
    ''' return False and leave ret2dPnt unchanged.
    ''' </summary>
    Public Function cross_Ln_2(ByVal p1 As Point2d, ByVal p2 As Point2d, ByVal p3 As Point2d, ByVal p4 As Point2d, ByRef ret2dPnt As Point2d) As Boolean
        Using ln1 As New Line(pnt2dto3d(p1), pnt2dto3d(p2))
        Using ln2 As New Line(pnt2dto3d(p3), pnt2dto3d(p4))
        Dim Pnts As New Point3dCollection
        Dim enums() As Intersect = {Intersect.ExtendArgument, Intersect.ExtendBoth,
                                Intersect.ExtendThis, Intersect.OnBothOperands}
        For i As Integer = 0 To enums.Length - 1
            ' Pnts is shared across attempts, but the function returns as soon as any point
            ' appears, so only points from the first successful mode are read.
            ln1.IntersectWith(ln2, enums(i), Pnts, 0, 0)

            If Pnts.Count > 0 Then
                ret2dPnt = New Point2d(Pnts(0).X, Pnts(0).Y)
                Return True
            End If
        Next
        End Using
        End Using
        Return False
    End Function
    ''' <summary>
    ''' Counts how often each comma-separated label value occurs among the selected DBText objects
    ''' and copies a sorted summary to the clipboard.
    ''' </summary>
    <CommandMethod("PSM_CONTROL_SPEC")>
    Public Sub TEXT_CONTROL_ML()

        Dim doc = acad_function_net.acadnet_document_Get
        Dim ed As Editor = doc.Editor
        Dim PromptObj As New PromptEntityOptions(vbCrLf + "Выберите объекты: ")
        Dim promptObjres As PromptSelectionResult = ed.GetSelection

        Dim datas As New List(Of List(Of String))
        If promptObjres.Status = PromptStatus.OK Then
            For Each Id2 As ObjectId In promptObjres.Value.GetObjectIds()
                'создаём универсальную переменную для новых примитивов
                Dim ent As Entity = acad_function_net.acadnet_Primitive_GetByID(Id2)
                If TypeOf ent Is DBText Then
                    Dim maintext As DBText = ent
                    Dim vals As String() = {maintext.TextString.Trim}
                    Try
                        ' A label such as "12, 7" contributes two values. Each piece is trimmed
                        ' before grouping.
                        vals = maintext.TextString.Trim.Split(", ")
                    Catch ex As System.Exception

                    End Try


                    For Each s As String In vals
                        Dim skv As String = s.Trim

                        ' Each inner list holds repeated copies of one distinct value, so its
                        ' Count is the number of occurrences. Finding the value in any list
                        ' appends a copy there. Otherwise a new group starts.
                        If datas.Count = 0 Then
                            Dim dataLst As New List(Of String)
                            dataLst.Add(skv)
                            datas.Add(dataLst)
                        Else
                            Dim fnd As Boolean = True
                            For Each data As List(Of String) In datas
                                Dim find_id As Integer = data.IndexOf(skv)
                                If find_id <> -1 Then
                                    data.Add(skv)
                                    fnd = False
                                    Exit For
                                End If
                            Next
                            If fnd Then
                                Dim dataLst As New List(Of String)
                                dataLst.Add(skv)
                                datas.Add(dataLst)
                            End If
                        End If
                    Next

                End If
            Next
        End If
        Dim rez As New List(Of String)
        For Each data As List(Of String) In datas
            Dim s As String = data(0).ToString
            ' Single-digit numeric values get a leading zero so the plain string sort keeps
            ' numeric order. Labels "12, 7" and "7" give "07 : 2 шт." ahead of "12 : 1 шт.",
            ' whereas an unpadded "7" would sort after "12".
            If psm_sys.IsNumeric(s) Then
                If CInt(s) < 10 Then
                    s = "0" + s
                End If
            End If
            rez.Add(s + " : " + data.Count.ToString + " шт.")
        Next
        rez.Sort()
        Dim clip_str As String = ""
        For Each s In rez
            clip_str += s + vbCrLf
        Next
        ' Clipboard.SetText rejects an empty string, so the report is copied only when at least
        ' one label was counted.
        If clip_str <> "" Then
            Windows.Forms.Clipboard.SetText(clip_str)
            MsgBox("Отчет в буфере обмена")
        End If
    End Sub
    ''' <summary>
    ''' The prefix is asked for before the selection, even when the rectangle mode never uses it.
    ''' With addRect True, each DBText gets a rectangle centred on its insertion point and carrying
    ''' the text string. With addRect False, the text moves to the layer prefix &amp; text string,
    ''' so prefix "P_" and text "A1" give layer "P_A1".
    ''' </summary>
    Sub ADDS_L(addRect As Boolean)
        Dim prefix As String = acadnet_getString("Префикc имени слоя")

        Dim doc = acad_function_net.acadnet_document_Get
        Dim ed As Editor = doc.Editor
        Dim dbase As Database = doc.Database
        Dim PromptObj As New PromptEntityOptions(vbCrLf + "Выберите объекты: ")
        Dim promptObjres As PromptSelectionResult = ed.GetSelection

        If promptObjres.Status = PromptStatus.OK Then
            For Each Id2 As ObjectId In promptObjres.Value.GetObjectIds()
                'создаём универсальную переменную для новых примитивов
                Dim ent As Entity = acad_function_net.acadnet_Primitive_GetByID(Id2)
                If TypeOf ent Is DBText Then
                    Dim maintext As DBText = ent
                    If addRect Then
                        acad_function_net.acadnet_add_RectByCenterX(New piket(maintext.Position.X, maintext.Position.Y), 6, New piket(3000, 3000), "", maintext.TextString)
                    Else
                        Dim layername As String = prefix & maintext.TextString
                        acad_function_net.acadnet_primitive_SetLayer(maintext.Handle.ToString, layername)
                    End If

                End If
            Next
        End If
    End Sub
    <CommandMethod("PSM_LAYERS")>
    Public Sub TEXT_CREATE_LAEYRS()
        ' The integer 0 converts to False here and 1 to True below, choosing the layer mode or the
        ' rectangle mode.
        ADDS_L(0)
    End Sub
    <CommandMethod("PSM_LAYERS_RECT")>
    Public Sub TEXT_CREATE_LAEYRS_RECT()
        ADDS_L(1)
    End Sub
    ''' <summary>
    ''' Renames existing networks in psm_Vars.ExComms whose trimmed name equals the search string
    ''' exactly. Find itself is not trimmed.
    ''' </summary>
    <CommandMethod("PSM_PERES_REPLACE")>
    Public Overloads Sub COMM_PERES_TXT_REPLACE()
        Dim Find As String = acadnet_getString("Найти")
        Dim Replace As String = acadnet_getString("Заменить на")

        Dim LNm As String = "_PSM_EXIST_COMM_REPLACE"
        Dim cnt As Integer = 0
        For Each exComm As Communic In psm_Vars.ExComms
            If Not exComm Is Nothing Then
                If exComm.Name.Trim = Find Then
                    exComm.Name = Replace
                    ' The counter only counts objects whose new name was written to xdata
                    ' successfully. The axis is moved to the marker layer even when that write
                    ' fails, so the layer can hold more objects than the reported count.
                    If acadnet_ExComm_setXdata(exComm) Then
                        cnt += 1
                    End If
                    acadnet_primitive_SetLayer(exComm.AXE.ID, LNm)
                End If
            End If
        Next
        psm_Vars.MsgStart = True
        If cnt > 0 Then
            MsgBox("Команда: PSM_PERES_REPLACE" & vbCrLf & "Выполнена подмена в " & cnt & " именах существующех сетей. " & vbCrLf &
                   "Заменены имена " & Find & " на " & Replace & vbCrLf &
                                     "Изменённые объекты сетей помещены в слой " & LNm)
        End If

    End Sub
    ''' <summary>
    ''' The three PSM_TXT_UNION commands share TEXT_M_TEXT_U. They differ only in whether brackets
    ''' and "м" are stripped (second flag False, first True) or whether the part after "-" is
    ''' normalised.
    ''' </summary>
    <CommandMethod("PSM_TXT_UNION")>
    Public Sub TEXT_M_TEXT_U_1()
        TEXT_M_TEXT_U(False, False)
    End Sub
    <CommandMethod("PSM_MLEADER_XY_REPLACE")>
    Public Sub PSM_MLEADER_REPLACE_XY()
        MLEADER_REPLACE()
    End Sub
    <CommandMethod("PSM_TXT_UNION_REPLACE")>
    Public Sub TEXT_M_TEXT_U_2()
        TEXT_M_TEXT_U(True, False)
    End Sub
    <CommandMethod("PSM_TXT_UNION_NORMALIZE")>
    Public Sub TEXT_M_TEXT_U_3()
        TEXT_M_TEXT_U(False, True)
    End Sub
    ''' <summary>
    ''' Marks only vertex 0 of each selected polyline with a 0.5-radius ellipse on layer
    ''' "_PSM_MARKER_VERTEX_POLY".
    ''' </summary>
    <CommandMethod("PSM_PL_VERTEX_MARKER")>
    Public Sub TEXT_PL_MARKER_VERTEX()

        Dim doc = acad_function_net.acadnet_document_Get
        Dim ed As Editor = doc.Editor
        Dim PromptObj As New PromptEntityOptions(vbCrLf + "Выберите объекты: ")
        Dim promptObjres As PromptSelectionResult = ed.GetSelection

        Dim nbs As New List(Of String)
        If promptObjres.Status = PromptStatus.OK Then
            Dim rds As Double = 0.5
            For Each Id2 As ObjectId In promptObjres.Value.GetObjectIds()
                'создаём универсальную переменную для новых примитивов
                Dim ent As Entity = acad_function_net.acadnet_Primitive_GetByID(Id2)
                If TypeOf ent Is Polyline Then
                    Dim pln As Polyline = ent
                    Call acad_function_net.acadnet_add_Ellipse(New piket(pln.GetPoint2dAt(0).X, pln.GetPoint2dAt(0).Y), rds, 6, "", 1, , "_PSM_MARKER_VERTEX_POLY")
                End If
            Next
        End If
    End Sub

    ''' <summary>
    ''' Swaps the two coordinate lines of each selected multileader. Text "X=100" / "Y=200" becomes
    ''' "X=200" / "Y=100", because the second line is relabelled X= and placed first.
    ''' </summary>
    Public Sub MLEADER_REPLACE()

        Dim doc = acad_function_net.acadnet_document_Get
        Dim ed As Editor = doc.Editor
        Dim PromptObj As New PromptEntityOptions(vbCrLf + "Выберите объекты: ")
        Dim promptObjres As PromptSelectionResult = ed.GetSelection

        Dim nbs As New List(Of String)
        If promptObjres.Status = PromptStatus.OK Then
            For Each Id2 As ObjectId In promptObjres.Value.GetObjectIds()
                'создаём универсальную переменную для новых примитивов
                Dim ent As Entity = acad_function_net.acadnet_Primitive_GetByID(Id2)
                If TypeOf ent Is MLeader Then
                    Dim mldr As MLeader = ent
                    Dim texts As String() = mldr.MText.Text.Split(vbCrLf)
                    ' A leader with fewer than two text lines makes texts(1) throw. The empty
                    ' Catch then skips that leader and the loop moves on to the next one.
                    Try
                        Dim ntxt As String = texts(1).Replace("Y=", "X=") & vbCrLf & texts(0).Replace("X=", "Y=")
                        Dim dbMain As Database = acadnet_document_GetDatabase()
                        If dbMain IsNot Nothing Then
                            Using tr As Transaction = dbMain.TransactionManager.StartTransaction
                                mldr = tr.GetObject(mldr.ObjectId, OpenMode.ForWrite)
                                If mldr IsNot Nothing Then

                                    Dim mdt As MText = mldr.MText
                                    ' \W0.7 is the MText width-factor code, which narrows the
                                    ' whole swapped text to 0.7.
                                    mdt.Contents = "{\W0.7;" & ntxt & "}"

                                    ' The clone is taken after the contents change and before
                                    ' Erase, so the replacement keeps all other leader properties.
                                    ' If anything throws before Commit, disposing the transaction
                                    ' rolls back the erase.
                                    Dim clnmldr As MLeader = mldr.Clone
                                    clnmldr.MText = mdt
                                    acadnet_add_entity(clnmldr)

                                    mldr.Erase()

                                End If

                                tr.Commit()
                            End Using
                        End If
                    Catch ex As System.Exception

                    End Try



                End If
            Next
        End If

    End Sub
    <CommandMethod("PSM_TXT_MULT")>
    Public Overloads Sub COMM_TEXT_MULTI()

        COMM_MULTI_TEXT()

    End Sub
    ''' <summary>
    ''' The multiplier is asked for after the selection. A zero multiplier stops the command before
    ''' any text is changed.
    ''' </summary>
    Public Sub COMM_MULTI_TEXT()
        Dim doc = acadnet_document_Get()

        Dim ed As Editor = doc.Editor
        Dim PromptObj As New PromptEntityOptions(vbCrLf + "Выберите объекты: ")
        Dim promptObjres As PromptSelectionResult = ed.GetSelection
        Dim datxt As Double = acadnet_getDistance("Укажите множитель")
        If datxt = 0 Then
            MsgBox("Множитель не может быть равен 0!")
            Exit Sub
        End If

        If promptObjres.Status = PromptStatus.OK Then
            Try
                Dim cnt As Integer = 0
                For Each Id2 As ObjectId In promptObjres.Value.GetObjectIds()
                    'создаём универсальную переменную для новых примитивов
                    Dim ent As Entity = acadnet_Primitive_GetByID(Id2)
                    If TypeOf ent Is DBText Then
                        Dim maintext As DBText = ent
                        Dim s As String = maintext.TextString.Trim
                        Dim val As Double = 0
                        Dim dl_sep As String = CultureInfo.CurrentCulture.NumberFormat.NumberDecimalSeparator
                        ' Both "." and "," are mapped to the current culture's decimal separator,
                        ' so "1.5" and "1,5" both parse. Text containing both kinds, such as
                        ' "1,234.5", ends up with two separators, fails to parse and is left
                        ' unchanged.
                        If Double.TryParse(s.Replace(".", dl_sep).Replace(",", dl_sep), val) Then
                            ' The product is always written with a comma decimal separator. "1,5"
                            ' times 3 gives "4,5". Objects whose text does not parse are not
                            ' counted in the final message.
                            Dim rs As String = ((val * datxt).ToString).Replace(".", ",")
                            acadnet_Primitive_SetText(maintext.ObjectId, rs, doc.Database)
                            cnt += 1
                        End If
                    End If
                Next
                If cnt > 0 Then
                    MsgBox("Выполнено " & cnt & " замен текстов!")
                End If
            Catch ex As System.Exception
                MsgBox("Ошибка выполнения комнады " & vbCr & ex.Message)
            End Try
        End If

    End Sub
    ''' <summary>
    ''' Moves flat lines onto a layer named after their elevation in hundredths. Lines whose two
    ''' ends differ in Z at all are skipped.
    ''' </summary>
    <CommandMethod("PSM_LINE_SET_LAYER_FROM_Z")>
    Public Sub COMM_LINE_SET_LAEYRS_BY_Z()
        Dim doc = acadnet_document_Get()

        Dim ed As Editor = doc.Editor
        Dim PromptObj As New PromptEntityOptions(vbCrLf + "Выберите объекты: ")
        Dim promptObjres As PromptSelectionResult = ed.GetSelection
        Dim nbs As New List(Of String)

        If promptObjres.Status = PromptStatus.OK Then
            For Each Id2 As ObjectId In promptObjres.Value.GetObjectIds()
                'создаём универсальную переменную для новых примитивов
                Dim ent As Entity = acadnet_Primitive_GetByID(Id2)
                If TypeOf ent Is Line Then
                    Dim lin As Line = ent
                    If lin.StartPoint.Z = lin.EndPoint.Z Then
                        ' The implicit Double-to-Integer conversion rounds, so Z = 1.5 gives 150
                        ' and layer "PSM_LEVEL_150". Z = 1.55 gives 155, which fails the Mod 10
                        ' test, so only elevations on a 0.1 step are layered. A negative Z = -1.2
                        ' gives "PSM_LEVEL_-120".
                        Dim val As Integer = lin.StartPoint.Z * 100
                        If (val Mod 10) = 0 Then
                            acadnet_primitive_SetLayer(lin.Handle.ToString, "PSM_LEVEL_" + val.ToString)
                        End If
                    End If
                End If
            Next
        End If
    End Sub
    ''' <summary>
    ''' Collects the text of the selected DBText and MText objects, optionally cleaned, then copies
    ''' the sorted list to the clipboard and also inserts it as a new MText at a picked point.
    ''' </summary>
    Public Sub TEXT_M_TEXT_U(Replase As Boolean, normalize As Boolean)

        Dim doc = acad_function_net.acadnet_document_Get
        Dim ed As Editor = doc.Editor
        Dim PromptObj As New PromptEntityOptions(vbCrLf + "Выберите объекты: ")
        Dim promptObjres As PromptSelectionResult = ed.GetSelection

        Dim nbs As New List(Of String)
        If promptObjres.Status = PromptStatus.OK Then
            Try
                For Each Id2 As ObjectId In promptObjres.Value.GetObjectIds()
                    'создаём универсальную переменную для новых примитивов
                    Dim ent As Entity
                    ent = acad_function_net.acadnet_Primitive_GetByID(Id2)
                    Dim text As String = ""
                    If TypeOf ent Is DBText Then
                        Dim maintext As DBText = DirectCast(ent, DBText)
                        Dim mh As Double = maintext.Height
                        text = maintext.TextString
                        If Replase Then
                            ' The removal is repeated below for both kinds of text. For DBText the
                            ' second pass changes nothing, since the characters are already gone.
                            text = text.Replace("(", "").Replace(")", "").Replace("м", "")
                        End If
                    End If

                    If TypeOf ent Is MText Then
                        Dim maintext As MText = DirectCast(ent, MText)
                        Dim mh As Double = maintext.Height

                        Dim rez As New List(Of String)
                        text = acad_function_net.acadnet_primitive_getMtextFragments(DirectCast(ent, MText), -1, rez)

                    End If
                    ' Blank texts are ignored, so they never become empty lines in the output.
                    If text.Trim <> "" Then
                        If Replase Then
                            text = text.Replace("(", "").Replace(")", "").Replace("м", "")
                        End If
                        If normalize Then
                            Try
                                ' Only the first two "-" parts are kept: "A-B-C" becomes "A-"
                                ' followed by NormTxt("B"). Text without "-" makes vals(1) throw,
                                ' the Catch swallows it, and the text is added unchanged.
                                Dim vals As String() = text.Split("-")
                                text = vals(0) & "-" & NormTxt(vals(1))
                            Catch ex As System.Exception
                            End Try
                        End If
                        nbs.Add(text)


                    End If

                Next

                If nbs.Count > 0 Then
                    nbs.Sort()
                    Dim clipstr As String = ""
                    For Each st In nbs
                        clipstr += st & vbCrLf
                    Next

                    ' The clipboard is filled before the insertion point is asked for, so the list
                    ' stays on the clipboard even if the MText step fails. Any exception in the
                    ' command ends it with a single message.
                    Windows.Forms.Clipboard.SetText(clipstr)
                    Dim ntext As MText = acad_function_net.acadnet_Create_Mtext(acad_function_net.acadnet_GetPoint("Укажите точку вставки текста", "", False), clipstr, 1, 0, "0.6")
                    acad_function_net.acadnet_add_entity(ntext)

                End If


            Catch ex As System.Exception
                MsgBox("Ошибка выполнения комнады " & vbCr & ex.Message)
            End Try
        End If

    End Sub
    ''' <summary>
    ''' Sort key for SortEntityPosX. It is recomputed on every comparison from the entity's centre,
    ''' looked up by handle.
    ''' </summary>
    Public Shared Function EntX(ent As Entity) As Double
        Dim pos As psm_point2d = acad_function_net.acadnet_primitive_GetCentr(ent.Handle.ToString)
        Return pos.x
    End Function
    ''' <summary>
    ''' Hoare-style quicksort by centre X over the inclusive index range First..Last. Callers must
    ''' pass a valid non-empty range: for an empty list, (0 + -1) \ 2 = -1 and Item(-1) throws.
    ''' Equal keys stop both scans and get swapped, so the order of entities with the same X is not
    ''' preserved.
    ''' </summary>
    Public Shared Sub SortEntityPosX(ByRef ents As List(Of Entity), First As Integer, Last As Integer)
        Dim i As Integer = First
        Dim j As Integer = Last
        ' The pivot is held as an entity, not as an index. Its X stays fixed while elements are
        ' swapped around it.
        Dim Baseline As Entity = ents.Item((First + Last) \ 2)
        Do
            Do While EntX(ents.Item(i)) < EntX(Baseline)
                i += 1
            Loop
            Do While EntX(ents.Item(j)) > EntX(Baseline)
                j -= 1
            Loop
            If i <= j Then
                ' Passing the Item property ByRef makes VB copy the swapped values back into the
                ' list, which is how the list itself gets reordered.
                SwapEnt(ents.Item(i), ents.Item(j))
                i += 1 : j -= 1
            End If
        Loop Until i > j
        ' After partitioning, First..j holds X values no greater than the pivot and i..Last holds
        ' values no smaller, so each side is sorted on its own.
        If First < j Then SortEntityPosX(ents, First, j)
        If i < Last Then SortEntityPosX(ents, i, Last)
    End Sub
    Private Shared Sub SwapEnt(ByRef p1 As Entity, ByRef p2 As Entity)
        Dim ent As Entity = p1
        p1 = p2
        p2 = ent
    End Sub
End Class
End Namespace
