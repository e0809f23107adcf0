' Counts the selected model-space entities per layer into a checked list box, and computes an
' enlarged bounding rectangle around every route's axis entity. The counting routine scans the
' selection set and appends each new layer name to the list and to the IndexCount array together.
' It then rewrites each list item as a zero-padded count label and sorts the list. The rectangle
' routine merges the extents of each route's axis entity and returns a piket whose own point is
' the lower-left corner and whose base is the upper-right corner.
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.Geometry, Point3d = Autodesk.AutoCAD.Geometry.Point3d
Imports HostMgd.Geometry
Imports Autodesk.AutoCAD.Colors
Imports Microsoft.VisualBasic.Information
Imports Microsoft.VisualBasic
Imports Microsoft.Win32
Imports obmevel.psm_knl
Imports obmevel.psm_knl.psm_Global
Imports obmevel.psm_knl.psm_Kernel
Imports acadnetext

Namespace psm_Cmd
    Partial Public Class psm_commads
        ''' <summary>
        ''' Returns the sum of all per-layer counts. ic(k) describes L.Items(k) when L starts empty,
        ''' because each new layer is appended to both at the same time.
        ''' </summary>
        Public Shared Function COMM_LOAD_EXIST_TREANG(ByRef ic() As psm_Global.IndexCount, ByVal ss As Object, ByRef L As CheckedListBox) As Integer

            If psm_acad_Global.Fmain_ IsNot Nothing Then
                Dim c As Integer = 0
                Dim nCount As Integer = CInt(ss.count)
                For i As Integer = 0 To nCount - 1
                    Try
                        ' The divisor is nCount/100 rounded, so 1000 entities refresh the text
                        ' every 10th entity. With 50 or fewer entities the divisor rounds to zero
                        ' and Mod throws, and the empty Catch just skips the progress update.
                        If i Mod CInt(nCount / 100) = 0 Then
                            psm_acad_Global.Fmain_.procTxt.Text = "Обработка примитивов " & i.ToString & " из " & ss.Count
                        End If
                    Catch ex As Exception

                    End Try
                    Dim id As ObjectId = CType(ss, HostMgd.EditorInput.SelectionSet)(i).ObjectId
                    Dim typeName As String = ""
                    Dim basePoint As piket = Nothing
                    Dim p As Entity = acadnet_Primitive_GetByID(id, Nothing, typeName, basePoint)
                    If acad_primitive_OwnerIsModelSpace(p) Then
                        ' Upper-casing merges layer names that differ only in case into one entry.
                        Dim s As String = UCase(p.Layer)
                        If L.Items.Count > 0 Then
                            If L.Items.IndexOf(s) = -1 Then
                                L.Items.Add(s)
                                ReDim Preserve ic(c)
                                ic(c).index = L.Items.Count - 1
                                ic(c).Count = 1
                                ic(c).NameSloy = s
                                c = c + 1
                            Else
                                Dim nNum As Integer = L.Items.IndexOf(s)
                                ' The list position of the layer is used directly as its index
                                ' into ic.
                                ic(nNum).Count += 1
                            End If
                        Else

                            L.Items.Add(s)
                            ' This branch runs only for the first layer, while the list is still
                            ' empty, so the array is created without Preserve.
                            ReDim ic(c)
                            ic(c).index = L.Items.Count - 1
                            ic(c).Count = 1
                            ic(c).NameSloy = s
                            c = c + 1
                        End If

                    End If


                Next
                psm_acad_Global.Fmain_.procTxt.Text = ""
            End If
            Dim RetCount As Integer = 0
            For n As Integer = 0 To ic.Length - 1
                Dim icount As Integer = ic(n).Count

                RetCount = Math.Max(RetCount, icount)
            Next
            Dim f As String = "0"
            Try
                ' The format is as many zeros as the largest count has digits, so with a maximum
                ' of 137 the pattern is "000" and a count of 5 prints as "005".
                f = Replace(Space(CStr(RetCount).Length), " ", "0")
            Catch ex As Exception

            End Try
            Dim ABC As Integer = 0
            For i As Integer = 0 To L.Items.Count - 1
                Dim q As Integer = ic(i).Count
                ABC += q
                L.Items(i) = "[" & Format(q, f) & "] в слое " & L.Items(i)
            Next
            ' Sorting is by text, and the equal-width zero padding makes the labels order by
            ' count.
            L.Sorted = True

            Return ABC
        End Function

        Public Function TrsCount(ByVal Filter As String)


            Return ""
        End Function

        Public Shared Sub COMM_DWG_LOAD_FOR_EXE()

        End Sub

        ''' <summary>
        ''' Возвращает описывающий прямоугольник, в который попадают все трассы
        ''' </summary>
        Public Shared Function GET_RECT_SOLUTION() As psm_Kernel.piket
            Dim l As piket = Nothing
            ' The values start at opposite extremes so that the first axis extent sets them.
            Dim xMin As Double = Double.MaxValue
            Dim xMax As Double = Double.MinValue
            Dim yMin As Double = Double.MaxValue
            Dim yMax As Double = Double.MinValue
            If psm_Vars.PrTrasses IsNot Nothing Then
                For Each t As Trassa In psm_Vars.PrTrasses
                    If t IsNot Nothing Then
                        Dim elemAXE As Entity = acadnet_Primitive_GetByHandle(t.AXE.ID, Nothing, False)
                        If elemAXE IsNot Nothing Then
                            Dim axeEXT As piket = acadnet_Primitive_GetExtents_ByID_or_Ent(elemAXE.ObjectId, False, elemAXE)
                            xMin = Math.Min(xMin, axeEXT.x)
                            yMin = Math.Min(yMin, axeEXT.y)

                            ' The extent's own x,y is taken as the minimum corner, and its base as
                            ' the maximum corner.
                            xMax = Math.Max(xMax, axeEXT.base.x)
                            yMax = Math.Max(yMax, axeEXT.base.y)
                        End If
                    End If
                Next
                ' If no axis entity was found, the minimums stay above the maximums and the result
                ' stays Nothing.
                If xMin <= xMax AndAlso yMin <= yMax Then
                    l = psm_User.functions.MakeLine(New piket(xMin, yMin),
                                                    New piket(xMax, yMax))
                End If
            End If
            If l IsNot Nothing Then
                Dim ds As Double = 0.1 'Коэф. увеличения (10%)
                ' Each side is pushed out by 10% of the width or height. For example, x from 0 to
                ' 100 gives kx = 10, so the result spans -10 to 110.
                Dim kx As Double = (l.base.x - l.x) * ds
                Dim ky As Double = (l.base.y - l.y) * ds
                l.x -= kx
                l.y -= ky
                l.base.x += kx
                l.base.y += ky
            End If
            Return l
        End Function

    End Class
End Namespace
