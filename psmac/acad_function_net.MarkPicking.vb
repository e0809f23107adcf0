' Shared helpers that link drawing entities to the kernel's piket and triangle model. They draw
' triangles as 3D faces, read a 2D polyline into a chain of heights, and test whether an entity
' can act as a piket or as height text. Other helpers tag entities with xdata records tied to the
' active route, and picking loops build piket lists from user selections. These routines share
' global state: ActiveTrassa supplies route IDs, LastFixedValPiketH1orH1 carries the user's height
' choice between picks, and flags such as DefinTypeZem, MsgStart and flFisrstOperationWithAddTrg
' are set here for later code.
Imports Microsoft.VisualBasic
Imports System
Imports System.Collections.Generic
Imports System.Runtime.InteropServices
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.Geometry, Point3d = Autodesk.AutoCAD.Geometry.Point3d
Imports System.Windows.Forms
Imports obmevel.psm_knl
Imports obmevel.psm_knl.psm_Global.psm_Vars
Imports obmevel.psm_knl.psm_function_system
Imports obmevel.psm_knl.psm_Kernel
Imports psm_ac.psm_Cmd
Imports hostdbmgd.ApplicationServices
Imports Autodesk.AutoCAD
Imports Autodesk.AutoCAD.EditorInput
Imports obmevel.psm_knl.psm_User
Imports obmevel.psm_knl.psm_constants
Imports obmevel.psm_knl.psm_sys
Imports obmevel.psm_knl.psm_layers
Imports obmevel.psm_knl.psm_sys_istrassa
Imports obmevel.psm_knl.psm_user_read_set
Imports obmevel.psm_knl.psm_Global
Imports psm_ac.psm_Cmd.psm_commads
Imports obmevel.psm_knl.psm_string_function
Imports obmevel.psm_knl.psm_tree
Imports obmevel.psm_knl.psm_Pikets
Imports obmevel.psm_knl.psm_pos
Imports obmevel.psm_knl.psm_Constrains
Imports obmevel.psm_knl.psm_dwg_extents2d
Imports hostinter = obmevel.psm_intf.hostinterfaceNet
Imports milevo

Partial Public Class acad_function_net

    ''' <summary>
    ''' Each piket in trgs is the first corner of a triangle; its base and base.base supply the
    ''' other two corners, and each corner takes its elevation from H1. Pikets that are Nothing are
    ''' skipped but still count in trgs.Count, so they also trigger the closing "added X of Y"
    ''' message.
    ''' </summary>
    Public Shared Sub acad_primitive_Add_3dTreangs(ByVal trgs As obmevel.psm_knl.psm_Kernel.arrPikets, ByVal asRed As Boolean)
        Try
            If Not trgs Is Nothing Then
                Dim erText As String = ""
                Dim ens As New List(Of Teigha.DatabaseServices.Entity)
                ' asRed picks both the target layer and the face colour, so red and ordinary
                ' triangles never share a layer.
                Dim SysLayname As String = IIf(asRed, "_psm_3d_red_treangs", "_psm_3d_treangs")
                Dim fl_err As Boolean = False
                For i As Integer = 0 To trgs.Count - 1
                    Dim trg As obmevel.psm_knl.psm_Kernel.piket = trgs(i)
                    If Not trg Is Nothing Then
                        With trg
                            Try
                                ' If base or base.base is Nothing, one of these lines throws and
                                ' only this triangle goes to the Catch below; the loop carries on
                                ' with the next piket.
                                Dim pnt1 As New Point3d(.x, .y, .H1.H)
                                Dim pnt2 As New Point3d(.base.x, .base.y, .base.H1.H)
                                Dim pnt3 As New Point3d(.base.base.x, .base.base.y, .base.base.H1.H)
                                ' A Face has four corners, so repeating the first point makes it a
                                ' triangle.
                                Dim pnt4 As Point3d = pnt1

                                Dim res As New Teigha.DatabaseServices.Face(pnt1, pnt2, pnt3, pnt4, True, True, True, True)
                                res.ColorIndex = IIf(asRed, 1, 24)
                                ens.Add(res)

                            Catch ex As Exception
                                ' Only the first failure shows a message box, so a large set with
                                ' many broken triangles does not open one box per triangle; erText
                                ' keeps only the last message for the summary.
                                If Not fl_err Then
                                    fl_err = True
                                    MessageBox.Show(ex.Message)
                                End If
                                ' Recolours the failing triangle's own entity with colour 1 so the
                                ' user can find it in the drawing.
                                acadnet_Primitive_SetColor(trg.ID_trg, 1, Nothing, Nothing)
                                erText = ex.Message
                            End Try
                        End With
                    End If
                Next
                If ens.Count > 0 Then
                    acadnet_add_array_entity(ens.ToArray, SysLayname)
                End If


                ' The summary appears whenever some triangles were not drawn, whether they failed
                ' or were Nothing. For example, 10 pikets with 2 failures report 8 of 10 together
                ' with the last error text.
                If ens.Count <> trgs.Count Then
                    psm_Msg_Box("добавлено: " & ens.Count & " из " & trgs.Count & vbNewLine & _
                                "Описание ошибки. " & vbNewLine & erText, MsgBoxStyle.OkOnly, "ПС Профиль")
                End If
            End If

        Catch ex As Exception
            psm_Msg_Box(ex.Message, MsgBoxStyle.OkOnly, "ПС Профиль")

        End Try
    End Sub
    
    
    
    ''' <summary>
    ''' Turns a 2D polyline into a piket chain: vertex X becomes the piket x, vertex Y becomes its
    ''' H1 height, and y is always 0. Vertices (0,10),(5,12) give a first piket x=0,H=10 with a
    ''' piket x=5,H=12 added to it. Returns Nothing when the handle is not a 2D polyline.
    ''' </summary>
    Public Shared Function acad_primitive_Load_CoordPluLine2D_with_DecrH(ByVal Handle As String) As obmevel.psm_knl.psm_Kernel.piket
        Dim obj As Object = acadnet_Primitive_GetByHandle(Handle, Nothing, False)
        If acad_Primitive_Is2dPoly(obj, "") Then
            Dim pl As Polyline = CType(obj, Polyline)
            Dim firstPiket As New obmevel.psm_knl.psm_Kernel.piket(pl.GetPoint2dAt(0).X, 0, New obmevel.psm_knl.psm_Kernel.descrH(pl.GetPoint2dAt(0).Y, "не определен"), Nothing, Nothing, Nothing, "", False)
            Dim i As Integer = 1
            ' The vertex count is never read; the loop ends when GetPoint2dAt throws past the last
            ' vertex, so any other exception inside Add also ends the chain early.
            Do
                Try
                    firstPiket.Add(New obmevel.psm_knl.psm_Kernel.piket(pl.GetPoint2dAt(i).X, 0, New obmevel.psm_knl.psm_Kernel.descrH(pl.GetPoint2dAt(i).Y, "не определен"), Nothing, Nothing, Nothing, "", False))
                    i += 1
                Catch ex As Exception
                    Exit Do
                End Try
            Loop
            Return firstPiket
        End If
        Return Nothing
    End Function

    ''' <summary>
    ''' Returns True when the entity is a usable piket on an accepted layer. ForRedPiket is only
    ''' ever set to True here, so the caller must start it at False. When ErrMsg is empty, a failed
    ''' type test still runs the red-layer check below.
    ''' </summary>
    Public Shared Function acad_Primitive_IsPiketRedOrBlk(ByVal acadObj As Object, ByVal ErrMsg As String, ByRef ForRedPiket As Boolean, Optional ByVal asBlock As Boolean = False, Optional ByVal H As String = "") As Boolean
        ' Geometric types are accepted at once; block references are accepted only when their name
        ' matches a configured name list.
        Dim fl As Boolean = TypeOf acadObj Is Teigha.DatabaseServices.Circle Or TypeOf acadObj Is Teigha.DatabaseServices.Ellipse Or TypeOf acadObj Is Teigha.DatabaseServices.Arc Or _
                            TypeOf acadObj Is Teigha.DatabaseServices.DBPoint Or TypeOf acadObj Is Teigha.DatabaseServices.Polyline Or TypeOf acadObj Is Teigha.DatabaseServices.Hatch

        Dim MsgAdd As String = ""
        If Not fl Then
            If TypeOf (acadObj) Is BlockReference Then
                Dim blk As String = acad_Func.OriginalNameBlock(acadObj).ToUpper
                fl = psm_sys.str_FindAnyStringFromList(psmSettings.wsBlkNames, blk, psmSettings.FilterPiketCode, ";"c)
                MsgAdd = "Был выбран объект """ & blk & """." & vbNewLine
            End If
        End If

        ' With asBlock, the red block name list is also tried, so red piket blocks pass only in
        ' this mode.
        If Not fl And asBlock Then
            If TypeOf (acadObj) Is BlockReference Then
                Dim blk As String = acad_Func.OriginalNameBlock(acadObj).ToUpper
                fl = psm_sys.str_FindAnyStringFromList(psmSettings.wsBlkNames, blk, psmSettings.FilterPiketCode, ";"c)
                If Not fl Then
                    fl = psm_sys.str_FindAnyStringFromList(psmSettings.wsBlkNames_RED, blk, psmSettings.FilterPiketCode, ";"c)
                End If

                MsgAdd = "Был выбран объект """ & blk & """." & vbNewLine
            End If
        End If
        ' The early return shows the message and leaves ForRedPiket untouched.
        If Not fl And ErrMsg <> "" Then
            psm_Msg_Box(MsgAdd & ErrMsg, MsgBoxStyle.OkOnly, "ПС Профиль")
            Return fl
        End If

        ' Entities on the red piket layer, or on a layer acad_Piket_isLayer accepts for red, mark
        ' the result as red. This can happen even when the type test failed.
        If TypeOf acadObj Is Entity Then
            If CType(acadObj, Entity).Layer = "_PSM_RED_PIKET" Or acad_Piket_isLayer(acadObj, "", True) Then
                ForRedPiket = True
            End If
        End If

        ' A matching type alone is not enough: the entity must also sit on the extra piket layer
        ' or on a piket layer of the chosen colour.
        If fl Then
            fl = acad_Primitive_IsLayer(acadObj, psmSettings.wsAddPiket)
            If Not fl Then
                fl = acad_Piket_isLayer(acadObj, "", ForRedPiket)
            End If

        End If

        ' On success, sets a global flag that other code reads.
        If fl Then
            DefinTypeZem = True
        End If

        Return fl
    End Function

    ''' <summary>
    ''' Only single-line DBText passes; MText is rejected and the message, if any, is shown.
    ''' </summary>
    Public Shared Function acad_Primitive_IsText(ByVal acadObj As Object, ByVal ErrMsg As String) As Boolean
        If TypeOf acadObj Is Teigha.DatabaseServices.DBText Then
            Return True
        End If


        If ErrMsg <> "" Then
            psm_Msg_Box(ErrMsg, MsgBoxStyle.OkOnly, "ПС Профиль")
        End If
        Return False
    End Function

    ''' <summary>
    ''' Takes the text from MText (first fragment) or DBText and parses it into retH. Other entity
    ''' types give empty text and return False without a message.
    ''' </summary>
    Public Shared Function acad_Primitive_IsPiketHval(ByVal acadObj As Object, ByRef retH As Double, ByVal msg As String, ByVal asRed As Boolean) As Boolean
        Dim curText As String = ""
        If TypeOf acadObj Is Teigha.DatabaseServices.MText Then
            Dim mtextObj As Teigha.DatabaseServices.MText = acadObj
            curText = acadnet_primitive_getMtextFragments(CType(mtextObj, Teigha.DatabaseServices.Entity), 1, Nothing, Nothing)
        ElseIf TypeOf acadObj Is Teigha.DatabaseServices.DBText Then
            curText = CType(acadObj, Teigha.DatabaseServices.DBText).TextString
        End If

        If curText = "" Then Return False
        Dim fl As Boolean = obmevel.psm_knl.psm_User.functions.str_Value_IsCorrectHval(curText, retH)
        If Not fl And msg <> "" Then
            psm_Msg_Box(msg, MsgBoxStyle.OkOnly, "ПС Профиль")
        End If
        ' AndAlso skips the layer check and its message when the value failed to parse.
        Return fl AndAlso acad_Piket_isLayer(acadObj, "Объект должен находиться в нужном слое для отметок.", asRed)

    End Function


    ''' <summary>
    ''' Writes an xdata list holding only the application name to the entity with handle Hobj; obj
    ''' is used only for the Nothing check. Returns False if the write throws, and on success sets
    ''' MsgStart.
    ''' </summary>
    Public Shared Function acad_Primitive_PiketClearXdata(ByVal obj As Teigha.DatabaseServices.Entity, ByVal Hobj As String) As Boolean
        If obj Is Nothing Then Return False
        Dim keys(0) As Integer : keys(0) = XD_APP
        Dim vals(0) As Object : vals(0) = "ОТМЕТКА v 3.0"
        Try
            acadnet_primitive_write_Xdata(Hobj, keys, vals, True)
            psm_Vars.MsgStart = True
            Return True
        Catch ex As Exception
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Same as acad_Primitive_PiketClearXdata, but writes the application name used for red pikets.
    ''' </summary>
    Public Shared Function acad_Primitive_PiketClearXdata_RED(ByVal obj As Teigha.DatabaseServices.Entity, ByVal Hobj As String) As Boolean
        If obj Is Nothing Then Return False
        Dim keys(0) As Integer : keys(0) = XD_APP
        Dim vals(0) As Object : vals(0) = "ОТМ.ПЛ v3.0"
        Try
            acadnet_primitive_write_Xdata(Hobj, keys, vals, True)
            psm_Vars.MsgStart = True
            Return True
        Catch ex As Exception
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Stores the route's settings as xdata on its axis entity. Any exception, including one from a
    ''' missing ActiveTrassa, is swallowed and nothing is written.
    ''' </summary>
    Public Shared Sub acad_TrassaPOS_SetXdata(ByVal trs As obmevel.psm_knl.psm_pos.posTrassa)
        Try
            Dim act_trs As String = psm_Global.psm_Vars.ActiveTrassa.AXE.ID
            Dim obj As Object = acadnet_Primitive_GetByHandle(trs.AXE.ID, Nothing, False)
            If obj Is Nothing Then Exit Sub
            ' Each key code must match the type of the value at the same index: two doubles at 2
            ' and 3, strings elsewhere.
            Dim keys(7) As Integer : keys(0) = XD_APP : keys(1) = XD_STR : keys(2) = XD_DBL : keys(3) = XD_DBL
            keys(4) = XD_STR : keys(5) = XD_STR : keys(6) = XD_STR : keys(7) = XD_STR

            ' The last value is the active route's axis ID, which may differ from trs itself.
            Dim vals(7) As Object : vals(0) = "ПР. СЕТЬ ДЛЯ ПОС" : vals(1) = trs.posAutor : vals(2) = trs.posKStren : vals(3) = trs.posPostSval : vals(4) = trs.posTimeSval : vals(5) = trs.posTypeComm : vals(6) = trs.posZakaz : vals(7) = act_trs
            acadnet_primitive_write_Xdata(trs.AXE.ID, keys, vals, True)
        Catch ex As Exception

        End Try
    End Sub

    Public Shared Sub acad_primitive_get_posTrassa()
        Dim H As String = psm_Global.psm_Vars.ActiveTrassa.posID
        Dim obj As Object = acadnet_Primitive_GetByHandle(H, Nothing, False)
    End Sub

    ''' <summary>
    ''' Stamps the entity with its application name and the current time as a string; errors are
    ''' ignored.
    ''' </summary>
    Public Shared Sub acad_Colodec_SetXdata(ByVal HObj As String)
        Try
            Dim obj As Object = acadnet_Primitive_GetByHandle(HObj, Nothing, False)
            If obj Is Nothing Then Exit Sub
            Dim keys(1) As Integer : keys(0) = XD_APP : keys(1) = XD_STR
            Dim vals(1) As Object : vals(0) = "НОМ.КОЛ" : vals(1) = Now.ToString
            acadnet_primitive_write_Xdata(HObj, keys, vals, True)

            psm_Vars.MsgStart = True
        Catch ex As Exception

        End Try
    End Sub
    ''' <summary>
    ''' True when the entity's contour xdata names trs's axis. An entity without that xdata leaves
    ''' vals Nothing, the index throws, and the result is False.
    ''' </summary>
    Public Shared Function acad_primitive_IsKonturTrs(ByVal trs As obmevel.psm_knl.psm_Kernel.Trassa, ByVal obj As Teigha.DatabaseServices.Entity) As Boolean
        Try
            If obj Is Nothing Then Return False
            Dim vals() As Object = Nothing
            acadnet_primitive_read_XdataByID(obj.ObjectId, vals, "ПР.КОНТУР")
            Return vals(1) = trs.AXE.ID
        Catch ex As Exception
            Return False
        End Try

    End Function

    ''' <summary>
    ''' Tags the entity with the active route's axis ID so acad_vinoska_plan_activetrassa_isXdata
    ''' can match it later.
    ''' </summary>
    Public Shared Sub acad_vinoska_plan_activetrasaa_setXdata(ByVal obj As Teigha.DatabaseServices.Entity)
        If psm_Global.psm_Vars.ActiveTrassa Is Nothing Then Exit Sub
        With psm_Global.psm_Vars.ActiveTrassa
            Try
                Dim ID As String = .AXE.ID
                Dim keys(1) As Integer : keys(0) = XD_APP : keys(1) = XD_STR
                Dim vals(1) As Object : vals(0) = "ПР. ПИКЕТ" : vals(1) = ID
                acadnet_primitive_write_Xdata(obj.Handle.ToString(), keys, vals, True)
                psm_Vars.MsgStart = True
            Catch ex As Exception

            End Try
        End With

    End Sub

    Public Shared Function acad_vinoska_plan_activetrassa_isXdata(ByVal obj As Teigha.DatabaseServices.Entity) As Object
        If psm_Global.psm_Vars.ActiveTrassa Is Nothing Then Return False
        Dim ID As String = psm_Global.psm_Vars.ActiveTrassa.AXE.ID

        Dim vals As Object = Nothing
        Try
            acadnet_primitive_read_Xdata(obj.Handle.ToString(), vals, "ПР. ПИКЕТ", Nothing)
            ' Returns a Boolean inside Object; missing xdata ends in the Catch and gives False.
            Return vals(1) = ID
        Catch ex As Exception
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Prompts until GetCount pikets are collected. rets gets height-resolved copies, and origPik
    ''' gets the source pikets. Cancelling exits at once, leaving rets partial and retFl12 and flMax
    ''' unchanged.
    ''' </summary>
    Public Shared Sub acad_Piket_GetPikets(ByVal GetCount As Integer, _
                                                ByVal Msgs() As String, _
                                                ByVal flSelectH As Boolean, _
                                                ByRef rets As obmevel.psm_knl.psm_Kernel.arrPikets, _
                                                ByRef retFl12 As Boolean, _
                                                ByRef origPik As obmevel.psm_knl.psm_Kernel.arrPikets, _
                                                ByRef flMax As Boolean, _
                                                ByVal asRed As Boolean _
                                                )

        ' Records, for each of the first picks, whether the user chose the lower of two heights;
        ' only the dialog path sets it.
        Dim SelectFl12(2) As Boolean

        If origPik Is Nothing Then origPik = New obmevel.psm_knl.psm_Kernel.arrPikets
        rets = New obmevel.psm_knl.psm_Kernel.arrPikets
        Dim fl As Boolean = False
        If Msgs Is Nothing Then
            fl = True
        ElseIf Msgs.Length < GetCount Then
            fl = True

        End If

        If fl Then
            ' Resizes Msgs to GetCount+1 entries and fills each one with the same default prompt,
            ' so Msgs(rets.Count) can never run past the end.
            ReDim Preserve Msgs(GetCount)
            For i As Integer = 0 To Msgs.Length - 1
                Msgs(i) = "Укажите отметку."
            Next
        End If

        Dim objEntity As Teigha.DatabaseServices.Entity = Nothing

        Do While rets.Count < GetCount
            Dim acadObj As String = ""
            If Not acadnet_Primitive_GetUserEnt(acadObj, Msgs(rets.Count), "", False, False) Then Exit Sub

            objEntity = acadnet_Primitive_GetByHandle(acadObj, Nothing, False)
            Dim piket As obmevel.psm_knl.psm_Kernel.piket = Nothing
            Dim useH2 As Boolean = False
            ' If acad_Primitive_IsPiket returns a piket directly, the block below is skipped: no
            ' duplicate check and no dialog, and H1 is used at the common add.
            If acad_Primitive_IsPiket(objEntity, "Выбранный объект должен быть: ЭЛЛИПСОМ, " & vbNewLine & "ОКРУЖНОСТЬЮ, БЛОКОМ, ДУГОЙ, ШТРИХОВКОЙ" & vbNewLine & "(имя блока должно быть задано, в настройках программы Профиль).", True, False, "", piket) Then
                ' Otherwise the piket is looked up by handle in the red or ordinary collection,
                ' chosen by asRed.
                If piket Is Nothing Then
                    If asRed Then
                        piket = RedPiketsAll.FindById(acadObj)
                    Else
                        piket = pridefenPiketsAll.FindById(acadObj)
                    End If
                    ' asRed is toggled only for the message and restored before the next pick.
                    If piket Is Nothing Then asRed = Not asRed
                    If piket Is Nothing Then
                        psm_Msg_Box(STD_MSG_PIKET_ERROR_115(objEntity, asRed, acadObj), MsgBoxStyle.OkOnly, "ПС Профиль")
                        asRed = Not asRed
                        Continue Do
                    End If
                    Dim fl_exit_whike As Boolean = False
                    For j As Integer = 0 To rets.Count - 1
                        If rets(j).ID = piket.ID Then
                            ' And binds tighter than Or, so a repeat is rejected when GetCount is
                            ' 2, or when GetCount is 3 and fewer than two pikets are held.
                            If GetCount = 2 Or GetCount = 3 And rets.Count < 2 Then
                                psm_Msg_Box("Отметка уже указана.", MsgBoxStyle.OkOnly, "ПС Профиль")
                                fl_exit_whike = True
                                Exit For
                            ElseIf GetCount = 3 And rets.Count = 2 Then
                                rets.Add(rets(j))
                                Exit Do
                            End If
                        End If
                    Next
                    If fl_exit_whike Then Continue Do
                    ' This chooses H1 or H2 without changing the found piket. A value of 2 takes
                    ' H2, and any other value takes H1.
                    If Not piket.H1 Is Nothing And Not piket.H2 Is Nothing Then
                        If LastFixedValPiketH1orH1 = 2 Then useH2 = True
                    End If

                    ' The dialog appears only when both heights are valid, flSelectH is set and no
                    ' choice has been fixed yet (-1). Storing FixVal lets later picks skip the
                    ' dialog.
                    If piket.IsValid_H1 And piket.IsValid_H2 And flSelectH And LastFixedValPiketH1orH1 = -1 Then
                        Dim dia As New obmevel.FrmHDia
                        dia.cH1.Text = Format(piket.H1.H, "###.00")
                        dia.cH2.Text = Format(piket.H2.H, "###.00")
                        dia.SELECT_PNT = piket
                        dia.SelectPiketForTreang = True
                        dia.ShowDialog()
                        LastFixedValPiketH1orH1 = dia.FixVal
                        If dia.RES_H_SELECT = 1 Then
                            rets.Add(New obmevel.psm_knl.psm_Kernel.piket(piket.x, piket.y, New obmevel.psm_knl.psm_Kernel.descrH(piket.H1.H, "не определен"), Nothing, Nothing, Nothing, "", False))
                            rets(rets.Count - 1).ID = piket.ID
                            rets(rets.Count - 1).MasterH = 0
                            ' Example: H1=10, H2=12 and the user takes H1; SelectFl12 becomes True
                            ' (the lower height) and flMax becomes False. flMax keeps only the
                            ' last dialog result.
                            SelectFl12(rets.Count - 1) = piket.H1.H <= piket.H2.H
                            flMax = piket.H1.H >= piket.H2.H
                        ElseIf dia.RES_H_SELECT = 2 Then
                            rets.Add(New obmevel.psm_knl.psm_Kernel.piket(piket.x, piket.y, New obmevel.psm_knl.psm_Kernel.descrH(piket.H2.H, "не определен"), Nothing, Nothing, Nothing, "", False))
                            rets(rets.Count - 1).ID = piket.ID
                            rets(rets.Count - 1).MasterH = 1
                            SelectFl12(rets.Count - 1) = piket.H2.H <= piket.H1.H
                            flMax = piket.H2.H >= piket.H1.H
                        End If
                        ' If the dialog returns neither 1 nor 2, nothing is added to rets or
                        ' origPik and the same prompt repeats.
                        If dia.RES_H_SELECT <> 1 And dia.RES_H_SELECT <> 2 Then Continue Do
                        ' Skips the common add, since rets already has the chosen height, but
                        ' still records the source piket in origPik.
                        GoTo isFounded
                    End If
                End If

                ' Common path: H2 is used only when a fixed choice of 2 applied; MasterH 0 means
                ' H1 and 1 means H2.
                rets.Add(New obmevel.psm_knl.psm_Kernel.piket(piket.x, piket.y, New obmevel.psm_knl.psm_Kernel.descrH(If(useH2, piket.H2.H, piket.H1.H), "не определен"), Nothing, Nothing, Nothing, "", False))
                rets(rets.Count - 1).ID = piket.ID
                rets(rets.Count - 1).MasterH = If(useH2, 1, 0)
                retFl12 = True
isFounded:
                origPik.Add(piket)

            End If
        Loop
        ' Overrides every earlier retFl12 value. Picks made without the dialog leave both flags
        ' False, so the result is True; it is False only when the first two picks differ in
        ' choosing the lower height.
        retFl12 = SelectFl12(0) = SelectFl12(1)

    End Sub

    ''' <summary>
    ''' Takes one pick and adds either a single piket or both ends of a triangle edge to rets, which
    ''' must already exist. Cancelling sets reset and returns before anything changes.
    ''' </summary>
    Public Shared Sub acad_primitive_getPiket_OR_Gran(ByRef rets As obmevel.psm_knl.psm_Kernel.arrPikets, ByRef forRed As Boolean, ByRef reset As Boolean, ByRef YesGrn As Boolean, ByVal onlyPiket As Boolean, ByVal WithOutDialgH2 As Boolean)
        Dim acadObj As String = ""
        Dim objEntity As Teigha.DatabaseServices.Entity = Nothing
        If Not acadnet_Primitive_GetUserEnt(acadObj,
            IIf(onlyPiket, "Укажите отметку", "Укажите отметку или грань треугольника"), "", False, False) Then
            reset = True
            Exit Sub
        End If
        objEntity = acadnet_Primitive_GetByHandle(acadObj, Nothing, False)

        ' The edge test runs even when onlyPiket is set, but its result is then ignored and the
        ' pick is handled as a piket.
        If acad_primitive_isGraniTrg(acadObj, forRed) And Not onlyPiket Then
            Dim grSt As Teigha.DatabaseServices.Entity = Nothing
            Dim grFin As Teigha.DatabaseServices.Entity = Nothing
            Dim grId As String = ""
            Dim grItarget As String = ""
            ' Each end is checked against rets by acad_primitive_user_piket_OK before it is added,
            ' and the dialog for a second height is never skipped here.
            If acad_primitive_GetPikets_ByGrani(acadObj, grSt, grFin, forRed, grId, grItarget) Then
                Dim PiketSt As obmevel.psm_knl.psm_Kernel.piket = acad_primitive_user_piket_OK(grSt, rets, forRed, grId)
                If Not PiketSt Is Nothing Then
                    acad_Primitive_AddPiket_ForTrg(rets, forRed, PiketSt, False)
                End If
                Dim piketFin As obmevel.psm_knl.psm_Kernel.piket = acad_primitive_user_piket_OK(grFin, rets, forRed, grItarget)
                If Not piketFin Is Nothing Then
                    acad_Primitive_AddPiket_ForTrg(rets, forRed, piketFin, False)
                End If
                ' Resets previously marked edges, then colours this edge and records its handle in
                ' HRedGrn so a later reset can find it.
                ResetRedGran(0)
                acad_Primitive_SetColor(acadObj, IIf(forRed, 30, 1))
                HRedGrn.Add(objEntity.Handle)
            End If

            ' YesGrn is set even when the edge's end pikets could not be read.
            YesGrn = True
        Else
            Dim piket As obmevel.psm_knl.psm_Kernel.piket = acad_primitive_user_piket_OK(objEntity, rets, forRed, acadObj)
            If Not piket Is Nothing Then
                acad_Primitive_AddPiket_ForTrg(rets, forRed, piket, WithOutDialgH2)
            End If
        End If

        ' Runs once per operation, guarded by the global flag. As soon as two or more pikets are
        ' held, only the edge layer matching forRed stays visible and is drawn on top; with
        ' onlyPiket the flag is still set but the layers are left alone.
        If Not flFisrstOperationWithAddTrg And rets.Count > 1 Then
            flFisrstOperationWithAddTrg = True
            If Not onlyPiket Then
                If forRed Then
                    acadnet_Layer_SetVisible_ByName("_PSM_TRG_GRANI_BLK", False)
                    acadnet_Layer_SetVisible_ByName("_PSM_TRG_GRANI_RED", True)
                    acadnet_Layer_DrawToTop("_PSM_TRG_GRANI_RED")
                Else
                    acadnet_Layer_SetVisible_ByName("_PSM_TRG_GRANI_RED", False)
                    acadnet_Layer_SetVisible_ByName("_PSM_TRG_GRANI_BLK", True)
                    acadnet_Layer_DrawToTop("_PSM_TRG_GRANI_BLK")
                End If
            End If
        End If

    End Sub

End Class
