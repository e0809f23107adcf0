' Handles the cross-section view on the main form: hit-testing and choosing the cover slab over
' the channel, picking a pipe to edit its spacing or diameter, and finding wells next to a pipe. A
' click over the slab area is tested by Find_Plita, and InitMenuPlits offers catalogue slabs whose
' choice is written and saved by mnu_CatalogPlit_Click. A click on a pipe is tested by
' Find_Sec_Truba, which stores the pipe in ActiveSecTrb_ and the hit zone in Flag_select_interval,
' then Create_Or_Show_EditBox creates, fills and places two text boxes. Edit_txt_Change writes
' typed values back to DIST or DIST_AXE depending on that zone, and Flag_Set_EditText stops the
' form's own filling from being written back.
Imports psm_atm.obmevel
Imports obmevel.psm_knl
Imports obmevel.psm_knl.psm_uni_Sec
Imports obmevel.psm_knl.psm_User
Imports obmevel.psm_dc.DC_Forma
Imports obmevel.psm_dc.DC_Connect
Imports obmevel.psm_knl.psm_Global
Imports obmevel.psm_knl.psm_Global.psm_Vars
Imports obmevel.psm_knl.psm_Global.psm_Const
Imports obmevel.psm_knl.psm_Kernel
Imports obmevel.psm_knl.LibSec
Imports obmevel.psm_knl.Sec_Clsses
Imports obmevel.psm_dc.ClDC

Partial Public Class FrmMain
    Inherits System.Windows.Forms.Form


    ''' <summary>
    ''' Rebuilds the slab menu by comparing each slab width w1 with the channel width. For example,
    ''' with a channel width of 1000: w1 = 1500 goes to the top level (over 1400 and at most 2000),
    ''' 1200 goes to the under-200-mm submenu, 2400 goes to the wider-than-2x submenu, and 900 or
    ''' exactly 1400 get no item.
    ''' </summary>
    Private Sub InitMenuPlits()

        If PLits_Menu Is Nothing Then
            PLits_Menu = New ContextMenuStrip
        Else
            ' The menu is reused, so it is cleared to avoid duplicate items from earlier calls.
            PLits_Menu.Items.Clear()
        End If

        If PLits_Menu IsNot Nothing Then
            Dim sby As ToolStripMenuItem = Nothing
            Dim sb As ToolStripMenuItem = Nothing

            Dim lst As List(Of String) = uActiveSec.GKanal.pPers.List
            If lst IsNot Nothing Then

                For Each sbs As String In lst
                    ' A temporary SecKanal parses the slab designation so that its width kHPER.w1
                    ' can be read.
                    Dim k As New SecKanal
                    k.sHPER = sbs
                    ' The required overlap is 200 on each side of the channel, which makes a slab
                    ' at least 400 wider than the channel.
                    Dim h0 As Int32 = 200
                    Dim bKan As Int32 = uActiveSec.GetKanW(0)
                    If k.kHPER.w1 > bKan + 2 * h0 And k.kHPER.w1 <= 2 * bKan Then
                        Dim mnu_item As New ToolStripMenuItem(sbs)
                        AddHandler mnu_item.Click, AddressOf mnu_CatalogPlit_Click
                        PLits_Menu.Items.Add(mnu_item)
                    ElseIf k.kHPER.w1 > bKan And k.kHPER.w1 < bKan + 2 * h0 Then
                        If sb Is Nothing Then
                            sb = New ToolStripMenuItem("Перекрывают менее 200 мм по краям")
                        End If
                        Dim mnu_item As ToolStripMenuItem = sb.DropDownItems.Add(sbs)
                        AddHandler mnu_item.Click, AddressOf mnu_CatalogPlit_Click
                    End If

                    ' This check is independent of the If/ElseIf above, so widths above twice the
                    ' channel only appear in this submenu.
                    If k.kHPER.w1 > 2 * bKan Then
                        If sby Is Nothing Then
                            sby = New ToolStripMenuItem("Шириной более 2x канала")
                        End If
                        Dim mnu_item As ToolStripMenuItem = sby.DropDownItems.Add(sbs)
                        AddHandler mnu_item.Click, AddressOf mnu_CatalogPlit_Click
                    End If
                Next

                ' The submenus are added after all direct items, with the wider-than-2x group
                ' placed first.
                If sby IsNot Nothing Then PLits_Menu.Items.Add(sby)
                If sb IsNot Nothing Then PLits_Menu.Items.Add(sb)
            End If
        End If
        pBox.ContextMenuStrip = PLits_Menu

    End Sub

    ''' <summary>
    ''' Converts the stored mouse position to world coordinates and records in RegionFillPlit
    ''' whether it falls on the slab. It returns False when there is no section or the section has
    ''' no channel.
    ''' </summary>
    Private Function Find_Plita() As Boolean

        If uActiveSec Is Nothing Then Return False
        If Not uActiveSec.Log_AnyKanal Then Return False
        Dim bsUNI As psm_uni_Sec.psm_Universal_Sec = uActiveSec
        Dim WorldPnt As piket = Picture_Sys_PointToPiket(PntMouse, False)
        RegionFillPlit = InRegionPlit(uActiveSec, WorldPnt)
        Return RegionFillPlit

    End Function


    ''' <summary>
    ''' Builds the slab outline centred on the channel and tests the point against it. Dimensions
    ''' are divided by 1000 and half-widths by 2000. trbs(0) is read directly, so the section must
    ''' hold at least one pipe.
    ''' </summary>
    Private Function InRegionPlit(ByVal sec As psm_uni_Sec.psm_Universal_Sec, ByVal RealPnt As piket) As Boolean

        With sec
            Dim Klen As Double = .GetKanW(0) / 1000
            Dim hVerh As Double = .GetverhTRB
            Dim trbs() As SecTruba = .GetArrayTrub

            Dim VerhDiam As Double = trbs(0).trbD(1, False)
            For i As Int32 = 1 To sec.uTCount - 1
                VerhDiam = Math.Max(VerhDiam, trbs(i).trbD(1, False))
            Next
            ' Dividing the largest trbD(1) by 2000 gives half of it in the same units as Klen.
            VerhDiam /= 2000

            ' With Log_KanOp, the slab sits on hVerh. Otherwise it sits on twice VerhDiam, which
            ' is the largest pipe diameter, in both cases raised by Fverh.
            Dim TopVal As Double = IIf(sec.Log_KanOp, hVerh + .Fverh(False) / 1000, 2 * VerhDiam + .Fverh(False) / 1000)
            ' A positive h0 means a stepped slab, tested as two stacked boxes: a lower part of
            ' width w0 and height h1−h0, and an upper part of width w1 reaching TopVal + h1.
            If .GKanal.kHPER.h0 > 0 Then
                Dim dV As Double = IIf(.GKanal.kHPER.h0 > 0, (.GKanal.kHPER.h1 - .GKanal.kHPER.h0) / 1000, 0)
                Dim p1 As piket = New piket(Klen / 2 - .GKanal.kHPER.w0 / 2000, TopVal)
                p1.Add(New piket(Klen / 2 + .GKanal.kHPER.w0 / 2000, TopVal + dV))

                Dim p11 As piket = New piket(Klen / 2 - .GKanal.kHPER.w1 / 2000, TopVal + dV)
                p11.Add(New piket(Klen / 2 + .GKanal.kHPER.w1 / 2000, TopVal + .GKanal.kHPER.h1 / 1000))
                If p1.InRect(RealPnt) Or p11.InRect(RealPnt) Then Return True
            Else
                ' A flat slab is a single box of width w1 and height h1. For example, with Klen =
                ' 2 and w1 = 2400, it spans x from −0.2 to 2.2.
                Dim p11 As piket = New piket(Klen / 2 - .GKanal.kHPER.w1 / 2000, TopVal)
                p11.Add(New piket(Klen / 2 + .GKanal.kHPER.w1 / 2000, TopVal + .GKanal.kHPER.h1 / 1000))
                If p11.InRect(RealPnt) Then Return True
            End If

        End With
        Return False

    End Function


    ''' <summary>
    ''' Assigns the chosen menu text as the channel's slab designation and saves. Any exception is
    ''' swallowed, so a failed assignment leaves the menu silent.
    ''' </summary>
    Private Sub mnu_CatalogPlit_Click(ByVal sender As Object, ByVal e As EventArgs)
        Try
            uActiveSec.GKanal.sHPER = CType(sender, ToolStripMenuItem).Text
            psm_lib_remote.SaveLocalDisk()

        Catch ex As Exception

        End Try
    End Sub


    ''' <summary>
    ''' Applies a catalogue diameter to the pipe being edited and saves. Nothing is done when no
    ''' pipe is selected.
    ''' </summary>
    Private Sub mnu_CatalogTrubs_Click(ByVal sender As Object, ByVal e As EventArgs)
        If ActiveSecTrb_ Is Nothing Then Return
        Try
            ActiveSecTrb_.EDIT_DIAMETR = CType(sender, ToolStripMenuItem).Text
            ActiveSecTrb_.DIST.Right = ActiveSecTrb_.DIST.Right


            ActiveSecTrb_.DIST.Left = ActiveSecTrb_.DIST.Left
            psm_lib_remote.SaveLocalDisk()

        Catch ex As Exception

        End Try

    End Sub

    ''' <summary>
    ''' Builds the diameter menu only once, with one submenu per catalogue and at most six
    ''' catalogues. Later calls only reattach the menu to pBox.
    ''' </summary>
    Private Sub InitMenuDiams()

        If DiamsMenu Is Nothing Then
            DiamsMenu = New ContextMenuStrip
            Dim catlst As List(Of String) = functions.LOAD_LIST_TRUB_CATALOG_BYNAME(False)
            If catlst IsNot Nothing Then

                Dim cnt As Int32 = 0
                For Each stx As String In catlst
                    If cnt = 6 Then Exit For
                    Dim sb As New ToolStripMenuItem(stx)
                    cnt += 1
                    Dim dlst As List(Of String) = New List(Of String)
                    functions.LOAD_LIST_TRUB_DIAMETRS_BYCATOLOGNAME(dlst, stx, False)
                    For Each s As String In dlst
                        Dim mnu_item As ToolStripMenuItem = sb.DropDownItems.Add(s)
                        AddHandler mnu_item.Click, AddressOf mnu_CatalogTrubs_Click
                    Next
                    DiamsMenu.Items.Add(sb)
                Next
            End If

        End If
        pBox.ContextMenuStrip = DiamsMenu

    End Sub

    ''' <summary>
    ''' Checks each pipe against the point. A distance below trbD(0)/2 selects zone 2 and one
    ''' between trbD(0)/2 and trbD(1)/2 selects zone 1. For example, with trbD(0) = 400 and trbD(1)
    ''' = 500, a distance of 0.22 gives zone 1, 0.1 gives zone 2, and exactly 0.2 gives neither. The
    ''' first matching pipe wins.
    ''' </summary>
    Private Function Find_Sec_Truba(ByVal PntMouse As Point) As Boolean
        If Not CanFndTruba Then Return False

        ' The zone is reset before any early exit, so a miss leaves it at 0.
        Flag_select_interval = 0

        If uActiveSec Is Nothing Then Return False
        Dim WorldPnt As piket = Picture_Sys_PointToPiket(PntMouse, False)
        Dim bsUNI As psm_uni_Sec.psm_Universal_Sec = uActiveSec
        Dim trbs() As SecTruba = bsUNI.GetArrayTrub
        If trbs Is Nothing Then Return False

        Dim pnt As New piket(0, 0)

        For Each T As SecTruba In trbs
            pnt.X = +T.gCentr.X
            pnt.Y = +T.gCentr.Y
            Dim dv As Double = pnt.Len(realPnt)
            Dim r0 As Double = T.trbD(1, False) / 2000
            Dim r1 As Double = T.trbD(0, False) / 2000

            If dv < r1 Then Flag_select_interval = 2
            If dv > r1 And dv < r0 Then Flag_select_interval = 1

            If Flag_select_interval <> 0 Then
                ' Prepares both distance sets for this pipe before the edit boxes read them.
                T.DIST.SET_PARAM(T, "dst", uActiveSec)
                T.DIST_AXE.SET_PARAM(T, "axe", uActiveSec)
                ActiveSecTrb_ = T
                ActiveSecTrbFlag = True
                Create_Or_Show_EditBox()
                Return True
            End If
        Next

        Return False

    End Function


    Private Sub Edit_txt_Leave(ByVal sender As Object, ByVal e As EventArgs)

    End Sub

    ''' <summary>
    ''' While a box has focus, Find_Sec_Truba returns False, so clicks do not change the selected
    ''' pipe.
    ''' </summary>
    Private Sub Edit_txt_Enter(sender As Object, e As EventArgs)
        CanFndTruba = False
    End Sub

    ''' <summary>
    ''' Tag 1 is the left box and Tag 2 is the right box. Zone 1 writes to DIST and any other zone
    ''' writes to DIST_AXE. Text that CInt cannot convert, such as an empty box, is ignored. Every
    ''' accepted change is saved at once.
    ''' </summary>
    Private Sub Edit_txt_Change(ByVal sender As Object, ByVal e As EventArgs)
        ' Set while SetDataToEditText fills the boxes, so values loaded from the pipe are not
        ' written back.
        If Flag_Set_EditText Then Exit Sub
        Dim txt As TextBox = sender
        Dim DATA As Integer = CType(txt.Tag, Integer)
        Dim cnt As Int32 = 0
        Try
            cnt = CInt(txt.Text.Trim)
        Catch ex As Exception
            Return
        End Try

        Dim ok As Boolean

        ok = Not ActiveSecTrb_ Is Nothing And ActiveSecTrbFlag

        If ok Then
            If DATA = 1 Then
                If Flag_select_interval = 1 Then
                    ActiveSecTrb_.DIST.Left = cnt
                Else
                    ActiveSecTrb_.DIST_AXE.Left = cnt
                End If
            End If
            If DATA = 2 Then

                If Flag_select_interval = 1 Then
                    ActiveSecTrb_.DIST.Right = cnt
                Else
                    ActiveSecTrb_.DIST_AXE.Right = cnt
                End If

            End If
            psm_lib_remote.SaveLocalDisk()
        End If

    End Sub

    ''' <summary>
    ''' Places the left box to the left and the right box to the right of the pipe centre. In zone 1
    ''' they are offset by half of trbD(1) so they sit at the pipe's outer edge. In zone 2 they
    ''' start from the centre. Errors such as a missing pipe or box are swallowed.
    ''' </summary>
    Private Sub SetPositionText()
        Try
            Dim vOffset As Double = 0
            If Flag_select_interval = 1 Then vOffset = ActiveSecTrb_.trbD(1, False) / 2000
            For i As Int32 = -1 To 1 Step 2
                Dim pnt As Point = Picture_Sys_PiketToPoint(New piket(ActiveSecTrb_.gCentr.X + i * vOffset, ActiveSecTrb_.gCentr.Y), False)
                pnt.X += i * EditLeft.Height / 2
                pnt.Y -= EditLeft.Height / 2
                ' Shifting by the box width puts the left box's right edge at the computed point.
                If i = -1 Then EditLeft.Location = New Point(pnt.X - EditLeft.Width, pnt.Y)
                If i = 1 Then EditRight.Location = pnt
            Next
        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Edit is passed ByRef so that the caller's field receives the new box. Creation happens only
    ''' once, and later calls just change visibility. The Tag set here is what Edit_txt_Change uses
    ''' to tell left from right.
    ''' </summary>
    Private Sub InitEdit(ByRef Edit As TextBox, ByVal Tag As Object, ByVal vis As Boolean)

        If Edit Is Nothing Then
            Edit = New TextBox
            Edit.Tag = Tag
            AddHandler Edit.TextChanged, AddressOf Edit_txt_Change
            AddHandler Edit.Enter, AddressOf Edit_txt_Enter
            AddHandler Edit.Leave, AddressOf Edit_txt_Leave
            Edit.Parent = pBox
            Edit.BorderStyle = BorderStyle.FixedSingle
            Edit.Width = 80
            Edit.SelectionStart = 1
            Edit.SelectionLength = EditLeft.Text.Length
            Edit.TextAlign = HorizontalAlignment.Center
        End If
        Edit.Visible = vis

    End Sub

    Private Sub _ShowEditText(ByVal vis As Boolean)
        If EditLeft IsNot Nothing Then EditLeft.Visible = vis
        If EditRight IsNot Nothing Then EditRight.Visible = vis

    End Sub

    Private Sub Edits_ShowOrHide(ByVal Vis As Boolean)

        InitEdit(EditLeft, 1, Vis)
        InitEdit(EditRight, 2, Vis)

    End Sub

    ''' <summary>
    ''' Loads the pipe's current values using the same zone rule as Edit_txt_Change.
    ''' </summary>
    Private Sub SetDataToEditText()
        Flag_Set_EditText = True


        If Flag_select_interval = 1 Then
            EditLeft.Text = CStr(ActiveSecTrb_.DIST.Left)
            EditRight.Text = CStr(ActiveSecTrb_.DIST.Right)
        Else
            EditLeft.Text = CStr(ActiveSecTrb_.DIST_AXE.Left)
            EditRight.Text = CStr(ActiveSecTrb_.DIST_AXE.Right)
        End If

        Flag_Set_EditText = False

    End Sub

    ''' <summary>
    ''' The order matters: the boxes must exist before they are filled, and positioning uses their
    ''' size.
    ''' </summary>
    Private Sub Create_Or_Show_EditBox()

        Edits_ShowOrHide(True)
        SetDataToEditText()
        SetPositionText()

    End Sub


    ''' <summary>
    ''' arr, Imgs, Size and checks are parallel arrays indexed by j. An Imgs value of −1 means no
    ''' icon. The Tag holds maters(j) when maters is given and Size(j) otherwise. The filled menu is
    ''' attached to ParentMnu last, if a parent is given.
    ''' </summary>
    Private Sub mnu_Fill_items(ByRef NewMnu As ToolStripMenuItem, ByRef arr() As String, _
                                              ByRef Imgs() As Int32, _
                                              Optional ByRef ParentMnu As ToolStripMenuItem = Nothing, _
                                              Optional ByRef Size() As String = Nothing, _
                                              Optional ByVal AddEnvent As Boolean = True, _
                                              Optional ByVal maters As List(Of List(Of Colodec_Izdelie)) = Nothing, Optional checks() As Boolean = Nothing)
        For j As Int32 = 0 To arr.Length - 1
            If arr(j) Is Nothing Then Continue For
            If arr(j).Trim = "" Then Continue For

            Dim mnu_w As ToolStripMenuItem = Nothing
            If arr(j) = vbCr Then
                NewMnu.DropDownItems.Add(New ToolStripSeparator())
            Else
                If Imgs(j) <> -1 Then
                    mnu_w = NewMnu.DropDownItems.Add(arr(j), Im_Mnu_Profil.Images(Imgs(j)))
                Else
                    mnu_w = NewMnu.DropDownItems.Add(arr(j))
                End If
                If checks IsNot Nothing Then mnu_w.Checked = checks(j)
                If AddEnvent Then AddHandler mnu_w.Click, AddressOf mnu_Catalog_Colodec_Click
                'Если добавляется существующий колодец, то подставляются уже готовые параметры,
                'не надо заново вычитывать
                If maters Is Nothing Then
                    mnu_w.Tag = Size(j)
                Else
                    mnu_w.Tag = maters(j)
                End If
            End If

        Next

        If ParentMnu IsNot Nothing Then
            ParentMnu.DropDownItems.Add(NewMnu)
        End If

    End Sub

    ''' <summary>
    ''' Returns the right-hand well of a pipe when it is visible. If the pipe holds no right well
    ''' object, the next pipe's left well is used instead. Nothing is returned when the right well
    ''' is hidden or no next pipe exists.
    ''' </summary>
    Public Function GetColodec(ByVal trb As Communic) As DataColdec

        If trb.RColVis Then
            If trb.dtColRight Is Nothing Then
                trb = trb.GetNextTrb(1)
                If trb IsNot Nothing Then Return trb.dtColLeft
            Else
                Return trb.dtColRight
            End If
        End If

        Return Nothing

    End Function

    ''' <summary>
    ''' Finds the neighbouring well in the direction of movement. Moving right from the left well
    ''' gives this pipe's right well, while moving right from the right well steps to the next pipe.
    ''' Moving left walks back through previous pipes until one shows a left well, and returns
    ''' Nothing at the start of the chain.
    ''' </summary>
    Public Function Get_Sosed_Colodec(ByVal trb As Communic, ByVal IsMoveRight As Boolean, ByVal LocationRight As Boolean) As DataColdec
        If IsMoveRight Then
            'Текущий колодец, идем вправо
            If LocationRight = False Then
                Return GetColodec(trb)
            Else
                trb = trb.GetNextTrb(1)
                If trb IsNot Nothing Then Return GetColodec(trb)
            End If

        Else
            'Текущий колодец, идем влево
            While (True)
                'если  locationRight-стоим справа идем влево
                If LocationRight = True AndAlso trb.LColVis Then
                    Return trb.dtColLeft
                Else
                    trb = trb.GetPrevTrb(1)
                    If trb Is Nothing Then Return Nothing
                End If

                If trb.LColVis Then Return trb.dtColLeft
            End While

        End If


        Return Nothing

    End Function

    ''' <summary>
    ''' Replaces dest's materials with Source's items. cDia is taken from the Gabarit.X of items
    ''' with Forma 0, 6 or 8, and the last such item wins.
    ''' </summary>
    Public Sub CopyMaterials(ByVal Source As DataColdec, ByRef dest As DataColdec)
        dest.Materials.Clear()

        For Each p As Colodec_Izdelie In Source.Materials

            dest.Materials.Add(p)
            Dim flag As Boolean = p.Forma = 0 Or p.Forma = 6 Or p.Forma = 8
            If flag Then dest.cDia = p.Gabarit.X
        Next

    End Sub

    ''' <summary>
    ''' Unlike the overload above, this one leaves cDia unchanged.
    ''' </summary>
    Public Sub CopyMaterials(ByVal maters As List(Of Colodec_Izdelie), ByRef dest As DataColdec)
        dest.Materials.Clear()
        For Each m As Colodec_Izdelie In maters
            dest.Materials.Add(m)
        Next

    End Sub

    ''' <summary>
    ''' A Flag_find_colodec value of 1 selects the active pipe's right well, any other non-zero
    ''' value selects its left well, and 0 means no well is selected.
    ''' </summary>
    Public Function Get_ActiveColodec() As DataColdec
        If Flag_find_colodec = 0 Then Return Nothing
        If active_Truba Is Nothing Then Return Nothing

        Return IIf(Flag_find_colodec = 1, active_Truba.dtColRight, active_Truba.dtColLeft)

    End Function

End Class
