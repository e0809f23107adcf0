' Builds drawing geometry from axis points. Two functions trace a chain of pikets around an axis
' line of a given width, and a third draws a small polyline symbol on a layer. The outline
' functions pass a lone segment straight to a region helper. Otherwise they walk the axis forward
' and then backward, adding one corner per interior vertex on each pass. Each corner is where the
' widened edges of two neighbouring segments cross, or a segment's own edge point when they do not
' cross. The finished chain is also converted into an arrPikets through the ByRef parameter.
Imports Autodesk.AutoCAD.Colors
Imports Autodesk.AutoCAD.Runtime
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.Geometry, Point3d = Autodesk.AutoCAD.Geometry.Point3d
Imports obmevel.milania.milania_Knl
Imports obmevel.psm_knl.psm_Kernel
Imports obmevel.milania.milania_agregatorDC
Imports obmevel.psm_dc.CommonUnitTypes


Partial Public Class acad_function_net
 ''' <summary>
 ''' Returns the outline chain. RetPiks is assigned only when the axis has three or more points. An
 ''' empty list skips both loops and returns the default piket, with RetPiks filled from it.
 ''' </summary>
 Public Shared Function acadnet_CreateImage_RegionW(ByVal W As Double, ByVal axe As List(Of piket), ByRef RetPiks As arrPikets) As piket
  Dim RetPIket As New piket
  ' One point gives no segment, so there is no outline.
  If axe.Count = 1 Then
   Return Nothing
  ElseIf axe.Count = 2 Then
   Dim rezPIket As New piket(axe(0).x, axe(0).y, Nothing, Nothing, Nothing, Nothing, "", False)
   rezPIket.Add(New piket(axe(1).x, axe(1).y, Nothing, Nothing, Nothing, Nothing, "", False))
   Return Get_Region_From_Segment(rezPIket, 0, W)
  Else
   ' Forward pass over each pair of consecutive segments (i→i+1, i+1→i+2). For n points it runs
   ' n-2 times and adds one node per run, plus two end nodes on the last run.
   For i As Integer = 0 To axe.Count - 3
    Dim inRetPIket1 As New piket(axe(i).x, axe(i).y, Nothing, Nothing, Nothing, Nothing, "", False)
    inRetPIket1.Add(New piket(axe(i + 1).x, axe(i + 1).y, Nothing, Nothing, Nothing, Nothing, "", False))
    Dim inRetPIketplus As New piket(axe(i + 1).x, axe(i + 1).y, Nothing, Nothing, Nothing, Nothing, "", False)
    inRetPIketplus.Add(New piket(axe(i + 2).x, axe(i + 2).y, Nothing, Nothing, Nothing, Nothing, "", False))

    ' Offset 0 gives the segment's own edge points, used to start the chain, to close it and as
    ' the fallback corner.
    Dim inRetSeg1 As piket = Get_Region_From_Segment(inRetPIket1, 0, W)
    Dim inRetSeg1Plus As piket = Get_Region_From_Segment(inRetPIketplus, 0, W)

    ' Offset 2*W gives a second edge of each segment, used only to find where neighbouring edges
    ' cross.
    Dim inRetSeg2 As piket = Get_Region_From_Segment(inRetPIket1, 2 * W, W)
    Dim inRetSeg2Plus As piket = Get_Region_From_Segment(inRetPIketplus, 2 * W, W)
    ' The chain's head is seeded once, from the first segment's first edge point.
    If i = 0 Then
     RetPIket = New piket(inRetSeg1.base.x, inRetSeg1.base.y, Nothing, Nothing, Nothing, Nothing, "", False)
    End If
    Dim intersectPiketSide1 As New piket(inRetSeg2.base.x, inRetSeg2.base.y, Nothing, Nothing, Nothing, Nothing, "", False)
    intersectPiketSide1.Add(New piket(inRetSeg2.base.base.x, inRetSeg2.base.base.y, Nothing, Nothing, Nothing, Nothing, "", False))
    Dim intersectPiketSide2 As New piket(inRetSeg2Plus.base.x, inRetSeg2Plus.base.y, Nothing, Nothing, Nothing, Nothing, "", False)
    intersectPiketSide2.Add(New piket(inRetSeg2Plus.base.base.x, inRetSeg2Plus.base.base.y, Nothing, Nothing, Nothing, Nothing, "", False))

    Dim intersectPiket(1) As piket
    ' CrossLine returning 0 means the two lines met, and intersectPiket(0) holds the joint. Any
    ' other result, such as for collinear segments, falls back to the next segment's first edge
    ' point.
    If intersectPiketSide1.CrossLine(intersectPiketSide2, intersectPiketSide2.base, intersectPiket, 0, True) = 0 Then
     RetPIket.Add(intersectPiket(0))
    Else
     RetPIket.Add(inRetSeg1Plus.base)
    End If
    ' On the last forward pair, the remaining two edge points of the final segment are appended.
    ' This turns the chain around at the axis end.
    If i = axe.Count - 3 Then
     RetPIket.Add(inRetSeg1Plus.base.base)
     RetPIket.Add(inRetSeg1Plus.base.base.base)
    End If
   Next

   ' Backward pass from the last point down to index 2. Each segment is rebuilt end to start, so
   ' the helper yields the other side of the axis. For 4 points the chain ends with 1 + 2 + 2 + 2
   ' + 1 = 8 nodes, which is 2n for n ≥ 3.
   For i As Integer = axe.Count - 1 To 2 Step -1
    Dim inRetPIket1 As New piket(axe(i).x, axe(i).y, Nothing, Nothing, Nothing, Nothing, "", False)
    inRetPIket1.Add(New piket(axe(i - 1).x, axe(i - 1).y, Nothing, Nothing, Nothing, Nothing, "", False))
    Dim inRetPIketplus As New piket(axe(i - 1).x, axe(i - 1).y, Nothing, Nothing, Nothing, Nothing, "", False)
    inRetPIketplus.Add(New piket(axe(i - 2).x, axe(i - 2).y, Nothing, Nothing, Nothing, Nothing, "", False))

    Dim inRetSeg1 As piket = Get_Region_From_Segment(inRetPIket1, 0, W)
    Dim inRetSeg1Plus As piket = Get_Region_From_Segment(inRetPIketplus, 0, W)

    Dim inRetSeg2 As piket = Get_Region_From_Segment(inRetPIket1, 2 * W, W)
    Dim inRetSeg2Plus As piket = Get_Region_From_Segment(inRetPIketplus, 2 * W, W)

    Dim intersectPiketSide1 As New piket(inRetSeg2.base.x, inRetSeg2.base.y, Nothing, Nothing, Nothing, Nothing, "", False)
    intersectPiketSide1.Add(New piket(inRetSeg2.base.base.x, inRetSeg2.base.base.y, Nothing, Nothing, Nothing, Nothing, "", False))
    Dim intersectPiketSide2 As New piket(inRetSeg2Plus.base.x, inRetSeg2Plus.base.y, Nothing, Nothing, Nothing, Nothing, "", False)
    intersectPiketSide2.Add(New piket(inRetSeg2Plus.base.base.x, inRetSeg2Plus.base.base.y, Nothing, Nothing, Nothing, Nothing, "", False))

    Dim intersectPiket(1) As piket
    If intersectPiketSide1.CrossLine(intersectPiketSide2, intersectPiketSide2.base, intersectPiket, 0, True) = 0 Then
     RetPIket.Add(intersectPiket(0))
    Else
     RetPIket.Add(inRetSeg1Plus.base)
    End If

    ' The last backward pair adds one closing point near the start of the axis.
    If i = 2 Then
     RetPIket.Add(inRetSeg1Plus.base.base)
    End If
   Next
   ' RetPiks mirrors the piket chain as an arrPikets for callers that need coordinates.
   RetPiks = acadnet_FillCoord_piket(RetPIket, False)

   Return RetPIket
  End If
 End Function

 ''' <summary>
 ''' Builds a five-vertex open polyline: a straight stem from pos up (or down) by H, then three arcs
 ''' along the line y = pos.y + H. It is colored and tagged with the layer name.
 ''' </summary>
 Public Shared Function acadnet_CreateImage_Troynik_GAZ(ByVal pos As piket, ByVal vector As Integer, ByVal color As Integer, Optional ByVal LayerName As String = "_PSM_TROYNIK") As acad_ImageDataPrimitive
  ' A zero vector is treated as 1, and its sign sets the stem direction. For example, vector = 0
  ' gives H = 0.4 and vector = -2 gives H = -0.8.
  Dim H As Double = CInt(IIf(vector <> 0, vector, 1)) * 0.4
  Dim W As Double = 0.15
  Dim Winl As Double = 0.03

  Dim frmpline As New Polyline

  Dim Rdk As Double = 0.63

  ' The five points are pos, the stem top, the point W to the right, the stem top again and the
  ' point W to the left, each paired with the bulge at the same index.
  Dim xShifts() As Double = {pos.x, pos.x, pos.x + W, pos.x, pos.x - W}
  Dim yShifts() As Double = {pos.y,
                             pos.y + H,
                             pos.y + H,
                             pos.y + H,
                             pos.y + H}
  Dim GaShifts() As Double = {0, 0, Rdk, -Rdk, Rdk}

  ' Each vertex is inserted at index 0, so the finished order is reversed. The polyline starts at
  ' (x-W, y+H) with bulge 0.63, passes the stem top (-0.63), reaches (x+W, y+H) (0.63), returns to
  ' the stem top and ends at pos. Every segment has constant width 0.03.
  For i As Integer = 0 To xShifts.Length - 1
   frmpline.AddVertexAt(0, New Point2d(xShifts(i), yShifts(i)), GaShifts(i), Winl, Winl)
  Next

  _primitive_SetColor_(frmpline, color)

  Return New acad_ImageDataPrimitive With {.Ent = frmpline, .LayerName = LayerName}
 End Function

 ''' <summary>
 ''' Same traversal as acadnet_CreateImage_RegionW, but with two widths handed to
 ''' Get_Region_From_Segment2 instead of one.
 ''' </summary>
 Public Shared Function acadnet_CreateImage_RegionW2(ByVal w1 As Double, ByVal w2 As Double, ByVal axe As List(Of piket), ByRef RetPiks As arrPikets) As piket
  Dim RetPIket As New piket
  If axe.Count = 1 Then
   Return Nothing
  ElseIf axe.Count = 2 Then
   Dim rezPIket As New piket(axe(0).x, axe(0).y, Nothing, Nothing, Nothing, Nothing, "", False)
   rezPIket.Add(New piket(axe(1).x, axe(1).y, Nothing, Nothing, Nothing, Nothing, "", False))
   Return Get_Region_From_Segment2(rezPIket, 0, w1, w2)
  Else
   For i As Integer = 0 To axe.Count - 3
    Dim inRetPIket1 As New piket(axe(i).x, axe(i).y, Nothing, Nothing, Nothing, Nothing, "", False)
    inRetPIket1.Add(New piket(axe(i + 1).x, axe(i + 1).y, Nothing, Nothing, Nothing, Nothing, "", False))
    Dim inRetPIketplus As New piket(axe(i + 1).x, axe(i + 1).y, Nothing, Nothing, Nothing, Nothing, "", False)
    inRetPIketplus.Add(New piket(axe(i + 2).x, axe(i + 2).y, Nothing, Nothing, Nothing, Nothing, "", False))

    Dim inRetSeg1 As piket = Get_Region_From_Segment2(inRetPIket1, 0, w1, w2)
    Dim inRetSeg1Plus As piket = Get_Region_From_Segment2(inRetPIketplus, 0, w1, w2)

    ' The crossing probe offset uses the larger width. For w1 = 0.5 and w2 = 1.2 it is 2.4.
    Dim zn As Double = 2 * Math.Max(w1, w2)
    Dim inRetSeg2 As piket = Get_Region_From_Segment2(inRetPIket1, zn, w1, w2)
    Dim inRetSeg2Plus As piket = Get_Region_From_Segment2(inRetPIketplus, zn, w1, w2)
    If i = 0 Then
     RetPIket = New piket(inRetSeg1.base.x, inRetSeg1.base.y, Nothing, Nothing, Nothing, Nothing, "", False)
    End If
    Dim intersectPiketSide1 As New piket(inRetSeg2.base.x, inRetSeg2.base.y, Nothing, Nothing, Nothing, Nothing, "", False)
    intersectPiketSide1.Add(New piket(inRetSeg2.base.base.x, inRetSeg2.base.base.y, Nothing, Nothing, Nothing, Nothing, "", False))
    Dim intersectPiketSide2 As New piket(inRetSeg2Plus.base.x, inRetSeg2Plus.base.y, Nothing, Nothing, Nothing, Nothing, "", False)
    intersectPiketSide2.Add(New piket(inRetSeg2Plus.base.base.x, inRetSeg2Plus.base.base.y, Nothing, Nothing, Nothing, Nothing, "", False))

    Dim intersectPiket(1) As piket
    If intersectPiketSide1.CrossLine(intersectPiketSide2, intersectPiketSide2.base, intersectPiket, 0, True) = 0 Then
     RetPIket.Add(intersectPiket(0))
    Else
     RetPIket.Add(inRetSeg1Plus.base)
    End If
    If i = axe.Count - 3 Then
     RetPIket.Add(inRetSeg1Plus.base.base)
     RetPIket.Add(inRetSeg1Plus.base.base.base)
    End If
   Next

   ' Backward pass, as in the single-width version.
   For i As Integer = axe.Count - 1 To 2 Step -1
    Dim inRetPIket1 As New piket(axe(i).x, axe(i).y, Nothing, Nothing, Nothing, Nothing, "", False)
    inRetPIket1.Add(New piket(axe(i - 1).x, axe(i - 1).y, Nothing, Nothing, Nothing, Nothing, "", False))
    Dim inRetPIketplus As New piket(axe(i - 1).x, axe(i - 1).y, Nothing, Nothing, Nothing, Nothing, "", False)
    inRetPIketplus.Add(New piket(axe(i - 2).x, axe(i - 2).y, Nothing, Nothing, Nothing, Nothing, "", False))

    ' Widths are passed as (w2, w1) here while the segments run end to start, mirroring the
    ' forward pass's (w1, w2).
    Dim inRetSeg1 As piket = Get_Region_From_Segment2(inRetPIket1, 0, w2, w1)
    Dim inRetSeg1Plus As piket = Get_Region_From_Segment2(inRetPIketplus, 0, w2, w1)

    Dim zn As Double = 2 * Math.Max(w1, w2)
    Dim inRetSeg2 As piket = Get_Region_From_Segment2(inRetPIket1, zn, w2, w1)
    Dim inRetSeg2Plus As piket = Get_Region_From_Segment2(inRetPIketplus, zn, w2, w1)

    Dim intersectPiketSide1 As New piket(inRetSeg2.base.x, inRetSeg2.base.y, Nothing, Nothing, Nothing, Nothing, "", False)
    intersectPiketSide1.Add(New piket(inRetSeg2.base.base.x, inRetSeg2.base.base.y, Nothing, Nothing, Nothing, Nothing, "", False))
    Dim intersectPiketSide2 As New piket(inRetSeg2Plus.base.x, inRetSeg2Plus.base.y, Nothing, Nothing, Nothing, Nothing, "", False)
    intersectPiketSide2.Add(New piket(inRetSeg2Plus.base.base.x, inRetSeg2Plus.base.base.y, Nothing, Nothing, Nothing, Nothing, "", False))

    Dim intersectPiket(1) As piket
    If intersectPiketSide1.CrossLine(intersectPiketSide2, intersectPiketSide2.base, intersectPiket, 0, True) = 0 Then
     RetPIket.Add(intersectPiket(0))
    Else
     RetPIket.Add(inRetSeg1Plus.base)
    End If

    If i = 2 Then
     RetPIket.Add(inRetSeg1Plus.base.base)
    End If
   Next
   ' As in the single-width version, RetPiks is derived from the finished chain only on this
   ' three-point-or-more path.
   RetPiks = acadnet_FillCoord_piket(RetPIket, False)

   Return RetPIket
  End If
 End Function

End Class
