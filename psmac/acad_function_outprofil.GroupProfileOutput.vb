' Exports the profiles of pipeline routes ("trasses") to CAD drawings, singly or as a group. Each
' trasse is made active by selecting its node in the main form's tree, and the code then reads
' ActiveTrassa, so this selection order matters everywhere. Group output draws every trasse into
' one in-memory database built from a template and saves it through a second template. The
' multi-output path opens a new document per profile and, after the first, pastes it into a shared
' target document, shifted by the running OutLastLen. Surface-boundary labels are measured in the
' target database and refitted before they are added to the entity list.
Imports System.Drawing.Drawing2D
Imports System.Math
Imports Autodesk.AutoCAD.ApplicationServices
Imports Autodesk.AutoCAD.EditorInput
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.Geometry, Point3d = Autodesk.AutoCAD.Geometry.Point3d
Imports obmevel.psm_knl
Imports obmevel.psm_knl.psm_Kernel
Imports obmevel.psm_knl.psm_function_system
Imports obmevel.psm_knl.psm_Global
Imports obmevel.psm_knl.psm_User
Imports obmevel.psm_knl.psm_acad_Global
Imports psm_proj
Imports Database = Autodesk.AutoCAD.DatabaseServices.Database
Imports psm_ac.psm_Cmd.psm_commads

Partial Public Class acad_function_outprofil

#Region "МАССОВЫЙ ВЫВОД В AutoCAD"



    ''' <summary>
    ''' Walks every project trasse and selects its tree node in turn, after the object index is
    ''' rebuilt.
    ''' </summary>
    Public Sub COMM_CALC_2()
        If Not Fmain_ Is Nothing Then
            functions.INDEX_ADD_ALL_OBJECTS(False)


            Dim trss As Trasses = PrTrasses
            For c As Int32 = 0 To trss.Count - 1
                ' TreeNodeCollection.Find returns an empty array rather than Nothing when nothing
                ' matches.
                Dim all_Trees() As TreeNode = CType(Fmain_, obmevel.FrmMain).dTree.Nodes.Find(trss(c).AXE.ID, True)
                If Not all_Trees Is Nothing Then
                    Try
                        ' Indexing an empty result throws, and the empty Catch skips that trasse.
                        Fmain_.dTree.SelectedNode = all_Trees(0)
                    Catch ex As Exception

                    End Try

                End If
            Next

            trss = Nothing

        End If

    End Sub

    ''' <summary>
    ''' Gathers the _UGor of each trasse that passes the profile error check (the check returns an
    ''' empty string) and lowers the shared minUG_inGrp along the way. minUG_inGrp is only ever
    ''' decreased here, so the caller must set its starting value first. Trasses that fail the check
    ''' are left out of both the list and the minimum.
    ''' </summary>
    Private Function COMM_LOAD_UG_GROUPE_TRASSA(ByVal trss As Trasses) As List(Of Double)
        Dim ugs As New List(Of Double)

        For c As Int32 = 0 To trss.Count - 1
            If "" = Errors_For_Profil_out_AutoCAD(trss(c)) Then
                Dim ug As Double = trss(c)._UGor
                minUG_inGrp = Min(minUG_inGrp, ug)
                ugs.Add(ug)
            End If
        Next

        Return ugs
    End Function
    Private Function COMM_SVERKA_UG(ByVal u As List(Of Double), ByVal Gname As String) As Boolean
        Dim err As Boolean = False

        Return err

    End Function

    ''' <summary>
    ''' Gives every trasse in the group the same _UGor and writes it to the trasse's xdata. Run
    ''' COMM_LOAD_UG_GROUPE_TRASSA first so that minUG_inGrp holds the group minimum.
    ''' </summary>
    Private Sub COMM_SETUP_TO_GRP(ByVal grpTrs As Trasses)
        For c As Int32 = 0 To grpTrs.Count - 1
            grpTrs(c)._UGor = minUG_inGrp
            acadnet_Trassa_SetXdata(grpTrs(c), "", Nothing)
        Next
    End Sub
    Public Sub COMM_PLAN_OUT_VINOSKA(ByVal grpTrs As Trasses)
        If Not _WorkDoc Is Nothing Then

            For c As Int32 = 0 To grpTrs.Count - 1
                Dim all_Trees() As TreeNode = CType(Fmain_, obmevel.FrmMain).dTree.Nodes.Find(grpTrs(c).AXE.ID, True)
                If Not all_Trees Is Nothing AndAlso all_Trees.Length > 0 Then
                    ' ActiveTrassa is read right after this line, so the tree selection is what
                    ' makes this trasse the active one.
                    Fmain_.dTree.SelectedNode = all_Trees(0)
                    If ActiveTrassa.IsGNB Then
                        psm_connamds_F.KOLTLOVAN_INFO_TOPLAN(ActiveTrassa)
                    End If
                End If
            Next
        End If
    End Sub
    ''' <summary>
    ''' Draws all trasses of a group into one database opened from the profile template, then writes
    ''' it out. With AsLine the profiles are shifted vertically against the first trasse's _UGor.
    ''' Model comes from the whole group and is passed to every profile.
    ''' </summary>
    Public Sub COMM_PROFIL_OUT_LOCAL_GROUPE(ByVal grpTrs As Trasses, AsLine As Boolean)

        Dim Model As BIM_Model = PODGOTOVKA_MATERS(grpTrs.ToList)

        If Not Fmain_ Is Nothing Then

            Dim trss As Trasses = grpTrs
            Dim AppPath As String = _sys_GetAppPathWork(True)
            Dim prof_template As String = AppPath & "\RESOURCES\psm_profil.dwg"
            Dim prof_template_null As String = AppPath & "\RESOURCES\psm_profil_null.dwg"

            ' Both templates are required: one to build the drawing and the "null" one for the
            ' output step. If either is missing, the method stops before any trasse is changed.
            If Not FileIO.FileSystem.FileExists(prof_template) Then
                psm_Msg_Box("Файл шаблона " & prof_template & " не найден.", MsgBoxStyle.OkOnly, "ПС Профиль")
                Return
            End If

            If Not FileIO.FileSystem.FileExists(prof_template_null) Then
                psm_Msg_Box("Файл шаблона " & prof_template_null & " не найден.", MsgBoxStyle.OkOnly, "ПС Профиль")
                Return
            End If

            For c As Int32 = 0 To trss.Count - 1
                ' A missing header is filled in from the network type: the three sewer or drainage
                ' types get the sewer header, and water supply gets the water header. Each change
                ' is saved and the property grid is refreshed.
                If trss(c).MyShapka Is Nothing Then
                    If trss(c).TypeComm = "Дождевая канализация" Or trss(c).TypeComm = "Дренаж" Or trss(c).TypeComm = "Бытовая канализация" Then
                        trss(c).ShapkaName = "КАНАЛИЗАЦИЯ"
                        trss(c).SaveLocal_MainData()
                        CType(Fmain_, obmevel.FrmMain).PropObj.SelectedObject = functions.ActiveTrassaE
                    End If
                    If trss(c).TypeComm = "Водопровод" Then
                        trss(c).ShapkaName = "ВОДОПРОВОД"
                        trss(c).SaveLocal_MainData()
                        CType(Fmain_, obmevel.FrmMain).PropObj.SelectedObject = functions.ActiveTrassaE
                    End If
                End If
                ' If the header still does not resolve, the user is told and the water-supply
                ' header is set as a fallback, so drawing can continue.
                If trss(c).MyShapka Is Nothing Then
                    psm_Msg_Box("Шапка для профиля сети """ & trss(c).SolutionName & """" & vbCrLf & " не выбрана или не найдена в списке шапок.", MsgBoxStyle.OkOnly, "ПС Профиль")
                    trss(c).ShapkaName = "ВОДОПРОВОД"
                    trss(c).SaveLocal_MainData()
                    CType(Fmain_, obmevel.FrmMain).PropObj.SelectedObject = functions.ActiveTrassaE
                End If
            Next

            Dim Smesh As Double = 0
            Dim dY As Double = 0
            ' Builds an empty database that is not attached to any open document. The template is
            ' then loaded into it.
            Dim db As Database = New Database(False, True)
            Dim isOpen As Boolean = CBool(acadnet_DatabaseOpen_From_Template(prof_template, db))
            ' The offset is 200 when the profiles are drawn in line and 20 otherwise.
            Dim Otstup As Double = CDbl(IIf(AsLine, 200, 20))

            If isOpen Then
                Dim UG0 As Double = 0
                For c As Int32 = 0 To trss.Count - 1
                    Try
                        Dim all_Trees() As TreeNode = CType(Fmain_, obmevel.FrmMain).dTree.Nodes.Find(trss(c).AXE.ID, True)
                        If Not all_Trees Is Nothing Then
                            Fmain_.dTree.SelectedNode = all_Trees(0)
                            If AsLine Then
                                ' With AsLine, the first trasse's _UGor is the reference, and
                                ' every later trasse gets dY = (UG0 - _UGor) * 10. For example,
                                ' UG0 = 150.0 and _UGor = 148.5 give dY = 15. Without AsLine, dY
                                ' stays 0.
                                If c = 0 Then
                                    UG0 = ActiveTrassa._UGor
                                Else
                                    dY = (UG0 - ActiveTrassa._UGor) * 10
                                End If
                            End If
                            ' Smesh is shared across the loop, and the last argument marks only
                            ' the first trasse.
                            acadnet_CreateImage_Profil(ActiveTrassa, Smesh, db, True, True, Otstup, AsLine, dY, Model, c = 0)
                        End If
                    Catch ex As Exception
                        ' A failure on one trasse, including the case where no tree node is found,
                        ' shows a message and the loop moves on to the next one.
                        MsgBox("Ошибка 567: Ошибка вывода профиля " & vbCrLf & "Имя сети:" & trss(c).SolutionName & vbCrLf & "Описание ошибки:" & ex.Message)
                    End Try
                Next

                Dim outFile As String = "C:\out_profil.dwg"
                ' Whatever was drawn is written out, even if some trasses failed.
                acadnet_Profil_Out_DataBase(db, False, outFile, prof_template_null)
                trss = Nothing
            End If

        End If


    End Sub


    ''' <summary>
    ''' Outputs the active trasse's profile into a new document. Fdoc is ByRef: the first call
    ''' stores the new document in it, and later calls, when Profil_Multy_Out is set, paste into it
    ''' and close the new document.
    ''' </summary>
    Private Sub COMM_PROFIL_OUT_FOR_MULTY(ByVal WithShapka As Boolean, ByRef Fdoc As Object, ByVal onLineyka As Boolean)


        If Not Fmain_ Is Nothing Then

            COMM_STATISTIC_ADD(PSTAT_PROFIL_SENDTOACAD)


            COMM_RELOAD_PROJAXE(False, True, True)

            If ActiveTrassa.MyShapka Is Nothing Then

                psm_Msg_Box("Шапка профильной таблицы не выбрана!", MsgBoxStyle.OkOnly, "ПС Профиль")
            Else

                Dim bl_Left As Int32 = 0
                Dim bl_LeftType As Boolean = ActiveTrassa.OutShapka = "справа"
                Dim grp As psm_Kernel.Trassa = ActiveTrassa


                Dim TMthmp As String = ""
                ' The axis polyline is reloaded with a tolerance of 0.01. If that yields Nothing,
                ' the method returns before Timer1 is re-enabled.
                ActiveTrassa.AXE = acadnet_Primitive_Load_CoordPolyLine2D_FOR_TRASSA(ActiveTrassa.AXE.ID, 0.01, bl_Left, True, False, TMthmp, Nothing)

                If ActiveTrassa.AXE Is Nothing Then Return

                Fmain_.L_Spec.Visible = True

                WAIT_CALC_PROFIL = True

                ' Loops until WAIT_CALC_PROFIL goes False, so the profile calculation (or
                ' something it triggers) must clear the flag.
                While WAIT_CALC_PROFIL
                    psm_ac.psm_Cmd.psm_commads.COMM_CALC_PROFIL(False, False)
                End While

                ' The profile's width in drawing units is the full length times the horizontal
                ' scale ms.x. It is used below to advance OutLastLen.
                Dim sz_grp As Double = ActiveTrassa.Get_Len_Full * ActiveTrassa.ms.x

                CurrPrTrsColor = ActiveTrassa.color

                ' The plan document is saved here so _WorkDoc can be pointed back to it after the
                ' profile document is done.
                PlanDoc = _WorkDoc
                Dim cnOK As Boolean = True
                ' Runs only when SDI is not "1", because a second document has to be opened beside
                ' the plan.
                If HostMgd.ApplicationServices.Application.GetSystemVariable("SDI").ToString <> "1" Then

                    Dim prof_template As String = _sys_GetAppPathWork(True) & "\RESOURCES\\psm_profil.dwg"

                    If IO.File.Exists(prof_template) Then
                        Try
                            ' If opening the document throws, cnOK goes False and nothing is
                            ' drawn.
                            _WorkDoc = acadnet_document_add_and_activate(prof_template)
                        Catch ex As Exception
                            cnOK = False
                        End Try

                        If cnOK Then
                            If _WorkDoc Is Nothing Then
                                psm_Msg_Box("Рисунок AutoCAD для вывода профиля не открыт!", MsgBoxStyle.OkOnly, "ПС Профиль")
                            Else

                                Fmain_.L_Spec.Text = "Ожидайте вывода профиля в AutoCAD"


                                COMM_PERES_SET_XONE_WITH_CROSS_POSITION()


                                COMM_DRAW_BLK_RELEF(ActiveTrassa, Nothing)


                                Dim PoverhsBlocks As List(Of acad_ImageDataPrimitive) = Nothing
                                Dim OutPovName_db_as_text As Database = Nothing
                                COMM_DRAW_PERES(PoverhsBlocks, OutPovName_db_as_text)

                                ' The list filled by COMM_DRAW_PERES is dropped, so
                                ' COMM_DRAW_TRASSA receives Nothing.
                                PoverhsBlocks = Nothing

                                COMM_DRAW_TRASSA(PoverhsBlocks)

                                _WorkDoc.SendStringToExecute("'_.zoom _e ", True, False, False)

                                COMM_SCALE_ALL_DRAWING(psmSettings.OUT_SCALE, Nothing)

                                If Fdoc Is Nothing Then
                                    Fdoc = _WorkDoc
                                Else
                                    If Profil_Multy_Out Then
                                        ACAD_COPY_OBJ_AND_CLOSE(_WorkDoc)
                                        ' Each pasted profile is shifted by OutLastLen * 10, which
                                        ' is the total width of the profiles already output.
                                        ACAD_PASTE_OBJ_WORK(Fdoc, OutLastLen * 10)
                                    End If

                                End If


                                ' Control goes back to the plan document, which is then
                                ' reactivated after a blank document is opened from acad.dwt.
                                _WorkDoc = PlanDoc

                                acadnet_document_add_and_activate("acad.dwt")

                                PanelCommands.Commander.COMM_DOCUMENT_SET_ACTIVATE(_WorkDoc)
                                Fmain_.Forms_SetLatsItems()

                                Fmain_.L_Spec.Text = "Профиль выведен в AutoCAD"

                                Fmain_.ME_REFRESH()
                                Try
                                    Dim Interval As Int32 = 4
                                    ' Moves the next profile's start past this one plus a gap of
                                    ' 4. For example, OutLastLen 0 and sz_grp 120 give 124, so the
                                    ' next paste offset is 1240.
                                    OutLastLen += (sz_grp + Interval)

                                Catch
                                End Try
                            End If
                        End If
                    End If
                End If
            End If
            ' Re-enabled on every path that reaches here, including when the header is missing or
            ' SDI is "1".
            Fmain_.Timer1.Enabled = True
        End If

    End Sub

    ''' <summary>
    ''' Adds a name label at height Y for each stretch of the profile between surface boundaries,
    ''' sorted by X. A stretch runs from 0 to the first boundary, between neighbouring boundaries,
    ''' and from the last boundary to the route's end. For example, boundaries at 30 and 80 on a
    ''' length of 120 give labels centred at 15, 55 and 100. The end is taken from ActiveTrassa's
    ''' length and scale, not from trs.
    ''' </summary>
    Public Shared Sub COMM_DRAW_POV_NAMES(ByVal Y As Double, ByVal trs As Trassa, ByVal dbDoc As Database, ByRef ents As IList(Of acad_ImageDataPrimitive))
        Dim trs_Y As Double = trs.ms.y
        Dim Povs As New ObjPoverhs

        For Each pv2 As ObjPoverh In trs.Poverhes
            ' Only surfaces whose name contains the boundary marker are used as dividers.
            If Str_FindSubStr(pv2.Name, "Граница поверхностей", True, 0) Then Povs.Add(pv2)
        Next

        Try
            ' With no boundaries, the range 0..-1 is passed, and any exception from sorting is
            ' ignored.
            psm_User.functions.SortPovX(Povs, 0, Povs.Count - 1)
        Catch ex As Exception

        End Try

        Dim Verty As TextVerticalMode = TextVerticalMode.TextVerticalMid
        Dim HorY As Teigha.DatabaseServices.TextHorizontalMode = TextHorizontalMode.TextMid
        ' A single boundary is handled here because the pair loop below does not run when Count is
        ' 1.
        If Povs.Count = 1 Then
            Dim pv As ObjPoverh = Povs(0)
            Dim L1 As Double = 0
            Dim L2 As Double = pv.ProfPos.x
            Dim TRSa_Len As Double = ActiveTrassa.Get_Len_Full * ActiveTrassa.ms.x


            Dim nTExt0 As String = psm_User.functions.pov_SelectSide(pv, L2, False)

            Dim Pik00 As New piket(L1 + (L2 - L1) / 2.0, Y, Nothing, Nothing, Nothing, Nothing, "", False)
            Dim pr1 As acad_ImageDataPrimitive = acadnet_CreateImage_Text(Pik00, nTExt0, DEF_HTXT, 0, HorY, Verty, 0, "_PSM_TBL_TXT_NAME_POK", True, True)
            If Not pr1 Is Nothing Then


                ' The text is added to dbDoc only to measure it. pov_EditMiniText fits it into
                ' L1..L2, the temporary entity is deleted, and the fitted text is rebuilt for
                ' ents.
                Dim idPod As ObjectId = acadnet_primitive_append(dbDoc, pr1)

                Dim nTExtFit As String = nTExt0
                pov_EditMiniText(idPod, L1, L2, nTExt0, nTExtFit, dbDoc)
                acadnet_Primitive_Delete_ByID(idPod, dbDoc)

                Dim pr2 As acad_ImageDataPrimitive = acadnet_CreateImage_Text(Pik00, nTExtFit, DEF_HTXT, 0, HorY, Verty, 0, "_PSM_TBL_TXT_NAME_POK", True, True)
                ents.Add(pr2)
            End If


            Dim nTExt As String = psm_User.functions.pov_SelectSide(pv, L2, True)
            Dim Pik011 As New piket(L2 + (TRSa_Len - L2) / 2.0, Y, Nothing, Nothing, Nothing, Nothing, "", False)
            Dim pr11 As acad_ImageDataPrimitive = acadnet_CreateImage_Text(Pik00, nTExt, DEF_HTXT, 0, HorY, Verty, 0, "_PSM_TBL_TXT_NAME_POK", True, True)
            If Not pr11 Is Nothing Then

                Dim idPod As ObjectId = acadnet_primitive_append(dbDoc, pr11)

                Dim nTExtFit As String = nTExt
                pov_EditMiniText(idPod, L2, TRSa_Len, nTExt, nTExtFit, dbDoc)
                acadnet_Primitive_Delete_ByID(idPod, dbDoc)

                Dim pr21 As acad_ImageDataPrimitive = acadnet_CreateImage_Text(Pik011, nTExtFit, DEF_HTXT, 0, HorY, Verty, 0, "_PSM_TBL_TXT_NAME_POK", True, True)
                ents.Add(pr21)
            End If
        End If


        ' The pair loop also adds the first stretch on c = 0 and the last stretch on the final
        ' pair. A failure on one pair only skips that pair.
        For c As Int32 = 0 To Povs.Count - 2
            Try
                Dim pv As ObjPoverh = Povs(c)
                Dim pnx As ObjPoverh = Povs(c + 1)

                If c = 0 And Not pv Is Nothing Then
                    Dim L1 As Double = 0
                    Dim L2 As Double = pv.ProfPos.x

                    Dim nTExt0 As String = psm_User.functions.pov_SelectSide(pv, L2, False)

                    Dim Pik00 As New piket(L1 + (L2 - L1) / 2.0, Y, Nothing, Nothing, Nothing, Nothing, "", False)
                    Dim pr1 As acad_ImageDataPrimitive = acadnet_CreateImage_Text(Pik00, nTExt0, DEF_HTXT, 0, HorY, Verty, 0, "_PSM_TBL_TXT_NAME_POK", True, True)
                    If Not pr1 Is Nothing Then

                        Dim idPod As ObjectId = acadnet_primitive_append(dbDoc, pr1)

                        Dim nTExtFit As String = nTExt0
                        pov_EditMiniText(idPod, L1, L2, nTExt0, nTExtFit, dbDoc)
                        acadnet_Primitive_Delete_ByID(idPod, dbDoc)

                        Dim pr2 As acad_ImageDataPrimitive = acadnet_CreateImage_Text(Pik00, nTExtFit, DEF_HTXT, 0, HorY, Verty, 0, "_PSM_TBL_TXT_NAME_POK", True, True)

                        ents.Add(pr2)
                    End If
                End If

                If Not pv Is Nothing And Not pnx Is Nothing Then
                    Dim L1 As Double = pv.ProfPos.x
                    Dim L2 As Double = pnx.ProfPos.x


                    Dim nTExt As String = psm_User.functions.pov_SelectSide(pv, L1, True)
                    Dim nTExt1 As String = psm_User.functions.pov_SelectSide(pnx, L2, False)
                    Dim Pik011 As New piket(L1 + (L2 - L1) / 2.0, Y, Nothing, Nothing, Nothing, Nothing, "", False)
                    ' A middle stretch is labelled only when the right-side name of one boundary
                    ' matches the left-side name of the next. If they differ, that stretch gets no
                    ' label.
                    If nTExt = nTExt1 Then
                        Dim pr11 As acad_ImageDataPrimitive = acadnet_CreateImage_Text(Pik011, nTExt, DEF_HTXT, 0, HorY, Verty, 0, "_PSM_TBL_TXT_NAME_POK", True, True)
                        If Not pr11 Is Nothing Then

                            Dim idPod As ObjectId = acadnet_primitive_append(dbDoc, pr11)

                            Dim nTExtFit As String = nTExt
                            pov_EditMiniText(idPod, L1, L2, nTExt, nTExtFit, dbDoc)
                            acadnet_Primitive_Delete_ByID(idPod, dbDoc)

                            Dim pr21 As acad_ImageDataPrimitive = acadnet_CreateImage_Text(Pik011, nTExtFit, DEF_HTXT, 0, HorY, Verty, 0, "_PSM_TBL_TXT_NAME_POK", True, True)
                            ents.Add(pr21)
                        End If

                    End If
                End If

                If c = Povs.Count - 2 And Not pnx Is Nothing Then
                    Dim nTExt As String = psm_User.functions.pov_SelectSide(pnx, pnx.ProfPos.x, True)

                    Dim L1 As Double = pnx.ProfPos.x
                    Dim L2 As Double = ActiveTrassa.Get_Len_Full * ActiveTrassa.ms.x

                    Dim Pik011 As New piket(L1 + (L2 - L1) / 2.0, Y, Nothing, Nothing, Nothing, Nothing, "", False)
                    Dim pr11 As acad_ImageDataPrimitive = acadnet_CreateImage_Text(Pik011, nTExt, DEF_HTXT, 0, HorY, Verty, 0, "_PSM_TBL_TXT_NAME_POK", True, True)
                    If Not pr11 Is Nothing Then

                        Dim idPod As ObjectId = acadnet_primitive_append(dbDoc, pr11)

                        Dim nTExtFit As String = nTExt
                        pov_EditMiniText(idPod, L1, L2, nTExt, nTExtFit, dbDoc)
                        acadnet_Primitive_Delete_ByID(idPod, dbDoc)


                        Dim pr21 As acad_ImageDataPrimitive = acadnet_CreateImage_Text(Pik011, nTExtFit, DEF_HTXT, 0, HorY, Verty, 0, "_PSM_TBL_TXT_NAME_POK", True, True)
                        ents.Add(pr21)
                    End If
                End If
            Catch ex As Exception

            End Try

        Next
    End Sub

#End Region

End Class
