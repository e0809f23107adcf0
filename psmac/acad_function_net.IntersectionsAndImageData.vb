' Shared helpers for drawing entities: reading Mline vertices into arrPikets, deleting or sending
' selected entities to the back, finding intersection points between entities, building a piket
' list from a polyline segment, and recording entity descriptions in psm_Vars.Info_Objects. Each
' intersection helper calls IntersectWith with a default Plane and zero IntPtr arguments into a
' new Point3dCollection. Most of them then keep only X and Y of each point as a piket. In the
' description helpers, typeForFilter supplies the type string stored by description_add, and
' IsTypeCriteria decides whether the user is warned first.
Imports System.Runtime.InteropServices.Marshal
Imports Autodesk.AutoCAD.ApplicationServices
Imports Autodesk.AutoCAD.EditorInput
Imports obmevel.psm_knl.psm_function_system
Imports obmevel.psm_knl.psm_Global
Imports obmevel.psm_knl.psm_Kernel

Imports Autodesk.AutoCAD

Imports Autodesk.AutoCAD.Geometry, Point3d = Autodesk.AutoCAD.Geometry.Point3d
Imports Autodesk.AutoCAD.DatabaseServices
Imports Teigha.LayerStandard
Imports TGE = Autodesk.AutoCAD.GraphicsSystem
Imports HostDbMgd.Colors
Imports HostDbMgd.ApplicationServices
Imports HostMgd.GraphicsSystem
Imports HostMgd.Colors
Imports HostMgd
Imports Autodesk.AutoCAD.Runtime
Imports HostDbMgd.Runtime
Imports Autodesk.AutoCAD.Colors
Imports Teigha.Units
Imports obmevel.psm_ac.PsmCStr
Imports obmevel.psm_ac.Win32

Imports obmevel.psm_dc
Imports obmevel.psm_ac.win_f
Imports obmevel.psm_intf
Imports System.Linq
Imports obmevel.milania
Imports System.Drawing.Color
Imports System.Windows.Forms

Imports obmevel.ps_const
Imports obmevel.psm_ac.PsmForm
Imports obmevel.g
Imports psm_ac.psm_Cmd.psm_commads

Partial Public Class acad_function_net


    ''' <summary>
    ''' Reads vertices by increasing index until VertexAt throws, so the first failing index is
    ''' taken as the end of the list. An Mline with no vertices yields an empty arrPikets. Only X
    ''' and Y are kept. Any exception ends the loop without being reported, not only an index out of
    ''' range.
    ''' </summary>
    Public Shared Function acadnet_primitive_getVertex3D_From_Mline(ml As Mline) As arrPikets
        Dim ret = New arrPikets
        Dim count = 0

        While True
            Try
                Dim ptmp = ml.VertexAt(count)
                Dim pwrk = New piket(ptmp.X, ptmp.Y)
                ret.Add(pwrk)
            Catch ex As System.Exception
                Exit While
            End Try
            count += 1
        End While

        Return ret

    End Function
    Public Shared Sub acad_Model_Refresh()

    End Sub
    ''' <summary>
    ''' Deletes the selected entities in selection order through acadnet_Primitive_DeleteByID,
    ''' passing Nothing as the second argument. The first exception ends the loop and is swallowed,
    ''' so entities after a failing one stay in the drawing.
    ''' </summary>
    Public Shared Sub acadnet_primitive_delete_Selection(ss As SelectionSet)
        Try
            For i = 0 To ss.Count - 1
                acadnet_Primitive_DeleteByID(ss(i).ObjectId, Nothing)
            Next
        Catch ex As System.Exception

        End Try

    End Sub
    ''' <summary>
    ''' Sends each selected entity to the back one at a time, in selection order, through
    ''' acadnet_primitive_SendToBackBYID.
    ''' </summary>
    Public Shared Sub acadnet_primitive_SendToBack_Selection(ss As SelectionSet)

        Dim IdColl = New ObjectIdCollection
        For i = 0 To ss.Count - 1
            IdColl.Add(ss(i).ObjectId)
            acadnet_primitive_SendToBackBYID(ss(i).ObjectId)
        Next

    End Sub
    ''' <summary>
    ''' Public fields describing one primitive and how it is to be placed: source entity and id,
    ''' layer, text alignment modes, hatch settings, and rotate, move and scale parameters. Hatch
    ''' defaults are layer "0", pattern "SOLID", scale 1 and angle 0. ImgLineObj can link to another
    ''' instance of the same type.
    ''' </summary>
    Public Class acad_ImageDataPrimitive
        Public IsExplode As Boolean
        Public iv_trb As Info_V
        Public iv_futlar As Info_V
        Public Ent As Teigha.DatabaseServices.Entity
        Public ObjID As Teigha.DatabaseServices.ObjectId
        Public LayerName As String
        Public horModeText As Teigha.DatabaseServices.TextHorizontalMode
        Public verModeText As TextVerticalMode
        Public isAppend As Boolean

        Public HatchEnt As Hatch = Nothing

        Public Ang As Double = 0
        Public HatchLayerName As String = "0"
        Public HatchTypeName As String = "SOLID"
        Public HatchScale As Double = 1
        Public OutEntForHatch As Entity
        Public OutEntsForHatch() As Entity

        Public RotateMake As Double = 0
        Public BasePntRotate As piket
        Public MovePnt As piket
        Public ScaleVal As Double = 0

        Public ColorIndex As Integer
        Public ImgLineObj As acad_ImageDataPrimitive

        Public typeArrow_MLeader As String = ""

    End Class

    ''' <summary>
    ''' FindFile returns an empty string for every file name, database and hint.
    ''' </summary>
    Class MyHost
        Inherits Teigha.DatabaseServices.HostApplicationServices
        Public Overrides Function FindFile(fileName As String, _
        database As Teigha.DatabaseServices.Database, _
        hint As Teigha.DatabaseServices.FindFileHint) As String
            Return ""
        End Function
    End Class
    ''' <summary>
    ''' Pairs an entity with a removal flag and a piket. Because this is a structure, SetRemove
    ''' changes only the copy it is called on; an element read out of a collection must be written
    ''' back to keep the change.
    ''' </summary>
    Private Structure EntIsRemove
        Dim Ent As Teigha.DatabaseServices.Entity
        Dim IsRemove As Boolean
        Dim pik As piket
        Sub SetRemove(val As Boolean)
            IsRemove = val
        End Sub
    End Structure
    ''' <summary>
    ''' Returns the distance along the arc stored in BasePnt.ArcData to point p, with Z taken as 0.
    ''' The result is -1 when ArcData is not an Arc or GetDistAtPoint throws, so callers can tell
    ''' failure apart from a real distance, which is never negative.
    ''' </summary>
    Public Function LenArc(BasePnt As piket, p As piket, dopusk As Double) As Double
        Dim ret As Double

        Try
            Dim acArc = CType(BasePnt.ArcData, Arc)
            ret = acArc.GetDistAtPoint(New Point3d(p.x, p.y, 0))

        Catch ex As System.Exception
            ret = -1
        End Try

        Return ret
    End Function
    ''' <summary>
    ''' Returns only points where both entities actually meet, not where their extensions would
    ''' meet. An empty Pikets means no intersection. IntersectWith runs before the Try, so its
    ''' exceptions reach the caller. The Try covers only the copy into pikets and returns Nothing if
    ''' that fails.
    ''' </summary>
    Public Shared Function acadnet_primitive_Cross(ent1 As Entity, ent2 As Entity) As Pikets
        Dim retColl = New Point3dCollection
        ent1.IntersectWith(ent2, Intersect.OnBothOperands, New Plane(), retColl, IntPtr.Zero, IntPtr.Zero)

        Try
            Dim retPicks = New Pikets
            For i = 0 To retColl.Count - 1
                retPicks.Add(New piket(retColl(i).X, retColl(i).Y))
            Next

            Return retPicks
        Catch ex As System.Exception
            Return Nothing
        End Try


    End Function

    ''' <summary>
    ''' Tries each Intersect mode in the order given and returns the points of the first mode that
    ''' finds any; later modes are not tried. Returns Nothing if no mode finds a point, if flgs is
    ''' empty, or on any exception. For example, OnBothOperands followed by ExtendThis gives real
    ''' crossings when there are some, and otherwise crossings with ent1 extended.
    ''' </summary>
    Public Shared Function acadnet_primitive_Cross_2(ent1 As Entity, ent2 As Entity, ParamArray flgs() As Intersect) As Pikets
        Dim retColl = New Point3dCollection

        Try
            For Each flg In flgs
                ent1.IntersectWith(ent2, flg, New Plane(), retColl, IntPtr.Zero, IntPtr.Zero)
                ' retColl is reused across modes, but a later mode only runs while it is still
                ' empty, so the returned points always come from a single mode.
                If retColl.Count > 0 Then
                    Dim retPicks = New Pikets
                    For i = 0 To retColl.Count - 1
                        retPicks.Add(New piket(retColl(i).X, retColl(i).Y))
                    Next

                    Return retPicks
                End If
            Next

            Return Nothing

        Catch ex As System.Exception
            Return Nothing
        End Try
    End Function
    ''' <summary>
    ''' Same steps and error handling as acadnet_primitive_Cross, typed for two Polyline objects.
    ''' </summary>
    Public Shared Function acadnet_primitive_PLCrossPL(PL1 As Teigha.DatabaseServices.Polyline, PL2 As Teigha.DatabaseServices.Polyline) As Pikets
        Dim retColl = New Point3dCollection
        PL1.IntersectWith(PL2, Intersect.OnBothOperands, New Plane(), retColl, IntPtr.Zero, IntPtr.Zero)
        Try
            Dim retPicks = New Pikets
            For i = 0 To retColl.Count - 1
                retPicks.Add(New piket(retColl(i).X, retColl(i).Y))
            Next

            Return retPicks
        Catch ex As System.Exception
            Return Nothing
        End Try
    End Function
    ''' <summary>
    ''' Builds a temporary Line from p1 to p2 and returns the raw intersection points with this, Z
    ''' included. The temporary Line is not added to any database here.
    ''' </summary>
    Public Shared Function acadnet_primitive_LineCrossPL3d_OnBothOperands(this As Line, p1 As Point3d, p2 As Point3d) As Point3dCollection
        Dim retColl = New Point3dCollection
        Dim acLine = New Line(p1, p2)
        this.IntersectWith(acLine, Intersect.OnBothOperands, New Plane(), retColl, IntPtr.Zero, IntPtr.Zero)
        Return retColl
    End Function
    ''' <summary>
    ''' When WithEqualPnt is False, any intersection counts. When it is True, only the first point
    ''' is checked: if it equals Ln1's start or end point under the default tolerance, the result is
    ''' False, so touching at an end of Ln1 does not count. Example: Ln1 (0,0)-(10,0) and Ln2
    ''' (10,-5)-(10,5) meet at (10,0), Ln1's end, giving False. The same Ln2 moved to x=5 gives
    ''' True.
    ''' </summary>
    Public Shared Function acadnet_primitive_LineCrossLine_OnBothOperands(Ln1 As Line, Ln2 As Line, WithEqualPnt As Boolean) As Boolean
        Dim retColl = New Point3dCollection
        Ln1.IntersectWith(Ln2, Intersect.OnBothOperands, New Plane(), retColl, IntPtr.Zero, IntPtr.Zero)

        If WithEqualPnt Then
            If retColl.Count > 0 Then
                If retColl(0).IsEqualTo(Ln1.StartPoint) Or retColl(0).IsEqualTo(Ln1.EndPoint) Then
                    Return False
                Else
                    Return True
                End If
            Else
                Return False
            End If
        Else
            Return retColl.Count > 0
        End If


    End Function
    ''' <summary>
    ''' ExtendThis extends this as far as needed while PL2 is used as drawn, so points beyond the
    ''' ends of this are included. Conversion and error handling match acadnet_primitive_Cross.
    ''' </summary>
    Public Shared Function acadnet_primitive_PLCrossPL_ExtendThis(this As Teigha.DatabaseServices.Polyline, PL2 As Teigha.DatabaseServices.Polyline) As Pikets
        Dim retColl = New Point3dCollection
        this.IntersectWith(PL2, Intersect.ExtendThis, New Plane(), retColl, IntPtr.Zero, IntPtr.Zero)
        Try
            Dim retPicks = New Pikets
            For i = 0 To retColl.Count - 1
                retPicks.Add(New piket(retColl(i).X, retColl(i).Y))
            Next

            Return retPicks
        Catch ex As System.Exception
            Return Nothing
        End Try
    End Function
    ''' <summary>
    ''' Line version of the ExtendThis intersection: the Line is extended, and PL2 is used as drawn.
    ''' </summary>
    Public Shared Function acadnet_primitive_LineCrossPL_ExtendThis(this As Teigha.DatabaseServices.Line, PL2 As Teigha.DatabaseServices.Polyline) As Pikets
        Dim retColl = New Point3dCollection
        this.IntersectWith(PL2, Intersect.ExtendThis, New Plane(), retColl, IntPtr.Zero, IntPtr.Zero)
        Try
            Dim retPicks = New Pikets
            For i = 0 To retColl.Count - 1
                retPicks.Add(New piket(retColl(i).X, retColl(i).Y))
            Next

            Return retPicks
        Catch ex As System.Exception
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' Appends to RetGeneric, through COMM_PIKET_ADD_MODEL with height Hval, the start of segment
    ''' index, then every piket of ArcPiks in order. With lastadd it takes the end of segment
    ''' index-1 instead. Example: index 3 adds the start of segment 3, while index 3 with lastadd
    ''' adds the end of segment 2, which is the same vertex 3. This reaches the final vertex of an
    ''' open polyline, where no segment starts.
    ''' </summary>
    Public Shared Sub acadnet_Generic_Counstructor_Piket(Hval As Double, _
                                                    pl As Polyline, _
                                                    index As Integer, _
                                                    lastadd As Boolean, _
                                                    ArcPiks As arrPikets, _
                                                    ByRef RetGeneric As arrPikets)

        Dim ind = index
        If lastadd Then ind = index - 1

        Dim lineSegment As LineSegment2d = pl.GetLineSegment2dAt(ind)
        Dim pStart As piket = New piket(lineSegment.StartPoint.X, lineSegment.StartPoint.Y)

        If lastadd Then pStart = New piket(lineSegment.EndPoint.X, lineSegment.EndPoint.Y)

        Dim p = New piket(pStart.x, pStart.y)
        Call COMM_PIKET_ADD_MODEL(RetGeneric, p, Hval, Psm_function_system.HErrVAl, True, 0, True, Nothing, "")


        If ArcPiks IsNot Nothing Then
            For J = 0 To ArcPiks.Count - 1
                Call COMM_PIKET_ADD_MODEL(RetGeneric, ArcPiks(J), Hval, Psm_function_system.HErrVAl, True, 0, True, Nothing, "")
            Next
        End If

    End Sub

    ''' <summary>
    ''' Stores ent's type, layer and, for block references, block name and attribute names in
    ''' psm_Vars.Info_Objects. An unsupported type only shows a warning box. The entry is still
    ''' added, with the string from typeForFilter, which is empty for unknown types. A Nothing ent
    ''' adds nothing.
    ''' </summary>
    Public Shared Sub acadnet_primitive_description_add(ent As Entity)
        If ent IsNot Nothing Then
            If Not acadnet_primitive_description_IsTypeCriteria(ent) Then
                psm_Msg_Box("Выбранный элемент не сооветсвует ни одному из типов:" & vbCrLf & _
                            " - эллипс (ELLIPSE)" & vbCrLf & _
                            " - окружность (CIRCLE)" & vbCrLf & _
                            " - дуга (ARC)" & vbCrLf & _
                            " - точка (POINT)" & vbCrLf & _
                            " - полилиния (POLYLINE)" & vbCrLf & _
                            " - вставка блока (INSERT)" & vbCrLf & _
                            " - текст (TEXT)" & vbCrLf & _
                            " - многострочный текст (MTEXT)", MsgBoxStyle.OkOnly, "ПС Профиль")
            End If

            Dim info As New Info_primitive
            info.TypeObj = acadnet_primitive_description_typeForFilter(ent)
            info.NameSloy = ent.Layer
            info.NameBlock = ""
            info.BlockAttr = Nothing

            ' Only INSERT entries get block data. Other types keep the empty NameBlock and Nothing
            ' BlockAttr set above.
            If info.TypeObj = "INSERT" Then
                info.NameBlock = acadnet_Block_GetName(CType(ent, BlockReference), "")
                info.BlockAttr = acadnet_Block_getAttributeNames(info.NameBlock)
            End If

            psm_Vars.Info_Objects.Add(info)
        End If
    End Sub

    ''' <summary>
    ''' True for the entity classes listed in the warning shown by description_add. Or evaluates
    ''' every TypeOf test, which gives the same result as OrElse because the tests have no side
    ''' effects.
    ''' </summary>
    Public Shared Function acadnet_primitive_description_IsTypeCriteria(ent As Entity) As Boolean
        Return TypeOf ent Is Teigha.DatabaseServices.Polyline Or _
               TypeOf ent Is Teigha.DatabaseServices.Circle Or _
               TypeOf ent Is Teigha.DatabaseServices.Ellipse Or _
               TypeOf ent Is Teigha.DatabaseServices.Arc Or _
               TypeOf ent Is Teigha.DatabaseServices.DBPoint Or _
               TypeOf ent Is Teigha.DatabaseServices.BlockReference Or _
               TypeOf ent Is Teigha.DatabaseServices.DBText Or _
               TypeOf ent Is Teigha.DatabaseServices.MText
    End Function

    ''' <summary>
    ''' Maps an entity class to a type string: Polyline2d gives "POLYLINE" and Polyline gives
    ''' "LWPOLYLINE". The first matching test wins, and an unmatched class gives an empty string.
    ''' </summary>
    Public Shared Function acadnet_primitive_description_typeForFilter(ent As Entity) As String
        Dim ret As String

        If TypeOf ent Is Teigha.DatabaseServices.Polyline2d Then
            ret = "POLYLINE"
        ElseIf TypeOf ent Is Teigha.DatabaseServices.Polyline Then
            ret = "LWPOLYLINE"
        ElseIf TypeOf ent Is Teigha.DatabaseServices.Circle Then
            ret = "CIRCLE"
        ElseIf TypeOf ent Is Teigha.DatabaseServices.Ellipse Then
            ret = "ELLIPSE"
        ElseIf TypeOf ent Is Teigha.DatabaseServices.Arc Then
            ret = "ARC"
        ElseIf TypeOf ent Is Teigha.DatabaseServices.DBPoint Then
            ret = "POINT"
        ElseIf TypeOf ent Is Teigha.DatabaseServices.BlockReference Then
            ret = "INSERT"
        ElseIf TypeOf ent Is Teigha.DatabaseServices.DBText Then
            ret = "TEXT"
        ElseIf TypeOf ent Is Teigha.DatabaseServices.MText Then
            ret = "MTEXT"
        Else
            ret = ""
        End If

        Return ret
    End Function

End Class
