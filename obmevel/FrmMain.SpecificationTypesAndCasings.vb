' Builds specification rows for pipes and fittings and handles several FrmMain toolbar and menu
' actions on psm_Vars.ActiveTrassa. SpecifData holds one row: one constructor classifies a fitting
' by keywords in its name, the other starts a pipe row from a Communic, and AddLens and AddUnits
' merge further pipes or units into that row. The casing button picks a casing diameter for each
' selected pipe and then saves the route's segments. Profile copy and insert share
' psm_Vars.COPY_TRS, so a copy must run before an insert has anything to paste. The drawing and
' add-existing handlers hide the form and pause timers while a drawing command runs.
Imports obmevel.psm_knl.psm_Kernel
Imports obmevel.psm_knl.psm_common
Imports obmevel.psm_knl.psm_function_system
Imports obmevel.psm_knl.psm_acad_Global
Imports obmevel.psm_knl.psm_Global
Imports obmevel.psm_knl.psm_log

Partial Public Class FrmMain
    Inherits System.Windows.Forms.Form

#Region "Classes"

    ''' <summary>
    ''' "nil" is the empty marker, and clear writes it to all three fields. IsSet checks only
    ''' ObjectName and ParamName, so SubObjName may stay unset. A default instance holds Nothing,
    ''' which VB compares as an empty string, so IsSet is True until clear has been called.
    ''' </summary>
    Private Structure DescriptorSelect


        Public ObjectName As String
        Public SubObjName As String
        Public ParamName As String

        Public ReadOnly Property IsSet() As Boolean
            Get
                Return Not (Me.ObjectName = "nil") And Not (Me.ParamName = "nil")
            End Get
        End Property

        Public Sub clear()
            Me.ParamName = "nil"
            Me.ObjectName = "nil"
            Me.SubObjName = "nil"

        End Sub
    End Structure

    Private Structure RT
        Dim rect As Rectangle
        Dim trsID As String
    End Structure
    Public Structure DataUch
        Public pnt As piket
        Public Mater As String
        Public Dia As Integer
    End Structure

    Public Structure ParaUch
        Public Uch1 As DataUch
        Public Uch2 As DataUch
    End Structure

    ''' <summary>
    ''' Count carries the length or quantity, CountPik the plan length and CountUnit the number of
    ''' units merged through AddUnits().
    ''' </summary>
    Public Class SpecifData
        Public Dia As Integer
        Public Dia2 As Integer
        Public Name As String
        Public Mater As String
        Public Izd_Type As String
        Public Izd_Zavod As String
        Public Izd_Code As String
        Public Ed_Izm As String
        Public Count As Double
        Public CountUnit As Integer
        Public CountPik As Double
        Public Massa As Double
        Public Primech As String
        Public UgolOtvoda As Integer

        Public Sub New(Name As String, d As Integer, Ed_Izm As String, mater As String, d2 As Integer, Count As Double, Ugol As Integer)
            Me.Dia = d
            Me.Dia2 = d2
            Me.Mater = mater
            Me.UgolOtvoda = Ugol

            Me.Name = Name
            Me.Izd_Type = ""
            Me.Izd_Code = ""
            Me.Izd_Zavod = ""
            Me.Ed_Izm = Ed_Izm
            Me.Count = Count
            Me.Massa = 0
            Me.Primech = ""

            ' The keyword checks run in order and each match overwrites Izd_Group, so the last
            ' matching keyword wins; a name holding both "отвод" and "труба" ends with 0. The
            ' group value is not stored. It only decides whether Izd_Type receives the material,
            ' and with no match Izd_Type stays "".
            Dim Izd_Group As Integer = -1
            Dim IsSteel As Boolean
            IsSteel = Str_FindSubStr(Me.Mater, "Сталь", True, 0)

            If (Str_FindSubStr(Me.Name, "отвод", True, 0)) Then Izd_Group = IIf(IsSteel, 2, 14)
            If (Str_FindSubStr(Me.Name, "спейсер", True, 0)) Then Izd_Group = IIf(IsSteel, 15, 16)
            If (Str_FindSubStr(Me.Name, "переход", True, 0)) Then Izd_Group = IIf(IsSteel, 4, 14)
            If (Str_FindSubStr(Me.Name, "заглушк", True, 0)) Then Izd_Group = IIf(IsSteel, 5, 14)
            If (Str_FindSubStr(Me.Name, "тройник", True, 0)) Then Izd_Group = IIf(IsSteel, 3, 14)
            If (Str_FindSubStr(Me.Name, "нераз", True, 0)) Then Izd_Group = 9
            If (Str_FindSubStr(Me.Name, "кран", True, 0)) Then Izd_Group = 13
            If (Str_FindSubStr(Me.Name, "задвижк", True, 0)) Then
                ' Only this keyword also fills Izd_Zavod, with a fixed manufacturer text.
                Me.Izd_Zavod = "Броен Балломакс"
                Izd_Group = 13
            End If
            If (Str_FindSubStr(Me.Name, "труба", True, 0)) Then
                Izd_Group = 0
            End If

            If Izd_Group <> -1 Then
                Try
                    Me.Izd_Type = mater
                Catch ex As Exception
                End Try
            End If

        End Sub

        ''' <summary>
        ''' Casing rows (AsFular) take their diameter and type from Trb.prFut, while other rows take
        ''' them from the pipe itself. Mater comes from the pipe in both cases. Dia2, UgolOtvoda and
        ''' CountUnit stay 0.
        ''' </summary>
        Sub New(Trb As Communic, WithStoak As Boolean, AsFular As Boolean, Is_Last_Uch As Boolean, Ed_Izm As String, ccc As Integer)
            If AsFular Then
                Me.Dia = Trb.prFut.GetDF
                Me.Name = "труба для футляра" + ShowDia(Me.Dia)
                Me.Izd_Type = Trb.prFut.futMater
            Else
                Me.Dia = Trb.GetProjectDia
                Me.Name = "труба " + Trb.Mater + " " + ShowDia(Me.Dia)
                Me.Izd_Type = Trb.Mater
            End If

            'Ищем все условные обозначения в базе 

            If Me.Izd_Type.ToUpper.Trim = "Сталь".ToUpper.Trim Then
                ' A type equal to "Сталь", ignoring case and outer spaces, becomes the text before
                ' the first "[" in entry 0 of base dictionary 7. "Полиэтилен" takes entry 1 in the
                ' same way, and any other type is kept.
                Me.Izd_Type = psm_Vars.psm_Base_Dicts.Items(7).Data(0).Split("[")(0).Trim
            Else
                If Me.Izd_Type.ToUpper.Trim = "Полиэтилен".ToUpper.Trim Then
                    Me.Izd_Type = psm_Vars.psm_Base_Dicts.Items(7).Data(1).Split("[")(0).Trim
                End If
            End If
            Me.Mater = Trb.Mater
            Me.Ed_Izm = Ed_Izm
            ' Each length is rounded by NUM_ROUND_TYPE and then multiplied by ccc. Casing rows get
            ' no plan length.
            Me.Count = NUM_ROUND_TYPE(Trb.Tech_Len) * ccc
            If Not AsFular Then
                Me.CountPik = NUM_ROUND_TYPE(Trb.PlanLen) * ccc
            Else
                Me.CountPik = 0
            End If


            If Not AsFular Then

                ' A non-casing pipe also gets Len_Stoak(Trb, False, True). When GetNextTrb(1)
                ' returns Nothing, the pipe has no next pipe and Len_Stoak(Trb, True, True) is
                ' added as well.
                Me.Count = Me.Count + NUM_ROUND_TYPE(Trb.MyTrassa.Len_Stoak(Trb, False, True)) * ccc
                If Trb.GetNextTrb(1) Is Nothing Then Me.Count = Me.Count + NUM_ROUND_TYPE(Trb.MyTrassa.Len_Stoak(Trb, True, True)) * ccc
            End If
            Me.Izd_Code = ""
            Me.Izd_Zavod = ""
            Me.Massa = 0
            Me.Primech = ""

        End Sub

        ''' <summary>
        ''' Merges another pipe into this row using the same length rules as the pipe constructor,
        ''' with ct as the multiplier. Here Tech_Len and the first Len_Stoak are summed before
        ''' rounding instead of being rounded separately. AsContTrb keeps the plan length out of
        ''' CountPik, and casing pipes add Tech_Len only.
        ''' </summary>
        Public Sub AddLens(trb As Communic, ct As Integer, Optional TrbLast As Boolean = False, Optional AsFutlar As Boolean = False, Optional AsContTrb As Boolean = False)
            If AsFutlar Then
                Me.Count += NUM_ROUND_TYPE(trb.Tech_Len) * ct
            Else

                Dim len1 As Double = trb.MyTrassa.Len_Stoak(trb, False, True)


                Me.Count += NUM_ROUND_TYPE(trb.Tech_Len + len1) * ct

                If trb.GetNextTrb(1) Is Nothing Then
                    Dim len2 As Double = trb.MyTrassa.Len_Stoak(trb, True, True)
                    Me.Count += NUM_ROUND_TYPE(len2) * ct

                End If
                If Not AsContTrb Then Me.CountPik += NUM_ROUND_TYPE(trb.PlanLen) * ct

            End If

        End Sub

        ''' <summary>
        ''' The two overloads grow different counters: this one adds an amount to Count, and the
        ''' parameterless one counts merged units in CountUnit.
        ''' </summary>
        Public Sub AddUnits(Cnt As Double)
            Me.Count = Me.Count + Cnt
        End Sub
        Public Sub AddUnits()
            Me.CountUnit += 1
        End Sub

    End Class


#End Region

    ''' <summary>
    ''' Routes of type "Теплосеть" are skipped. Segments are saved once, after every pipe has been
    ''' processed.
    ''' </summary>
    Private Sub ToolStripButton29_Click(sender As Object, e As EventArgs) Handles ToolStripButton29.Click

        If psm_Vars.ActiveTrassa Is Nothing Then Exit Sub
        If psm_Vars.ActiveTrassa.TypeComm = "Теплосеть" Then Exit Sub

        For Each trb As Communic In psm_Vars.ActiveTrassa.Trubs

            AutoSelectDiaFut(trb)

        Next
        psm_Vars.ActiveTrassa.SaveLocal_Data_Segments(True, True)
    End Sub
    Private Sub AutoSelectDiaFut(ByRef trb As Communic)
        Dim dd As String
        Dim d As Integer
        Dim dfut As Integer
        Dim DiaOption() As String
        ' Unselected pipes keep their current casing setting.
        If Not trb.Selected Then Exit Sub
        DiaOption = {"159:4", "219:5", "273:6", "325:8", "377:8", "426:8", "530:8", "630:8", "720:10", "820:14", "920:14", "1020:16", "1220:18", "1420:20", "1620:24"}
        ' The casing must be larger than the project diameter plus 200, and the ascending table
        ' gives the smallest such entry. For example, Dia_project 110 gives 310, and the first
        ' entry above it, "325:8", is stored whole in DF. From 1420 upward no entry is larger, so
        ' DF is not changed.
        dfut = trb.Dia_project + 200
        For i = 0 To DiaOption.Length - 1
            dd = DiaOption(i)
            d = Integer.Parse(dd.Split(":")(0))
            If d > dfut Then
                trb.prFut.DF = DiaOption(i)
                Return
            End If
        Next
    End Sub
#Region "Profile"

    Private Sub TabCol_To_DWG_Click(sender As Object, e As EventArgs) Handles TabCol_To_DWG.Click

    End Sub


    Private Sub PROF_COPY_Click(sender As Object, e As EventArgs) Handles PROF_COPY.Click
        If psm_Vars.ActiveTrassa Is Nothing Then Exit Sub
        ' The copy stays in the shared psm_Vars.COPY_TRS until the next copy, and PROF_INSERT
        ' reads it from there.
        psm_Vars.COPY_TRS = psm_Vars.ActiveTrassa.trsCopy
    End Sub

    Private Sub PROF_INSERT_Click(sender As Object, e As EventArgs) Handles PROF_INSERT.Click
        If psm_Vars.COPY_TRS Is Nothing Then Exit Sub
        If psm_Vars.ActiveTrassa Is Nothing Then Exit Sub

        ' A paste needs a source from another solution with the same communication type and the
        ' same pipe count, and the user must confirm it.
        If psm_Vars.ActiveTrassa.SolutionName <> psm_Vars.COPY_TRS.SolutionName Then
            If psm_Vars.ActiveTrassa.TypeComm = psm_Vars.COPY_TRS.TypeComm Then
                If psm_Vars.ActiveTrassa.Trubs.Count = psm_Vars.COPY_TRS.Trubs.Count Then
                    Dim rs As DialogResult = MessageBox.Show("Вы хотите вставить решение профиля?" + vbCrLf + "Из трассы: " + psm_Vars.COPY_TRS.SolutionName + vbCrLf + " В трассу: " + psm_Vars.ActiveTrassa.SolutionName, "ПС Профиль", MessageBoxButtons.YesNo)
                    If rs = Windows.Forms.DialogResult.Yes Then
                        psm_Vars.ActiveTrassa.AXE.Reset()
                        Dim i = 0

                        ' The index i stays in step with the axis points. Pipe i is replaced by
                        ' source pipe i, and its plan segment becomes a piket at the current axis
                        ' point plus one piket at that point's base. AXE must yield no more points
                        ' than Trubs holds.
                        While psm_Vars.ActiveTrassa.AXE.MoveNext

                            psm_Vars.ActiveTrassa.Trubs(i) = psm_Vars.COPY_TRS.Trubs(i)
                            Dim pl As New piket(CType(psm_Vars.ActiveTrassa.AXE.Current, psm_point2d).x, CType(psm_Vars.ActiveTrassa.AXE.Current, psm_point2d).y, Nothing, Nothing, Nothing, Nothing, "")
                            pl.Add(New piket(CType(psm_Vars.ActiveTrassa.AXE.Current.base, psm_point2d).x, CType(psm_Vars.ActiveTrassa.AXE.Current.base, psm_point2d).y, Nothing, Nothing, Nothing, Nothing, ""))
                            psm_Vars.ActiveTrassa.Trubs(i).AXE.PlanSegment = pl

                            i = i + 1
                        End While
                        ' Main data is saved before the segments.
                        psm_Vars.ActiveTrassa.SaveLocal_MainData()
                        psm_Vars.ActiveTrassa.SaveLocal_Data_Segments(True, False)

                    End If

                End If
            End If
        End If
    End Sub
#End Region
#Region "DrawInAutoCad"


    Private Sub DrawSecToDWG_Click(sender As Object, e As EventArgs) Handles mnuDrawSecToDWG.Click
        Me.Hide()
        ' The redraw timer stays off and the form hidden while the section-drawing command runs,
        ' and both are restored afterwards.
        TmrRedraw.Enabled = False
        ObjAcCmd.COMM_DRAW_SEC()
        TmrRedraw.Enabled = True
        Me.Show()
    End Sub

#End Region

    Private Sub ToolStripButton31_Click(sender As Object, e As EventArgs) Handles BtnMonit.Click


        Try
            ' Any error while filling or showing the monitor window is shown in a message box
            ' instead of propagating.
            Dim frm As New FrmUserMonitor
            ObjAcCmdPanel.PSM_MONITOR_FILL_DATA(frm.ListBox1)
            frm.Show()
        Catch ex As Exception
            MessageBox.Show(ex.Message, "ПС Профиль")
        End Try
    End Sub

    Private Sub ToolStripButton31_Click_1(sender As Object, e As EventArgs) Handles ToolStripButton31.Click
        ' Exceptions from the add-existing command are swallowed, so the form is shown and timers
        ' are re-enabled in every case. CommAddProcess on the last edited communication is cleared
        ' whether or not the command succeeded.
        TIMER_SET(False)
        Me.Hide()
        Dim ss As Object
        ss = CType(sender, ToolStripButton).Tag
        Try
            ObjAcCmd.COMM_ADD_EXIST_SPB()
        Catch ex As Exception

        End Try

        If Not psm_Vars.LastEditComm Is Nothing Then
            psm_Vars.LastEditComm.CommAddProcess = False
        End If
        Me.Show()

        TIMER_SET(True)

    End Sub
    Private Sub toolImportExport_Click(sender As Object, e As EventArgs) Handles toolImportExport.Click
        ' The export form opens modeless, so this handler returns at once.
        Dim frm As New FrmExportSolution
        frm.Show()
    End Sub

End Class
