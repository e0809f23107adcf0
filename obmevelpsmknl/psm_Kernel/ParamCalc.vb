' Gathers the levels and diameters of the pipes that meet at a connection point and formats them
' for display. GetDiaConnAll adds entries for the pipes on either side of a column. GetDiaConn
' then adds pipes of other same-type routes whose start or end sits on that point. All of these
' calls fill one shared InfoConn list. GetMainTrbInfo picks the main entry from that list, and
' getInfoConn reads it by index with a fallback.
Imports obmevel.psm_knl.sys_prFilter
Imports obmevel.psm_knl.psm_Global

Namespace psm_Kernel


Public Class ParamCalc

    Sub New(ByVal _t1 As Integer, ByVal _t2 As Integer, ByVal u1 As Double, ByVal modeU As Integer,
            ByVal fl As Boolean, ByVal minG As Double, calcMd As Integer, Per As Boolean, PerH As Double, NamePr As String)
        flStartUklon = fl
        t1 = _t1
        t2 = _t2
        modeUkl = modeU
        StartUklon = u1
        MinGL = minG
        CamlcMode = calcMd
        Perepad = Per
        PerepadH = PerH
        NamePravilaUklonov = NamePr
    End Sub

    Public MinGL As Double
    Public t1 As Integer
    Public t2 As Integer
    Public StartUklon As Double
    Public modeUkl As Integer
    Public flStartUklon As Boolean
    Public CamlcMode As Integer
    Public Perepad As Boolean
    Public PerepadH As Double
    Public NamePravilaUklonov As String
End Class


Public Class InfoConn


    Public otm As Double
    Public dia As Integer
    Public dh As Double
    ''' <summary>
    ''' Values under 0.001, including zero and negatives, print as a dash. Other values are rounded
    ''' and any point separator becomes a comma, e.g. 1.23456 with rnd 2 gives "1,23".
    ''' </summary>
    Public Function Preset(ByVal val As Double, ByVal rnd As Integer) As String
        If val < 0.001 Then Return "-"
        Return Math.Round(val, rnd).ToString.Replace(".", ",")
    End Function
    Public Function PresetInt(ByVal val As Integer) As String
        If val = 0 Then Return "-"
        Return val.ToString
    End Function

    Public Function PresentDia() As String
        Return PresetInt(dia)
    End Function

    Public Function PresentdH(ByVal rnd As Integer) As String

        Return Preset(dh, rnd)
    End Function
    Public Function Presentlot(ByVal rnd As Integer) As String

        Return Preset(otm, rnd)
    End Function
    ''' <summary>
    ''' Gives the level above a reference level, e.g. otm 101.25 and minLot 100.5 give dh 0.75; a
    ''' negative dh prints as a dash through PresentdH.
    ''' </summary>
    Public Sub CalcDh(ByVal minLot As Double)

        dh = otm - minLot

    End Sub


    Public Sub New(ByVal lot As Double, ByVal d As Integer, ByVal rnd As Integer)

        otm = Math.Round(lot, rnd)
        dia = d

    End Sub

End Class

Public Module psm_connector_nodes

    ''' <summary>
    ''' The right pipe contributes its start level from AXE.H1 and the left pipe its end level from
    ''' AXE.base.H1. Each level is that height plus sw/1000, rounded to rnd_I, e.g. 100.25 +
    ''' 150/1000 = 100.4. A null column, or one with neither pipe, adds nothing.
    ''' </summary>
    Public Sub GetDiaConnAll(ByVal col As DataColdec, ByRef info As List(Of InfoConn), ByVal rnd_I As Integer)
        If col Is Nothing Then Exit Sub
        Dim tr As Communic
        tr = col._RightTrb
        Dim outside As Boolean = False
        If tr Is Nothing Then
            tr = col._LeftTrb
            If tr Is Nothing Then Exit Sub
            outside = True
        Else
            Dim ot As Double = Math.Round(tr.AXE.H1.H + tr.sw / 1000, rnd_I)
            Dim dia As Integer = tr.GetProjectDia(False)

            Dim nfo As New InfoConn(ot, dia, rnd_I)
            info.Add(nfo)

        End If

        Dim tr2 As Communic = col._LeftTrb
        If tr2 IsNot Nothing Then
            Dim ot As Double = Math.Round(tr2.AXE.base.H1.H + tr2.sw / 1000, rnd_I)
            Dim dia As Integer = tr2.GetProjectDia(False)
            Dim nfo As New InfoConn(ot, dia, rnd_I)
            info.Add(nfo)

        End If


        ' When outside is set, GetDiaConn compares against the end point of the left pipe instead
        ' of the start point of the right pipe.
        GetDiaConn(tr, outside, info)

    End Sub

    ''' <summary>
    ''' Returns the entry with the lowest otm and breaks ties by the largest dia, e.g. (100.1, 200),
    ''' (100.1, 300), (100.5, 400) yields (100.1, 300). An empty list returns Nothing.
    ''' </summary>
    Public Function GetMainTrbInfo(ByVal info As List(Of InfoConn)) As InfoConn
        Dim srt = From x In info Order By x.otm Select x
        Dim lst = srt.ToList.FindAll(Function(x) x.otm = srt.ElementAtOrDefault(0).otm)

        If lst.Count = 1 Then Return lst(0)
        If lst.Count > 1 Then
            Dim lst2 = From x In lst Order By x.dia Select x
            Return lst2(lst2.Count - 1)
        End If
        Return Nothing
    End Function
    ''' <summary>
    ''' Points are compared after rounding x and y to 3 decimals, so coordinates equal to that
    ''' precision count as the same node. Routes of another TypeComm, and the pipe's own route, are
    ''' skipped. Matching diameters are joined with slashes, e.g. "200/300", or the result is "-"
    ''' when nothing matches.
    ''' </summary>
    Public Function GetDiaConn(ByVal Trb As Communic, ByVal asRight As Boolean, ByRef info As List(Of InfoConn)) As String
        Dim Rnd As Integer = 3
        Dim MyTrassa As Trassa = Trb.MyTrassa
        Dim Typecomm As String = MyTrassa.TypeComm

        Dim res As String = ""
        Dim PrevSeg As piket = Trb.AXE.PlanSegment
        If asRight Then
            PrevSeg = Trb.AXE.PlanSegment.base
        End If


        For Each tr As Trassa In psm_Vars.PrTrasses
            If tr.TypeComm = Typecomm Then
                If tr.AXE.ID <> MyTrassa.AXE.ID Then

                    For Each ctrb As Communic In tr.Trubs
                        Dim pik As piket = ctrb.AXE.PlanSegment
                        Dim X As Double = Math.Round(pik.x, Rnd)
                        Dim y As Double = Math.Round(pik.y, Rnd)
                        Dim X0 As Double = Math.Round(PrevSeg.x, Rnd)
                        Dim y0 As Double = Math.Round(PrevSeg.y, Rnd)
                        If X = X0 And y = y0 Then

                            res &= ctrb.GetProjectDia(False).ToString & " "
                            ' Levels here are rounded to 3 decimals, as InfoConn rounds them.
                            Dim ot0 As Double = Math.Round(ctrb.AXE.H1.H + ctrb.sw / 1000, Rnd)
                            Dim nfo0 As New InfoConn(ot0, ctrb.GetProjectDia(False), Rnd)
                            info.Add(nfo0)
                        End If
                        Dim pikend As piket = ctrb.AXE.PlanSegment.base
                        Dim X1 As Double = Math.Round(pikend.x, Rnd)
                        Dim y1 As Double = Math.Round(pikend.y, Rnd)
                        If X1 = X0 And y1 = y0 Then

                            res &= ctrb.GetProjectDia(False).ToString & " "
                            ' At a pipe's end the level comes from the base point's H1, mirroring
                            ' the start-level calculation above.
                            Dim ot As Double = Math.Round(ctrb.AXE.base.H1.H + ctrb.sw / 1000, Rnd)
                            Dim nfo As New InfoConn(ot, ctrb.GetProjectDia(False), Rnd)
                            info.Add(nfo)
                        End If
                    Next

                End If
            End If
        Next
        If res = "" Then Return "-"
        Return res.Trim.Replace(" ", "/")
    End Function

    ''' <summary>
    ''' An out-of-range index yields a zero entry, and Preset and PresetInt render its values as
    ''' dashes.
    ''' </summary>
    Public Function getInfoConn(ByVal ind As Integer, ByVal info As List(Of InfoConn)) As InfoConn
        Try
            Return info(ind)
        Catch ex As Exception
            Return New InfoConn(0, 0, 3)
        End Try

    End Function


End Module
End Namespace
