' Builds plan outlines and offset lines around a two-point segment, and moves data between drawing
' entities and the program's global lists. The three segment functions share one scheme: angle A
' runs from the piket's own x,y to its base point, and side points are placed by adding or
' subtracting a right angle to A. The returned piket is the first vertex, and later vertices are
' appended with Add. The other routines do four jobs: turn selected polylines into Communic
' objects through their extended data, read a dynamic block's name, queue a command, and draw
' ellipses over points listed in a global piket collection.
Imports System.Windows.Forms

Imports System.Math

Imports Autodesk.AutoCAD
Imports Autodesk.AutoCAD.DatabaseServices

Imports obmevel.psm_knl
Imports obmevel.psm_knl.psm_Kernel
Imports obmevel.psm_function_base
Imports obmevel.milania
Imports System.Runtime.CompilerServices

Partial Public Class acad_function_net

#Region "purge"

    ''' <summary>
    ''' Returns a closed five-vertex outline around the segment: w1 wide on the left of its
    ''' direction and w2 on the right, so the strip can be asymmetric. Example: start (0,0), base
    ''' (10,0), ml=0, w1=2, w2=3 gives A=0 and vertices (0,2), (0,-3), (10,-3), (10,2), (0,2).
    ''' </summary>
    Public Shared Function Get_Region_From_Segment2(ByVal PlanSeg As piket, ByVal ml As Double, ByVal w1 As Double, ByVal w2 As Double) As piket
        If PlanSeg Is Nothing Then Return Nothing
        Dim A As Double = 0.0#
        Dim Apr As Double = PI / 2.0
        With PlanSeg
            Try
                ' If the angle cannot be computed, A stays 0 and the outline is built as if the
                ' segment pointed along +X.
                A = Atan2(PlanSeg.base.y - PlanSeg.y, PlanSeg.base.x - PlanSeg.x)
            Catch ex As Exception
            End Try
            ' A positive ml lengthens the segment by ml at both ends before the outline is built;
            ' zero or negative ml uses the endpoints as they are.
            If ml > 0 Then
                Dim t1 As New piket(.x - ml * Cos(A), .y - ml * Sin(A))
                Dim t2 As New piket(.base.x + ml * Cos(A), .base.y + ml * Sin(A))
                ' Vertex order is start-left, start-right, end-right, end-left, so the ring is
                ' traversed without crossing itself.
                Dim pt1 As New piket(t1.x + w1 * Cos(A + Apr), t1.y + w1 * Sin(A + Apr))
                pt1.Add(New piket(t1.x + w2 * Cos(A - Apr), t1.y + w2 * Sin(A - Apr)))
                pt1.Add(New piket(t2.x + w2 * Cos(A - Apr), t2.y + w2 * Sin(A - Apr)))
                pt1.Add(New piket(t2.x + w1 * Cos(A + Apr), t2.y + w1 * Sin(A + Apr)))
                ' A new piket copying the first vertex closes the ring.
                pt1.Add(New piket(pt1.x, pt1.y))
                Return pt1
            Else
                Dim pt1 As New piket(.x + w1 * Cos(A + Apr), .y + w1 * Sin(A + Apr))
                pt1.Add(New piket(.x + w2 * Cos(A - Apr), .y + w2 * Sin(A - Apr)))
                pt1.Add(New piket(.base.x + w2 * Cos(A - Apr), .base.y + w2 * Sin(A - Apr)))
                pt1.Add(New piket(.base.x + w1 * Cos(A + Apr), .base.y + w1 * Sin(A + Apr)))
                pt1.Add(New piket(pt1.x, pt1.y))
                Return pt1
            End If

        End With
    End Function

    ''' <summary>
    ''' Same outline as Get_Region_From_Segment2 with equal width w on both sides, so the strip is
    ''' 2w wide. Example: start (0,0), base (0,5), ml=1, w=1 gives A=π/2, t1=(0,-1), t2=(0,6) and
    ''' vertices (-1,-1), (1,-1), (1,6), (-1,6), (-1,-1).
    ''' </summary>
    Public Shared Function Get_Region_From_Segment(ByVal PlanSigm As piket, ByVal ml As Double, ByVal w As Double) As piket

        ' ml - остяток от пикета

        If PlanSigm Is Nothing Then Return Nothing
        Dim A As Double = 0.0#
        Dim Apr As Double = PI / 2.0
        With PlanSigm
            Try
                A = Atan2(PlanSigm.base.y - PlanSigm.y, PlanSigm.base.x - PlanSigm.x)
            Catch ex As Exception
            End Try
            If ml > 0 Then
                Dim t1 As New piket(.x - ml * Cos(A), .y - ml * Sin(A))
                Dim t2 As New piket(.base.x + ml * Cos(A), .base.y + ml * Sin(A))
                Dim pt1 As New piket(t1.x + w * Cos(A + Apr), t1.y + w * Sin(A + Apr))
                pt1.Add(New piket(t1.x + w * Cos(A - Apr), t1.y + w * Sin(A - Apr)))
                pt1.Add(New piket(t2.x + w * Cos(A - Apr), t2.y + w * Sin(A - Apr)))
                pt1.Add(New piket(t2.x + w * Cos(A + Apr), t2.y + w * Sin(A + Apr)))
                pt1.Add(New piket(pt1.x, pt1.y))
                Return pt1
            Else
                Dim pt1 As New piket(.x + w * Cos(A + Apr), .y + w * Sin(A + Apr))
                pt1.Add(New piket(.x + w * Cos(A - Apr), .y + w * Sin(A - Apr)))
                pt1.Add(New piket(.base.x + w * Cos(A - Apr), .base.y + w * Sin(A - Apr)))
                pt1.Add(New piket(.base.x + w * Cos(A + Apr), .base.y + w * Sin(A + Apr)))
                pt1.Add(New piket(pt1.x, pt1.y))
                Return pt1
            End If

        End With
    End Function

    ''' <summary>
    ''' Returns a two-point line rather than a ring. With ml&gt;0 it is a cross line through the
    ''' start, moved back by ml and reaching w to each side; otherwise it is the segment shifted
    ''' sideways by |w|.
    ''' </summary>
    Public Shared Function Get_OffSet_From_Segment(ByVal PlanSigm As piket, ByVal ml As Double, ByVal w As Double) As piket
        If PlanSigm Is Nothing Then Return Nothing
        Dim A As Double = 0.0#
        Dim Apr As Double = PI / 2.0
        With PlanSigm
            Try
                A = Atan2(PlanSigm.base.y - PlanSigm.y, PlanSigm.base.x - PlanSigm.x)
            Catch ex As Exception
            End Try
            ' t2 is computed here but does not enter the result.
            If ml > 0 Then
                Dim t1 As New piket(.x - ml * Cos(A), .y - ml * Sin(A))
                Dim t2 As New piket(.base.x + ml * Cos(A), .base.y + ml * Sin(A))
                Dim pt1 As New piket(t1.x + w * Cos(A + Apr), t1.y + w * Sin(A + Apr))
                pt1.Add(New piket(t1.x + w * Cos(A - Apr), t1.y + w * Sin(A - Apr)))
                Return pt1
            Else
                ' Positive w shifts to the right of the direction, and zero or negative w to the
                ' left; w=0 returns the segment itself. Example: start (0,0), base (10,0), w=2
                ' gives (0,-2)-(10,-2), and w=-2 gives (0,2)-(10,2).
                If w > 0 Then
                    Dim pt1 As New piket(.x + w * Cos(A - Apr), .y + w * Sin(A - Apr))
                    pt1.Add(New piket(.base.x + w * Cos(A - Apr), .base.y + w * Sin(A - Apr)))
                    Return pt1
                Else
                    w = Abs(w)
                    Dim pt1 As New piket(.x + w * Cos(A + Apr), .y + w * Sin(A + Apr))
                    pt1.Add(New piket(.base.x + w * Cos(A + Apr), .base.y + w * Sin(A + Apr)))
                    Return pt1
                End If


            End If
        End With
    End Function

    ''' <summary>
    ''' Returns the name of the dynamic block definition behind the reference, not that of an
    ''' anonymous variant. It throws if blkref is Nothing, because its Database is read first.
    ''' </summary>
    Public Shared Function acadnet_Block_GetName_ByDynamicBlockRef(blkref As BlockReference) As String
        Dim gzn As String = ""
        Dim db = blkref.Database
        Using tr = db.TransactionManager.StartTransaction()
            Dim bt = DirectCast(tr.GetObject(db.BlockTableId, OpenMode.ForRead), BlockTable)
            Dim btr = DirectCast(tr.GetObject(blkref.DynamicBlockTableRecord,
                                              OpenMode.ForRead, False, False),
                                 BlockTableRecord)

            gzn = btr.Name
            ' The transaction only reads, so Commit just ends it without changes.
            tr.Commit()
        End Using

        Return gzn
    End Function

    Public Shared Function LoadObjByBlockName(Resourse_dwgfileName As String, bName As String) As ObjectId
        ' SendStringToExecute only queues the text, with the trailing space acting as Enter, so
        ' the command runs after this method has returned; Blk is never assigned, so callers get
        ' the default ObjectId.
        psm_ac.psm_Cmd.psm_commads._WorkDoc.SendStringToExecute("PSM_IB ", True, False, False)
        Dim Blk As ObjectId
        Return Blk
    End Function

    ''' <summary>
    ''' Adds to the existing ExComms list without clearing it, so a repeated run adds the same
    ''' entities again. Only entities that acadnet_Primitive_IsPolyLine accepts are read.
    ''' </summary>
    Public Shared Sub acadnet_Load_ExComms_FromPrimitive()
        Dim ss1 As HostMgd.EditorInput.SelectionSet = acadnet_primitive_Select(psm_Global.psm_Vars.psmSettings.wsComm, "LWPOLYLINE,LINE", "", Nothing)
        If ss1 Is Nothing Then Exit Sub

        For n As Integer = 0 To ss1.Count - 1
            Dim hend As String = ""
            Dim piket1 As piket = Nothing
            Dim ent1 = acadnet_Primitive_GetByID(ss1(n).ObjectId, Nothing, hend, piket1)
            If acadnet_Primitive_IsPolyLine(ent1, "") Then
                Dim c1 As Communic = acadnet_primitive_load_comm_Data(ent1, hend)
                If c1 IsNot Nothing Then psm_Global.psm_Vars.ExComms.Add(c1)
            End If
        Next
    End Sub

    ''' <summary>
    ''' Returns Nothing in three cases: the xdata read fails, no axis results, or the H1 elevation
    ''' marks cannot be built.
    ''' </summary>
    Public Shared Function acadnet_primitive_load_comm_Data(plLwobj As Polyline, Hent As String) As Communic
        Dim smm As New piket(0, 0)
        smm.ID = Hent
        Dim macs As New Communic(smm, "")
        ' Or evaluates both operands, which does no harm here because macs always exists.
        If acadnet_ExComm_GetXdata(macs, "") = False Or macs.AXE Is Nothing Then Return Nothing

        ' The first polyline segment overrides the axis plan coordinates taken from xdata; if that
        ' segment cannot be read, the xdata coordinates stay.
        Try
            Dim segm As Geometry.LineSegment2d = plLwobj.GetLineSegment2dAt(0)
            macs.AXE.x = segm.StartPoint.X
            macs.AXE.y = segm.StartPoint.Y
            macs.AXE.base.x = segm.EndPoint.X
            macs.AXE.base.y = segm.EndPoint.Y

        Catch ex As Exception

        End Try

        Try
            ' The H1 marks at both ends are required; a failure here drops the whole object.
            macs._EH1 = New Otmetka(macs.AXE.H1.H, macs.AXE.H1.type, macs.AXE.H1, False)
            macs._EH2 = New Otmetka(macs.AXE.base.H1.H, macs.AXE.base.H1.type, macs.AXE.base.H1, False)
            ' The H2 marks are optional: a failure leaves _EHt1 and _EHt2 unset, and the object is
            ' still returned.
            Try
                macs._EHt1 = New Otmetka(macs.AXE.H2.H, macs.AXE.H2.type, macs.AXE.H2, True)
                macs._EHt2 = New Otmetka(macs.AXE.base.H2.H, macs.AXE.base.H2.type, macs.AXE.base.H2, True)
            Catch ex As Exception

            End Try

            Return macs
        Catch ex As Exception
            Return Nothing
        End Try
    End Function

    Public Shared Sub acad_primitive_pointToCircle()
        If psm_Global.psm_Vars.mggtPiketsAll Is Nothing Then Exit Sub
        Dim cts As Integer = 0

        With psm_Global.psm_Vars.mggtPiketsAll
            For kp As Integer = 0 To .Count - 1
                ' An entry whose handle does not resolve, or resolves to something other than a
                ' point, is skipped without notice.
                Dim ent1 As Entity = acadnet_Primitive_GetByHandle(.Item(kp).ID, Nothing, False)
                If ent1 Is Nothing OrElse Not TypeOf ent1 Is DBPoint Then Continue For
                Try
                    Dim pt1 As DBPoint = DirectCast(ent1, DBPoint)

                    Dim p As New piket(pt1.Position.X, pt1.Position.Y, New descrH(pt1.Position.Z, "не определен"))
                    Dim Hendl As String = ""
                    acadnet_add_Ellipse(p, 0.2, 0, Hendl, 1.0#, "", "_PSM_GORIZONTALI", 0, 0)
                    ' Only elevations above HErrVAl are written as xdata onto the new ellipse,
                    ' keyed by its handle; a lower point still gets an ellipse, but without data.
                    If pt1.Position.Z > psm_function_system.HErrVAl Then
                        acadnet_Piket_SetXdata(New piket(p.x, p.y, New descrH(pt1.Position.Z, "не определен")) With {.ID = Hendl})
                    End If
                    ' Each drawn ellipse is counted, including those without xdata; a point that
                    ' throws is not counted.
                    cts = cts + 1
                Catch ex As Exception

                End Try
            Next
        End With

        ' No message appears when nothing was drawn.
        If cts > 0 Then psm_function_system.psm_Msg_Box("Добавлено " & cts.ToString & " эллипсов на месте точек", MsgBoxStyle.OkOnly + MsgBoxStyle.OkOnly, "ПС Профиль")
    End Sub

#End Region

End Class
