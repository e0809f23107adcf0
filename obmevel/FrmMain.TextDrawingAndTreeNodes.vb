' Draws text labels onto a Graphics surface in plan, section or unscaled coordinates, and handles
' several main-form actions: reloading data, building the triangle model, tree node captions and
' icons, selection reset and control colours. _DrawText_ maps a model point to pixels using the
' chosen centre and scale. It then either draws the text directly, hands rotated text to
' _DrawAngledText_, or splits the text on "^" and draws alternate parts in an index font.
' _DrawAngledText_ rotates by changing the Graphics transform and resets it afterwards, or appends
' a rotated outline to a GraphicsPath. Both toolbar handlers switch TIMER_SET off before their
' command and back on after it.
Imports System.Math
Imports obmevel.psm_knl.psm_Kernel
Imports obmevel.psm_knl.psm_file_system
Imports obmevel.psm_knl.psm_consts_global
Imports obmevel.psm_knl.psm_function_system
Imports obmevel.psm_knl.psm_acad_Global
Imports obmevel.psm_db_system
Imports obmevel.psm_knl.psm_Global.psm_Vars
Imports obmevel.psm_atm.lib_1_application
Imports System.Runtime.InteropServices
Imports System.Drawing.Drawing2D

Partial Public Class FrmMain
   Inherits Form

   ''' <summary>
   ''' Places a text label at a model point. The point is scaled and offset to pixels, and the text
   ''' is centred there unless Left or CanIndex changes the anchor. tSize returns the measured size
   ''' and retWithTxt returns the width used. Any exception is swallowed, so nothing is drawn on
   ''' failure.
   ''' </summary>
   Public Sub _DrawText_(ByVal Cpnt As piket, ByVal text_VAl As String,
                         ByVal _color As Integer, ByRef g As Graphics, ByVal F As Font,
                         ByVal angel As Single, Optional ByVal align As Integer = 0,
                         Optional ByVal forplan As Boolean = False, Optional ByVal Left As Boolean = False,
                         Optional ByVal fillRect As Boolean = False, Optional ByRef retWithTxt As Single = 0,
                         Optional ByRef tSize As piket = Nothing, Optional ByVal forsec As Boolean = False, Optional ByVal DisposeFont As Boolean = False, _
                         Optional ByRef aPath As System.Drawing.Drawing2D.GraphicsPath = Nothing, _
                         Optional ByVal CanIndex As Boolean = False, _
                         Optional ByRef Fnt_Index As Font = Nothing,
                         Optional ByVal withOutoMasCoord As Boolean = False)

       Try
           ' Plan drawing uses PntCentrP and mp, and every other drawing uses PntCentr and
           ' mas_Global. forsec then overrides both with the section centre and scale.
           Dim pntC As Point = IIf(forplan, PntCentrP, PntCentr)
           Dim mScale As Double = IIf(forplan, mp, mas_Global)

           If forsec Then
               mScale = mSec
               pntC = PntCentrSec
           End If

           Dim px As Single, py As Single, pm1 As Integer = 1

           ' Unscaled mode puts the origin at 0,0 with scale 1 and pm1 = -1, so model y is added
           ' rather than subtracted and is not flipped.
           If withOutoMasCoord Then
               pntC.X = 0
               pntC.Y = 0
               mScale = 1
               pm1 = -1
           End If

           Dim tSize1 As SizeF = g.MeasureString(text_VAl, F)
           tSize = New piket(tSize1.Width, tSize1.Height)
           Dim tSize_ As New piket(tSize1.Width, tSize1.Height)
           ' For unrotated Left text the half-width offset in the unrotated g.DrawString calls
           ' below becomes 0, so the text starts at px. The doubled height lifts it one full text
           ' height above py, and retWithTxt returns 0.
           If Left And angel = 0 Then
               tSize1.Width = 0
               tSize1.Height = 2 * tSize1.Height
           End If


           ' Screen y grows downward, so model y is subtracted. For example, with pntC = (400,
           ' 300), scale 2 and Cpnt = (10, 5), px = 420 and py = 290.
           px = pntC.X + Cpnt.x * CSng(mScale)
           py = pntC.Y - pm1 * Cpnt.y * CSng(mScale)


           Dim sBrush = New SolidBrush(acad_convert_color(_color))

           ' Rotated Left text moves up by half its unmodified width, so the rotated text starts
           ' at the point rather than being centred on it.
           If angel <> 0 And Left Then
               py -= tSize1.Width / 2
           End If

           retWithTxt = tSize1.Width

           If True Then
               If CanIndex Then
                   '2^3
                   Dim parts As String() = text_VAl.Split("^")
                   Dim rfont As Font
                   Dim px_, py_ As Single
                   px_ = pntC.X + Cpnt.x * CSng(mScale)
                   py_ = pntC.Y - pm1 * Cpnt.y * CSng(mScale)
                   If angel = 0 Then

                       Try
                           For a = 0 To parts.Length - 1

                               rfont = F
                               If (a Mod 2) <> 0 Then rfont = Fnt_Index


                               Dim sz = g.MeasureString(parts(a), rfont)
                               ' After the loop, tSize holds only the last part's size.
                               tSize = New piket(sz.Width, sz.Height)
                               g.DrawString(parts(a), rfont, sBrush, px_, py_)
                               ' Parts are placed left to right from px_, py_ as their top-left
                               ' corner, not centred as in the unrotated g.DrawString calls below.
                               px_ += sz.Width

                           Next
                       Catch ex As Exception

                       End Try
                   Else
                       Try
                           For a = 0 To parts.Length - 1

                               rfont = F
                               Dim angel1 As Double = 0
                               ' Rotated index text always turns 90 degrees, whatever angel is.
                               ' Align 1 puts each part's top-left corner at the point.
                               ' Subtracting each part's width (trct.x) stacks the parts upward.
                               angel1 = 90
                               If (a Mod 2) <> 0 Then
                                   rfont = Fnt_Index
                               End If
                               Dim sz = g.MeasureString(parts(a), rfont)
                               Dim trct As piket = Nothing
                               _DrawAngledText_(g, rfont, sBrush, parts(a), px_, py_, angel1, False, Color.LightBlue, 200, trct, Nothing, 1)
                               py_ -= trct.x
                           Next
                       Catch ex As Exception

                       End Try



                   End If
               ElseIf aPath Is Nothing Then

                   If angel <> 0 Then
                       ' angel is in radians and is converted to degrees here, so PI / 2 becomes
                       ' 90. tSize receives the measured size back through rFill.
                       _DrawAngledText_(g, F, sBrush, text_VAl, px, py, angel * 180 / PI, False, Color.LightBlue, 200, tSize, Nothing)
                   Else
                       g.DrawString(text_VAl, F, sBrush, px - tSize1.Width / 2, py - tSize1.Height / 2)
                   End If

               Else

                   If angel <> 0 Then
                       _DrawAngledText_(g, F, sBrush, text_VAl, px, py, angel * 180 / PI, False, Color.LightBlue, 200, tSize, aPath)
                   Else
                       ' Unrotated text is drawn directly and centred, even when a path is
                       ' supplied.
                       g.DrawString(text_VAl, F, sBrush, px - tSize1.Width / 2, py - tSize1.Height / 2)
                   End If

               End If
           End If

           sBrush.Dispose()

       Catch ex As Exception

       End Try
   End Sub

   ''' <summary>
   ''' Draws txt rotated by angle degrees about (x, y), or adds its outline to aPath. rFill is set
   ''' only when drawing, not when building a path.
   ''' </summary>
   Private Sub _DrawAngledText_(ByVal gr As Graphics, ByVal _font As Font, ByVal _brush As Brush, _
                               ByVal txt As String, ByVal x As Single, ByVal y As Single, _
                               ByVal angle As Single, _
                               ByVal asfill As Boolean, ByVal colFill As Color, ByVal mfill As Integer, _
                               ByRef rFill As piket, ByRef aPath As GraphicsPath, _
                               Optional ByVal Align As Integer = 0)

       ' Translate to the text point.
       Dim sz As SizeF = gr.MeasureString(txt, _font)
       ' Translating first and then rotating makes the rotation pivot on (x, y). Because screen y
       ' points down, the negated angle turns the text counter-clockwise as seen on screen.
       gr.TranslateTransform(x, y)
       ' Rotate.
       gr.RotateTransform(-angle)

       ' Draw the text.
       If Not aPath Is Nothing Then
           Dim fontFamily As New FontFamily(DEFAULT_FONT_NAME)
           Dim stringFormat = New StringFormat
           ' The path does not use the Graphics transform, so the string is added to a separate
           ' path that is rotated about (x, y). rFill keeps its value from the caller.
           Dim txtPath As New GraphicsPath
           Dim txtMatrix As New Matrix
           txtMatrix.Translate(x, y)
           txtMatrix.Rotate(-angle)
           ' GetHeight gives the line spacing in pixels, and scaling it by EmHeight / LineSpacing
           ' turns it into the em size that AddString expects. For example, a height of 20 with em
           ' 1000 and line spacing 1250 gives 16. The metrics come from _font's family, while the
           ' outline uses DEFAULT_FONT_NAME.
           txtPath.AddString(txt, fontFamily, _
           CInt(_font.Style), _
           _font.GetHeight(gr) * _font.FontFamily.GetEmHeight(_font.Style) / _font.FontFamily.GetLineSpacing(_font.Style), _
           New System.Drawing.PointF(0, 0), _
           stringFormat)
           txtPath.Transform(txtMatrix)
           ' Passing False keeps the text outline as separate figures, not joined to the path's
           ' last figure.
           aPath.AddPath(txtPath, False)
           txtMatrix.Dispose()
           txtPath.Dispose()
           stringFormat.Dispose()
           fontFamily.Dispose()
       Else

           If Align <> 0 Then
               ' A nonzero Align puts the text's top-left corner at the rotated origin; otherwise
               ' the text is centred on it.
               gr.DrawString(txt, _font, _brush, 0, 0)

           Else

               gr.DrawString(txt, _font, _brush, -sz.Width / 2, -sz.Height / 2)

           End If
           rFill = New piket(sz.Width, sz.Height)
       End If
       ' This resets to identity, so any transform the caller had set on gr is discarded as well.
       gr.ResetTransform()


   End Sub

   Private Sub ToolStripButton6_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles commLoadFromAcad.Click, ToolStripSplitButton1.ButtonClick

       ' The timer is off for the whole reload. Because reload errors are caught and reported, it
       ' is always switched back on below.
       TIMER_SET(False)

       ResetCountTest()
       ObjAcCmd.COMM_STATISTIC_ADD(STAT_RELOAD_ALL)

       Try

           ' A failed reload is shown through Err_load_All, and the list and category refresh
           ' still run afterwards.
           ObjAcCmd.COMM_RELOAD_ALL_DATA(False, FromExeLoad)
       Catch ex As Exception
           Err_load_All("Ошибка 38:" + vbNewLine + ex.Message)
       End Try

       Forms_SetLatsItems()
       ' If the "Исходные данные" category is current, it is selected again so that it shows the
       ' reloaded data.
       If CAT_CURR = "Исходные данные" Then
           CAT_SELECT(CStr(Cat_loaders.Tag), True)
       End If

       Cat_loaders.Checked = True

       TIMER_SET(True)

   End Sub

   ''' <summary>
   ''' Maps a tree key to its bitmap file name, and some keys share a bitmap. Any unlisted key gets
   ''' "del_obj.bmp".
   ''' </summary>
   Public Function SelectImageByKeyTree(ByVal KeyTree As String) As String
       Dim ImgNam As String = "del_obj.bmp"
       If KeyTree = "EX_COMMS" Then
           Return "Ex_comms.bmp"
       End If

       If KeyTree = "SEC_KEY" Then
           Return "sec.bmp"
       End If

       If KeyTree = "SEC_KEY_REMOTE" Then
           Return "sec.bmp"
       End If

       If KeyTree = "POV" Then
           Return "pov.bmp"
       End If

       If KeyTree = "PIK_GEO" Then
           Return "pikets.bmp"
       End If

       If KeyTree = "EX_PIKET" Then
           Return "pikets.bmp"
       End If

       If KeyTree = "RED_PIKET" Then
           Return "Redpikets.bmp"
       End If

       If KeyTree = "SHAPKY_KEY" Then
           Return "shaps.bmp"
       End If

       If KeyTree = "PR_TRS" Then
           Return "trs.bmp"
       End If

       If KeyTree = "SYS_SETTINGS" Then
           Return "sett.bmp"
       End If

       If KeyTree = "EX_TREANGS" Then
           Return "trgs_m.bmp"
       End If

       If KeyTree = "RED_TREANGS" Then
           Return "Redtreangs.bmp"
       End If

       If KeyTree = "PLAN_MY" Then
           Return "plans.bmp"
       End If

       If KeyTree = "PLAN_OTHER" Then
           Return "plans.bmp"
       End If

       Return ImgNam
   End Function

   Public Sub EditText_Node(ByVal Key As String, ByVal origtext As String, ByVal count As Integer, Optional ByVal countErr As Integer = -1)
       Try
           Dim nd As TreeNode
           ' Nodes(Key) returns Nothing when no root node has this key, so the root is then
           ' created with the icon for that key.
           nd = TreeData.Nodes(Key)
           If nd Is Nothing Then
               nd = Forms_CreateOrGetRoot(Key, origtext, SelectImageByKeyTree(Key))
           End If
           ' The caption becomes the text followed by the count, as in "Pikets[12]". The default
           ' countErr of -1 leaves out the error count.
           nd.Text = origtext + "[" + count.ToString + "]"
           ' Points counted with errors follow the count: "Pikets[12/3]".
           If countErr >= 0 Then nd.Text = origtext + "[" + count.ToString + "/" + countErr.ToString + "]"
       Catch ex As Exception

       End Try

   End Sub

   Private Sub ToolStripButton7_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles CommMakeTrgMdel_red.Click, CommMakeTrgMdelPoints.Click, CommMakeTrgMdel_blk.Click

       ' Tag 1 sets PointsOnly and Tag 2 sets PointsOnly1, and any other tag leaves both False.
       ' The sender must be a ToolStripButton, or DirectCast throws.
       Dim PointsOnly As Boolean = (DirectCast(sender, ToolStripButton).Tag = 1)
       Dim PointsOnly1 As Boolean = (DirectCast(sender, ToolStripButton).Tag = 2)

       TIMER_SET(False)
       ObjAcCmd.COMM_MAKE_TRG_DELONE(PointsOnly1, True, True, PointsOnly)
       TIMER_SET(True)
   End Sub

   Private Sub ResetActiveAllIndex(ByVal WithSecIndex As Boolean)
       ' -1 means no active item. The trassa index is kept while Profil_Multy_Out is set.
       ActiveShapIndex = -1
       If WithSecIndex Then
           ActiveSecIndex = -1
       End If
       If Not Profil_Multy_Out Then ActiveTrassaIndex = -1
   End Sub

   Private Function IsTreeNode_GroupeSec(ByVal eNode As TreeNode) As Boolean
       Try
           Dim ii As Integer
           With GlobalDB_.GetListGlobalCatalogs(3)
               ' Only even-indexed records are compared. For records "A", "x", "B", "y", only "A"
               ' and "B" match. With no match the function falls through and returns False.
               For ii = 0 To .RecordsCatalog.Count - 1 Step 2
                   If eNode.Text = .RecordsCatalog(ii) Then Return True
               Next
           End With
       Catch ex As Exception
           Return False
       End Try
   End Function

   Private Sub SetControlsColors()
       Dim l As Control() = New Control() { _
           Me.Drw_Blk, Me.Drw_FIO, Me.Drw_Hol, Me.Drw_Mark, Me.Drw_naPov, _
           Me.Drw_Per, Me.Drw_pro, Me.Drw_Red, Me.Drw_Red, Me.Drw_Tabl_profil, _
           Me.L_Spec
       }
       For Each c As Control In l
           ' Each control has its own Try, so one failing control does not stop the others from
           ' being coloured. The fore colour comes from the first pen in Fore_BW_Pen.
           Try
               c.BackColor = psmSettings.foneBackColor
               Dim _col = Fore_BW_Pen(0).Color
               c.ForeColor = _col
           Catch ex As Exception

           End Try
       Next
   End Sub

End Class
