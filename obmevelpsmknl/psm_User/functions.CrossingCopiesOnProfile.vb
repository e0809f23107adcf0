Imports obmevel.psm_knl.psm_Kernel
Imports obmevel.psm_knl.psm_Global

Namespace psm_User
Partial Public Class functions

    ''' <summary>
    ''' Data of the subcatalog named name in the records of a catalog, which hold a name and then
    ''' its data; "" when the catalog has no such subcatalog. Names match without regard to case.
    ''' </summary>
    Public Shared Function Get_DB_SubCatalog_ByName(ByVal name As String, ByVal records As List(Of String)) As String
        If records Is Nothing Or name Is Nothing Then Return ""
        For i As Integer = 0 To records.Count - 2 Step 2
            If records(i) IsNot Nothing AndAlso records(i).Trim.ToUpper = name.Trim.ToUpper Then
                Return If(records(i + 1), "")
            End If
        Next
        Return ""
    End Function

    ''' <summary>Leader text of a GNB point: its name, the kind of level and the level, "1 в.скв. 100,25".</summary>
    Public Shared Function FORMAT_GNB_POINT(ByVal name As String, ByVal h As descrH) As String
        Return name & " " & h.type & " " & h.FH(True)
    End Function

    ''' <summary>
    ''' Name of an existing network read from its layer: the network type the layer names, or the
    ''' layer name itself.
    ''' </summary>
    Public Shared Function Set_comm_Name_ByLaeyr(ByVal layername As String) As String
        If layername Is Nothing Then Return ""
        For Each t As String In {psm_sys.TC_VDP, psm_sys.TC_KSM, psm_sys.TC_VDS, psm_sys.TC_LOT, psm_sys.TC_TEL, psm_sys.TC_TPS,
                                 psm_sys.TC_ELE, psm_sys.TC_GAZ, psm_sys.TC_KLL, psm_sys.TC_MET, psm_sys.TC_DRN}
            If Str_FindSubStr(layername, t, True, 0) Then Return t
        Next
        Return layername.Trim
    End Function

    ''' <summary>True when the text is a level value; retH receives it (or the error value).</summary>
    Public Shared Function str_Value_IsCorrectHval(ByVal txt As String, ByRef retH As Double) As Boolean
        If txt Is Nothing Then Return False
        Return psm_function_system.StdVal_SetHval(txt.Trim, retH, True, False)
    End Function

    ''' <summary>
    ''' Colours a face of the terrain (a host 3D face) by the whole-metre band of its mean height,
    ''' as the level colouring of the vertical planning does: colour (|trunc(z)| mod 255) + 1. A
    ''' face that cannot be read or written keeps its colour.
    ''' </summary>
    Public Shared Sub SetColor_ByHeight(ByRef obj As Object)
        If obj Is Nothing Then Return
        Try
            Dim z As Double = 0
            For i As Short = 0 To 2
                z += obj.GetVertexAt(i).Z
            Next
            Try
                obj.UpgradeOpen()
            Catch ex As Exception
            End Try
            obj.ColorIndex = CInt(Math.Abs(Math.Truncate(z / 3)) Mod 255) + 1
        Catch ex As Exception
        End Try
    End Sub

#Region "Crossings copied onto a profile"
    ''' <summary>
    ''' A pipe crossing the route trs, copied onto its profile at the place profPnt: its level is
    ''' pointH.H1. Without withFutlar the copy carries no casing at this place.
    ''' </summary>
    Public Shared Function peres_add_Ascopy_toProfil_forTruba(ByVal profGround As piket, ByVal comm As Communic, ByVal profPnt As piket, ByVal pointH As piket,
                                                              ByVal angle As Double, ByVal trs As Trassa, ByVal planSeg As piket, ByVal planLine As piket,
                                                              ByVal planCross As piket, Optional ByVal redLine As piket = Nothing, Optional ByVal withFutlar As Boolean = False) As Communic
        If pointH Is Nothing Then Return Nothing
        Dim c As Communic = peres_add_copy(trs, profGround, comm, profPnt, pointH.H1, pointH.H2, planCross, angle)
        If c IsNot Nothing AndAlso Not withFutlar Then c.prFut = New psmFutlar
        Return c
    End Function

    ''' <summary>A cable crossing the route of planSeg, copied onto its profile; it lies its depth (_Zal) under the ground.</summary>
    Public Shared Function peres_add_Ascopy_toProfil_forKabel(ByVal profGround As piket, ByVal comm As Communic, ByVal profPnt As piket, ByVal redLine As piket,
                                                              ByVal planSeg As piket, ByVal commPlan As piket, ByVal planCross As piket, ByVal angle As Double) As Communic
        If profGround Is Nothing Or profPnt Is Nothing Or comm Is Nothing Then Return Nothing
        Dim g As piket = profGround.pGethProfil(New piket(profPnt.x, 0))
        If g Is Nothing OrElse g.H1 Is Nothing Then Return Nothing
        Return peres_add_copy(trassa_of_segment(planSeg), profGround, comm, profPnt, New descrH(g.H1.H - comm._Zal, "о.каб."), Nothing, planCross, angle)
    End Function

    ''' <summary>A box section crossing the route of planSeg, copied onto its profile at the level pointH.H1 (its centre).</summary>
    Public Shared Function peres_add_Ascopy_toProfil_forRect(ByVal profGround As piket, ByVal comm As Communic, ByVal profPnt As piket, ByVal pointH As piket,
                                                             ByVal planSeg As piket, ByVal commPlan As piket, ByVal planCross As piket, ByVal angle As Double) As Communic
        If pointH Is Nothing Then Return Nothing
        Return peres_add_copy(trassa_of_segment(planSeg), profGround, comm, profPnt, pointH.H1, pointH.H2, planCross, angle)
    End Function

    ''' <summary>A channel crossing the route of planSeg, copied onto its profile with its two levels pointH.H1 and H2.</summary>
    Public Shared Function peres_add_Ascopy_toProfil_forKanal(ByVal profGround As piket, ByVal comm As Communic, ByVal profPnt As piket, ByVal pointH As piket,
                                                              ByVal planSeg As piket, ByVal commPlan As piket, ByVal planCross As piket, ByVal angle As Double) As Communic
        If pointH Is Nothing Then Return Nothing
        Return peres_add_copy(trassa_of_segment(planSeg), profGround, comm, profPnt, pointH.H1, pointH.H2, planCross, angle)
    End Function

    ''' <summary>A duct block crossing the route of planSeg, copied onto its profile: top pointH.H1, bottom pointH.H2.</summary>
    Public Shared Function peres_add_Ascopy_toProfil_forTeleph(ByVal profGround As piket, ByVal comm As Communic, ByVal profPnt As piket, ByVal pointH As piket,
                                                               ByVal planSeg As piket, ByVal planLine As piket, ByVal planCross As piket, ByVal angle As Double) As Communic
        If pointH Is Nothing Then Return Nothing
        Return peres_add_copy(trassa_of_segment(planSeg), profGround, comm, profPnt, pointH.H1, pointH.H2, planCross, angle)
    End Function

    ''' <summary>
    ''' Adds to the crossings of trs a copy of comm placed at profPnt.x with the levels h1, h2 and
    ''' the ground of profGround in y; its plan crossing point keeps the crossing angle (radians,
    ''' -1 when not worked out) in Rotate.
    ''' </summary>
    Private Shared Function peres_add_copy(ByVal trs As Trassa, ByVal profGround As piket, ByVal comm As Communic, ByVal profPnt As piket,
                                           ByVal h1 As descrH, ByVal h2 As descrH, ByVal planCross As piket, ByVal angle As Double) As Communic
        If trs Is Nothing Or comm Is Nothing Or profPnt Is Nothing Or h1 Is Nothing Then Return Nothing
        Dim c As Communic = comm.Copy()
        Dim y As Double = profPnt.y
        If profGround IsNot Nothing Then
            Dim g As piket = profGround.pGethProfil(New piket(profPnt.x, 0))
            If g IsNot Nothing AndAlso g.H1 IsNot Nothing Then y = g.H1.H
        End If
        c.ProfPos = New piket(profPnt.x, y, New descrH(h1.H, h1.type), If(h2 Is Nothing, Nothing, New descrH(h2.H, h2.type)))
        If planCross IsNot Nothing Then
            c.CrossPik = planCross.Copy(True)
            c.CrossPik.Rotate = angle
        End If
        If trs.Pereses Is Nothing Then trs.Pereses = New Communics
        trs.Pereses.Add(c)
        Return c
    End Function

    ''' <summary>The route whose plan axis holds the segment seg: the active route first, then the project routes.</summary>
    Private Shared Function trassa_of_segment(ByVal seg As piket) As Trassa
        Dim trss As New List(Of Trassa)
        If psm_Vars.ActiveTrassa IsNot Nothing Then trss.Add(psm_Vars.ActiveTrassa)
        If psm_Vars.PrTrasses IsNot Nothing Then trss.AddRange(psm_Vars.PrTrasses.ToList)
        If seg Is Nothing Then Return psm_Vars.ActiveTrassa
        For Each t As Trassa In trss
            If t Is Nothing OrElse t.AXE Is Nothing Then Continue For
            Dim p As piket = t.AXE
            Do While p.base IsNot Nothing
                Dim ln As New piket(p.x, p.y, Nothing, Nothing, New piket(p.base.x, p.base.y))
                If ln.EqualLine(seg, 0.001) Then Return t
                p = p.base
            Loop
        Next
        Return psm_Vars.ActiveTrassa
    End Function
#End Region

End Class
End Namespace
