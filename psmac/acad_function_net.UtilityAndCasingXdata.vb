' Stores and restores extended entity data (xdata) on drawing entities for three kinds of objects:
' a communication line, a surface object and a casing tied to a route. Each writer finds the
' entity by handle, builds parallel arrays of xdata type codes and values under a fixed
' application name, and hands both to acadnet_primitive_write_Xdata. Each reader fetches that
' application's values with acadnet_primitive_read_Xdata and unpacks them by position, so the
' index of every value is the contract between writer and reader. acadnet_Futlar_SetToProfil links
' a plan casing to the pipe segments of a profile route through polyline crossings.
Imports Teigha.Branding
Imports Autodesk.AutoCAD.Colors
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.Geometry, Point3d = Autodesk.AutoCAD.Geometry.Point3d
Imports Teigha.PlottingServices
Imports Autodesk.AutoCAD.Runtime
Imports Autodesk.AutoCAD.GraphicsInterface
Imports Autodesk.AutoCAD.EditorInput
Imports Autodesk.AutoCAD.ApplicationServices
Imports obmevel.psm_knl
Imports obmevel.psm_knl.psm_Kernel
Imports obmevel.psm_atm.psm_ATMObRelease
Imports obmevel.psm_knl.psm_function_net
Imports obmevel.psm_knl.psm_function_system
Imports obmevel.psm_intf.psmSlice


Partial Public Class acad_function_net

    ''' <summary>
    ''' Returns False without writing when no entity exists for c.AXE.ID; otherwise returns whatever
    ''' the xdata write reports.
    ''' </summary>
    Public Overloads Shared Function acadnet_ExComm_setXdata(ByVal c As obmevel.psm_knl.psm_Kernel.Communic) As Boolean
        Dim axe As Object
        Dim H1, H2, H11, H22 As descrH
        Dim xdt() As Integer
        Dim val() As Object

        axe = acadnet_Primitive_GetByHandle(c.AXE.ID)
        If IsNothing(axe) = True Then

            acadnet_ExComm_setXdata = False
            Exit Function
        End If

        ' Each height starts as zero with a fixed type text, so a missing height still fills its
        ' two positions (value, then type) and later indexes do not shift.
        H1 = New descrH(0, "не определен")
        H2 = New descrH(0, "не определен")
        H11 = New descrH(0, "не определен")
        H22 = New descrH(0, "не определен")
        If IsNothing(c.AXE.H1) = False Then
            H1 = c.AXE.H1
        End If
        If IsNothing(c.AXE.base.H1) = False Then
            H11 = c.AXE.base.H1
        End If
        If IsNothing(c.AXE.H2) = False Then
            H2 = c.AXE.H2
        End If
        If IsNothing(c.AXE.base.H2) = False Then
            H22 = c.AXE.base.H2
        End If
        ' Side effect: the entity's color index is copied into c.acadColor, although it is not
        ' part of the stored record.
        c.acadColor = CType(axe, Teigha.DatabaseServices.Entity).ColorIndex
        Dim dw, dh As Double
        dw = 0
        dh = 0
        ' Dimensions are divided by 1000 before storing, e.g. w = "600" is stored as 0.6; a
        ' non-numeric value is stored as 0.
        If IsNumeric(c.GB.w) Then dw = _CDBL(c.GB.w) / 1000
        If IsNumeric(c.GB.h) Then dh = _CDBL(c.GB.h) / 1000
        Dim tCount As Short
        tCount = 1

        If IsNothing(c.Sec) = False Then
            Try
                ' tCount stays 1 when the section is missing or its count cannot be converted to a
                ' 16-bit integer.
                tCount = CType(c.Sec.tCount, Int16)
            Catch ex As Exception
            End Try
        End If
        ' Exactly 37 type codes, one per entry of val below; index 0 is the application name, and
        ' each code must match the value at the same index.
        xdt = {XD_APP, XD_DBL, XD_DBL, XD_DBL, XD_STR, XD_DBL, XD_STR, XD_DBL, XD_DBL, XD_DBL, XD_STR, XD_DBL, XD_STR, XD_STR, XD_STR, XD_DBL, XD_DBL, XD_DBL, XD_16B, XD_16B, XD_16B, XD_16B, XD_16B, XD_16B, XD_STR, XD_STR, XD_16B, XD_STR, XD_STR, XD_16B, XD_STR, XD_STR, XD_16B, XD_16B, XD_16B, XD_STR, XD_STR}
        Dim wS As Int16
        Dim hS As Int16
        wS = 0
        hS = 0
        ' The Int16 slots only accept 1 to 32766; anything else, e.g. 40000 or a negative width,
        ' is stored as 0.
        If c.Shit.w < 32767 And c.Shit.w > 0 Then
            wS = CType(c.Shit.w, Int16)
        End If
        If c.Shit.h < 32767 And c.Shit.h > 0 Then
            hS = CType(c.Shit.h, Int16)
        End If
        ' The index of each value here is the index acadnet_ExComm_GetXdata reads back, e.g. 18 is
        ' Dia_peres and 31 is DiaS_peres.
        val = {"ИМЕЮЩ. СЕТЬ", c.AXE.x, c.AXE.y, H1.H, H1.type, H2.H, H2.type, c.AXE.base.x, c.AXE.base.y, H11.H, H11.type, H22.H, H22.type, c._FullName, c._specif, c._Zal, dw, dh, c.Dia_peres, CType(c.isKabel, Int16), CType(c.isTruba, Int16), CType(c.isKanal, Int16), CType(c.isTelph, Int16), tCount, c.KabelType, c.LibSec, CType(c.EditPikets, Int16), c.CStatus.ToString, c.FDia, CType(c.FDY, Int16), c.HKabelEditPiket.ToString, c.DiaS_peres, wS, hS, CType(c.isRect, Int16), c.ZalMode, c.sDists}
        acadnet_ExComm_setXdata = acadnet_primitive_write_Xdata(c.AXE.ID, xdt, val, True)
    End Function
    ''' <summary>
    ''' Positions 1 to 25 are required: if any of them fails, the whole read returns False.
    ''' Positions 26 onward are each guarded, so records with fewer entries still load, with
    ''' defaults or the previous values.
    ''' </summary>
    Public Overloads Shared Function acadnet_ExComm_GetXdata(ByRef c As obmevel.psm_knl.psm_Kernel.Communic, Optional ByVal H As String = "") As Boolean
        Dim axe As Object
        Dim val()


        ' If c.AXE is Nothing the exception is ignored and H stays empty, so the lookup below
        ' decides the outcome.
        If H = "" Then
            Try
                H = c.AXE.ID
            Catch ex As Exception

            End Try

        End If
        axe = acadnet_Primitive_GetByHandle(H)
        If IsNothing(axe) = True Then

            acadnet_ExComm_GetXdata = False
            Exit Function
        End If
        val = Nothing
        Try
            ' The read's return value is ignored; if nothing is read, val stays Nothing, the
            ' indexing below throws, and the outer Catch returns False.
            acadnet_primitive_read_Xdata(H, val, "ИМЕЮЩ. СЕТЬ")
            ' The axis is rebuilt as two pikets: the start from positions 1–4 and the base from
            ' 7–10; the second heights (5–6 and 11–12) are assigned afterwards.
            c.AXE = New piket(_CDBL(val(1)), _CDBL(val(2)), New descrH(_CDBL(val(3)), val(4)), Nothing)
            c.AXE.Add(New piket(_CDBL(val(7)), _CDBL(val(8)), New descrH(_CDBL(val(9)), val(10)), Nothing))
            c.AXE.H2 = New descrH(_CDBL(val(5)), val(6))
            c.AXE.base.H2 = New descrH(_CDBL(val(11)), val(12))
            c.AXE.ID = H

            c._FullName = val(13)
            c._specif = val(14)
            ' Dots are replaced by commas before conversion, so a stored "1.5" parses under a
            ' comma decimal separator.
            c._Zal = _CDBL(Replace(val(15), ".", ","))
            ' Positions 16 and 17 are used as stored, i.e. already divided by 1000 in
            ' acadnet_ExComm_setXdata.
            c.GB = New Gabarit(New piket(CDbl(CStr(val(16))), CDbl(CStr(val(17)))))
            c.Dia_peres = val(18)
            c.isKabel = val(19)
            c.isTruba = val(20)
            c.isKanal = val(21)
            ' Sec is replaced by a fresh descrS, so only tCount is restored into it.
            c.Sec = New descrS
            c.isTelph = val(22)
            c.Sec.tCount = CType(val(23), Int16)


            c.acadColor = CType(axe, Teigha.DatabaseServices.Entity).ColorIndex
            c.KabelType = val(24)
            c.LibSec = val(25)
            ' Positions 26–29 share one Try: a failure at any of them skips the rest without
            ' changing the result.
            Try
                c.EditPikets = CBool(CDbl(val(26)))
                Dim sStatus As String = CStr(val(27))
                ' The stored text is compared with each status name; unmatched text leaves
                ' c.CStatus unchanged.
                If sStatus = psm_constants.CStatus.Выполнена.ToString Then c.CStatus = psm_constants.CStatus.Выполнена
                If sStatus = psm_constants.CStatus.Текущая.ToString Then c.CStatus = psm_constants.CStatus.Текущая
                If sStatus = psm_constants.CStatus.Строится.ToString Then c.CStatus = psm_constants.CStatus.Строится
                If sStatus = psm_constants.CStatus.Существующая.ToString Then c.CStatus = psm_constants.CStatus.Существующая
                ' Semicolons in the stored diameter list come back as commas.
                c.FDia = val(28).ToString.Replace(";", ",")
                c.FDY = CInt(val(29))
            Catch ex As Exception
            End Try
            Try
                c.HKabelEditPiket = val(30)
            Catch ex As Exception
            End Try
            Try
                ' When position 31 is absent, DiaS_peres falls back to Dia_peres.
                c.DiaS_peres = val(31)
            Catch ex As Exception
                Try
                    c.DiaS_peres = c.Dia_peres
                Catch ex2 As Exception
                End Try

            End Try
            Try
                ' Widths written as 0 because they were out of range come back as 0.
                c.Shit = New SemplGabarit(New psm_point2d(CType(val(32), Int32), CType(val(33), Int32)))
            Catch ex As Exception
            End Try
            Try
                c.isRect = CBool(val(34))
            Catch ex As Exception
            End Try
            Try
                ' When position 35 is absent, a fixed default mode text is used.
                c.ZalMode = val(35)
            Catch ex As Exception
                c.ZalMode = "от существующей земли"
            End Try
            Try
                c.sDists = CStr(val(36))
            Catch ex As Exception
                c.sDists = ""
            End Try
            acadnet_ExComm_GetXdata = True
        Catch ex As Exception
            acadnet_ExComm_GetXdata = False
        End Try
    End Function
    ''' <summary>
    ''' Writes a 10-entry record; does nothing when the entity for pov.AXE.ID is not found.
    ''' </summary>
    Public Shared Sub acadnet_Poverh_SetXData(ByVal pov As psm_Kernel.ObjPoverh)
        Dim prm As Object
        Dim xdt() As Integer
        Dim val() As Object
        Dim PL() As String

        ReDim PL(1)
        prm = acadnet_Primitive_GetByHandle(pov.AXE.ID)
        If IsNothing(prm) = True Then

            Exit Sub
        End If
        PL(0) = ""
        PL(1) = ""

        ' A missing side is written as an empty string, so positions 3 (right) and 4 (left) always
        ' exist for acad_Poverh_GetXData.
        If IsNothing(pov.PovRight) = False Then
            PL(0) = pov.PovRight
        End If
        If IsNothing(pov.PovLeft) = False Then
            PL(1) = pov.PovLeft
        End If

        xdt = {XD_APP, XD_STR, XD_STR, XD_STR, XD_STR, XD_DBL, XD_16B, XD_STR, XD_STR, XD_STR}
        val = {"ПОВ. ОБ.", pov.Name, pov.opNum, PL(0), PL(1), pov.Hpodval, CType(pov.Zd_EtazhCount, Int16), pov.Zd_Type, pov.Zd_Mater, pov.SubTypeObj}
        acadnet_primitive_write_Xdata(pov.AXE.ID, xdt, val, True)
    End Sub

    ''' <summary>
    ''' Position 2 holds the route handle, which acadnet_Futlar_SetToProfil and
    ''' acadnet_isFutlar_ByTrassa read back; position 5 holds the casing diameter as text.
    ''' </summary>
    Public Shared Sub acadnet_Futlar_SetXData(ByVal fut As psm_Kernel.ObjPoverh, ByVal MyTrassa As psm_Kernel.Trassa, ByVal DF_real As Integer)
        Dim prm As Object
        Dim xdt() As Integer
        Dim val() As Object
        Dim PL() As String

        ReDim PL(1)
        prm = acadnet_Primitive_GetByHandle(fut.AXE.ID)
        If IsNothing(prm) = True Then

            Exit Sub
        End If
        PL(0) = ""
        PL(1) = ""

        If IsNothing(fut.PovRight) = False Then
            PL(0) = fut.PovRight
        End If
        If IsNothing(fut.PovLeft) = False Then
            PL(1) = fut.PovLeft
        End If

        xdt = {XD_APP, XD_STR, XD_STR, XD_STR, XD_STR, XD_STR}
        '                                    1          2                     3                   4          5           6                     
        val = {"ПР.ФУТЛЯР", fut._TypeObj, MyTrassa.AXE.ID, PL(0), PL(1), DF_real.ToString}
        acadnet_primitive_write_Xdata(fut.AXE.ID, xdt, val, True)
    End Sub
    ''' <summary>
    ''' Uses the same six-entry layout, but takes the handle and offsets from prFut; right offset
    ''' goes to position 3 and left to 4, matching the other overload's order. Returns silently when
    ''' prFut or its entity is missing.
    ''' </summary>
    Public Shared Sub acadnet_Futlar_SetXData_ByFutl(ByVal prFut As psmFutlar, ByVal MyTrassa As psm_Kernel.Trassa, ByVal DF_real As Integer)
        Dim prm As Object
        Dim xdt() As Integer
        Dim val() As Object
        Dim PL(1) As String
        Dim p As String
        If prFut Is Nothing Then Return
        p = prFut.HandlePlanElement

        prm = acadnet_Primitive_GetByHandle(p)
        If IsNothing(prm) = True Then
            Exit Sub
        End If
        PL(0) = prFut.RX.ToString
        PL(1) = prFut.LX.ToString

        xdt = {XD_APP, XD_STR, XD_STR, XD_STR, XD_STR, XD_STR}
        '                                    1          2                     3                   4          5           6                     
        val = {"ПР.ФУТЛЯР", "ПР.ФУТЛЯР", MyTrassa.AXE.ID, PL(0), PL(1), prFut.DF}
        acadnet_primitive_write_Xdata(p, xdt, val, True)
    End Sub
    ''' <summary>
    ''' Reads the casing record, finds the route by its stored handle, and intersects the casing and
    ''' route polylines. Converts the two crossings to profile stations, then records the casing on
    ''' every pipe segment that encloses both stations. All failures are swallowed.
    ''' </summary>
    Public Shared Sub acadnet_Futlar_SetToProfil(ByVal HObjPlan_fut As String)
        Dim pl, PLF As Entity
        Dim ft, PPP As piket
        Dim pls As psm_Kernel.Communic
        Dim todo As Boolean
        Dim HObjProfil_trs, DF As String
        Dim tr As psm_Kernel.Trassa
        Dim pikets As psm_Kernel.Pikets
        Dim LavoIf, ProvoIf As Double
        todo = False

        PLF = acadnet_Primitive_GetByHandle(HObjPlan_fut)
        If IsNothing(PLF) = True Then Exit Sub
        Dim val_Futl As Object() = Nothing
        If acadnet_primitive_read_Xdata(HObjPlan_fut, val_Futl, "ПР.ФУТЛЯР") = False Then Exit Sub

        Try
            HObjProfil_trs = CStr(val_Futl(2))
            DF = CStr(val_Futl(5))
            tr = psm_Global.psm_Vars.PrTrasses.FindById(HObjProfil_trs)
            If IsNothing(tr) Then Exit Sub
            pls = Nothing
            pl = acadnet_Primitive_GetByHandle(HObjProfil_trs)
            ' If either entity is not a Polyline, the cast throws and the outer Catch ends the
            ' call with nothing changed.
            pikets = acadnet_primitive_PLCrossPL(CType(PLF, Polyline), CType(pl, Polyline))
            If IsNothing(pikets) Then Exit Sub

            ' Exactly two crossings are required, one for each casing end.
            If pikets.Count <> 2 Then Exit Sub

            ft = tr.AXE.PlanToProfil(New piket(1, 1), 0, Nothing, pikets(0))
            PPP = tr.AXE.PlanToProfil(New piket(1, 1), 0, Nothing, pikets(1))


            todo = False

            For i = 0 To tr.Trubs.Count - 1
                pls = tr.Trubs(i)
                LavoIf = pls.AXE.x
                ProvoIf = pls.AXE.base.x
                ' Orders the stations so ft is the smaller; only the first pass can swap.
                If ft.x > PPP.x Then
                    Dim d As Double
                    d = ft.x
                    ft.x = PPP.x
                    PPP.x = d
                End If

                Dim StartV, FinishV As Integer
                StartV = 0
                FinishV = 0
                ' Half the diameter of the well at each visible end is subtracted from that end's
                ' offset.
                If pls.LColVis = True Then
                    If IsNothing(pls.dtColLeft) = False Then
                        StartV = CInt(pls.dtColLeft.cDia / 2)
                    End If
                End If

                If pls.RColVis = True Then
                    If IsNothing(pls.dtColRight) = False Then
                        FinishV = CInt(pls.dtColRight.cDia / 2)
                    End If
                End If



                ' Example: segment 10.0–50.0, casing 12.0–20.0, left well diameter 1000 (StartV
                ' 500), no right well: LX = 2.0*1000−500 = 1500 and RX = 30.0*1000−0 = 30000.
                If ft.x >= LavoIf And PPP.x <= ProvoIf Then
                    pls.prFut.HandlePlanElement = HObjPlan_fut
                    pls.prFut.DF = DF
                    pls.prFut.LX = Math.Abs(ft.x - LavoIf) * 1000 - StartV
                    pls.prFut.RX = Math.Abs(ProvoIf - PPP.x) * 1000 - FinishV
                    todo = True

                End If


            Next
            ' Segments are saved once, after the loop, and only if at least one segment matched.
            If todo = True Then
                tr.SaveLocal_Data_Segments(False, False, False)

            End If

        Catch ex As Exception

        End Try




    End Sub
    ''' <summary>
    ''' True only when the casing record's route handle (position 2) equals TrsID; a missing record
    ''' or short array yields False.
    ''' </summary>
    Public Shared Function acadnet_isFutlar_ByTrassa(ByVal Hent As String, ByVal TrsID As String) As Boolean

        Dim val = Nothing
        Try
            acadnet_primitive_read_Xdata(Hent, val, "ПР.ФУТЛЯР")
            If CStr(val(2)) = TrsID Then
                acadnet_isFutlar_ByTrassa = True
                Exit Function
            End If
        Catch ex As Exception
        End Try
        acadnet_isFutlar_ByTrassa = False
    End Function

    Public Shared Function acad_Poverh_GetXData(ByRef pov As obmevel.psm_knl.psm_Kernel.ObjPoverh, Optional ByVal H As String = "") As Boolean
        Dim axe As Object
        Dim val As Object


        If H = "" Then
            Try
                H = pov.AXE.ID
            Catch ex As Exception

            End Try

        End If

        axe = acadnet_Primitive_GetByHandle(H)
        If IsNothing(axe) = True Then

            acad_Poverh_GetXData = False
            Exit Function
        End If
        val = Nothing
        Try
            acadnet_primitive_read_Xdata(H, val, "ПОВ. ОБ.")
            ' Failing at position 1, e.g. when no record was read, returns False; later groups sit
            ' in their own Try blocks, so a failure there keeps the True result and leaves the
            ' rest of that group unset.
            pov._TypeObj = val(1)
            Try

                pov.opNum = CStr(val(2))
            Catch ex As Exception

            End Try
            Try
                pov.PovRight = val(3)
                pov.PovLeft = val(4)
                pov.Hpodval = val(5)
            Catch ex As Exception

            End Try
            Try
                pov.Zd_EtazhCount = val(6)
                pov.Zd_Type = val(7)
                pov.Zd_Mater = val(8)
                pov._SubTypeObj = CStr(val(9))
            Catch ex As Exception

            End Try

            acad_Poverh_GetXData = True
        Catch ex As Exception
            acad_Poverh_GetXData = False
        End Try

    End Function
End Class
