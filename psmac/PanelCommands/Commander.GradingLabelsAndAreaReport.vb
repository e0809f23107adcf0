' Assigns stepped elevations to picked grading polylines and labels every polyline segment with
' elevation text. Label texts can be flipped 180 degrees. A report command totals Face areas by
' whole elevation and draws a bar chart. Setting a level ends in DrawText_PolyLine, which asks
' CanOutText which segments get text. Each label goes on a layer named from the polyline layer
' plus one of three suffix constants, and stores the polyline handle in xdata.
' psm_vertical_Rotate_text searches those same layer names and handles. COMM_BIM_CALC groups areas
' into info_zem entries and hands them to Draw_Report.
Imports Autodesk.AutoCAD.Runtime
Imports Autodesk.AutoCAD.ApplicationServices
Imports Autodesk.AutoCAD.EditorInput
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.Geometry, Point3d = Autodesk.AutoCAD.Geometry.Point3d
Imports acadApp = Autodesk.AutoCAD.ApplicationServices.Application
Imports obmevel.psm_knl
Imports obmevel.psm_knl.psm_Kernel
Imports obmevel.psm_knl.psm_Global
Imports obmevel.psm_knl.psm_User
Imports psm_ac.psm_Cmd

Namespace PanelCommands
Partial Public Class Commander

    ''' <summary>
    ''' The three suffixes are appended to the polyline's layer by DrawText_PolyLine and searched by
    ''' psm_vertical_Rotate_text, so both sides depend on these exact strings: 000 marks a zero
    ''' value, 50 bold whole or half levels, 10 plain fractional labels.
    ''' </summary>
    Public Const SLOY_VERT_000 As String = "_PSM_VERTICAL_000"
    Public Const SLOY_VERT_050 As String = "_PSM_VERTICAL_50"
    Public Const SLOY_VERT_010 As String = "_PSM_VERTICAL_10"

    ''' <summary>
    ''' One pick of a repeated level assignment; SetH, PrevH, vector and rc are ByRef so their state
    ''' carries from call to call, and Hag is a step in tenths of SetH's unit (SetH=100.5, Hag=5,
    ''' vector=1 assigns 100.5 and leaves SetH=101.0). Returns False only after two consecutive
    ''' cancels.
    ''' </summary>
    Public Function COMM_VERTICAL_SET_LEVEL_ONE(ByRef db As Database, _
    ByRef SetH As Double, _
    ByRef PrevH As String, _
    ByRef vector As Integer, _
    ByVal Hag As Integer, _
    ByRef rc As Integer, _
    ByVal SLOY As String) As Boolean

        Dim HPlVert As String = ""
        Dim mess As String = "Укажите 2d-полилинию уровня вертикальной планировки (Отмена - смена направления отметок)"
        Dim StOsJig As String = ""
        Dim ret As Boolean = acadnet_Primitive_GetUserEnt(HPlVert, mess, StOsJig, False, False)
        Dim entPv As Entity
        Dim NewHorizontal As Polyline
        ' A cancel reverses direction and steps SetH once in the new direction, so with vector now
        ' -1 a pending 101.0 moves back to 100.5; a successful pick resets the cancel counter.
        If ret = False Then
            rc = rc + 1
            vector = vector * -1
            Dim val As Double = SetH * 10
            If vector = 1 Then
                val = val + Hag
            Else
                val = val - Hag
            End If
            SetH = val / 10
        Else
            rc = 0
        End If
        ' rc reaches 2 only when two cancels follow each other, since any pick sets it back to 0.
        If rc = 2 Then Return False
        entPv = acadnet_Primitive_GetByHandle(HPlVert, db)
        ' Returning True here keeps the sequence going when no entity is found, rather than ending
        ' it like a double cancel.
        If entPv Is Nothing Then Return True
        NewHorizontal = CType(entPv, Polyline)

        ' Picking the same polyline twice in a row flips the direction before the step below, so
        ' the next value moves the opposite way.
        If PrevH = HPlVert Then
            vector = vector * -1
        End If
        PrevH = HPlVert
        ' The current SetH is written first; only afterwards is the next value computed, so the
        ' pick always receives the value prepared by the previous call.
        acadnet_Primitive_Set_Elevation(HPlVert, SetH, db)
        Dim icen As Integer
        ' CInt rounds to whole tenths, removing floating drift (100.5*10 gives 1005) before the
        ' integer step is applied.
        icen = CInt(SetH * 10)
        If vector = 1 Then
            icen = icen + Hag
        Else
            icen = icen - Hag
        End If
        SetH = icen / 10

        ' The polyline is fetched again after the elevation change so the label code reads the new
        ' Elevation.
        NewHorizontal = CType(acadnet_Primitive_GetByHandle(HPlVert, db), Polyline)
        psm_vert_draw_text(NewHorizontal, HPlVert)
        acadnet_Primitive_SetColor(HPlVert, 6, Nothing, Nothing)

        If SLOY <> "" Then
            acadnet_primitive_SetLayer(HPlVert, SLOY)
        End If
        Return True
    End Function

    ''' <summary>
    ''' Whole and half elevations (fraction exactly 0 or 0.5) get a bold full value, others only the
    ''' fraction times 100. For example, 100.5 is shown as bold "100.50", while 100.3 gives about
    ''' 29.999 which the "00" format shows as "30".
    ''' </summary>
    Sub psm_vert_draw_text(ByVal pl2d As Polyline, ByVal Hpl As String)

        Dim val As Double = pl2d.Elevation
        Dim Bold As Boolean = False
        Dim Kf As Double = val - (Math.Truncate(val))
        Dim rest As Double = ((val - (Math.Truncate(val))) * 100)
        If Kf = 0.0 Or Kf = 0.5 Then
            Bold = True
            rest = val

        End If
        DrawText_PolyLine(pl2d, rest, Bold, Hpl)
    End Sub

    ''' <summary>
    ''' Picks one polyline and flips only the labels whose xdata holds its handle when oneObj is
    ''' True, or all labels on its three label layers otherwise.
    ''' </summary>
    Shared Function COMM_VERTICAL_ROT_ONE_OPERATION(ByVal oneObj As Boolean) As Boolean

        Dim HPlVert As String = ""
        Dim mess As String = "Укажите 2d-полилинию уровня вертикальной планировки"
        Dim StOsJig As String = ""
        Dim ret As Boolean = acadnet_Primitive_GetUserEnt(HPlVert, mess, StOsJig, False, False)
        Dim entPv As Entity
        Dim NewHorizontal As Polyline
        If ret = False Then Return False
        entPv = acadnet_Primitive_GetByHandle(HPlVert, New ObjectId, False)
        If entPv Is Nothing Then Return False
        NewHorizontal = CType(entPv, Polyline)
        psm_vertical_Rotate_text(NewHorizontal, oneObj)
        Return True

    End Function

    ''' <summary>
    ''' With OneObj the picked polyline is labelled exactly like psm_vert_draw_text does. Otherwise
    ''' a selection is taken, trying 2d polylines first and then 3d ones. Each 3d polyline is copied
    ''' to a new 2d polyline on "_PSM_VERT" with colour 6, and that copy is labelled.
    ''' </summary>
    Public Function COMM_VERTICAL_TEXT_ONE_OPERATION(ByVal OneObj As Boolean) As Boolean

        Dim TextDone As Boolean = False
        If OneObj Then
            Dim db As Database = acadnet_document_GetDatabase()
            Dim HPlVert As String = ""
            Dim mess As String = "Укажите полилинию уровня вертикальной планировки"

            Dim StOsJig As String = ""
            Dim ret As Boolean = acadnet_Primitive_GetUserEnt(HPlVert, mess, StOsJig, False, False)
            Dim entPv As Entity
            If ret = False Then Return False
            entPv = acadnet_Primitive_GetByHandle(HPlVert, db)
            If entPv IsNot Nothing Then

                Dim pl2d As Polyline = CType(entPv, Polyline)
                Dim val As Double = pl2d.Elevation
                Dim Bold As Boolean = False
                Dim Kf As Double = val - (Math.Truncate(val))
                Dim rest As Double = ((val - Math.Truncate(val)) * 100)
                If Kf = 0.0 Or Kf = 0.5 Then
                    Bold = True
                    rest = val

                End If
                DrawText_PolyLine(pl2d, rest, Bold, HPlVert)
            End If
        Else
            Dim mess As String = "Укажите полилинию уровня вертикальной планировки"
            Dim typeEn As String = "LWPOLYLINE"
            Dim filtr As String = "*"
            Dim StOsJig As String = ""
            Dim SSet As SelectionSet = acadnet_getSelectUserSet(mess, typeEn, filtr, StOsJig)
            If SSet Is Nothing Then
                mess = "Укажите 3d-полилинию уровня вертикальной планировки"
                typeEn = "POLYLINE"
                filtr = "*"
                StOsJig = ""
                SSet = acadnet_getSelectUserSet(mess, typeEn, filtr, StOsJig)
            End If
            If SSet Is Nothing Then Return False

            For Each ent As SelectedObject In SSet
                Dim ss3d As String = ""
                ' ss3d receives the handle of the selected entity, so labels of a converted 3d
                ' polyline keep the 3d polyline's handle in their xdata, not the new 2d copy's.
                Dim ret As Entity = acadnet_Primitive_GetByID(ent.ObjectId, Nothing, ss3d, Nothing)
                Dim crdar As piket = Nothing
                If TypeOf ret Is Polyline3d Then
                    crdar = psm_Read_coord_3dpoly(ret)
                End If
                Dim pl2d As Object = Nothing
                If Not (crdar Is Nothing) Then
                    Dim Hpl2D As ObjectId = acadnet_add_polyLine2d_ID(crdar, False, False, "", "_PSM_VERT", 6)
                    StOsJig = ""
                    Dim temp2d As Entity = acadnet_Primitive_GetByID(Hpl2D, Nothing, StOsJig, Nothing)
                    TextDone = True
                    pl2d = temp2d
                Else
                    pl2d = TryCast(ret, Polyline)
                End If

                If Not (pl2d Is Nothing) Then
                    ' Rounding to tenths first makes the tolerance tests robust. For example,
                    ' 100.47 becomes 100.5 and is shown bold as "100.50", 100.04 becomes 100.0 and
                    ' is bold, and 100.33 becomes 100.3 and is shown as "30".
                    Dim val As Double = Math.Round(pl2d.Elevation * 10) / 10
                    Dim Bold As Boolean = False
                    Dim Kf As Double = val - (Math.Truncate(val))
                    Dim rest As Double = ((val - (Math.Truncate(val))) * 100)
                    If Kf > 0.49 And Kf < 0.51 Then
                        Bold = True
                        rest = Math.Truncate(val) + 0.5
                    End If
                    If Kf < 0.09 Then
                        Bold = True
                        rest = val
                    End If
                    If Kf > 0.95 Then
                        rest = Math.Truncate(val) + 1
                    End If
                    DrawText_PolyLine(CType(pl2d, Polyline), rest, Bold, ss3d)

                End If

            Next
            ' The flip prompt appears only when no 3d polyline was converted in this run.
            If TextDone = False Then
                mess = "Укажите полилинию для поворота текстов"
                typeEn = "LWPOLYLINE"
                filtr = "*"
                StOsJig = ""
                SSet = acadnet_getSelectUserSet(mess, typeEn, filtr, StOsJig)
                If SSet IsNot Nothing Then

                    For Each ent As SelectedObject In SSet
                        psm_vertical_Rotate_text(CType(acadnet_Primitive_GetByID(ent.ObjectId, Nothing, "", Nothing), Polyline), False)

                    Next
                End If

            End If
        End If
        Return True
    End Function

    ''' <summary>
    ''' The function result is always 0; the answer is delivered through MaxLenIndex. It is -1 when
    ''' at least one segment is 15 or longer, meaning label every long segment. Otherwise it is the
    ''' index of the longest segment. For example, lengths 5, 20, 8 give -1, and 5, 12, 8 give 1.
    ''' </summary>
    Public Shared Function CanOutText(ByVal pl As Polyline, ByRef MaxLenIndex As Integer) As Integer
        'проверяем может ли полилиния содержать свой текст - передается в сантиметрах
        Dim count As Integer = pl.NumberOfVertices - 1

        ' A two-vertex polyline leaves MaxLenIndex untouched, so the caller's initial 0 selects
        ' its only segment.
        If count = 1 Then
            Return 0
        End If
        Dim MaxSelfLenIndex As Integer = 0
        Dim CountMaxLen As Integer = 0
        Dim MaxLen As Double = 0.0

        ' Only segments between consecutive vertices are measured; a closing segment of a closed
        ' polyline is not among them.
        For i As Integer = 0 To count - 1
            Dim pk1 As New piket(pl.GetPoint2dAt(i).X, pl.GetPoint2dAt(i).Y, Nothing, Nothing, Nothing, Nothing, "", False)
            Dim pk2 As New piket(pl.GetPoint2dAt(i + 1).X, pl.GetPoint2dAt(i + 1).Y, Nothing, Nothing, Nothing, Nothing, "", False)
            Dim lenSegm As Double = functions.MakeLine(New piket(pk1.x, pk1.y, Nothing, Nothing, Nothing, Nothing, "", False), New piket(pk2.x, pk2.y, Nothing, Nothing, Nothing, Nothing, "", False)).Len(Nothing)
            If lenSegm >= 15 Then ' от 15 см
                CountMaxLen = CountMaxLen + 1
            End If
            ' The index is taken before MaxLen is raised, so it follows the strictly longest
            ' segment, and on a tie the earlier one is kept.
            If lenSegm > MaxLen Then
                MaxSelfLenIndex = i
            End If
            MaxLen = Math.Max(lenSegm, MaxLen)
            ' A second long segment settles the answer at once, so the loop stops early.
            If CountMaxLen > 1 Then
                MaxLenIndex = -1
                Return 0
            End If

        Next
        If CountMaxLen = 0 Then MaxLenIndex = MaxSelfLenIndex
        If CountMaxLen > 0 Then MaxLenIndex = -1

        Return 0
    End Function

    ''' <summary>
    ''' Places one label per chosen segment at the segment midpoint. The label is pushed to the left
    ''' of the segment direction by 1.25 + vert_Otstup and rotated to the segment angle. CanOutText
    ''' is called inside the loop but returns the same index every time.
    ''' </summary>
    Public Shared Sub DrawText_PolyLine(ByVal pl As Polyline, ByVal val As Double, ByVal Bold As Boolean, ByVal RET_H_PLN As String)

        If (pl Is Nothing) Then
            Return
        End If
        Dim count As Integer = pl.NumberOfVertices - 1
        For j As Integer = 0 To count - 1

            Dim pk1 As New piket(pl.GetPoint2dAt(j).X, pl.GetPoint2dAt(j).Y, Nothing, Nothing, Nothing, Nothing, "", False)
            Dim pk2 As New piket(pl.GetPoint2dAt(j + 1).X, pl.GetPoint2dAt(j + 1).Y, Nothing, Nothing, Nothing, Nothing, "", False)
            Dim PkTxt As piket
            Dim idxLenText As Integer = 0
            CanOutText(pl, idxLenText)
            Dim LineSeg As piket = functions.MakeLine(New piket(pk1.x, pk1.y, Nothing, Nothing, Nothing, Nothing, "", False), New piket(pk2.x, pk2.y, Nothing, Nothing, Nothing, Nothing, "", False))
            ' A segment is labelled either when all long segments qualify (index -1 and length at
            ' least 15) or when it is the single fallback segment picked by CanOutText.
            If ((idxLenText = -1 And LineSeg.Len(Nothing) >= 15) Or (idxLenText >= 0 And idxLenText = j)) Then

                Dim difx As Double
                Dim dify As Double
                difx = Math.Abs(pk2.x - pk1.x)
                dify = Math.Abs(pk2.y - pk1.y)

                PkTxt = New piket(Math.Min(pk1.x, pk2.x) + difx / 2, Math.Min(pk1.y, pk2.y) + dify / 2, Nothing, Nothing, Nothing, Nothing, "", False)
                pk2.Add(New piket(pk2.x + 100, pk2.y, Nothing, Nothing, Nothing, Nothing, "", False))
                ' Atan2 keeps the full direction, so a segment drawn right to left gets a label
                ' rotated by about 180 degrees and placed on the other side.
                Dim rad As Double = Math.Atan2(pk2.y - pk1.y, pk2.x - pk1.x)
                Dim degrot As Double = rad * 180 / Math.PI
                Dim r1 As Double = 1.25 + vert_Otstup
                ' Adding PI/2 to the direction gives the left-hand normal, which
                ' psm_vertical_Rotate_text later mirrors with Ang - PI/2.
                Dim centrTxt As piket = New piket(PkTxt.x + r1 * Math.Cos(rad + Math.PI / 2), PkTxt.y + r1 * Math.Sin(rad + Math.PI / 2), Nothing, Nothing, Nothing, Nothing, "", False)

                ' Bold values print as full elevations such as "100.50". Plain values are already
                ' fractions times 100 and print as two digits such as "25". A value of exactly 0
                ' overrides the layer to the 000 suffix.
                Dim SsText As String = Format(val, "000.00")
                If Not Bold Then SsText = Format(val, "00")
                Dim SloyText As String = CStr(IIf(Bold, SLOY_VERT_050, SLOY_VERT_010))
                If val = 0.0 Then
                    SloyText = SLOY_VERT_000
                End If

                Dim ObjId As ObjectId = acadnet_add_text(centrTxt, SsText, vert_Htxt, 0, SloyText, TextHorizontalMode.TextCenter, TextVerticalMode.TextVerticalMid, 1)
                Dim par As String = ""
                Dim pkCtr As piket = Nothing
                Dim entCN As Entity = acadnet_Primitive_GetByID(ObjId, Nothing, par, pkCtr)
                If entCN IsNot Nothing Then
                    ' The text is created on the bare suffix layer and then moved to the polyline
                    ' layer plus suffix, which is the name psm_vertical_Rotate_text searches for.
                    acadnet_primitive_SetLayer(par, pl.Layer + SloyText)
                    acadnet_Primitive_Rotate(par, degrot, Nothing)
                    ' The xdata handle is what lets the single-polyline flip find its own labels
                    ' later.
                    acadnet_vertikalka_SetXdata(par, RET_H_PLN)
                End If

            End If
        Next
        psm_Vars.MsgStart = True

    End Sub

    ''' <summary>
    ''' Looks in each of the three label layers derived from pl.Layer. With OneObj only texts whose
    ''' xdata handle equals this polyline's handle are flipped; without it every text on those
    ''' layers is flipped.
    ''' </summary>
    Public Shared Sub psm_vertical_Rotate_text(ByVal pl As Polyline, ByVal OneObj As Boolean)
        Dim doc As Document = acadnet_document_Get()

        Dim arLayer() As String = {pl.Layer & SLOY_VERT_000, pl.Layer & SLOY_VERT_050, pl.Layer & SLOY_VERT_010}
        Dim HPlVert As String = pl.Handle.ToString
        For Each SLoy As String In arLayer
            Dim SSet As SelectionSet = acadnet_primitive_Select(SLoy, "TEXT", "", doc)
            If SSet Is Nothing Then Continue For

            For Each ent As SelectedObject In SSet
                Dim TextFig As DBText = CType(acadnet_Primitive_GetByID(ent.ObjectId, Nothing, "", Nothing), DBText)
                If TextFig Is Nothing Then Continue For
                Dim ret As Boolean = False
                If OneObj Then ' текст соответствует конкретной полилинии
                    Dim hpl As String = ""
                    acadnet_vertikalka_GetXdata(TextFig.Handle.ToString, hpl)
                    ret = (hpl = HPlVert)
                Else ' за поворот выделенных текстов
                    ret = True
                End If
                If ret Then
                    Dim CentrText As piket = acadnet_primitive_GetCentr(TextFig.Handle.ToString)
                    Dim Ang As Double = TextFig.Rotation
                    ' The pivot lies 0.75 of the text height toward the right-hand normal, roughly
                    ' where the polyline runs, so a 180-degree turn moves the label to the
                    ' polyline's other side and turns it upright.
                    Dim otst As Double = TextFig.Height / 2 + TextFig.Height / 4
                    CentrText = New piket(CentrText.x + otst * Math.Cos(Ang - Math.PI / 2), CentrText.y + otst * Math.Sin(Ang - Math.PI / 2), Nothing, Nothing, Nothing, Nothing, "", False)
                    acadnet_Primitive_Rotate(TextFig.Handle.ToString, 180, CentrText)
                End If
            Next ' текст
        Next ' слоя
    End Sub

    ''' <summary>
    ''' Both commands delegate to COMM_SET_COLOR_LEVEL and differ only in the mode number passed.
    ''' </summary>
    <CommandMethod("PSM_T_COLOR")> _
    Public Sub COMM_TRG_COLOR_LEVEL_01()
        psm_commads.COMM_SET_COLOR_LEVEL(1)
    End Sub
    <CommandMethod("PSM_T_ELEV")> _
    Public Sub COMM_TRG_COLOR_LEVEL_02()
        psm_commads.COMM_SET_COLOR_LEVEL(2)
    End Sub

    ''' <summary>
    ''' Reads every Face in model space, takes its info_zem xdata and merges entries by the integer
    ''' part of BaseOtm. For example, faces at 101.2 with area 50 and 101.8 with area 30 become one
    ''' entry of 101 with area 80. The total sums each merged area rounded to 2 decimals.
    ''' </summary>
    <CommandMethod("PSM_BIM_CALC")> _
    Public Sub COMM_BIM_CALC()
        If Not Get_ActiveFile() Then Return
        Dim pik_begin As New piket
        If Not psm_commads.COMM_PIKET_SET_POINT2D_TO_PIKET("Укажите точку для размещения отчета", pik_begin) Then Return

        Dim collectZem As New List(Of info_zem)
        Dim adoc As Document = acadnet_document_Get()

        Using adoc.LockDocument

            Using tr As Transaction = adoc.TransactionManager.StartTransaction()
                Dim blockTable As BlockTable = CType(tr.GetObject(adoc.Database.BlockTableId, OpenMode.ForRead), BlockTable)
                Dim obEnum As BlockTableRecordEnumerator = CType(tr.GetObject(blockTable(BlockTableRecord.ModelSpace), OpenMode.ForRead), BlockTableRecord).GetEnumerator()
                obEnum.Reset()
                While obEnum.MoveNext()
                    Dim objid As ObjectId = obEnum.Current
                    Dim dbObj As DBObject = tr.GetObject(objid, OpenMode.ForRead)
                    If TypeOf dbObj Is Face Then
                        Dim zm As info_zem
                        zm = acadnet_BIM_POV_GetXdata(dbObj.Handle.ToString)
                        Dim AddToColl As Boolean = True
                        If collectZem.Count > 0 Then
                            For i As Integer = 0 To collectZem.Count - 1
                                ' Groups are compared by truncated elevation, so the first face of
                                ' a group keeps the whole collected object and later faces only
                                ' add their Area.
                                If Math.Truncate(collectZem(i).BaseOtm) = Math.Truncate(zm.BaseOtm) Then
                                    collectZem(i).Area += zm.Area
                                    AddToColl = False
                                    Exit For
                                End If
                            Next
                        End If
                        If AddToColl Then
                            ' The kept entry's BaseOtm is truncated so the report rows and layers
                            ' use the whole elevation.
                            zm.BaseOtm = Math.Truncate(zm.BaseOtm)
                            collectZem.Add(zm)
                        End If

                    End If
                End While
                ' The transaction only reads, and commit closes it before the report is drawn
                ' outside the document lock.
                tr.Commit()

            End Using
        End Using
        Dim allArea As Double
        For Each zem As info_zem In collectZem
            allArea += Math.Round(zem.Area, 2)
        Next
        Draw_Report(collectZem, allArea, pik_begin)
    End Sub

    ''' <summary>
    ''' Draws one bar per elevation group: h2 drawing units per elevation unit vertically and per
    ''' percent horizontally, bar height h1. With groups 100 (60 m2) and 102 (40 m2), mOtm is 100
    ''' and ymin is pik.y+1200. The 100 bar starts at pik.y with width 720, and the 102 bar starts
    ''' at pik.y-24 with width 480.
    ''' </summary>
    Public Sub Draw_Report(ByVal coll As List(Of info_zem), ByVal allArea As Double, ByVal pik As piket)
        If coll Is Nothing OrElse coll.Count = 0 Then Return
        Dim h1 As Double = 10
        Dim h2 As Double = 12
        Dim mOtm As Double = Math.Truncate(coll(0).BaseOtm)
        For i As Integer = 1 To coll.Count - 1
            mOtm = Math.Min(mOtm, Math.Truncate(coll(i).BaseOtm))
        Next
        Dim xmin As Double = pik.x
        ' Offsetting by the lowest elevation puts its row at the picked point; higher elevations
        ' go further down.
        Dim ymin As Double = pik.y + mOtm * h2

        For i As Integer = 0 To coll.Count - 1
            Dim _Otm As Double = Math.Truncate(coll(i).BaseOtm)
            Dim _percent As Double = Math.Round(coll(i).Area / allArea * 100, 2)
            Dim _pnt1 As New Point3d(xmin, ymin - _Otm * h2, 0)
            Dim _pnt2 As New Point3d(xmin + _percent * h2, ymin - _Otm * h2, 0)
            Dim _pnt3 As New Point3d(xmin + _percent * h2, ymin - _Otm * h2 - h1, 0)
            Dim _pnt4 As New Point3d(xmin, ymin - _Otm * h2 - h1, 0)
            Dim levelSloy As String = psm_commads.SLOY_LEVEL_VAL(coll(i).BaseOtm)
            ' Each bar is a filled Face on the level's layer plus an outline polyline on layer "0"
            ' in colour 7.
            ADD_FACE_3d_BY_4PNT(_pnt1, _pnt2, _pnt3, _pnt4, levelSloy, -1)
            Dim pkColl As New piket(_pnt1.X, _pnt1.Y, Nothing, Nothing, Nothing, Nothing, "", False)
            pkColl.Add(New piket(_pnt2.X, _pnt2.Y, Nothing, Nothing, Nothing, Nothing, "", False))
            pkColl.Add(New piket(_pnt3.X, _pnt3.Y, Nothing, Nothing, Nothing, Nothing, "", False))
            pkColl.Add(New piket(_pnt4.X, _pnt4.Y, Nothing, Nothing, Nothing, Nothing, "", False))
            acadnet_add_polyLine2d(pkColl, True, False, "", "0", 7, 1, 0, 0)

            Dim ytxt1 As Double = ymin - _Otm * h2 - h1 / 2
            ' Elevation and percent labels sit at fixed offsets left of the bar, and the area
            ' label starts 4*h1 past the bar's right end.
            acadnet_add_text(New piket(xmin - 70, ytxt1, Nothing, Nothing, Nothing, Nothing, "", False), Format(_Otm, "000.00"), h1 / 2, 0, levelSloy, TextHorizontalMode.TextCenter, TextVerticalMode.TextVerticalMid, 7)
            acadnet_add_text(New piket(xmin - 40, ytxt1, Nothing, Nothing, Nothing, Nothing, "", False), Format(_percent, "00.00") & " %", h1 / 2, 0, levelSloy, TextHorizontalMode.TextCenter, TextVerticalMode.TextVerticalMid, 7)
            Dim formod As String = "0000000.00"
            acadnet_add_text(New piket(xmin + _percent * h2 + 4 * h1, ytxt1, Nothing, Nothing, Nothing, Nothing, "", False), Format(coll(i).Area, formod) & " м2", h1 / 2, 0, levelSloy, TextHorizontalMode.TextLeft, TextVerticalMode.TextVerticalMid, 7)
            ' The total line is written once, above the chart at pik.y + 2*h2, on the layer of the
            ' last row.
            If i = coll.Count - 1 Then
                acadnet_add_text(New piket(xmin + 40, pik.y + 2 * h2, Nothing, Nothing, Nothing, Nothing, "", False), "Итого: площадь участка " & Format(allArea, formod) & " м2", h1 / 2, 0, levelSloy, TextHorizontalMode.TextLeft, TextVerticalMode.TextVerticalMid, 7)
            End If

        Next
    End Sub

    ''' <summary>
    ''' Clears LastFixedValPiketH1orH1 to -1, then repeats COMM_ADD_TRG_2 until it returns False.
    ''' </summary>
    <CommandMethod("PSM_T2")> _
    Public Sub COMM_TRG_2()
        Dim pkS As piket = Nothing
        psm_Vars.LastFixedValPiketH1orH1 = -1

        While psm_commads.COMM_ADD_TRG_2(False, pkS)
        End While
    End Sub
End Class
End Namespace
