' Handles clicks in a well's context menu for the active pipe. Depending on the clicked item, it
' copies materials between neighbouring wells, sends the well to a database constructor, toggles
' the automatic selection flags, deletes or copies elements, or builds a new Colodec_Izdelie from
' the item's text, its owner items and its Tag. Branches are chosen by matching Text against the
' NameMenu_ constants, so captions must equal those constants exactly. Most completed edits
' re-sort materials, rerun COLODEC_GORLOVINA_AUTO_PODBORKA and save the active route's segments;
' Get_Grupe_Cols maps a network type string to one catalog.
Imports obmevel.psm_knl.psm_colodec_konstructor
Imports obmevel.psm_knl.psm_Kernel
Imports obmevel.psm_knl.psm_Global
Imports obmevel.psm_knl
Imports obmevel.psm_knl.Sec_Clsses
Imports obmevel.psm_knl.psm_acad_Global

Partial Public Class FrmMain
   Inherits System.Windows.Forms.Form

#Region " --- Новое управление кнопочным Интерфейсом --- "



#Region " --- Управление Интерфейсом по базе цифровой --- "

   ''' <summary>
   ''' The branches are tried in order and each early one ends with Exit Sub, so later checks run
   ''' only when earlier captions did not match. The implicit conversion of sender at the next lines
   ''' fails for anything that is not a ToolStripMenuItem.
   ''' </summary>
   Private Sub mnu_Catalog_Colodec_Click(ByVal sender As Object, ByVal e As System.EventArgs)
      If (Me.active_Truba Is Nothing) Then Exit Sub

      ' FindRight is True only when Flag_find_colodec equals 1, and it is passed unchanged to
      ' every helper called below.
      Dim FindRight As Boolean = (Me.Flag_find_colodec = 1)
      Dim sender_mnu As ToolStripMenuItem = sender

      Dim Find_Colodec As DataColdec = Nothing
      Dim FlagFindColod As Boolean = False

      ' The left and right items differ only in the Boolean passed to Get_Sosed_Colodec: False for
      ' left, True for right.
      If sender_mnu.Text = NameMenu_CopySol_Left Then
         Find_Colodec = Me.Get_Sosed_Colodec(Me.active_Truba, False, FindRight)
         FlagFindColod = True
      End If
      If sender_mnu.Text = NameMenu_CopySol_Right Then
         Find_Colodec = Me.Get_Sosed_Colodec(Me.active_Truba, True, FindRight)
         FlagFindColod = True
      End If

      Dim Colodec As DataColdec = Me.Get_ActiveColodec

      ' The active well goes first and the found neighbour second into CopyMaterials, and the save
      ' runs only when a neighbour was found.
      If FlagFindColod = True Then
         If (Not (Find_Colodec Is Nothing)) Then
            CopyMaterials(Colodec, Find_Colodec)

            psm_Global.psm_Vars.ActiveTrassa.SaveLocal_Data_Segments(True, True)
         Else
            MessageBox.Show("Колодец-приёмник не найден")
         End If

         Exit Sub
      End If

      If sender_mnu.Text = NameMenu_CopySol_ToBase Then


         Dim messageError As String = ""
         ' A return code of 0 opens the database constructor; any other code shows the text that
         ' isMaterial wrote into messageError.
         Dim SendReturnCode As Integer = Colodec.isMaterial(messageError)

         If SendReturnCode = 0 Then
            ObjAcCmd.COMM_SHOW_DB_CONSTRUCTOR(Colodec)
         Else
            MessageBox.Show(messageError)
         End If

         Exit Sub
      End If

      ' The depth is read only after the branches above have exited, so they never need pDno; the
      ' cast throws if pDno is not a psm_point2d.
      Dim ds_Dno As Double = CType(Colodec.pDno, psm_atm.obmevel.psm_point2d).y

      If sender_mnu.Text = NameMenu_Make_Gorlo_K7 Then
         ' K8 is always set to the opposite of the new K7, so the two stay mutually exclusive: K7
         ' False becomes True and K8 becomes False. The checkmark then mirrors K7.
         Colodec.AutoPodborka_K7 = Not Colodec.AutoPodborka_K7
         Colodec.AutoPodborka_K8 = Not Colodec.AutoPodborka_K7

         sender_mnu.Checked = Colodec.AutoPodborka_K7

         psm_colodec_konstructor.COLODEC_GORLOVINA_AUTO_PODBORKA(psm_Global.psm_Vars.ActiveTrassa,
                                                                 active_Truba,
                                                                 FindRight,
                                                                 ds_Dno,
                                                                 "")
         Exit Sub
      End If


      Dim everyColod_Name As String = sender_mnu.Text
      Dim Flag_TypeMaterial As Integer = 0

      Dim group_Material As String = sender_mnu.Text


      ' The insert branch sorts with SortOrderDraw over indices 0 to Count-1 and skips the sort
      ' for lists of zero or one item.
      If group_Material = NameMenu_Colod_INS Then
         Call Me.psm_comm_colodec_copy_insert(Colodec, FindRight)
         If Colodec.Materials.Count > 1 Then psm_colodec_konstructor.SortOrderDraw(Colodec.Materials, 0, Colodec.Materials.Count - 1)
      Else
         If (Not sender_mnu.OwnerItem Is Nothing) Then
            Select Case CType(sender_mnu.OwnerItem, System.Windows.Forms.ToolStripMenuItem).Text
               Case NameMenu_Colod_CLR
                  ' When info_Delete.indexElem is not -1, the delete is only recorded in
                  ' info_Delete with post=True and done later; otherwise the elements named by the
                  ' Tag are deleted at once.
                  If info_Delete.indexElem <> -1 Then
                     info_Delete.post = True
                     info_Delete.col = Colodec
                     info_Delete.dataDel = sender_mnu.Tag.ToString
                     info_Delete.asRight = FindRight
                  Else
                     Call Me.psm_comm_colodec_delete_elems(Colodec, sender_mnu.Tag.ToString, FindRight)
                  End If

                  Exit Sub

               Case NameMenu_Colod_CPY
                  Call Me.psm_comm_colodec_copy_elems(Colodec, sender_mnu.Tag.ToString, FindRight)
                  Exit Sub

               ' The parent caption sets a type code that later serves as the Forma value for
               ' counting and as the key list for SpecDelete.
               Case NameMenu_Colod_Dno
                  Flag_TypeMaterial = 1
               Case NameMenu_Plit_Opor
                  Flag_TypeMaterial = 3
               Case NameMenu_Plit_Lest
                  Flag_TypeMaterial = 7
               Case NameMenu_Colod_Typ
                  Flag_TypeMaterial = 8
               Case NameMenu_Solut_Typ
                  Flag_TypeMaterial = 10
               Case NameMenu_Colod_Lot
                  Flag_TypeMaterial = 11

            End Select

            ' Checks on the grandparent and on the item's own text run in sequence, so later ones
            ' override earlier ones. With grandparent NameMenu_Luk_resht and item
            ' NameMenu_Sdvig_kry, the code is set to 4 and then to 5.
            If (Not sender_mnu.OwnerItem.OwnerItem Is Nothing) Then

               Select Case CType(sender_mnu.OwnerItem.OwnerItem, System.Windows.Forms.ToolStripMenuItem).Text
                  Case NameMenu_Colod_Typ
                     Flag_TypeMaterial = 8
                  Case NameMenu_Solut_Typ
                     Flag_TypeMaterial = 10
                  Case NameMenu_Cover_COL
                     Flag_TypeMaterial = 2
               End Select

               If sender_mnu.Text = NameMenu_Sdvig_kry Then
                  Flag_TypeMaterial = 4
               End If

               If sender_mnu.Text = NameMenu_rect_resh Then
                  Flag_TypeMaterial = 2
               End If

               Select Case CType(sender_mnu.OwnerItem.OwnerItem, System.Windows.Forms.ToolStripMenuItem).Text
                  Case NameMenu_Luk_resht
                     Flag_TypeMaterial = 5
                  Case NameMenu_Kolco_Gor
                     Flag_TypeMaterial = 9

               End Select

               ' Unless the grandparent is one of these four captions, the name gets the parent
               ' caption as a prefix: parent "A" and item "B" give "A-B".
               Dim flagNotMakeText As Boolean = CType(sender_mnu.OwnerItem.OwnerItem, System.Windows.Forms.ToolStripMenuItem).Text = NameMenu_Cover_COL _
                                                Or CType(sender_mnu.OwnerItem.OwnerItem, System.Windows.Forms.ToolStripMenuItem).Text = NameMenu_Cover_GAZ _
                                                Or CType(sender_mnu.OwnerItem.OwnerItem, System.Windows.Forms.ToolStripMenuItem).Text = NameMenu_Luk_resht _
                                                Or CType(sender_mnu.OwnerItem.OwnerItem, System.Windows.Forms.ToolStripMenuItem).Text = NameMenu_Colod_Typ

               If Not flagNotMakeText Then
                  everyColod_Name = CType(sender_mnu.OwnerItem, System.Windows.Forms.ToolStripMenuItem).Text & "-" & everyColod_Name
               End If

            End If


         Else

            ' A top-level item with no owner gets a code only when it is NameMenu_Colod_PES; any
            ' other top-level item keeps code 0.
            If sender_mnu.Text = NameMenu_Colod_PES Then
               group_Material = sender_mnu.Text
               Flag_TypeMaterial = 12
            End If


         End If


         ' Code 10 goes to the else branch below, where the Tag holds a ready set of materials
         ' instead of a size string.
         If Flag_TypeMaterial <> 10 Then

            ' A name containing the substring КЦД forces code 6, whatever code was chosen before.
            If psm_atm.psm_sys.Str_FindSubStr(everyColod_Name, "КЦД", True, 0) Then
               Flag_TypeMaterial = 6
            End If

            Dim everyColod_pt As New Point(0, 0)
            Dim prim = ""

            ' For code 11 the Tag "a;b;c" gives point (a*10, 0) and prim "b;c". Other codes read
            ' "a;b" as (a*10, b*10), so "1.5;2" gives (15, 20). Parse errors are swallowed. With
            ' only two fields, the point is already set when arr(2) fails, so prim stays empty.
            If Flag_TypeMaterial = 11 Then

               Dim arr() As String

               Try
                  arr = sender_mnu.Tag.ToString.Split(";"c)
                  everyColod_pt = New Point(CDbl(arr(0)) * 10, 0)
                  prim = String.Concat(arr(1), ";", arr(2))
               Catch ex As Exception
               End Try
            ElseIf Flag_TypeMaterial <> -1 Then

               Dim arr() As String
               Try
                  arr = sender_mnu.Tag.ToString.Split(";"c)
                  everyColod_pt = New Point(CDbl(arr(0)) * 10, CDbl(arr(1)) * 10)
               Catch ex As Exception
               End Try

            End If

            ' The list is created before anything counts or deletes in it.
            If Colodec.Materials Is Nothing Then Colodec.Materials = New List(Of Colodec_Izdelie)

            ' For codes 0, 2 and 4, cTrItr counts existing items whose Forma is 0, 2 or 4. With
            ' two such items, a new code-4 item gets iTr 2.
            Dim cTrItr As Integer = 0
            Dim flTr As Boolean = Flag_TypeMaterial = 0 _
                                  Or Flag_TypeMaterial = 2 _
                                  Or Flag_TypeMaterial = 4

            If flTr Then
               For Each cTr As Colodec_Izdelie In Colodec.Materials
                  If cTr.Forma = 0 Or cTr.Forma = 2 Or cTr.Forma = 4 Then
                     cTrItr += 1
                  End If
               Next
            End If

            ' For code 9, only existing items with Forma 9 are counted.
            Dim ColItr As Integer = 0
            If Flag_TypeMaterial = 9 Then
               For Each cTr As Colodec_Izdelie In Colodec.Materials
                  If cTr.Forma = Flag_TypeMaterial Then
                     ColItr += 1
                  End If
               Next
            End If

            ' The codes map to distinct sender values, and any code not listed, including 12, gets
            ' 0.
            Dim Flag_TypeSender As Integer = 0

            If Flag_TypeMaterial = 12 Then Flag_TypeSender = 0
            If Flag_TypeMaterial = 1 Then Flag_TypeSender = 1
            If Flag_TypeMaterial = 11 Then Flag_TypeSender = 2
            If flTr Then Flag_TypeSender = 3
            If Flag_TypeMaterial = 9 Then Flag_TypeSender = 4
            If Flag_TypeMaterial = 3 Then Flag_TypeSender = 5
            If Flag_TypeMaterial = 5 Then Flag_TypeSender = 6


            Dim iTr As Integer = 1
            ' iTr takes ColItr for code 9 and cTrItr otherwise; cTrItr stays 0 unless flTr is set.
            iTr = CInt(IIf(Flag_TypeMaterial = 9, ColItr, cTrItr))


            ' The loop stops at the first Forma 1 item, and failing that keeps the width of the
            ' last Forma 11 item. A Gabarit.X of 1000 places the new item at (1200, 70); with
            ' neither form present it goes to (200, 70).
            If Flag_TypeMaterial = 12 Then
               Dim wBeg As Integer = 0

               For Each cTr As Colodec_Izdelie In Colodec.Materials
                  If cTr.Forma = 1 Then
                     wBeg = cTr.Gabarit.X
                     Exit For
                  ElseIf cTr.Forma = 11 Then
                     wBeg = cTr.Gabarit.X
                  End If

               Next


               everyColod_pt = New Point(wBeg + 200, 70)

            End If

            Dim msr_Col = New Colodec_Izdelie(Flag_TypeMaterial, everyColod_Name, everyColod_pt, Flag_TypeSender, iTr, group_Material, prim)


            ' SpecDelete is called with the new code before the add, so it sees only the old
            ' items.
            Dim flag_Rect_Lot_Luk As Boolean = Flag_TypeMaterial = 1 _
                                               Or Flag_TypeMaterial = 5 _
                                               Or Flag_TypeMaterial = 3 _
                                               Or Flag_TypeMaterial = 12 _
                                               Or Flag_TypeMaterial = 11

            If flag_Rect_Lot_Luk Then psm_colodec_konstructor.SpecDelete(Colodec.Materials, New Integer() {Flag_TypeMaterial})

            Dim flag_OpenMurk_KC_Col As Boolean = Flag_TypeMaterial = 1 _
                                                  Or Flag_TypeMaterial = 6 _
                                                  Or Flag_TypeMaterial = 8

            If flag_OpenMurk_KC_Col Then
               ' Codes 8 and 6 each pass the other's code along with 0, 1, 11, 2 and 4, while code
               ' 1 passes 6, 8 and 11.
               If Flag_TypeMaterial = 8 Then psm_colodec_konstructor.SpecDelete(Colodec.Materials, New Integer() {0, 1, 6, 11, 2, 4})
               If Flag_TypeMaterial = 6 Then psm_colodec_konstructor.SpecDelete(Colodec.Materials, New Integer() {0, 1, 8, 11, 2, 4})
               If Flag_TypeMaterial = 1 Then psm_colodec_konstructor.SpecDelete(Colodec.Materials, New Integer() {6, 8, 11})
            End If
            Dim flg_setTagSize As Boolean = Flag_TypeMaterial = 0 _
                                            Or Flag_TypeMaterial = 6 _
                                            Or Flag_TypeMaterial = 8

            ' For codes 0, 6 and 8, the well diameter cDia is taken from the new item's width.
            If flg_setTagSize Then Colodec.cDia = msr_Col.Gabarit.X

            Colodec.Materials.Add(msr_Col)


            ' Sorting comes before the automatic selection and the save, so both work on the
            ' ordered list.
            If Colodec.Materials.Count > 1 Then psm_colodec_konstructor.SortOrderDraw(Colodec.Materials, 0, Colodec.Materials.Count - 1)

            psm_colodec_konstructor.COLODEC_GORLOVINA_AUTO_PODBORKA(psm_Global.psm_Vars.ActiveTrassa,
                                                                    active_Truba,
                                                                    FindRight,
                                                                    ds_Dno,
                                                                    "")

            psm_Global.psm_Vars.ActiveTrassa.SaveLocal_Data_Segments(True, True)
         Else

            Dim tagSolution As Object = sender_mnu.Tag

            ' A Nothing Tag does nothing at all, so neither the selection nor the save runs.
            If (Not tagSolution Is Nothing) Then
               CopyMaterials(tagSolution, Colodec)

               psm_colodec_konstructor.COLODEC_GORLOVINA_AUTO_PODBORKA(psm_Global.psm_Vars.ActiveTrassa,
                                                                       active_Truba,
                                                                       FindRight,
                                                                       ds_Dno,
                                                                       "")

               psm_Global.psm_Vars.ActiveTrassa.SaveLocal_Data_Segments(True, True)
            End If

         End If

      End If

   End Sub

#End Region

#End Region

   ''' <summary>
   ''' Exact strings map to cat_cols indices 0, 1 or 2, and two strings share index 1. Any other
   ''' string returns Nothing, so callers must check the result.
   ''' </summary>
   Private Function Get_Grupe_Cols(ByVal TypeComm As String) As List(Of psm_Colodec)

      Dim findCallog As ColodCatalog = Nothing

      If TypeComm = "Водопровод" Then
         findCallog = psm_Vars.cat_cols(0)
      End If

      If TypeComm = "Дождевая канализация" Or
         TypeComm = "Дренаж" Then
         findCallog = psm_Vars.cat_cols(1)
      End If

      If TypeComm = "Бытовая канализация" Then
         findCallog = psm_Vars.cat_cols(2)
      End If

      If findCallog Is Nothing Then Return Nothing

      Return findCallog.Colods

   End Function

End Class
