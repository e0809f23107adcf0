' Files communication segments into a grid of square cells of side psm_Vars.SizeLocal held in
' psm_Vars.LocalRange, and then queries that grid. Cell (j, m) starts at world coordinates
' ((indexRange.x + j)·SizeLocal, (indexRange.y + m)·SizeLocal), so a coordinate's array index is
' Floor(coord / SizeLocal) minus indexRange. The source number picks both the geometry and the
' list in each cell: 1 uses AXE and eCmm, while 2 and 3 use AXE.PlanSegment with pCmm and sCmm.
' index_Add_AnyComm_LocalSpace fills the lists that SelectAnyCommForLine reads, and the clear
' routines empty lists only in cells that already exist. Select_Comms_For_PrLine does not use the
' grid.
Option Strict Off
Option Explicit On
Imports psm_atm.ATM_READ.GIP
Imports psm_atm.Main
Imports System.Math
Imports VB = Microsoft.VisualBasic
Imports System.Threading.Thread
Imports obmevel.psm_knl.psm_Global

Namespace psm_User
Partial Public Class functions

    ''' <summary>
    ''' Each segment is filed in every cell its line actually meets, not in every cell of its
    ''' bounding box, and cells are created on first use. When clearData is set, this source's lists
    ''' are emptied first so that a repeated run does not file the same segment twice.
    ''' </summary>
    Public Shared Sub index_Add_AnyComm_LocalSpace(ByVal comms As psm_Kernel.Communics, ByVal source As Integer, ByVal clearData As Boolean, ByVal test As Boolean)

        If clearData Then index_Clear_Comms_LocalSpace(source)
        Dim t As Object

        Dim i As Integer, j As Integer, m As Integer

        Dim LocalSpace As psm_Kernel.piket
        Dim Local_space As psm_Kernel.piket
        Dim commLine As psm_Kernel.piket

        Dim all_ind_Rect As psm_Kernel.piket

        Dim all_ind_Rect2 As psm_Kernel.piket

        Dim sizeLocal = psm_Vars.SizeLocal

        Dim ValErr As Integer = 0

        psm_Vars.CurrTypeObjLoad = "индексирование участков сетей"
        ' Progress is reported every 1000 segments for large sets and every 100 otherwise, and a
        ' failure of the progress display is ignored.
        t = IIf(comms.Count > 1000, 1000, 100)
        For i = 0 To comms.Count - 1
            If (i Mod t = 0) Then
                Try
                    psm_Vars.prog_load.OutCurrent_(i, comms.Count)
                Catch ex As Exception
                End Try
            End If
            If (source = 1) Then
                LocalSpace = comms(i).AXE.ClientRect
            Else
                LocalSpace = comms(i).AXE.PlanSegment.ClientRect
            End If

            ' Bounding-box corners become absolute cell numbers. For example, with SizeLocal 100 a
            ' corner at x = 250 gives 2, and with indexRange.x = 1 that is array column 1.
            all_ind_Rect = New psm_Kernel.piket(Floor(LocalSpace.x / sizeLocal), Floor(LocalSpace.y / sizeLocal))
            all_ind_Rect2 = New psm_Kernel.piket(Floor(LocalSpace.base.x / sizeLocal), Floor(LocalSpace.base.y / sizeLocal))

            Try

                Dim indI As psm_Kernel.piket
                indI = New psm_Kernel.piket(all_ind_Rect.x - psm_Vars.indexRange.x, all_ind_Rect.y - psm_Vars.indexRange.y, Nothing, Nothing, New psm_Kernel.piket(all_ind_Rect2.x - psm_Vars.indexRange.x, all_ind_Rect2.y - psm_Vars.indexRange.y))

                ' Indices are not clamped to the array bounds here. A segment reaching outside
                ' LocalRange throws inside the Try, is counted in ValErr and may be left filed in
                ' only some of its cells.
                For j = indI.x To indI.base.x
                    For m = indI.y To indI.base.y

                        If (psm_Vars.LocalRange(j, m) Is Nothing) Then
                            ' A new cell's origin is computed back from its array index. For
                            ' example, j = 1 with indexRange.x = 1 and SizeLocal 100 gives x =
                            ' 200.
                            psm_Vars.LocalRange(j, m) = New psm_Global.LocalRect(New psm_Kernel.piket((psm_Vars.indexRange.x + j) * sizeLocal, (psm_Vars.indexRange.y + m) * sizeLocal))
                        End If

                        ' Copy leaves the stored cell origin unchanged, and Add appends the
                        ' opposite corner to form the rectangle that is tested against the line.
                        Local_space = psm_Vars.LocalRange(j, m).pos.Copy(True)
                        Local_space.Add(New psm_Kernel.piket(Local_space.x + sizeLocal, Local_space.y + sizeLocal))

                        If (source = 1) Then
                            commLine = comms(i).AXE
                        Else
                            commLine = comms(i).AXE.PlanSegment
                        End If

                        ' Overlap with the bounding box is not enough on its own; only cells that
                        ' the segment's line meets receive the segment.
                        If Local_space.Rect_UnionLine(commLine) Then
                            If (source = 1) Then
                                psm_Vars.LocalRange(j, m).eCmm.Add(comms(i))
                            End If

                            If (source = 2) Then
                                psm_Vars.LocalRange(j, m).pCmm.Add(comms(i))
                            End If

                            If (source = 3) Then
                                psm_Vars.LocalRange(j, m).sCmm.Add(comms(i))
                            End If
                        End If
                    Next

                Next


            Catch ex As Exception
                ValErr += 1
            End Try

        Next i

        ' A single summary message reports how many segments could not be filed.
        If (ValErr > 0) Then
            psm_function_system.psm_Msg_Box(CStr(ValErr) + " объектов не распределено", vbOKOnly, "ПС Профиль")
        End If

        psm_Vars.CurrTypeObjLoad = ""

    End Sub

    ''' <summary>
    ''' typeZem 0 to 3 selects eTrg, pTrg, gTrg or iTrg. Cells never created stay Nothing, and any
    ''' exception, including one from an unallocated grid, is swallowed.
    ''' </summary>
    Public Shared Sub index_Clear_Treangs_LocalSpace(ByVal typeZem As Integer)
        Dim k As Integer, p As Integer

        Try

            For k = 0 To UBound(psm_Vars.LocalRange, 1)
                For p = 0 To UBound(psm_Vars.LocalRange, 2)
                    If (psm_Vars.LocalRange(k, p) Is Nothing) Then


                    Else
                        If typeZem = 0 Then psm_Vars.LocalRange(k, p).eTrg = New psm_Kernel.arrPikets()
                        If typeZem = 1 Then psm_Vars.LocalRange(k, p).pTrg = New psm_Kernel.arrPikets()
                        If typeZem = 2 Then psm_Vars.LocalRange(k, p).gTrg = New psm_Kernel.arrPikets()
                        If typeZem = 3 Then psm_Vars.LocalRange(k, p).iTrg = New psm_Kernel.arrPikets()

                    End If

                Next
            Next

        Catch ex As Exception

        End Try
    End Sub


    ''' <summary>
    ''' Source uses the same numbering as index_Add_AnyComm_LocalSpace. Only the selected list is
    ''' replaced with a new empty collection, and the other lists are left untouched.
    ''' </summary>
    Public Shared Sub index_Clear_Comms_LocalSpace(ByVal Source As Integer)
        Dim k As Integer, p As Integer

        Try

            For k = 0 To UBound(psm_Vars.LocalRange, 1)
                For p = 0 To UBound(psm_Vars.LocalRange, 2)
                    If (psm_Vars.LocalRange(k, p) Is Nothing) Then
                    Else
                        If (Source = 1) Then psm_Vars.LocalRange(k, p).eCmm = New psm_Kernel.Communics()
                        If (Source = 2) Then psm_Vars.LocalRange(k, p).pCmm = New psm_Kernel.Communics()
                        If (Source = 3) Then psm_Vars.LocalRange(k, p).sCmm = New psm_Kernel.Communics()
                    End If

                Next
            Next

        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Unlike the clear routines, this checks for an unallocated grid before calling UBound, then
    ''' sets FlRemove to False on every point in ePks of each existing cell.
    ''' </summary>
    Public Shared Sub ResetFlRemovePointsLocaSpace()
        Dim i As Integer, j As Integer, k As Integer

        If psm_Vars.LocalRange Is Nothing Then Exit Sub
        For i = 0 To UBound(psm_Vars.LocalRange, 1)
            For j = 0 To UBound(psm_Vars.LocalRange, 2)

                If psm_Vars.LocalRange(i, j) Is Nothing Then

                Else
                    For k = 0 To psm_Vars.LocalRange(i, j).ePks.Count - 1
                        psm_Vars.LocalRange(i, j).ePks.Item(k).FlRemove = False
                    Next
                End If

            Next
        Next
    End Sub

    ''' <summary>
    ''' Scans SvComms for source 3 and PrComms otherwise, skipping segments of the trassa whose ID
    ''' is ActiveIDTrs and segments flagged autoFutlar. It returns those whose plan segment has zero
    ''' crossings with ProjLine.
    ''' </summary>
    Public Shared Function Select_Comms_For_PrLine(ByVal ProjLine As psm_Kernel.piket, ByVal source As Integer, ByVal ActiveIDTrs As String) As psm_Kernel.Communics
        Dim comms As Object = IIf(source = 3, psm_Vars.SvComms, psm_Vars.PrComms)
        Dim count As Integer
        Dim result As New psm_Kernel.Communics()
        count = 0
        Dim cmm As psm_Kernel.Communic
        Dim crossCount As Integer
        Dim crossPoints() As psm_Kernel.piket

        For Each cmm In CType(comms, psm_Kernel.Communics)
            If cmm.MyTrassa.AXE.ID <> ActiveIDTrs AndAlso Not cmm.autoFutlar Then
                count += 1
                ' A fresh two-slot buffer is made on each iteration for CrossLine to write
                ' crossing points into.
                crossPoints = New psm_Kernel.piket() {Nothing, Nothing}
                crossCount = ProjLine.CrossLine(cmm.AXE.PlanSegment, cmm.AXE.PlanSegment.base, crossPoints, 0, True)
                If crossCount = 0 Then
                    result.Add(cmm)
                End If
            End If
        Next

        Return result
    End Function

    ''' <summary>
    ''' Only cells inside the line's bounding box, clamped to the grid, are examined, and of those
    ''' only cells the line meets. Segments are collected from the list chosen by source.
    ''' </summary>
    Public Shared Function SelectAnyCommForLine(ByVal Line As psm_Kernel.piket, ByVal source As Integer, ByVal ActID As String) As psm_Kernel.Communics
        Dim lineRect As psm_Kernel.piket
        Dim sizeLocal As Integer
        Dim indRange As psm_Kernel.piket, indMax As psm_Kernel.piket, indMin As psm_Kernel.piket
        Dim result As New psm_Kernel.Communics()

        Dim ix As Integer, iy As Integer
        Dim cell As psm_Kernel.piket
        Dim cellComms As psm_Kernel.Communics
        Dim isNew As Boolean
        Dim cmmID As String
        Dim cmm As psm_Kernel.Communic
        Dim ci As Integer, ri As Integer
        Dim existID As String
        Dim existing As psm_Kernel.Communic
        Dim isRemote As Boolean

        lineRect = Line.ClientRect
        sizeLocal = psm_Vars.SizeLocal
        indMin = New psm_Kernel.piket(Floor(lineRect.x / sizeLocal), Floor(lineRect.y / sizeLocal))
        indMax = New psm_Kernel.piket(Floor(lineRect.base.x / sizeLocal), Floor(lineRect.base.y / sizeLocal))
        indRange = New psm_Kernel.piket(indMin.x - psm_Vars.indexRange.x, indMin.y - psm_Vars.indexRange.y, Nothing, Nothing, New psm_Kernel.piket(indMax.x - psm_Vars.indexRange.x, indMax.y - psm_Vars.indexRange.y))
        ' Clamping stops a line that lies partly outside the grid from indexing out of range, and
        ' a line wholly outside gives an empty loop range.
        indRange.x = Max(indRange.x, 0)
        indRange.y = Max(indRange.y, 0)
        indRange.base.x = Min(indRange.base.x, UBound(psm_Vars.LocalRange, 1))
        indRange.base.y = Min(indRange.base.y, UBound(psm_Vars.LocalRange, 2))

        For ix = indRange.x To indRange.base.x
            For iy = indRange.y To indRange.base.y
                If psm_Vars.LocalRange(ix, iy) IsNot Nothing Then
                    cell = psm_Vars.LocalRange(ix, iy).pos.Copy(True)
                    cell.Add(New psm_Kernel.piket(cell.x + sizeLocal, cell.y + sizeLocal))
                    ' A segment filed in several crossed cells is added to result only once.
                    If cell.Rect_UnionLine(Line) Then
                        cellComms = Nothing
                        If source = 1 Then cellComms = psm_Vars.LocalRange(ix, iy).eCmm
                        If source = 2 Then cellComms = psm_Vars.LocalRange(ix, iy).pCmm
                        If source = 3 Then cellComms = psm_Vars.LocalRange(ix, iy).sCmm

                        If cellComms IsNot Nothing Then
                            For ci = 0 To cellComms.Count - 1
                                isNew = True
                                cmm = cellComms(ci)
                                If source <> 1 Then
                                    cmmID = cmm.MyTrassa.AXE.ID
                                Else
                                    cmmID = cmm.AXE.ID
                                End If

                                ' For source 1, the loop compares the segment with each one
                                ' already collected by AXE.ID. isNew becomes False on a matching
                                ' ID, or when the collected segment's primitive is not found by
                                ' COMM_ACAD_PRIMITIVE_ISEXIST. If either segment has FL_IS_REMOTE,
                                ' the loop stops and keeps the value from earlier comparisons,
                                ' which is True if it stops on the first.
                                If source = 1 Then
                                    For ri = 0 To result.Count - 1
                                        existing = result(ri)
                                        If cmm.FL_IS_REMOTE Or existing.FL_IS_REMOTE Then Exit For
                                        existID = existing.AXE.ID
                                        isNew = Not (cmmID = existID) And psm_acad_Global.ObjAcCmd.COMM_ACAD_PRIMITIVE_ISEXIST(existID)
                                        If Not isNew Then Exit For
                                    Next
                                Else
                                    ' For sources 2 and 3, the segment's trassa ID is compared
                                    ' with ActID. Source 2 always excludes a match, while source 3
                                    ' excludes it only when the active trassa is reported remote.
                                    ' Segments already collected are detected by reference.
                                    isRemote = psm_acad_Global.ObjAcCmd.psm_isRemote(psm_Vars.ActiveTrassa, True)
                                    If isRemote And source = 3 Then
                                        If ActID = cmmID Then isNew = False
                                    ElseIf ActID = cmmID And Not (source = 3) Then
                                        isNew = False
                                    End If
                                    For ri = 0 To result.Count - 1
                                        If result(ri) Is cmm Then isNew = False
                                    Next
                                End If

                                If isNew Then result.Add(cellComms(ci))
                            Next
                        End If
                    End If
                End If
            Next
        Next

        Return result
    End Function

End Class

End Namespace
