' Partial FrmMain code for interactive surveying edits and several menu handlers. The main routine
' lets the user pick points in the drawing, confirm each one in a FrmCreatePiket dialog, and build
' triangles once three or four points are collected. Handlers that start picking stop the timer
' and hide the form first, then show it and restart the timer afterwards. Other handlers import
' .dwg drawings, save the window geometry, tie the redraw timer to visibility, and load project
' solutions from XML files through the shared DiaOpen dialog.
Option Explicit On
Imports obmevel.psm_knl.psm_Kernel
Imports obmevel.psm_knl.psm_Global
Imports obmevel.psm_knl.psm_acad_Global
Imports obmevel.psm_knl.psm_function_system
Imports obmevel.psm_knl.psm_User


Partial Public Class FrmMain
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Pcount is 3 for one triangle or 4 for two triangles. The outer loop repeats group after
    ''' group until the user cancels a point pick. One dialog instance and the last triangle (TRG)
    ''' carry over between groups, so the height-type lock and the containment check also carry
    ''' over.
    ''' </summary>
    Private Overloads Sub psm_Create_4_Pnt_and_2_Trg(ByVal Pcount As Integer, ByVal onlyRed As Boolean)
        Dim curPik As piket
        Dim RedZEM As Boolean

        If Pcount = 3 Then
            ObjAcCmd.COMM_STATISTIC_ADD(STAT_ADD_3_PIKET_1_TRG)
        Else
            ObjAcCmd.COMM_STATISTIC_ADD(STAT_ADD_4_PIKET_2_TRG)
        End If
        Dim d As New FrmCreatePiket
        Dim TRG As piket = Nothing
        Dim ttr As New piket
        Do
            Dim n As Integer = 0
            Dim p As New arrPikets
            Do
                curPik = Nothing
                If CBool(ObjAcCmd.COMM_PIKET_SET_POINT2D_TO_PIKET("Укажите точку размещения отметки", curPik)) = False Then Exit Sub
                ' Rejects a pick inside the last triangle built and asks again without counting
                ' it.
                If TRG IsNot Nothing AndAlso TRG.InTreang(curPik) Then
                    psm_Msg_Box("Отметка не может быть размещена внутри треугольника.",, "ПС Профиль")
                    Continue Do
                End If
                ObjAcCmd.COMM_CREATE_POINT_MARKER(curPik)
                d.CurrentPik = curPik
                ' In red-only mode the dialog is forced to the red type and the black option is
                ' disabled.
                If onlyRed = True Then
                    d.BlkZem.Enabled = False
                    d.RedZem.Checked = True
                End If
                ' Cleared before each dialog. A point counts only if the dialog leaves this False
                ' after closing.
                d.ResetInput = False
                d.ShowDialog()
                ObjAcCmd.COMM_DELETE_POINT_MARKER()
                If d.ResetInput = False Then
                    p.Add(d.CurrentPik)

                    ' After an accepted point, the type the user did not choose is disabled. This
                    ' keeps the rest of the points on one height type.
                    If d.RedUserSelect = True Then
                        d.BlkZem.Enabled = False
                    Else
                        d.RedZem.Enabled = False
                    End If
                    n = n + 1
                End If


                ' Read on every pass, including rejected ones, so triangles use the latest dialog
                ' choice.
                RedZEM = d.RedUserSelect


                ' Checking ResetInput means the triangle is added only on the pass where the third
                ' point was actually accepted, not again after a rejected fourth pick. TRG keeps
                ' the geometry, so in four-point mode the fourth point cannot fall inside this
                ' triangle.
                If n = 3 AndAlso d.ResetInput = False Then
                    ObjAcCmd.COMM_ADD_TREANG_AUTO(p(0).Copy(True), p(1).Copy(True), p(2).Copy(True), RedZEM)
                    TRG = ttr.CreateTreang(p(0), p(1), p(2))
                End If
                Try
                    ' Chooses which two of the first three points join p(3) in the second
                    ' triangle. The default pair is p(1),p(2). If CrossLine of p0-p1 against p3-p2
                    ' returns 0, the pair becomes p(0),p(1); otherwise, if p0-p2 against p3-p1
                    ' returns 0, it becomes p(0),p(2). The containment test below comes last, so
                    ' it overrides both.
                    If n = Pcount And Pcount = 4 Then
                        Dim P1P2 As piket = MakeLine(p(0), p(1))
                        Dim P1P3 As piket = MakeLine(p(0), p(2))
                        Dim P4P2 As piket = MakeLine(p(3), p(1))
                        Dim P4P3 As piket = MakeLine(p(3), p(2))

                        Dim crsPnts As piket()
                        crsPnts = {Nothing, Nothing}

                        Dim Qq_1 As piket = p(1).Copy
                        Dim Qq_2 As piket = p(2).Copy
                        If P1P2.CrossLine(P4P3, P4P3.base(), crsPnts, , True) = 0 Then
                            Qq_1 = p(0).Copy
                            Qq_2 = p(1).Copy
                        ElseIf P1P3.CrossLine(P4P2, P4P2.base(), crsPnts, , True) = 0 Then
                            Qq_1 = p(0).Copy
                            Qq_2 = p(2).Copy
                        End If

                        Dim newTreang As piket = ttr.CreateTreang(p(1), p(2), p(3))
                        If newTreang.InTreang(p(0)) = True Then
                            Qq_1 = p(0).Copy
                            Qq_2 = p(1).Copy
                        End If

                        ' In red-only mode, the two shared vertices are marked red before the
                        ' second triangle is added.
                        If onlyRed = True Then
                            Qq_1.MasterH = MzemPOINTtype.Red
                            Qq_2.MasterH = MzemPOINTtype.Red
                        End If

                        ObjAcCmd.COMM_ADD_TREANG_AUTO(Qq_1.Copy(True), Qq_2.Copy(True), p(3), RedZEM)

                        ' Adds two more triangles built from the same two shared points with mixed
                        ' height types. The first has red, red, black; the second has black,
                        ' black, red.
                        If onlyRed = True Then
                            Dim newPI1, newPI2, qq_3 As piket

                            newPI1 = Qq_1.Copy(False)
                            newPI1.MasterH = MzemPOINTtype.Red

                            newPI2 = Qq_2.Copy(False)
                            newPI2.MasterH = MzemPOINTtype.Red

                            qq_3 = Qq_2.Copy(False)
                            qq_3.MasterH = MzemPOINTtype.Blac

                            ObjAcCmd.COMM_ADD_TREANG_AUTO(newPI1, newPI2, qq_3, RedZEM)

                            newPI1 = Qq_1.Copy(False)
                            newPI1.MasterH = MzemPOINTtype.Blac

                            newPI2 = Qq_2.Copy(False)
                            newPI2.MasterH = MzemPOINTtype.Blac

                            qq_3 = Qq_2.Copy(False)
                            qq_3.MasterH = MzemPOINTtype.Red

                            ObjAcCmd.COMM_ADD_TREANG_AUTO(newPI1, newPI2, qq_3, RedZEM)

                        End If

                    End If
                Catch ex As Exception
                    ' Errors in the four-point pairing are reported, and picking continues instead
                    ' of ending the command.
                    psm_Msg_Box("addtrg - " & ex.Message,, "ПС Профиль")
                End Try

                ' Once the group is complete, objects are indexed, the list is cleared, and the
                ' outer loop starts a new group with n reset to 0.
                If n = Pcount Then
                    INDEX_ADD_ALL_OBJECTS(False)
                    p.Clear()
                    Exit Do
                End If
            Loop
        Loop

    End Sub

    Private Sub Pik3AndTRg_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Pik3AndTRg.Click, psmAdd4pnt2trg.Click
        TIMER_SET(False)
        Me.Hide()
        ' Both menu items share this handler. The point count is read from the clicked item's Tag,
        ' so the Tag must convert to an integer.
        Dim count As Integer = CInt(DirectCast(sender, ToolStripMenuItem).Tag)
        psm_Create_4_Pnt_and_2_Trg(count, False)
        Me.Show()
        TIMER_SET(True)
    End Sub

    ''' <summary>
    ''' Always four points with the red-only restriction, so three triangles follow the first one.
    ''' </summary>
    Private Sub PikAdd4PntAnd2trg_tred_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles PikAdd4PntAnd2trg_tred.Click
        TIMER_SET(False)
        Me.Hide()
        Me.psm_Create_4_Pnt_and_2_Trg(4, True)
        Me.Show()
        TIMER_SET(True)
    End Sub

    ''' <summary>
    ''' The tree reload and category refresh run even when the dialog is cancelled.
    ''' </summary>
    Private Sub psmLoadShap_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuLoadShap.Click
        ObjAcCmd.COMM_STATISTIC_ADD(STAT_SHAP_LOAD)
        Dim A As System.Windows.Forms.DialogResult
        DiaOpen.Filter = "(Файлы рисунков AutoCAD)|*.dwg"
        DiaOpen.InitialDirectory = sys_GetAppPathWork(True)
        A = DiaOpen.ShowDialog(Me)
        If (A = System.Windows.Forms.DialogResult.OK) Then
            ObjAcCmd.COMM_IMPORT_SHAPKY(DiaOpen.FileName)
        End If
        ObjAcCmd.COMM_LOAD_SHAPKY_TREE()

        UPDATE_CATEGORY_DATA(CStr(Cat_Shapes.Tag))
    End Sub
    Public Sub Deactivate_Trassa()

    End Sub

    Private Sub FrmMain_ResizeEnd(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.ResizeEnd
        If psmSettings IsNot Nothing Then
            With psmSettings
                ' Stored as "X:Y:Width:Height". For example, a window at (100, 50) sized 800×600
                ' gives "100:50:800:600".
                .WinPos = Me.Location.X.ToString & ":" & Me.Location.Y.ToString & ":" & Me.Size.Width.ToString & ":" & Me.Size.Height.ToString
            End With
            psmSettings.Save()
        End If
    End Sub
    Private Sub FrmMain_VisibleChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.VisibleChanged
        ' The redraw timer runs only while the form is visible. Hiding the form for picking
        ' therefore stops it as well.
        TmrRedraw.Enabled = Me.Visible
    End Sub

    Private Sub tbExCommCopy_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles tbExCommCopy.Click
        ' Both the index and the object are checked before the form is hidden for the insert.
        If ActiveTrassaIndex <> -1 Then
            If ActiveTrassa IsNot Nothing Then
                Me.TIMER_SET(False)
                Me.Hide()
                ObjAcCmd.COMM_PLAN_INSERT_FUTLAR(ActiveTrassa, False)
                Me.Show()
                Me.TIMER_SET(True)
            End If
        End If
    End Sub

    Private Sub prof_razrez_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles prof_razrez.Click
        BASE_COMM_PANEL_PROFIL_INIT(sender)
        ' The check mark is flipped after the panel init, so the init sees the state from before
        ' the click.
        prof_razrez.Checked = Not prof_razrez.Checked
    End Sub

    Private Sub mnuAdd_trassa_fromFileXML_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuAdd_trassa_fromFileXML.Click
        Dim A As System.Windows.Forms.DialogResult
        Dim strPath As String
        Dim ttr As Trassa
        Dim Nm_tr As String
        ObjAcCmd.COMM_STATISTIC_ADD(STAT_TRASSA_ADD_FROM_FILE)
        DiaOpen.Filter = "(Файлы решений профилей)|*.xml"
        DiaOpen.Multiselect = True

        ' When there is no remembered folder, the start folder is the server root, or root\order
        ' when an order is selected. A remembered folder is used only if it still exists;
        ' otherwise the dialog keeps its previous directory.
        If LastFolder = "" Then
            If CURR_PLAN_ZAKAZ = "" Or CURR_PLAN_ZAKAZ = "не выбран..." Then
                DiaOpen.InitialDirectory = psmSettings.ROOT_PUBLIC_SERVER
            Else
                Try
                    DiaOpen.InitialDirectory = String.Concat(psmSettings.ROOT_PUBLIC_SERVER, "\", CURR_PLAN_ZAKAZ)
                Catch ex As Exception
                    DiaOpen.InitialDirectory = psmSettings.ROOT_PUBLIC_SERVER

                End Try
            End If
        Else
            If IO.Directory.Exists(LastFolder) = True Then
                DiaOpen.InitialDirectory = LastFolder
            End If
        End If
        A = DiaOpen.ShowDialog(Me)
        ' On OK, the folder of the first selected file is remembered. On cancel, the start folder
        ' is remembered instead.
        LastFolder = If(A = System.Windows.Forms.DialogResult.OK, IO.Path.GetDirectoryName(DiaOpen.FileName), DiaOpen.InitialDirectory)
        If (A = System.Windows.Forms.DialogResult.OK) Then
            For Each strPath In DiaOpen.FileNames

                ttr = psm_Server_Solution_load(strPath, False)
                If ttr IsNot Nothing Then
                    Try
                        Nm_tr = "_из файла"
                        ttr.SolutionName = ttr.PublicSolutionName
                        ' Each loaded solution is renamed to its public name before its nodes are
                        ' copied with the "_из файла" suffix.
                        ObjAcCmd.COMM_TRASSA_COPY_NODES_ALL(ttr, Nm_tr)
                    Catch ex As Exception
                        psm_Msg_Box("Ошибка 101:" & ControlChars.CrLf & ex.Message,, "ПС Профиль")
                    End Try
                    ' Kept in a separate Try, so a failed node copy still lets the axis reload
                    ' run.
                    Try
                        ObjAcCmd.COMM_RELOAD_PROJAXE(False, True)

                    Catch ex As Exception
                        psm_Msg_Box("Ошибка 103:" & ControlChars.CrLf & ex.Message,, "ПС Профиль")
                    End Try
                Else
                    ' psm_Server_Solution_load returned Nothing for this file. The remaining
                    ' selected files are still processed.
                    psm_Msg_Box("Ошибка 99:" & ControlChars.CrLf & "Возможно выбранный файл не содержит информацию о проектном решении или формат данных файла не соответствует требованиям.",, "ПС Профиль")
                End If
            Next
            UPDATE_CATEGORY_DATA("Проектные решения")
        End If
        ' DiaOpen is shared with the .dwg import, which expects single selection, so multiselect
        ' is turned off again here.
        DiaOpen.Multiselect = False
    End Sub
End Class
