Imports obmevel.psm_knl.psm_Kernel
''' <summary>
''' Bowyer-Watson triangulation: points enter Vertex through AddVertex, and CalculateTriangles fills
''' Triangle with indices into Vertex.
''' </summary>
Public Class psm_Delaunay

    Public Coll As arrPikets = Nothing
    Public Coll_L As List(Of piket) = Nothing
    ''' <summary>
    ''' Index of the last added vertex; -1 means none yet.
    ''' </summary>
    Public VertexCount As Integer = -1
    Public TriangleCount As Integer = -1
    Public Vertex() As dVertex
    Public Triangle() As dTriangle
    ''' <summary>
    ''' Each column is a directed edge, row 0 the start index and row 1 the end; -1 marks a deleted
    ''' edge.
    ''' </summary>
    Public Edges(,) As Integer = New Integer(1, -1) {}
    Private _CountVert As Integer

    Public Structure dTriangle
        Public vv0 As Integer
        Public vv1 As Integer
        Public vv2 As Integer
    End Structure
    Public Structure dVertex
        Public x As Double
        Public y As Double
        Public z As Double
        Public IDOtm As String
    End Structure

    Public Sub New(ByVal _coll As arrPikets)
        Me.Coll = _coll
        ' If the collection is Nothing, the exception is swallowed and Vertex and Triangle stay
        ' unallocated.
        Try
            ReDim Me.Vertex(Me.Coll.Count + 2)    'Allow for the 3 extra pseudo triangle corner points
            ReDim Me.Triangle(Me.MaxTriangles - 1)
        Catch ex As Exception
        End Try
    End Sub

    Public Sub New(ByVal coll As List(Of piket))
        Coll_L = coll
        Try
            ReDim Me.Vertex(Coll_L.Count + 2)    'Allow for the 3 extra pseudo triangle corner points
            ReDim Me.Triangle(Me.MaxTriangles - 1)
        Catch ex As Exception
        End Try
    End Sub

    Public Sub New(ByVal Countvertex As Integer)
        Me._CountVert = Countvertex
        Try
            ReDim Me.Vertex(Countvertex + 2)    'Allow for the 3 extra pseudo triangle corner points
            ReDim Me.Triangle(Me.MaxTriangles - 1)
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Returns the maximum number of vertices that will be processed
    ''' </summary>
    Public Function MaxVertices() As Integer
        Dim res As Integer
        ' Coll wins over Coll_L, which wins over the count given to the third constructor.
        If Coll IsNot Nothing Then
            res = Me.Coll.Count
        ElseIf Coll_L IsNot Nothing Then
            res = Coll_L.Count
        Else
            res = _CountVert
        End If
        Return res
    End Function

    ''' <summary>
    ''' Returns the maximum number of triangles produced from the given number if vertices
    ''' </summary>
    Public Function MaxTriangles() As Integer
        ' Example: 100 points give 300 triangle slots and 901 edge columns in CalculateTriangles.
        Return 3 * Me.MaxVertices()
    End Function

    ''' <summary>
    ''' Add a vertex to the internal arrays
    ''' </summary>
    Public Sub AddVertex(ByVal x As Double, ByVal y As Double, ByVal z As Double, ByVal id As String)
        ' Extra points are dropped, which keeps the three supra corners inside the Vertex array.
        If Me.VertexCount + 1 < MaxVertices() Then
            Me.VertexCount += 1
            Me.Vertex(Me.VertexCount).x = x
            Me.Vertex(Me.VertexCount).y = y
            Me.Vertex(Me.VertexCount).z = z
            Me.Vertex(Me.VertexCount).IDOtm = id
        End If
    End Sub

    Public Function isLen(ByVal v1 As Integer, ByVal v2 As Integer, ByVal v3 As Integer, Filter_Len As Double, ByRef p1 As piket, ByRef p2 As piket, ByRef p3 As piket) As Boolean

        ' The pikets are built before any check, so p1 to p3 are set even when False is returned.
        p1 = New piket(Vertex(v1).x, Vertex(v1).y, New descrH(Vertex(v1).z, "не определен"))
        p2 = New piket(Vertex(v2).x, Vertex(v2).y, New descrH(Vertex(v2).z, "не определен"))
        p3 = New piket(Vertex(v3).x, Vertex(v3).y, New descrH(Vertex(v3).z, "не определен"))

        ' A side equal to Filter_Len still passes.
        If p1.Len(p2) > Filter_Len Then Return False
        If p2.Len(p3) > Filter_Len Then Return False
        If p3.Len(p1) > Filter_Len Then Return False

        Return True
    End Function

    Public Sub CalculateTriangles(Optional ByRef range As piket = Nothing)
        ' Every Exit Sub below leaves TriangleCount at -1.
        Me.TriangleCount = -1                 'initialise
        ReDim Me.Edges(1, Me.MaxTriangles * 3)
        Dim A As Integer, k As Integer, j As Integer

        Dim xmin As Double = Vertex(0).x, xmax As Double = xmin, ymin As Double = Vertex(0).y, ymax As Double = ymin

        For i As Integer = 1 To Me.VertexCount
            xmin = Math.Min(xmin, Vertex(i).x)
            xmax = Math.Max(xmax, Vertex(i).x)
            ymin = Math.Min(ymin, Vertex(i).y)
            ymax = Math.Max(ymax, Vertex(i).y)
        Next

        range = New piket(xmin, ymin)
        range.Add(New piket(xmax, ymax))

        Dim dx As Double = xmax - xmin
        Dim dy As Double = ymax - ymin
        ' Example: points spanning 0..10 on both axes give dmax = 10 and midpoint (5, 5), so the
        ' corners are (-15, -5), (5, 25) and (25, -5). If all points coincide, dmax is 0 and the
        ' corners collapse onto one point.
        Dim dmax As Double = dy
        If dx > dy Then dmax = dx
        Dim xmid As Double = xmin + dx / 2
        Dim ymid As Double = ymin + dy / 2
        Vertex(Me.VertexCount + 1).x = xmid - (2 * dmax)      'Add 3 psuedo-triangle comer points to end of the coordinate array
        Vertex(Me.VertexCount + 1).y = ymid - dmax
        Vertex(Me.VertexCount + 2).x = xmid
        Vertex(Me.VertexCount + 2).y = ymid + (2 * dmax)
        Vertex(Me.VertexCount + 3).x = xmid + (2 * dmax)
        Vertex(Me.VertexCount + 3).y = ymid - dmax
        Me.Triangle(0).vv0 = Me.VertexCount + 1   'Add supra triangle number to the triangle vertex array
        Me.Triangle(0).vv1 = Me.VertexCount + 2
        Me.Triangle(0).vv2 = Me.VertexCount + 3
        ' nTri is the index of the last live triangle, not a count.
        Dim nTri As Integer = 0                            'add supra-triangle to the number of triangles at the moment

        'add all point to list an triangle
        For i As Integer = 0 To Me.VertexCount
            A = 0
            j = -1
            Do
                j += 1
                'Find all triangles with a point inside their circumcircle
                If InCircle(Me.Vertex(i).x, Vertex(i).y, Me.Vertex(Me.Triangle(j).vv0).x, Vertex(Me.Triangle(j).vv0).y, Me.Vertex(Me.Triangle(j).vv1).x, Me.Vertex(Me.Triangle(j).vv1).y, Me.Vertex(Me.Triangle(j).vv2).x, Me.Vertex(Me.Triangle(j).vv2).y) = True Then
                    ' Stops when the three new edges would not fit in Edges.
                    If (A + 2 > UBound(Me.Edges, 2)) Or (j > MaxTriangles()) Then Exit Sub
                    'Record the triangle's sides, the shared sides with other bad triangles will be removed later
                    Me.Edges(0, A) = Me.Triangle(j).vv0
                    Me.Edges(1, A) = Me.Triangle(j).vv1
                    Me.Edges(0, A + 1) = Me.Triangle(j).vv1
                    Me.Edges(1, A + 1) = Me.Triangle(j).vv2
                    Me.Edges(0, A + 2) = Me.Triangle(j).vv2
                    Me.Edges(1, A + 2) = Me.Triangle(j).vv0
                    A = A + 3
                    'remove the triangle
                    Me.Triangle(j).vv0 = Me.Triangle(nTri).vv0
                    Me.Triangle(j).vv1 = Me.Triangle(nTri).vv1
                    Me.Triangle(j).vv2 = Me.Triangle(nTri).vv2
                    j = j - 1
                    nTri = nTri - 1
                End If
            Loop While j < nTri

            If A - 1 > UBound(Me.Edges, 2) Then Exit Sub
            'Mark all dublicate edges for delection
            For j = 0 To A - 2
                ' A shared edge appears in its two bad triangles with opposite direction, so only
                ' a reversed pair is matched and both copies are cleared.
                If Edges(0, j) <> -1 And Me.Edges(1, j) <> -1 Then
                    For k = j + 1 To A - 1
                        If Edges(0, k) <> -1 And Edges(1, k) <> -1 Then
                            If Me.Edges(0, j) = Me.Edges(1, k) AndAlso Edges(1, j) = Me.Edges(0, k) Then
                                Me.Edges(0, j) = -1
                                Edges(1, j) = -1
                                Me.Edges(0, k) = -1
                                Me.Edges(1, k) = -1
                            End If
                        End If
                    Next k
                End If
            Next j

            'Form new triangles from unique edges
            For j = 0 To A - 1
                ' Each unmarked edge bounds the cavity and is joined to point i as a new triangle.
                If Me.Edges(0, j) <> -1 And Me.Edges(1, j) <> -1 Then
                    nTri = nTri + 1
                    If j > UBound(Me.Edges, 2) Or nTri > UBound(Me.Triangle) Then Exit Sub
                    Me.Triangle(nTri).vv0 = Me.Edges(0, j)
                    Me.Triangle(nTri).vv1 = Me.Edges(1, j)
                    Me.Triangle(nTri).vv2 = i
                End If
            Next
        Next

        'Delete any triangle with a point in the supra triangle
        j = -1
        Do
            j = j + 1
            ' Indices above VertexCount can only be supra corners.
            If Me.Triangle(j).vv0 > Me.VertexCount Or Me.Triangle(j).vv1 > Me.VertexCount Or Triangle(j).vv2 > Me.VertexCount Then
                Me.Triangle(j).vv0 = Me.Triangle(nTri).vv0
                Me.Triangle(j).vv1 = Me.Triangle(nTri).vv1
                Me.Triangle(j).vv2 = Me.Triangle(nTri).vv2
                j = j - 1
                nTri = nTri - 1
            End If
        Loop While (j < nTri)
        ' Triangles 0 to TriangleCount are valid, so the count is TriangleCount + 1.
        Me.TriangleCount = nTri
    End Sub

    'Return True if the point (xp,yp) is inside the circumcircle made up of the points (x1,y1), (x2,y2), (x3,y3)
    'NOTE: Es kann ein Fehler auftreten, wenn die Punkte im Uhrzeigersinn vorhanden sind
    Private Function InCircle(ByRef xp As Double, ByRef yp As Double, ByRef x1 As Double, ByRef y1 As Double, ByRef x2 As Double, ByRef y2 As Double, ByRef x3 As Double, ByRef y3 As Double) As Boolean
        Dim fm1 As Double, fm2 As Double, xc As Double, yc As Double, dx As Double, dy As Double

        InCircle = False
        ' Three equal y values give no circumcircle.
        If ((y1 = y2) And (y2 = y3)) Then Exit Function
        ' The centre is where two side bisectors cross; a horizontal side has a vertical bisector
        ' at its midpoint x. Example: (0,0), (2,0), (0,2) give fm2 = 1, centre (1, 1), r² = 2.
        If y2 = y1 Then                           'fm1 and fm2 are the slopes of the lines
            fm2 = -((x3 - x2) / (y3 - y2))
            dx = (x2 + x3) / 2.0                  'The mid-points of the lines
            dy = (y2 + y3) / 2.0
            xc = (x2 + x1) / 2.0                  'Calculate the circumcircle centre
            yc = fm2 * (xc - dx) + dy
        ElseIf y3 = y2 Then
            fm1 = -((x2 - x1) / (y2 - y1))
            dx = (x1 + x2) / 2.0
            dy = (y1 + y2) / 2.0
            xc = (x3 + x2) / 2.0
            yc = fm1 * (xc - dx) + dy
        Else
            fm1 = -((x2 - x1) / (y2 - y1))
            fm2 = -((x3 - x2) / (y3 - y2))
            dx = (x1 + x2) / 2.0
            dy = (y1 + y2) / 2.0
            Dim dx2 As Double = (x2 + x3) / 2.0
            Dim dy2 As Double = (y2 + y3) / 2.0
            xc = (fm1 * dx - fm2 * dx2 + dy2 - dy) / (fm1 - fm2)
            yc = fm1 * (xc - dx) + dy
        End If

        Dim dx_1 As Double = x2 - xc
        dy = y2 - yc
        Dim r_squared As Double = dx_1 * dx_1 + dy * dy

        dx = xp - xc
        dy = yp - yc
        Dim Distance_squared As Double = dx * dx + dy * dy

        ' Points exactly on the circle count as inside.
        If Distance_squared <= r_squared Then
            InCircle = True
        End If
    End Function

    'Return which side of the line the point (xp,yp) is
    'Note: For points on the line 0 is returned
    '      For points on the clipping side of the line +1 is returned
    '      For points outside the clipping line -1 is returned
    'NOTE: This function is used in the point in triangle test and works for clipping in the clockwise direction
    '      To reverse direction change the  1 and -1 in this function
    Private Function WhichSide(ByRef xp As Double, ByRef yp As Double, ByRef x1 As Double, ByRef y1 As Double, ByRef x2 As Double, ByRef y2 As Double) As Short
        ' Example: line (0,0) to (1,0) with point (0,1) gives m = 1, so points left of the
        ' directed line return -1.
        Dim m As Double = (yp - y1) * (x2 - x1) - (y2 - y1) * (xp - x1)
        If (m > 0) Then
            WhichSide = -1
        ElseIf (m = 0) Then
            WhichSide = 0
        Else
            WhichSide = 1
        End If
    End Function

    'Return True if the point (x,y) lies in the triangle denoted by the vertices at index position v0, v1, v2 in the coordinate array
    Private Function InTriangle(ByVal x As Double, ByVal y As Double, ByVal v0 As Integer, ByVal v1 As Integer, ByVal v2 As Integer) As Boolean
        Dim ws0 As Double, ws1 As Double, ws2 As Double, x0 As Double, y0 As Double, x1 As Double, y1 As Double, x2 As Double, y2 As Double

        x0 = Me.Vertex(v0).x
        y0 = Me.Vertex(v0).y
        x1 = Me.Vertex(v1).x
        y1 = Me.Vertex(v1).y
        x2 = Me.Vertex(v2).x
        y2 = Me.Vertex(v2).y

        ws0 = Me.WhichSide(x, y, x0, y0, x1, y1)
        ws1 = Me.WhichSide(x, y, x1, y1, x2, y2)
        ws2 = Me.WhichSide(x, y, x2, y2, x0, y0)

        ' Equal signs on all three sides mean inside for either winding; a zero means on that
        ' edge's line.
        If ((ws0 = 0) And (ws1) = 0) Then
            Return True              'On a corner
        ElseIf ((ws0 = 0) And ws2 = 0) Then
            Return True
        ElseIf (ws1 = 0) And (ws2 = 0) Then
            Return True
        ElseIf (ws0 = 0) And (ws1 = ws2) Then
            Return True              'On a edge
        ElseIf (ws1 = 0) And (ws0 = ws2) Then
            Return True
        ElseIf (ws2 = 0) And (ws0 = ws1) Then
            Return True
        ElseIf (ws0 = ws1) And (ws1 = ws2) Then
            Return True              'Inside triangle
        Else
            Return False
        End If
    End Function

End Class
