' Works out positions, lengths and ground heights along a route (Trassa) from its plan axis AXE
' and its list of pipes Trubs. Most methods first call AXE.Reset and then step through the axis
' with MoveNext, adding up segment lengths to turn a chainage into a segment and a local offset,
' or back again. The AXE enumerator is shared, so each walk starts over and leaves it at its end.
' Techno_Len adds each pipe's technical length to its riser heights from Len_Stoak, and that call
' also writes HStartEx and HEndEx.
Imports obmevel.psm_Global
Imports obmevel.psm_Kernel.psm_Kernel
Imports obmevel.psm_knl.psm_Global
Imports obmevel.psm_knl.psm_User
Imports psm_atm.obmevel
Imports System.ComponentModel
Imports System.Math
Namespace psm_Kernel
Partial Class Trassa
    Inherits sys_filter_propertyBase

    ''' <summary>
    ''' The layer named by SolutionName decides the lock state. Any failure, such as a missing
    ''' layer, gives False.
    ''' </summary>
    Function IsLock() As Boolean
        Try
            Dim id = ObjAcfNet.acadnet_Primitive_GetByHandle(Me.AXE.ID)
            Dim L = __WorkDoc.Layers.Item(Me.SolutionName)
            Return L.Lock
        Catch ex As Exception
            Return False
        End Try
    End Function
    Function GetSegments() As arrPikets
        Dim res As New arrPikets
        AXE.Reset()
        While AXE.MoveNext
            res.Add(AXE.GetCurrentSegment)
        End While
        Return res
    End Function

    ''' <summary>
    ''' Returns the first pipe whose chainage range [AXE.x, AXE.base.x] holds x and whose axis gives
    ''' a point there. That point's H1.H is then lowered by the pipe's DH2. The result is Nothing
    ''' when no pipe covers x.
    ''' </summary>
    Function get_piket_byLen_NizTrn(x As Double) As piket
        Dim res As piket = Nothing

        Dim ms As Double = Me.ms.x
        Dim itr = 0
        For Each trb As Communic In Me.Trubs

            Dim ms1 = trb.AXE.x
            Dim ms2 = trb.AXE.base.x
            If x >= ms1 And x <= ms2 Then
                res = trb.AXE.pGetCurrentH(x, False)
                If Not res Is Nothing Then
                    res.H1.H = res.H1.H - trb.DH2
                    Exit For
                End If
            End If
            itr += 1
        Next
        Return res
    End Function


    ''' <summary>
    ''' The result always holds two items, first and last segment. With one segment both are the
    ''' same object; with an empty axis both are Nothing.
    ''' </summary>
    Function GetFirstAndLastSigmentsFromPlan() As List(Of piket)
        AXE.Reset()
        Dim p As piket = Nothing
        Dim fP As piket = Nothing
        While AXE.MoveNext
            If fP Is Nothing Then fP = AXE.GetCurrentSegment
            p = AXE.GetCurrentSegment
        End While
        Dim res As New List(Of piket)
        res.Add(fP) : res.Add(p)
        Return res
    End Function
    ''' <summary>
    ''' Example: segments 10 and 15, Len 18. The running total reaches 25 on the second segment, so
    ''' dLen is 7 and PartLen is 15-7=8. A Len past the full length returns Nothing.
    ''' </summary>
    Function Get_PlanPnt_by_Len(Len As Double) As piket
        AXE.Reset()
        Dim getLen2 = 0.0
        While AXE.MoveNext
            getLen2 += AXE.Current.Len(Nothing)
            If getLen2 >= Len Then
                Dim dLen = getLen2 - Len
                Dim PartLen = AXE.Current.Len(Nothing) - dLen
                Return AXE.Current.PiketByLen(PartLen)
            End If
        End While
        Return Nothing
    End Function
    ''' <summary>
    ''' Returns (distance from the segment start, distance to its end) for the segment holding
    ''' GlobaLen. Example: segments 10 and 15 and GlobaLen 18 give (8, 7). Both bounds are
    ''' inclusive, so 10 matches the first segment as (10, 0). (0, 0) means out of range.
    ''' </summary>
    Function Get_Len_Local(GlobaLen As Double) As psm_point2d
        Dim lenT As Double = 0.0
        Dim getLen2 = 0.0
        AXE.Reset()
        While AXE.MoveNext
            Dim L1 = getLen2
            lenT = AXE.GetCurrentSegment.Len(Nothing)
            Dim L2 = getLen2 + lenT
            If GlobaLen >= L1 And GlobaLen <= L2 Then
                Return New psm_point2d(GlobaLen - getLen2, getLen2 + lenT - GlobaLen)
            End If
            getLen2 += lenT
        End While
        Return New psm_point2d(0, 0)
    End Function
    Function Get_Len_Full() As Double
        AXE.Reset()
        Dim getLen2 = 0.0
        While AXE.MoveNext
            getLen2 += AXE.Current.Len(Nothing)
        End While
        Return getLen2
    End Function

    ''' <summary>
    ''' Returns the height of the riser on the right (RV_Trb) or left (LV_Trb) of trb, as the
    ''' absolute difference between its start and base heights. Exit Function returns 0 when there
    ''' is no such riser. For the last pipe the right side also sets HEndEx, and for the first pipe
    ''' the left side sets HStartEx.
    ''' </summary>
    Function Len_Stoak(trb As Communic, Right As Boolean, Optional WithCompareDia As Boolean = False) As Double
        If trb Is Nothing Then Return 0
        '##список пикетов прямых пересечений и перекидок - ограниченные линии##
        Dim ListStoak As Double = 0
        If Right Then
            If trb.RV_Trb Is Nothing Then Exit Function
            If trb.GetNextTrb(1) Is Nothing Then
                StdVal_SetHval(HEndEx, trb.RV_Trb.AXE.base.H1.H, True, True)
            End If
            ListStoak = Abs(trb.RV_Trb.AXE.H1.H - trb.RV_Trb.AXE.base.H1.H)
            ' With the diameter check, a riser whose project diameter differs from the pipe's
            ' counts as 0.
            If WithCompareDia = True Then
                If trb.GetProjectDia <> trb.RV_Trb.GetProjectDia Then ListStoak = 0
            End If
        Else
            If trb.LV_Trb Is Nothing Then Exit Function
            If trb.GetPrevTrb(1) Is Nothing Then
                StdVal_SetHval(HStartEx, trb.LV_Trb.AXE.H1.H, True, True)
            End If
            ListStoak = Abs(trb.LV_Trb.AXE.H1.H - trb.LV_Trb.AXE.base.H1.H)
            If WithCompareDia = True Then
                If trb.GetProjectDia <> trb.LV_Trb.GetProjectDia Then ListStoak = 0
            End If
        End If
        Return ListStoak
    End Function
    <Description("Технлогическая длина сети (трубопровода или кабеля), м.")>
    <Category(" Общие")>
    <DisplayName("Длина сети")>
    <Browsable(True)>
    Public ReadOnly Property Techno_Len() As Double
        Get
            ' Sums each pipe's Tech_Len plus its left riser, and adds the right riser once, on the
            ' pipe with no next pipe. Reading this property therefore also sets HStartEx and
            ' HEndEx through Len_Stoak.
            Dim Spls As Double = 0

            Dim GNBObrLen As Double = Get_Len_Full()

            For Each trb As Communic In Me.Trubs
                ' When the HDD cut applies, the pipe whose range spans the full plan length adds
                ' only its share and the sum stops there. Example: x 90, base 110, cut at 100 and
                ' Tech_Len 22 give a=0.5, so it adds 11.
                If Me.IsGNB And Me.gnbObrez = "Да" And trb.AXE.x < GNBObrLen And
                trb.AXE.base.x >= GNBObrLen Then
                    Dim FullTrbRaz As Double = trb.AXE.base.x - trb.AXE.x
                    Dim TrbCurrRaz As Double = GNBObrLen - trb.AXE.x
                    Dim a As Double = TrbCurrRaz / FullTrbRaz
                    Dim TrbCurrLen As Double = a * trb.Tech_Len
                    Spls += TrbCurrLen   ' *Коэф обрезки ГНБ
                    Exit For
                End If
                Spls += (trb.Tech_Len + Len_Stoak(trb, False, False))
                If trb.GetNextTrb(1) Is Nothing Then
                    Spls += Len_Stoak(trb, True, False)
                End If
            Next
            Return Round(Spls, 1)
        End Get
    End Property
    ''' <summary>
    ''' Returns the chainage of the first segment that holds PlanPnt: the length walked so far plus
    ''' the 2D straight distance from the segment start to the point. It returns -1 when no segment
    ''' holds the point.
    ''' </summary>
    Function Get_Len_ByPlanPnt(PlanPnt As piket, Optional ByVal strict As Boolean = True) As Double
        AXE.Reset()
        Dim CurrLen As Double = 0
        ' Without strict the point may lie off the axis by the plan tolerance of the settings.
        Dim dopusk As Double = 0
        If Not strict AndAlso psm_Vars.psmSettings IsNot Nothing Then dopusk = psm_Vars.psmSettings.DopuskPlanLen
        While AXE.MoveNext
            Dim seg As piket = AXE.GetCurrentSegment
            If seg.InLine(PlanPnt, Nothing, dopusk) Then
                Return CurrLen + functions.MakeLine(New piket(seg.x, seg.y, Nothing, Nothing, Nothing, Nothing, ""), New piket(PlanPnt.x, PlanPnt.y, Nothing, Nothing, Nothing, Nothing, "")).Len(Nothing)
            Else
                CurrLen += AXE.Current.Len(Nothing)
            End If
        End While
        Return -1
    End Function
    ''' <summary>
    ''' Returns the start and end chainage of the segment holding CurrX. Example: segments 10 and 15
    ''' and CurrX 18 give (10, 25). Out of range gives (0, 0).
    ''' </summary>
    Function Get_CurrToSigmentX1_X2(CurrX As Double) As psm_point2d
        Dim lenT As Double = 0.0
        Dim getLen2 = 0.0
        AXE.Reset()
        While AXE.MoveNext
            Dim L1 = getLen2
            lenT = AXE.GetCurrentSegment.Len(Nothing)
            Dim L2 = getLen2 + lenT
            If CurrX >= L1 And CurrX <= L2 Then
                Return New psm_point2d(getLen2, getLen2 + lenT)
            End If
            getLen2 += lenT
        End While
        Return New psm_point2d(0, 0)
    End Function


    ''' <summary>
    ''' Gives the first point found for xk over every segment's ProfLines. An exception ends the
    ''' search and returns Nothing.
    ''' </summary>
    Function GetBlkZemPiket(xk As Double) As piket
        With AXE
            .Reset()
            While .MoveNext
                Try
                    If .Current.ProfLines IsNot Nothing Then
                        For i = 0 To AXE.Current.ProfLines.Count - 1
                            Dim p As piket = AXE.Current.ProfLines(i).pGetCurrentH(xk, False)
                            If p IsNot Nothing Then Return p
                        Next
                    End If
                Catch ex As Exception
                    Exit While
                End Try
            End While
        End With
        Return Nothing
    End Function

    Function GetRedZemPiket(xk As Double) As piket
        With AXE
            .Reset()
            While .MoveNext
                Try
                    If .Current.RedProfLines IsNot Nothing Then
                        For i = 0 To AXE.Current.RedProfLines.Count - 1
                            Dim p As piket = AXE.Current.RedProfLines(i).pGetCurrentH(xk, False)
                            If p IsNot Nothing Then Return p
                        Next
                    End If
                Catch ex As Exception
                    Exit While
                End Try
            End While
        End With
        Return Nothing
    End Function
    ''' <summary>
    ''' Same as the red version but over ingProfLines, and it passes True to pGetCurrentH.
    ''' </summary>
    Function GetIngZemPiket(xk As Double) As piket
        With AXE
            .Reset()
            While .MoveNext
                Try
                    If .Current.ingProfLines IsNot Nothing Then
                        For i = 0 To AXE.Current.ingProfLines.Count - 1
                            Dim p As piket = AXE.Current.ingProfLines(i).pGetCurrentH(xk, True)
                            If p IsNot Nothing Then Return p
                        Next
                    End If
                Catch ex As Exception
                    Exit While
                End Try
            End While
        End With
        Return Nothing
    End Function

    ''' <summary>
    ''' ox is scaled by ms.x into profile units. Each line is probed at that x and, failing that,
    ''' 0.01 lower. The bp Is Nothing guards keep the first hit even though the loop goes on.
    ''' </summary>
    Function GetRedZem(ox As Double) As Double
        Dim M As Double = ms.x
        Dim bp As piket = Nothing
        With AXE
            .Reset()
            While .MoveNext
                Try
                    If .Current.RedProfLines IsNot Nothing Then
                        For i = 0 To AXE.Current.RedProfLines.Count - 1
                            If bp Is Nothing Then bp = AXE.Current.RedProfLines(i).pGetCurrentH(ox * M, False)
                            If bp Is Nothing Then bp = AXE.Current.RedProfLines(i).pGetCurrentH(ox * M - 0.01, False)
                        Next
                    End If
                Catch ex As Exception
                    Exit While
                End Try
            End While
        End With
        ' If nothing was found, bp is Nothing. The exception then returns HErrVAl.
        Try
            Return bp.H1.H
        Catch ex As Exception
            Return HErrVAl()
        End Try
    End Function
End Class
End Namespace
