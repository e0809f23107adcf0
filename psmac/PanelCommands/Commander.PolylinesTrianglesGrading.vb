' Commands that convert and classify 2D drawing geometry, plus a helper that places rotated text
' beside a segment. Line objects become 2D polylines, and arc segments of lightweight polylines
' are replaced by straight runs. Triangles are reduced to one interior point each, which is tested
' against boundary polylines to delete them or move them to another layer. The
' vertical-distribution command assigns planning polylines to the asphalt or error layers,
' depending on which of three selected boundary sets they cross. Every command reads entities
' through acad_function_net by ObjectId and then changes them by handle string.
Imports obmevel.psm_knl
Imports obmevel.psm_knl.psm_Kernel
Imports obmevel.psm_knl.psm_User
Imports obmevel.psm_knl.psm_User.functions
Imports obmevel.psm_intf.psm_controller
Imports obmevel.psm_intf.psm_view
Imports obmevel.psm_intf
Imports obmevel.psm_dc.psm_Dict
Imports obmevel.psm_atm
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.Runtime
Imports Autodesk.AutoCAD.ApplicationServices
Imports Autodesk.AutoCAD.Geometry, Point3d = Autodesk.AutoCAD.Geometry.Point3d
Imports System.Runtime.InteropServices


Imports Autodesk.AutoCAD.EditorInput

Imports obmevel.psm_knl.common_function
Imports Autodesk.AutoCAD.Colors
Imports System.Math
Imports System.Collections.Generic


Namespace PanelCommands
Partial Public Class Commander
  ''' <summary>
  ''' Extra distance, beyond half the text height, by which set_textDia pushes its text off the
  ''' segment. It is shared, so one value applies to every call.
  ''' </summary>
  Public Shared vert_Otstup As Double

  Public Sub set_textDia(p1 As piket, p2 As piket, color As Integer, s As String)
    Dim zz = psm_User.functions.MakeLine(New psm_Kernel.piket(p1.x, p1.y), New psm_Kernel.piket(p2.x, p2.y))

    Dim length_, width_ As Double

    length_ = Abs(p2.x - p1.x)
    width_ = Abs(p2.y - p1.y)
    ' The minimum coordinate plus half the absolute span gives the segment midpoint, whatever the
    ' direction from p1 to p2.
    Dim pCent As New piket(Min(p1.x, p2.x) + length_ / 2, Min(p1.y, p2.y) + width_ / 2)

    ' The angle is measured from p1 to p2, so swapping the points turns the text by 180 degrees
    ' and moves it to the other side.
    Dim ang = Atan2(p2.y - p1.y, p2.x - p1.x)
    Dim varRotation = ang * 180 / PI

    Dim h As Double = 2
    ' With a text height of 2, the text centre sits 1 + vert_Otstup from the segment, along the
    ' normal 90 degrees counter-clockwise. For p1=(0,0), p2=(10,0) and vert_Otstup=0: centre
    ' (5,0), ang=0, pp=(5,1), rotation 0. For p2=(0,10), pp=(-1,5) and the rotation is 90.
    Dim r = (h) / 2 + vert_Otstup
    Dim pp As New piket(pCent.x + r * Cos(ang + PI / 2), pCent.y + r * Sin(ang + PI / 2))
    Dim ll = "_PSM_DIAMETR"

    ' Text is centred both horizontally and vertically on pp on layer _PSM_DIAMETR, so the
    ' rotation below keeps it centred on the offset point.
    Dim id1 = acad_function_net.acadnet_add_text(pp, s, h, 0, ll, TextHorizontalMode.TextCenter, TextVerticalMode.TextVerticalMid, color)


    Dim pr As Entity
    Dim ss = ""
    ' The new text is fetched back by id so it can be rotated by handle. If the lookup returns
    ' Nothing, the text stays unrotated.
    pr = acad_function_net.acadnet_Primitive_GetByID(id1, Nothing, ss, Nothing)

    If Not pr Is Nothing Then
      acad_function_net.acadnet_Primitive_Rotate(pr.Handle.ToString, varRotation, Nothing)
    End If
  End Sub
  ''' <summary>
  ''' Turns each extents box into a two-point piket running from its min corner to its max corner.
  ''' The overlap decision is left to IntersectRect on those two objects.
  ''' </summary>
  Public Function acadnet_recovery_2d(ext1 As Extents2d, ext2 As Extents2d) As Boolean

    Dim pl1 = psm_User.functions.MakeLine(New piket(ext1.MinPoint.X, ext1.MinPoint.Y), New piket(ext1.MaxPoint.X, ext1.MaxPoint.Y))
    Dim pl2 = psm_User.functions.MakeLine(New piket(ext2.MinPoint.X, ext2.MinPoint.Y), New piket(ext2.MaxPoint.X, ext2.MaxPoint.Y))

    Return pl1.IntersectRect(pl2)
  End Function


  ''' <summary>
  ''' Replaces nothing and deletes nothing: each selected LINE gets a new two-vertex 2D polyline on
  ''' the same layer and with the same colour index.
  ''' </summary>
  <CommandMethod("PSM_LINE_TO_PL")>
  Public Sub COMM_LINE_TO_PL()

    Dim cslines As SelectionSet
    cslines = acadnet_getSelectUserSet("Укажите отрезок", "LINE", "*", "")
    If Not cslines Is Nothing Then
      For Each sobj As HostMgd.EditorInput.SelectedObject In cslines
        Dim id = sobj.ObjectId
        Dim l As Line = acad_function_net.acadnet_Primitive_GetByID(id, Nothing, "", Nothing)
        If Not l Is Nothing Then
          Dim pl = psm_User.functions.MakeLine(New piket(l.StartPoint.X, l.StartPoint.Y), New piket(l.EndPoint.X, l.EndPoint.Y))
          ' The elevation comes from the start point only, so a sloped line gives a flat polyline
          ' at its start Z.
          acad_function_net.acadnet_Primitive_Set_Elevation(acad_function_net.acadnet_add_polyLine2d(pl, False, False, "", l.Layer, l.ColorIndex, 1, 0, 0), l.StartPoint.Z, Nothing)

        End If
      Next
    End If


  End Sub

  ''' <summary>
  ''' Builds a straight-segment copy of each selected lightweight polyline, with arcs approximated
  ''' by points spaced by the user's interval. The copy goes on layer _PMS_PILYLINE with colour 7.
  ''' </summary>
  <CommandMethod("PSM_PL_TO_PLLN")>
  Public Sub COMM_PL_TO_PLLN()
    Dim csplines As SelectionSet
    Dim interv As Double
    csplines = acadnet_getSelectUserSet("Укажите полилинию", "LWPOLYLINE", "*", "")
    interv = acadnet_getDistance("Укажите интервал спрямления дуговых сегментов")
    ' A zero, negative or cancelled distance falls back to 1 drawing unit.
    If interv <= 0 Then interv = 1
    If Not csplines Is Nothing Then
      For Each sobj As HostMgd.EditorInput.SelectedObject In csplines
        Dim intervTc As Double = interv
        Dim id = sobj.ObjectId
        Dim slct As Polyline = acad_function_net.acadnet_Primitive_GetByID(id, Nothing, "", Nothing)
        ' An interval longer than the whole polyline is cut to a tenth, for example 5 on a
        ' polyline of length 3 becomes 0.5, so arcs still get intermediate points.
        If interv > slct.Length Then intervTc = interv / 10
        If Not slct Is Nothing Then
          Dim hang As Integer = slct.NumberOfVertices
          Dim pnts As New List(Of Point3d)
          For i As Integer = 0 To hang - 1
            ' A non-zero bulge marks vertex i as the start of an arc. The helper appends that
            ' arc's points to pnts in place of the bare vertex.
            If slct.GetBulgeAt(i) <> 0 Then
              acad_function_net.acadnet_Primitive_GetArcPoints_(slct, i, intervTc, pnts, True)
            Else
              pnts.Add(slct.GetPoint3dAt(i))
            End If
          Next
          ' The first collected point creates the piket chain and the rest are appended in order.
          ' Closure flags are passed as False.
          Dim b_poly As psm_Kernel.piket = New piket(pnts(0).X, pnts(0).Y)
          For i As Integer = 1 To pnts.Count - 1
            b_poly.Add(New piket(pnts(i).X, pnts(i).Y))
          Next
          acad_function_net.acadnet_add_polyLine2d(b_poly, False, False, "", "_PMS_PILYLINE", 7, 1, 0, 0)

        End If
      Next
    End If
  End Sub

  ''' <summary>
  ''' Deletes each Face in collDel whose interior point lies outside the contour polyline HCountur,
  ''' then always deletes the contour itself. Faces inside it are kept.
  ''' </summary>
  Public Sub _removeTrg_inContur(HCountur As String, ByRef collDel As ObjectIdCollection, ByRef db As Database)
    Dim coll As New List(Of piket)
    Try
      For Each id As Object In collDel
        Dim idT As ObjectId
        ' A Nothing entry is turned into an empty ObjectId instead of being skipped.
        If id Is Nothing Then idT = New ObjectId Else idT = id
        Dim slct = acad_function_net.acadnet_Primitive_GetByID(idT, Nothing, "", Nothing)

        Dim trgg = CType(slct, Face)

        Dim h1 As Point3d = trgg.GetVertexAt(0)
        Dim h2 As Point3d = trgg.GetVertexAt(1)
        Dim h3 As Point3d = trgg.GetVertexAt(2)

        ' Only the first three vertices are used, so each Face is handled as a triangle and
        ' reduced to the single point GetPntInTrg returns.
        Dim pntOutTrg = GetPntInTrg(New piket(h1.X, h1.Y), New piket(h2.X, h2.Y), New piket(h3.X, h3.Y))

        If Not pntOutTrg Is Nothing Then
          pntOutTrg.ID_trg = slct.Handle.ToString
          ' ID_trg holds the owner's handle and an empty ID means "not marked". Marking copies
          ' ID_trg into ID. An ellipse marker is drawn at every tested point.
          pntOutTrg.ID = ""
          acad_function_net.acadnet_add_Ellipse(pntOutTrg, 0.3, 1, "", 1, "", "0", 0, 0)
          coll.Add(pntOutTrg)

        End If
      Next

      Dim h As Integer
      ' If the contour cannot be loaded, no point gets marked and no face is deleted, but the
      ' contour is still deleted at the end.
      Dim CounturPl = acad_function_net.acad_Primitive_Load_CoordPolyLine2D(HCountur, -1, h, False, False, False, False, True)
      If Not CounturPl Is Nothing Then
        For Each tmp As piket In coll
          If tmp.ID = "" Then


            If Not CounturPl.InPolygon(tmp.x, tmp.y) Then
              tmp.ID = tmp.ID_trg
            End If
          End If
        Next
      End If
      For Each tmp As piket In coll
        ' Each deletion has its own Try, so one failing handle does not stop the rest.
        Try
          If tmp.ID <> "" Then
            acad_function_net.acadnet_Primitive_Delete(tmp.ID)
          End If
        Catch ex As Exception

        End Try
      Next
    Catch ex As Exception
      MsgBox("err = " + ex.Message)
    End Try

    ' Outside the Try, so the contour is removed even after an error message.
    acad_function_net.acadnet_Primitive_Delete(HCountur)
  End Sub

  ''' <summary>
  ''' Moves selected polylines whose first-three-vertex interior point lies inside any selected
  ''' boundary to layer _PSM_DELETE_TREANGS. Nothing is deleted.
  ''' </summary>
  <CommandMethod("PSM_TRG_REMOVE_CONTUR")>
  Public Sub COMM_TRG_REMOVE_CONTUR()
    Dim cslinesEP As SelectionSet
    cslinesEP = acadnet_getSelectUserSet("Укажите границы застройки", "LWPOLYLINE", "*", "")

    If Not cslinesEP Is Nothing Then
      Dim cslinesTDel As SelectionSet
      cslinesTDel = acadnet_getSelectUserSet("Укажите полилинии, которые нужно удалить", "LWPOLYLINE", "*", "")
      If Not cslinesTDel Is Nothing Then
        Dim lst As New List(Of piket)

        For Each sobjTrg As HostMgd.EditorInput.SelectedObject In cslinesTDel
          Dim idTrg = sobjTrg.ObjectId
          Dim slct = acad_function_net.acadnet_Primitive_GetByID(idTrg, Nothing, "", Nothing)
          Dim trgg = CType(slct, Polyline)

          ' Polylines are treated as triangles from their first three vertices, matching
          ' _removeTrg_inContur.
          Dim h1 As Point2d = trgg.GetPoint2dAt(0)
          Dim h2 As Point2d = trgg.GetPoint2dAt(1)
          Dim h3 As Point2d = trgg.GetPoint2dAt(2)

          Dim pntOutTrg = GetPntInTrg(New piket(h1.X, h1.Y), New piket(h2.X, h2.Y), New piket(h3.X, h3.Y))

          If Not pntOutTrg Is Nothing Then
            pntOutTrg.ID_trg = slct.Handle.ToString
            pntOutTrg.ID = ""
            lst.Add(pntOutTrg)
          End If
        Next

        For Each sobjEP As HostMgd.EditorInput.SelectedObject In cslinesEP
          Dim idEP = sobjEP.ObjectId
          Dim slct = acad_function_net.acadnet_Primitive_GetByID(idEP, Nothing, "", Nothing)
          Dim h = slct.Handle
          Dim k As Integer
          Dim polyEP = acad_function_net.acad_Primitive_Load_CoordPolyLine2D(h.ToString, -1, k, False, False, False, False, True)
          If Not polyEP Is Nothing Then
            For p = 0 To lst.Count - 1
              ' A point already marked by an earlier boundary is skipped, so overlapping
              ' boundaries act as a union.
              If lst(p).ID = "" Then
                Dim ff = polyEP.InPolygon(lst(p).x, lst(p).y)
                If polyEP.InPolygon(lst(p).x, lst(p).y) Then
                  lst(p).ID = lst(p).ID_trg
                End If
              End If
            Next
          End If
        Next
        For p = 0 To lst.Count - 1
          If lst(p).ID <> "" Then
            acad_function_net.acadnet_primitive_SetLayer(lst(p).ID, "_PSM_DELETE_TREANGS")
          End If
        Next
      End If
    End If

  End Sub

  ''' <summary>
  ''' Puts each selected vertical-planning polyline into a category by whether it crosses the
  ''' asphalt, lawn and road-axis selections. Lines already on _BIM_ASFALT are left untouched.
  ''' </summary>
  <CommandMethod("PSM_BIM_VERT_DISTRIB")>
  Public Sub COMM_VERT_DISTRIB()

    Dim cslinesEP As SelectionSet
    cslinesEP = acadnet_getSelectUserSet("Укажите объект 2D-полилинии (граница по газону)", "LWPOLYLINE", "*", "")

    If Not cslinesEP Is Nothing Then
      Dim cslinesAs As SelectionSet
      cslinesAs = acadnet_getSelectUserSet("Укажите объект 2D-полилинии (граница по асфальту)", "LWPOLYLINE", "*", "")
      If Not cslinesAs Is Nothing Then

        Dim cslinesOs As SelectionSet
        cslinesOs = acadnet_getSelectUserSet("Укажите объект 2D-полилинии (линия оси дороги)", "LWPOLYLINE", "*", "")
        If Not cslinesOs Is Nothing Then
          Dim cslinesVP As SelectionSet
          cslinesVP = acadnet_getSelectUserSet("Укажите объект 2D-полилинии (линия вертикальной планировки)", "LWPOLYLINE", "*", "")

          If Not cslinesVP Is Nothing Then

            ' The start time is shown next to the finish time in the closing message box.
            Dim d = Now
            For Each sobjEP As HostMgd.EditorInput.SelectedObject In cslinesVP
              Dim idEP = sobjEP.ObjectId

              Dim slct = acad_function_net.acadnet_Primitive_GetByID(idEP, Nothing, "", Nothing)
              If Not slct Is Nothing Then
                Dim pl As Polyline = slct
                If pl.Layer <> "_BIM_ASFALT" Then
                  Dim crA As Boolean = False
                  ' co counts how many of the two boundary sets are crossed. Each loop exits on
                  ' its first hit, so co is 0, 1 or 2, and crA records an asphalt hit.
                  Dim co As Integer = 0
                  For Each sobjA As HostMgd.EditorInput.SelectedObject In cslinesAs
                    Dim idA = sobjA.ObjectId
                    Dim sl1 = acad_function_net.acadnet_Primitive_GetByID(idA, Nothing, "", Nothing)
                    Dim plA As Polyline = sl1
                    Dim kkA = acad_function_net.acadnet_primitive_Cross(pl, plA)
                    If kkA.Count > 0 Then
                      co = co + 1
                      crA = True
                      Exit For
                    End If
                  Next

                  For Each sobjG As HostMgd.EditorInput.SelectedObject In cslinesEP
                    Dim idG = sobjG.ObjectId
                    Dim slG = acad_function_net.acadnet_Primitive_GetByID(idG, Nothing, "", Nothing)
                    Dim plG As Polyline = slG
                    Dim kkG = acad_function_net.acadnet_primitive_Cross(pl, plG)
                    If kkG.Count > 0 Then
                      co = co + 1
                      Exit For
                    End If
                  Next
                  ' Any crossing with a road-axis polyline sends the line to _BIM_ASFALT at once.
                  ' A later branch can still override this.
                  Dim ktOs As Integer = 0
                  For Each sobjOs As HostMgd.EditorInput.SelectedObject In cslinesOs
                    Dim idOs = sobjOs.ObjectId
                    Dim sl2 = acad_function_net.acadnet_Primitive_GetByID(idOs, Nothing, "", Nothing)
                    Dim plOs As Polyline = sl2
                    Dim kkOs = acad_function_net.acadnet_primitive_Cross(pl, plOs)
                    If kkOs.Count > 0 Then
                      ktOs = 1
                      Exit For
                    End If
                  Next
                  If ktOs > 0 Then acad_function_net.acadnet_primitive_SetLayer(pl.Handle.ToString, "_BIM_ASFALT")

                  ' Crossing both asphalt and lawn is flagged as an error: colour 1 and layer
                  ' _метки_ошибок_vert. This replaces an axis-based _BIM_ASFALT assignment made
                  ' just above.
                  If co = 2 Then
                    acad_function_net.acadnet_Primitive_SetColor(pl.Handle.ToString, 1, Nothing, Nothing)
                    acad_function_net.acadnet_primitive_SetLayer(pl.Handle.ToString, "_метки_ошибок_vert")
                  Else
                    ' Asphalt-only crossings go to _BIM_ASFALT. Lawn-only lines, and lines
                    ' crossing neither, keep their layer unless the axis rule already moved them.
                    If crA Then
                      acad_function_net.acadnet_primitive_SetLayer(pl.Handle.ToString, "_BIM_ASFALT")
                    End If
                  End If
                End If
              End If
            Next
            MsgBox(d.ToString + vbCr + Now.ToString)
          End If
        End If
      End If
    End If

  End Sub
End Class
End Namespace
