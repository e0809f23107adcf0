Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.Geometry, Point3d = Autodesk.AutoCAD.Geometry.Point3d
Imports obmevel.psm_knl.psm_Global
Imports obmevel.psm_knl.psm_Kernel
Imports obmevel.psm_knl.Sec_Clsses

Namespace psm_Cmd

    ''' <summary>
    ''' Statistics codes that psm_ac passes to COMM_STATISTIC_ADD by name.
    ''' </summary>
    Public Enum PSM_STAT As Integer
        PublicTrassa = PSTAT_PROFIL_SENDTOSERVER
    End Enum

    Partial Public Class psm_commads

        ''' <summary>
        ''' The section library of the drawing is one Libs XML text under key "0" of the
        ''' named-objects dictionary PSM_DIC_SECS_SOLUTION.
        ''' </summary>
        Public Shared Sub COMM_XREC_SAVE_SECS_SOLUTION(ByVal SecLib As Libs)
            acadnet_add_dict("PSM_DIC_SECS_SOLUTION")
            acadnet_Xrecord_Set_String("PSM_DIC_SECS_SOLUTION", "0", SecLib._ToxmlString(), False)
        End Sub

        ''' <summary>
        ''' A drawing with no stored library gives an empty one.
        ''' </summary>
        Public Shared Function COMM_XREC_LOAD_SECS_SOLUTION() As Libs
            Dim s As String = acadnet_xrecord_Get_String("PSM_DIC_SECS_SOLUTION", "0", acadnet_document_Get(), acadnet_document_GetDatabase())
            If s = "" Then Return New Libs
            Return Libs.FromXmlString(s)
        End Function

        ''' <summary>
        ''' The kernel keeps the result as SRV_LDR. acad_Load leaves Names empty when no drawing is
        ''' open.
        ''' </summary>
        Public Shared Function CreateLoaders() As PanelCommands.acad_Loaders
            Dim ldr As New PanelCommands.acad_Loaders
            ldr.acad_Load()
            Return ldr
        End Function

        ''' <summary>
        ''' Direction of the line p1 to p2 in radians, counter-clockwise from the X axis.
        ''' </summary>
        Public Shared Function COMM_ATN2(ByVal p1 As piket, ByVal p2 As piket) As Double
            Return Math.Atan2(p2.y - p1.y, p2.x - p1.x)
        End Function

        Public Shared Function COMM_GET_ANGEL(ByVal p1 As piket, ByVal p2 As piket) As Double
            Return psm_User.functions.PSM_COMM_GET_ANGEL(p1, p2)
        End Function

        Public Shared Sub COMM_ADD_CFGSEC(ByVal _Name As String)
            psm_User.functions.COMM_ADD_CFGSEC(_Name)
        End Sub

        ''' <summary>
        ''' Circles marking picked points until COMM_DELETE_POINT_MARKER removes them all.
        ''' </summary>
        Shared PointMarkers As New List(Of ObjectId)

        Public Shared Sub COMM_CREATE_POINT_MARKER(ByVal pnt As piket)
            PointMarkers.Add(acadnet_add_Circle(pnt, 0.5, ""))
        End Sub

        Public Shared Sub COMM_DELETE_POINT_MARKER()
            For Each id In PointMarkers
                acadnet_Primitive_DeleteByID(id, Nothing)
            Next
            PointMarkers.Clear()
        End Sub

        ''' <summary>
        ''' Handles of the project route axes, keys "0", "1", ... of the dictionary PSM_DIC_ID_AXE.
        ''' Returns Nothing, also through retColl, when the drawing (db, or the active one when db is
        ''' Nothing) holds none.
        ''' </summary>
        Public Shared Function COMM_XREC_LOAD_ID_AXE(ByRef retColl As Collection, Optional ByVal db As Database = Nothing) As Collection
            retColl = If(db Is Nothing, acad_Xrecord_LoadToCollection("PSM_DIC_ID_AXE"), acad_Xrecord_LoadToCollection("PSM_DIC_ID_AXE", db))
            If retColl.Count = 0 Then retColl = Nothing
            Return retColl
        End Function

        ''' <summary>
        ''' Appends the axis handle of trs to PSM_DIC_ID_AXE unless it is stored already.
        ''' </summary>
        Public Shared Sub COMM_XREC_SAVE_ID_AXE(ByVal trs As Trassa)
            Dim coll As Collection = acad_Xrecord_LoadToCollection("PSM_DIC_ID_AXE")
            For i = 1 To coll.Count
                If coll.Item(i) = trs.AXE.ID Then Return
            Next
            acadnet_add_dict("PSM_DIC_ID_AXE")
            acadnet_Xrecord_Set_String("PSM_DIC_ID_AXE", coll.Count.ToString, trs.AXE.ID, False)
        End Sub

        ''' <summary>
        ''' Adds a multileader pointing at pnt with its text at txtPos, or dogleg up and right of pnt
        ''' when txtPos is Nothing, on layer sloy of db (the active drawing when db is Nothing).
        ''' </summary>
        Public Shared Sub acadnet_add_MLeader(ByVal txt As String, ByVal pnt As piket, ByVal sloy As String, ByVal Htxt As Double, ByVal HsubText As String,
                                              ByVal kScale As Double, Optional ByVal txtPos As piket = Nothing, Optional ByVal rot As Double = 0,
                                              Optional ByVal dogleg As Double = 10, Optional ByVal db As Database = Nothing)
            If txtPos Is Nothing Then txtPos = New piket(pnt.x + dogleg, pnt.y + dogleg)
            Dim ml As MLeader = Nothing
            milevo.acad_Func.acadnet_add_MLeader(txt, New Point3d(pnt.x, pnt.y, 0), New Point3d(txtPos.x, txtPos.y, 0), ml, db, "")
            Dim mt As MText = ml.MText
            mt.TextHeight = Htxt
            mt.Rotation = rot
            ml.MText = mt
            ml.Scale = kScale
            ml.DoglegLength = dogleg
            If db Is Nothing Then
                acadnet_add_entity(ml, "", sloy)
            Else
                acadnet_add_Layer_to_DataBase(db, sloy)
                acadnet_add_entity_to_DataBase(db, ml, "", sloy)
            End If
        End Sub

        ''' <summary>
        ''' Asks for one point and its height and adds there an elevation mark (mode 1, red marks
        ''' when asRed) or marks with a triangle (mode 2). False when the point or height is cancelled.
        ''' </summary>
        Public Shared Function COMM_ADD_PIKETS(ByVal mode As Integer, ByVal asRed As Boolean) As Boolean
            Dim p As piket = Nothing
            If Not COMM_PIKET_SET_POINT2D_TO_PIKET("Укажите точку размещения отметки", p) Then Return False
            COMM_CREATE_POINT_MARKER(p)
            Dim H As Double = 0
            Dim st = milevo.acad_Func.get_num_2023("Введите отметку", H)
            COMM_DELETE_POINT_MARKER()
            If st <> HostMgd.EditorInput.PromptStatus.OK Then Return False
            If mode = 2 Then
                PanelCommands.Commander.COMM_ADD_SPECIAL_ONE_TRG_BY_PNT(p, H)
            Else
                COMM_PIKET_ADD_MODEL(IIf(asRed, RedPiketsAll, mggtPiketsAll), p, H, HErrVAl(), asRed, 0)
            End If
            MsgStart = True
            Return True
        End Function

        ''' <summary>
        ''' Wells listed in the coordinates table of PSM_COMM_TAB: those of the project routes, as
        ''' Trasses.GET_DATABASE_COLODEC_ALL gathers them.
        ''' </summary>
        Public Shared Property DataBaseColodec As List(Of DataColdec)
            Get
                Return psm_Vars.PrTrasses.DataBaseColodec
            End Get
            Set(ByVal value As List(Of DataColdec))
                psm_Vars.PrTrasses.DataBaseColodec = value
            End Set
        End Property
        ''' <summary>The coupling rows (tab-separated) of the coupling tables of PSM_COMM_TAB.</summary>
        Public Shared TablMuft As List(Of String)

        ''' <summary>
        ''' True while the handle names an object of the active drawing.
        ''' </summary>
        Public Shared Function COMM_ACAD_PRIMITIVE_ISEXIST(ByVal H As String) As Boolean
            Return acadnet_Primitive_GetByHandle(H, Nothing, False) IsNot Nothing
        End Function

        ''' <summary>
        ''' Section names of the drawing's project library, or of the template library with FromAll.
        ''' </summary>
        Public Shared Function COMM_GET_SEC_LIST(ByVal FromAll As Boolean) As List(Of String)
            Dim names As New List(Of String)
            Dim lib_ As Libs = IIf(FromAll, psm_Vars.psm_lib_remote, psm_Vars.psm_lib)
            If lib_ Is Nothing Then Return names
            For Each sec As psm_uni_Sec.psm_Universal_Sec In lib_.Secs
                names.Add(sec.Name)
            Next
            Return names
        End Function

        ''' <summary>
        ''' Gives the segment trb both ends of the section SecName from the library COMM_GET_SEC_LIST
        ''' lists for FromAll, and saves its route.
        ''' </summary>
        Public Shared Sub COMM_SET_SEC_TRUBA(ByVal trb As Communic, ByVal SecName As String, ByVal FromAll As Boolean)
            Dim lib_ As Libs = IIf(FromAll, psm_Vars.psm_lib_remote, psm_Vars.psm_lib)
            If trb Is Nothing OrElse lib_ Is Nothing Then Exit Sub
            Dim sec As psm_uni_Sec.psm_Universal_Sec = lib_.Secs.FindByName(SecName)
            If sec Is Nothing Then Exit Sub
            trb.prSecSt = psm_User.functions.Usec_Copy(sec)
            trb.prSecEn = psm_User.functions.Usec_Copy(sec)
            acadnet_Project_XRec_Save(trb.MyTrassa, True, False)
        End Sub

        ''' <summary>
        ''' Names of the profile groups (Trassa.NameGroupe) of the project routes, each once.
        ''' </summary>
        Public Shared Sub COMM_LOAD_GR_PROFILES(ByRef names As List(Of String))
            If psm_Vars.PrTrasses Is Nothing Then Exit Sub
            For Each trs As Trassa In psm_Vars.PrTrasses
                If trs.NameGroupe <> "" AndAlso Not names.Contains(trs.NameGroupe) Then names.Add(trs.NameGroupe)
            Next
        End Sub

        Public Shared Sub COMM_IMPORT_SHAPKY(ByVal DwgFileName As String)
            psm_out.acadnet_shapky_import(DwgFileName)
        End Sub

        ''' <summary>
        ''' Rebuilds the panel's branch of profile table headers from Libs_Shaps.
        ''' </summary>
        Public Shared Sub COMM_LOAD_SHAPKY_TREE()
            If Fmain_ Is Nothing OrElse psm_Vars.Libs_Shaps Is Nothing Then Exit Sub
            Dim root As TreeNode = Fmain_.Forms_CreateOrGetRoot("SHAPKY_KEY", "Шапки профильных таблиц", "shaps.bmp")
            root.Nodes.Clear()
            For Each sh As Shap In psm_Vars.Libs_Shaps
                root.Nodes.Add(sh.Name, sh.Name, "shaps.bmp", "shaps.bmp")
            Next
            Fmain_.EditText_Node("SHAPKY_KEY", "Шапки профильных таблиц", psm_Vars.Libs_Shaps.Count)
        End Sub

        ''' <summary>
        ''' Triangles of the existing surface with a vertex on a mark that has two heights get
        ''' DrawColor 5, on the panel and in the drawing.
        ''' </summary>
        Public Shared Sub COMM_BLACK_TREANG_MARKER_2PIKET()
            For Each trg As piket In psm_Vars.Treangles
                If trg.ManualAdd Then Continue For
                For Each v As piket In {trg, trg.base, trg.base.base}
                    If v IsNot Nothing AndAlso psm_piket_Is2H(v, False) Then
                        trg.DrawColor = 5
                        acadnet_Primitive_SetColor(trg.ID_trg, 5, Nothing)
                        Exit For
                    End If
                Next
            Next
        End Sub

        ''' <summary>
        ''' Counts of the existing-surface triangles the panel can delete by filter: attached to double
        ''' marks (DrawColor 5), detached from marks (2), created automatically (6), and all of them.
        ''' </summary>
        Public Shared Sub COMM_BLACK_TREANGS_GET_FILTER_COUNT(ByRef counts() As Integer)
            For Each trg As piket In psm_Vars.Treangles
                If trg.ManualAdd Then Continue For
                If trg.DrawColor = 5 Then counts(0) += 1
                If trg.DrawColor = 2 Then counts(1) += 1
                If trg.DrawColor = 6 Then counts(2) += 1
                counts(3) += 1
            Next
        End Sub

        ''' <summary>
        ''' Removes from the active route's characteristic points the one at the start of the edited
        ''' segment (at its end with right).
        ''' </summary>
        Public Shared Sub COMM_DEL_HAR_PNT(ByVal right As Boolean)
            Dim trs As Trassa = psm_Vars.ActiveTrassa
            If trs Is Nothing OrElse trs.HarPnts Is Nothing OrElse psm_Vars.trbEdit Is Nothing Then Exit Sub
            Dim x As Double = Math.Round(IIf(right, psm_Vars.trbEdit.AXE.base.x, psm_Vars.trbEdit.AXE.x) * trs.ms.x, 3)
            trs.HarPnts.RemoveAll(Function(h) Math.Round(h.x, 3) = x)
            MsgStart = True
        End Sub

        ''' <summary>
        ''' Draws the section chosen in the panel (uActiveSec) into the active drawing at a picked point.
        ''' </summary>
        Public Shared Sub COMM_DRAW_SEC()
            Dim sec As psm_uni_Sec.psm_Universal_Sec = psm_Vars.uActiveSec
            If sec Is Nothing Then Exit Sub
            Dim pnt As piket = acadnet_GetPoint("Укажите точку размещения сечения", "", False)
            If pnt Is Nothing Then Exit Sub
            Dim db As Database = acadnet_document_GetDatabase()
            Dim ents As New List(Of acad_ImageDataPrimitive)
            Dim ids As New ObjectIdCollection
            Dim ext As piket = Nothing
            Using acadnet_document_Get().LockDocument()
                acad_function_outprofil.COMM_DRAW_SEC_ONE(sec, pnt, sec.Name, ents, db)
                psm_out.Append_images(ents, db, 1, ext, ids, False, True)
            End Using
            For Each id As ObjectId In ids
                acadnet_Primitive_move_ByID(id, pnt, Nothing)
            Next
        End Sub

    End Class
End Namespace
