' Loads the program's planning data from a drawing into its shared collections: ordinary and red
' triangles, road borders, and routes whose pipes are stored as serialized strings in per-route
' Xrecord dictionaries. It also offers small entity checks, a square-drawing helper and point
' picking. Route loading runs in this order: collect axis handles, read each polyline into a
' Trassa, read its xdata, give it a distinct layer if its solution name repeats, then load its
' pipes. Triangle xdata links three pikets whose heights and positions decide the triangle's
' colour. Each loader sets psm_Vars.CurrTypeObjLoad to name the kind being loaded and clears it
' afterwards, and INIT_LOAD is true only while pipes are deserialized.
Imports System.Drawing.Color
Imports Skweezer
Imports obmevel.psm_dc.PS
Imports obmevel.psm_dc.PS_EL
Imports obmevel.psm_dc.PS_EL_TrubQWarpper
Imports obmevel.psm_dc.PS_OPC
Imports obmevel.psm_dc.PS_TRUB
Imports obmevel.psm_dc.PS_TYPICAL
Imports obmevel.psm_knl
Imports obmevel.psm_knl.psm_Global
Imports obmevel.psm_knl.psm_Kernel
Imports obmevel.psm_knl.psm_User.functions
Imports obmevel.psm_knl.psm_acad_Global
Imports obmevel.psm_knl.psm_History
Imports obmevel.milania

Imports Autodesk.AutoCAD.ApplicationServices
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.Geometry, Point3d = Autodesk.AutoCAD.Geometry.Point3d
Imports Autodesk.AutoCAD.Colors
Imports obmevel.psm_intf
Imports obmevel.psm_knl.psm_function_system
Imports psm_ac.psm_Cmd
Imports psm_ac.psm_AutoCAD
Imports obmevel.psm_knl.psm_Library
Imports obmevel.psm_knl.psm_library_elements
Imports psm_ac.PanelCommands
Imports System.Windows.Forms
Imports HostMgd.UI
Imports Autodesk.AutoCAD.Runtime
Imports obmevel.milania.acad_function_net
Imports System.Drawing
Imports System.Linq
Imports psm_ac.PsmQPropertiesPalette
Imports psm_ac.FixedPanel

Partial Public Class acad_function_net

    ''' <summary>
    ''' Reads the triangle's xdata under "ЭЛ.ПОВ.ПЛ." for red triangles or "ЭЛ.ПОВ." otherwise.
    ''' Items 1–6 are the ID and MasterH of trg, trg.base and trg.base.base, and item 7 is
    ''' ManualAdd. Returns False if the xdata is absent or any later step throws; on success the
    ''' triangle is recoloured and its line weight set.
    ''' </summary>
    Public Shared Function acadnet_Treang_GetXdata(ByRef trg As piket, flredTrg As Boolean, ByRef YellowCount As Integer,
                                                   Optional ByVal H As String = "") As Boolean
        ' An empty H falls back to the triangle's own handle; if reading that throws, H stays
        ' empty and the xdata read decides the result.
        If H = "" Then
            Try
                H = trg.ID_trg
            Catch ex As Exception
            End Try
        End If

        Dim xData = Nothing
        If Not acadnet_primitive_read_Xdata(H, xData, IIf(flredTrg, "ЭЛ.ПОВ.ПЛ.", "ЭЛ.ПОВ."), Nothing) Then Return False
        Try

            trg.ID = xData(1)
            trg.MasterH = xData(2)

            trg.base.ID = xData(3)
            trg.base.MasterH = xData(4)

            trg.base.base.ID = xData(5)
            trg.base.base.MasterH = xData(6)
            ' ManualAdd is optional in the xdata; if item 7 is missing or not convertible, the
            ' earlier value is kept.
            Try
                trg.ManualAdd = CShort(xData(7))
            Catch
            End Try

            Dim ValidCount = 0
            ' Each of the three pikets is looked up by ID in the red or ordinary piket set, and
            ' pikets not found add nothing. MasterH 0 copies the found piket's H1 height and
            ' MasterH 1 its H2 height, always into p.H1.
            For Each p As piket In {trg, trg.base, trg.base.base}
                Dim ptr As piket = CType(IIf(flredTrg, RedPiketsAll, mggtPiketsAll), arrPikets).FindById(p.ID)
                If ptr Is Nothing Then Continue For
                If ptr.H1 IsNot Nothing And p.MasterH = 0 Then p.H1 = New descrH(ptr.H1.H, "не определен")
                If ptr.H2 IsNot Nothing And p.MasterH = 1 Then p.H1 = New descrH(ptr.H2.H, "не определен")

                ' Only pikets that ended up with a height go through Valid_XY, and the triangle
                ' needs the summed results to reach 3.
                If p.H1 IsNot Nothing Then
                    ValidCount += Valid_XY(ptr, p, 3)
                End If
            Next

            ' An invalid triangle gets ACI colour 2 (yellow) and is counted. A valid one is
            ' recoloured only if it is currently yellow: ordinary triangles get 27 if added
            ' manually, 5 if any H1/H2 reference exists, else 6; red triangles get 1. Any other
            ' current colour is left alone.
            If ValidCount < 3 Then
                YellowCount += 1
                acadnet_Primitive_SetColor(H, 2, Nothing, Nothing)
            Else
                Dim color = acadnet_Primitive_getColor(H)
                If Not flredTrg Then
                    If acadnet_compare_color(color, Drawing.Color.Yellow) Then
                        If (trg.ManualAdd) Then
                            acad_Primitive_SetColor(H, 27)
                        Else
                            If trg.IsTrgAnyH1orH2ref() Then
                                acad_Primitive_SetColor(H, 5)
                            Else
                                acadnet_Primitive_SetColor(H, 6, Nothing, Nothing)
                            End If
                        End If
                    End If
                Else
                    If acadnet_compare_color(color, Drawing.Color.Yellow) Then
                        acadnet_Primitive_SetColor(H, 1, Nothing, Nothing)
                    End If
                End If
            End If

            ' Every triangle whose xdata was read gets a 0.30 mm line weight, whatever its colour
            ' outcome.
            acadnet_primitive_SetLineWeight(H, LineWeight.LineWeight030)

        Catch ex As Exception
            Return False
        End Try

        Return True
    End Function

    ''' <summary>
    ''' Accepts only lightweight 2D polylines; for anything else, shows ErrMsg unless it is empty.
    ''' </summary>
    Public Shared Function acad_Primitive_Is2dPoly(acadobj As Teigha.DatabaseServices.Entity, ByVal ErrMsg As String) As Boolean
        If TypeOf acadobj Is Teigha.DatabaseServices.Polyline AndAlso Not TypeOf (acadobj) Is Teigha.DatabaseServices.Polyline3d Then Return True
        If ErrMsg <> "" Then
            psm_Msg_Box(ErrMsg, MsgBoxStyle.OkOnly, "ПС Профиль")
        End If
        Return False
    End Function

    ''' <summary>
    ''' Exact, case-insensitive comparison of layer names.
    ''' </summary>
    Public Shared Function acad_Primitive_IsLayer(acadObj As Entity, NameLayer As String) As Boolean
        Dim NameL As String = UCase(acadObj.Layer)
        Return (NameL.CompareTo(UCase(NameLayer)) = 0)
    End Function

    ''' <summary>
    ''' Matches by substring: the layer qualifies if it contains any non-empty entry of the
    ''' semicolon list, upper-cased. Example: the list "PIK;TOP" matches layer "my_pik_2". The red
    ''' list replaces the ordinary one when AsRed is set.
    ''' </summary>
    Public Shared Function acad_Piket_isLayer(oEnt As Teigha.DatabaseServices.Entity, msg As String, AsRed As Boolean) As Boolean
        Dim ArrSTR As String() = psmSettings.wsPikets.Split(";")
        If AsRed Then ArrSTR = psmSettings.wsPikets_RED.Split(";")

        If ArrSTR IsNot Nothing Then
            Dim LayerName As String = oEnt.Layer.ToUpper
            For Each s As String In ArrSTR
                If s <> "" AndAlso LayerName.IndexOf(s.ToUpper) <> -1 Then
                    Return True
                End If
            Next
        End If

        If msg <> "" Then
            psm_Msg_Box(msg, MsgBoxStyle.OkOnly, "ПС Профиль")
        End If
        Return False
    End Function

    ''' <summary>
    ''' Draws a closed square with side SR, extending from pos toward +X and +Y, on layer "0".
    ''' Example: pos (10,20) with SR 5 gives (10,20), (15,20), (15,25), (10,25).
    ''' </summary>
    Public Shared Sub acadnet_add_SQRT(pos As Global.obmevel.psm_knl.psm_Kernel.piket, color As Integer, SR As Integer)
        Dim pos_cl = pos.Copy(True)
        pos_cl.Add(New piket(pos.x + SR, pos.y, Nothing, Nothing, Nothing, Nothing, "", False))
        pos_cl.Add(New piket(pos.x + SR, pos.y + SR, Nothing, Nothing, Nothing, Nothing, "", False))
        pos_cl.Add(New piket(pos.x, pos.y + SR, Nothing, Nothing, Nothing, Nothing, "", False))
        acadnet_add_polyLine2d(pos_cl, True, False, "", "0", color, 1.0, 0.0, 0.0)
    End Sub
    ''' <summary>
    ''' False for entities in paper space or inside block definitions.
    ''' </summary>
    Public Shared Function acad_primitive_OwnerIsModelSpace(acadEnt As Teigha.DatabaseServices.Entity) As Boolean
        Return acadEnt.OwnerId = SymbolUtilityServices.GetBlockModelSpaceId(acadEnt.Database)
    End Function


    ''' <summary>
    ''' For each non-blank layer name in wsDorogs, loads both LINE and LWPOLYLINE entities into
    ''' Dorogs, relabelling the load type before each kind.
    ''' </summary>
    Public Shared Sub acad_load_Dorogs_FromPrimitive()
        If psmSettings.wsDorogs Is Nothing Then Exit Sub
        Dim arr = psmSettings.wsDorogs.Split(";")
        If arr Is Nothing Then Exit Sub
        For i = 0 To arr.Length - 1
            If Trim(arr(i)) = "" Then Continue For
            psm_Vars.CurrTypeObjLoad = "отрезок (граница дорог)"
            acad_Primitive_Load_Params(Dorogs, "LINE", arr(i), False, "", Nothing, False)
            psm_Vars.CurrTypeObjLoad = "ломаная (граница дорог)"
            acad_Primitive_Load_Params(Dorogs, "LWPOLYLINE", arr(i), False, "", Nothing, False)
            psm_Vars.CurrTypeObjLoad = ""

        Next
    End Sub


    ''' <summary>
    ''' Remote routes are skipped and count as success. Pipes come from dictionary "PSM_DIC_OBJ_"
    ''' plus the axis handle; strings that fail to deserialize are dropped, and IndexColl is the
    ''' pipe's position in Trubs. Returns True only if at least one pipe was loaded, and INIT_LOAD
    ''' is reset on both paths.
    ''' </summary>
    Public Shared Function acadnet_Project_XRec_Load(ByRef trs As Trassa) As Boolean


        If psm_isRemote(trs, False) Then Return True

        Dim DictName = "PSM_DIC_OBJ_" + trs.AXE.ID
        acadnet_add_dict(DictName)
        Try

            INIT_LOAD = True

            trs.Trubs.Clear()
            Dim coll = acad_Xrecord_LoadToCollection(DictName)
            For i = 1 To coll.Count
                Dim msg = ""
                Dim v = PrComm_xmlFromString(coll(i), msg)
                If v IsNot Nothing Then
                    v.IndexColl = trs.Trubs.Count
                    v.MyTrassa = trs

                    trs.Trubs.Add(v)
                End If

            Next
            INIT_LOAD = False

            ' The control points of a GNB route are not kept in the drawing: they are the ends of its pipes.
            If trs.IsGNB Then
                trs.ControlSPnt = New arrPikets
                trs.GNB_SET_CONTROLPNTS_FROM_TRUBS(False)
            End If

            Return trs.Trubs.Count > 0
        Catch ex As Exception
            INIT_LOAD = False
            Return False
        End Try

    End Function

    ''' <summary>
    ''' Entries are read under keys "0", "1", "2"… and stop at the first missing key, so a gap hides
    ''' every later entry. A Nothing database yields an empty collection.
    ''' </summary>
    Public Shared Function acad_Xrecord_LoadToCollection(dName As String, db As Teigha.DatabaseServices.Database) As Microsoft.VisualBasic.Collection
        Dim coll As New Collection
        If db Is Nothing Then Return coll

        Dim i = 0
        Dim doc = Commander.acadnet_Document_GetActive
        While True
            Dim val As String = acadnet_xrecord_Get_String(dName, i.ToString, doc, db)
            If val = Nothing Then Exit While
            coll.Add(val)
            i += 1
        End While
        Return coll

    End Function

    ''' <summary>
    ''' Same key walk as the overload above, but on the active document and its database.
    ''' </summary>
    Public Shared Function acad_Xrecord_LoadToCollection(dName As String) As Microsoft.VisualBasic.Collection
        Dim coll As New Collection
        Dim doc = acadnet_document_Get
        Dim db = acadnet_document_GetDatabase()
        If db Is Nothing Or doc Is Nothing Then Return coll

        Dim i = 0
        While True
            Dim val As String = acadnet_xrecord_Get_String(dName, i.ToString, doc, db)
            If val = Nothing Then Exit While
            coll.Add(val)
            i += 1
        End While
        Return coll
    End Function

    ''' <summary>
    ''' Builds routes from the axis handles stored in the drawing (or in db when given). Each axis
    ''' layer is unlocked and the polyline is read with a 0.01 tolerance. Read failures are gathered
    ''' into one message shown at the end rather than stopping the loop.
    ''' </summary>
    Public Shared Function acad_Load_Trasses_FromPrimitive(WithAddHistory As Boolean, IsErrMsg As Boolean, Optional db As Database = Nothing) As Trasses


        Dim colT As New Trasses(False)

        Dim oFns = COMM_XREC_LOAD_ID_AXE(Nothing, db)
        psm_Vars.CurrTypeObjLoad = "пр. сеть"

        If oFns Is Nothing Then Return colT

        ' Progress is reported for every route when there are fewer than 10, otherwise for every
        ' tenth.
        Dim per As Integer = IIf(oFns.Count < 10, 1, 10)
        Dim msgErr = "Программа Профиль на смогла загрзить пр. сети:" + vbCrLf
        Dim HasErr = False
        Dim nameCounter As Integer = 1
        For i As Integer = 1 To oFns.Count
            If psm_Vars.prog_load IsNot Nothing AndAlso per > 0 AndAlso i Mod per = 0 Then
                psm_Vars.prog_load.OutCurrent_(i, oFns.Count)
            End If
            Dim oH As String = oFns.Item(i)
            Dim oEnt = If(db Is Nothing, acadnet_Primitive_GetByHandle(oH, Nothing, False), acadnet_Primitive_GetByHandle(oH, db))

            If oEnt IsNot Nothing Then

                acadnet_Layers_setLock_ByName(oEnt.Layer, False)
                Dim retCodeErr = 0
                Dim trass = acadnet_Primitive_Load_CoordPolyLine2D_FOR_TRASSA(oH, 0.01, retCodeErr, False, False, msgErr, db)
                If trass Is Nothing Then
                    msgErr += vbCrLf
                    HasErr = True
                End If

                Dim trsNET = New Trassa(0, 0, trass)
                If trsNET IsNot Nothing AndAlso trsNET.AXE IsNot Nothing Then
                    ' SolutionName reads the axis layer from acad_Db (the active drawing when Nothing). A
                    ' route of another drawing keeps its layer's name, as that database is closed after
                    ' the load.
                    trsNET.acad_Db = db
                    If db IsNot Nothing Then trsNET.acadSloy = oEnt.Layer
                    If acadnet_Trassa_GetXdata(trsNET, "", db) Then
                        ' A route with no stored list position takes the index it is about to get
                        ' in colT.
                        If trsNET.ListIndex = -1 Then
                            trsNET.ListIndex = colT.Count
                        End If
                        ' A solution name already used in colT (compared case-insensitively) moves
                        ' this axis to a new layer named with a counter shared across the whole
                        ' load, e.g. "NET" becomes "NET(1)". The counter advances only when the
                        ' layer was added.
                        With colT
                            For x = 0 To .Count - 1
                                If trsNET.SolutionName.ToUpper = .Item(x).SolutionName.ToUpper Then
                                    Dim nameL = trsNET.SolutionName + "(" + nameCounter.ToString + ")"
                                    If acadnet_add_Layer(nameL) Then
                                        acadnet_Primitive_SetLayer(trsNET.AXE.ID, nameL)
                                        nameCounter += 1
                                    End If
                                End If
                            Next
                        End With


                        colT.Add(trsNET)
                        ' A route of another drawing brings its pipes from that drawing.
                        If db IsNot Nothing Then milania.dwg_loader.acadnet_Project_XRec_Load(trsNET, db)

                        ' History is recorded only for routes whose pipes load from the active
                        ' drawing.
                        If WithAddHistory Then
                            If acadnet_Project_XRec_Load(trsNET) Then
                                Add_History(trsNET, True)
                            End If
                        End If
                    End If
                End If
            End If

        Next

        psm_Vars.CurrTypeObjLoad = ""

        If HasErr Then
            msgErr += vbCrLf + "Необходимо: " +
                      vbCrLf + "1. выбрать полилинию оси проектируемой сети в плане чертежа AutoCAD" +
                      vbCr + "2. показать свойства это полилинии" +
                      vbCr + "3. изменить координату X или Y у одной из указанных выше узлов полилинии"

            psm_Msg_Box(msgErr, MsgBoxStyle.OkOnly, "ПС Профиль")
        End If

        Return colT
    End Function


    ''' <summary>
    ''' Red triangles come from the fixed layer "_PSM_RED_TREANG", with load problems appended to
    ''' DataErr.
    ''' </summary>
    Public Shared Sub acad_Load_RedTreangs_FromPrimitive(ByRef DataErr As String)
        RedTreangles.Clear()
        psm_Vars.CurrTypeObjLoad = "ломаная"
        acad_Primitive_Load_Params(RedTreangles, "LWPOLYLINE", "_PSM_RED_TREANG", True, "", DataErr, True)
    End Sub


    Public Shared Sub acad_Load_Treangs_FromPrimitive()
        Treangles.Clear()
        psm_Vars.CurrTypeObjLoad = "треугольники"
        ' Unless the setting is "Да", all polylines on the triangle layers are loaded and load
        ' errors are ignored. Otherwise triangles are loaded through the current routes in
        ' PrTrasses.
        If psmSettings.modeLoadTrgActiveTrs <> "Да" Then
            Try
                acad_Primitive_Load_Params(Treangles, "LWPOLYLINE", psmSettings.wsTreangles, False, "", Nothing, True)
            Catch ex As Exception

            End Try
        Else
            Dim trs As Trasses = PrTrasses
            acadnet_Treang_LoabByTrasses(psmSettings.wsTreangles, "lwpolyline", "", trs)
        End If
        psm_Vars.CurrTypeObjLoad = ""
        If Fmain_ IsNot Nothing Then Fmain_.proctxt.text = ""
    End Sub

    ''' <summary>
    ''' Returns the entity's ACI index, or 6 when the handle finds no entity or reading fails.
    ''' </summary>
    Public Function acadnet_primitive_GetcolorIndexByHandle(H As String) As Integer
        Dim ent As Teigha.DatabaseServices.Entity = acadnet_Primitive_GetByHandle(H, Nothing, False)
        Try
            Return ent.ColorIndex
        Catch ex As Exception
            Return 6
        End Try
    End Function

    ''' <summary>
    ''' Returns the picked point, optionally marked in the drawing. On cancel or failure it shows
    ''' ErrMsg when given and returns Nothing.
    ''' </summary>
    Public Shared Function acadnet_GetPoint(InfoMsg As String, Optional ErrMsg As String = "", Optional WithCommMarker As Boolean = False) As piket
        Dim pnt As piket = Nothing
        If COMM_PIKET_SET_POINT2D_FOR_PIKET(InfoMsg, pnt) Then
            If WithCommMarker Then
                COMM_CREATE_POINT_MARKER(pnt)
            End If
            Return pnt
        Else
            If Not ErrMsg = "" Then psm_Msg_Box(ErrMsg, vbOKOnly, "ПС Профиль")
        End If
        Return Nothing
    End Function

End Class
