' Builds drawing primitives for the profile and developed-plan output of a route (Trassa) and
' appends them to a caller-supplied list of acad_ImageDataPrimitive instead of writing to the
' drawing. It covers horizontal dimensions between a pipe's tie points, section-number and
' laying-type labels with their vertical boundary ticks, and the pipe lines of the developed plan.
' The lookup of a section's base name falls back from the section to the route default. Scale
' comes from the route's ms factors; most methods take it from the passed route, but
' OutSecNum_prof and OutTP read the global ActiveTrassa. Each drawing method only appends to ents,
' so the caller decides when the collected primitives are committed.
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.Colors
Imports Autodesk.AutoCAD.Runtime
Imports Autodesk.AutoCAD.Geometry, Point3d = Autodesk.AutoCAD.Geometry.Point3d
Imports obmevel.psm_knl.psm_Kernel
Imports obmevel.psm_knl.psm_enums
Imports acad_function_net.acad_draw
Imports acad_function_net.acad_edit
Imports acad_function_net.acad_functions
Imports obmevel.psm_knl.psm_menu_functions
Imports obmevel.psm_knl.psm_globenums
Imports obmevel.psm_knl.psm_Global
Imports obmevel.psm_knl.psm_function
Imports obmevel.psm_knl.psm_command
Imports obmevel.psm_knl.psm_dbdef
Imports obmevel.psm_knl.psm_user
Imports acad_function_net.acad_misc
Imports obmevel.psm_knl.psm_function_system
Imports psm_ac.psm_Cmd.psm_commads

Partial Public Class psm_out

#Region "Вспомогательные функции вывода плана"

    ''' <summary>
    ''' Adds one horizontal dimension per pair of neighbouring tie points of each pipe in the route,
    ''' all at the pipe's height (_UGor + HPriv) scaled by ms.y.
    ''' </summary>
    Private Shared Sub COMM_DRAW_HORISONTALY_SIZE(ByVal trs As Trassa, ByVal hdist As Double, ByRef ents As System.Collections.Generic.List(Of acad_function_net.acad_ImageDataPrimitive), ByVal dbDoc As Teigha.DatabaseServices.Database)
        'Рисование горизонтальных размеров от оси трассы
        Dim msx As Double, msy As Double
        ' A negative hdist turns dimensioning off, zero dimensions every pair, and a positive
        ' value is the largest unscaled spacing that still gets a dimension.
        If hdist < 0 Then Exit Sub
        ' Tie points are recalculated first so Privazki matches the current route; a failure is
        ' swallowed and whatever Privazki already holds is used.
        Try
            trs.CalcPrivazki()
        Catch ex As System.Exception
        End Try
        msx = trs.ms.x
        msy = trs.ms.y
        For Each trb As Communic In trs.Trubs
            If Not trb.Privazki Is Nothing AndAlso trb.Privazki.Count > 1 Then
                For i As Integer = 0 To trb.Privazki.Count - 2
                    Dim p0 As New piket(trb.Privazki(i), (trs._UGor + trb.HPriv) * msy)
                    Dim p1 As New piket(trb.Privazki(i + 1), (trs._UGor + trb.HPriv) * msy)
                    ' The spacing is divided by ms.x to compare in route units: with ms.x = 2 and
                    ' tie points at 10 and 16 the spacing is 3, drawn when hdist is 5 and skipped
                    ' when hdist is 2.
                    If Math.Abs(p0.x - p1.x) / msx <= hdist Or hdist = 0 Then
                        Dim layerName As String = "_PSM_HOR_DIM"
                        Dim acadImgDataPrimitive As acad_function_net.acad_ImageDataPrimitive = acadnet_CreateImage_dimention(p0, p1, 0, Nothing, layerName, dbDoc, False, Nothing, "psm_dim_profil_X", False)
                        ' Only primitives whose entity was actually created are collected, so ents
                        ' never holds an empty dimension.
                        If Not acadImgDataPrimitive Is Nothing AndAlso Not acadImgDataPrimitive.Ent Is Nothing Then
                            ents.Add(acadImgDataPrimitive)
                        End If
                    End If
                Next
            End If
        Next
    End Sub

    ''' <summary>
    ''' Writes a section label centred between X1 and X2 at height Y and adds vertical ticks of
    ''' half-height dy on the "_PSM_VERT_LINE_SECNUM" layer.
    ''' </summary>
    Public Shared Sub OutSecNum_prof(ByVal X1 As Double, ByVal X2 As Double, ByVal SecNumber As String, ByVal Y As Double, ByVal dy As Double, ByVal withEndLine As Boolean, ByVal pods As Double, ByRef ents As System.Collections.Generic.List(Of acad_function_net.acad_ImageDataPrimitive), ByVal isKamera As Boolean)
        'Вывод номера участка   
        Dim pt As piket = New piket(X1 + (X2 - X1) / 2, Y)
        Dim htM As TextHorizontalMode = TextHorizontalMode.TextMid
        Dim VtM As TextVerticalMode = TextVerticalMode.TextVerticalMid
        Dim dyText As Double = 0
        If ActiveTrassa.TypeComm = "Газопровод" Then
            Dim flag_short As Boolean = False
            ' The 2.2 threshold is compared with the drawing-unit width X2 - X1, not divided by
            ' the scale, unlike the width test in OutTP.
            If X2 - X1 <= 2.2 Then flag_short = True
            ' A sandy section gets its pods value with "м" one text height below the centre, and
            ' the main label is moved one text height above, so the two lines stack without
            ' overlapping.
            If SecNumber = "песчаное" Then
                Dim podssText As String = pods.ToString & "м"
                dyText = DEF_HTXT
                ents.Add(acadnet_CreateImage_Text(New piket(pt.x, pt.y - DEF_HTXT), podssText, DEF_HTXT, 0, htM, VtM, 0, "_PSM_TRASSA_TEXT_NUM_SEC", True, True))
            End If
            ' Abbreviation happens after the sandy check, so a short sandy section still gets its
            ' pods line while its label becomes "пес.".
            If flag_short Then
                If SecNumber = "естественное" Then SecNumber = "ест."
                If SecNumber = "песчаное" Then SecNumber = "пес."
            End If
        End If
        ' When isKamera is set the label text is left out, but the boundary ticks are still drawn.
        If Not isKamera Then
            ents.Add(acadnet_CreateImage_Text(New piket(pt.x, pt.y + dyText), SecNumber, DEF_HTXT, 0, htM, VtM, 0, "_PSM_TRASSA_TEXT_NUM_SEC", True, True))
        End If
        ents.Add(acadnet_CreateImage_line(New piket(X1, Y + dy), New piket(X1, Y - dy), 0, LineWeight.ByLayer, "_PSM_VERT_LINE_SECNUM", "", Nothing))
        ' The X1 tick is always drawn, while the X2 tick appears only when withEndLine is True.
        If withEndLine Then
            ents.Add(acadnet_CreateImage_line(New piket(X2, Y + dy), New piket(X2, Y - dy), 0, LineWeight.ByLayer, "_PSM_VERT_LINE_SECNUM", "", Nothing))
        End If
    End Sub

    ''' <summary>
    ''' Writes the laying type above the centre line and the section length below it, each offset by
    ''' 0.2, then adds the boundary ticks on the "_PSM_VERT_SEC_LINE" layer.
    ''' </summary>
    Public Shared Sub OutTP(ByVal X1 As Double, ByVal X2 As Double, ByVal SecName As String, ByVal Y As Double, ByVal dy As Double, ByVal withEndLine As Boolean, ByVal pods As Double, ByRef ents As System.Collections.Generic.List(Of acad_function_net.acad_ImageDataPrimitive), ByVal isKamera As Boolean, ByVal DIST As Double)
        'Вывод типа прокладки
        Dim pt As piket = New piket(X1 + (X2 - X1) / 2, Y)
        Dim dyText As Double = 0
        Dim dyText_line As Double = 0.2
        If SecName <> "" Then
            ents.Add(acadnet_CreateImage_Text(New piket(pt.x, pt.y + dyText + dyText_line), SecName, DEF_HTXT, 0, TextHorizontalMode.TextMid, TextVerticalMode.TextVerticalMid, 0, "_PSM_TRASSA_TEXT_TYPE_PROKLADKI", True, True))
        End If
        ' Scale is taken from the global ActiveTrassa, so the method relies on it being the route
        ' being drawn.
        Dim msx As Double = ActiveTrassa.ms.x
        Dim pref_len As String = "L="
        ' Narrow sections drop the "L=" prefix: X1 = 0, X2 = 6 and ms.x = 2 give 3 route units,
        ' below 3.5, so only the number is written.
        If (X2 - X1) / msx < 3.5 Then
            pref_len = ""
        End If

        ' The length is rounded by NUM_ROUND_TYPE, formatted with F_LEN_PR, and any dot becomes a
        ' comma before " м" is appended.
        Dim distText As String = pref_len & Format(NUM_ROUND_TYPE(DIST), F_LEN_PR()).Replace(".", ",") & " м"
        ents.Add(acadnet_CreateImage_Text(New piket(pt.x, pt.y + dyText - dyText_line), distText, DEF_HTXT, 0, TextHorizontalMode.TextMid, TextVerticalMode.TextVerticalMid, 0, "_PSM_TRASSA_TEXT_TYPE_PROKLADKI", True, True))


        ents.Add(acadnet_CreateImage_line(New piket(X1, Y + dy), New piket(X1, Y - dy), 0, LineWeight.ByLayer, "_PSM_VERT_SEC_LINE", "", Nothing))
        If withEndLine Then
            ents.Add(acadnet_CreateImage_line(New piket(X2, Y + dy), New piket(X2, Y - dy), 0, LineWeight.ByLayer, "_PSM_VERT_SEC_LINE", "", Nothing))
        End If
    End Sub

    ''' <summary>
    ''' Returns the base name of the pipe's own section, else the route default section's, else "не
    ''' опред."; only exceptions trigger the fallback, so a section that yields Nothing without
    ''' throwing returns Nothing.
    ''' </summary>
    Public Shared Function Get_Sec_Osnovanie(ByVal trb As Communic) As String
        'Имя основания
        Dim OSN As String = "не опред."
        Try
            OSN = trb.prSecSt.TOSN
        Catch ex As Exception
            Try
                OSN = trb.MyTrassa.prdefSec.TOSN
            Catch ex1 As Exception
            End Try
        End Try
        Return OSN
    End Function

    ''' <summary>
    ''' Draws the developed-plan pipe lines around the baseline pos_rPlan.y + NizShapka, either once
    ''' for the full route length or section by section, depending on IsNotCountRaznTrubs.
    ''' </summary>
    Public Shared Sub acad_razPlan_add_trubs(ByVal trs As Trassa, ByVal NizShapka As Double, ByVal dyt As Double, ByVal pos_rPlan As psm_Kernel.piket, ByVal dt As Double, ByRef ents As System.Collections.Generic.List(Of acad_function_net.acad_ImageDataPrimitive))
        Dim isNotVes As Boolean = obmevel.psm_knl.psm_User.functions.IsNotCountRaznTrubs(trs)

        Dim secs As Communics = trs.Trubs

        ' In this branch the pipe count of the first section is used for the whole route, and
        ' every line spans from 0 to Get_Len_Full() * ms.x.
        If Not isNotVes Then
            Dim len As Double = trs.Get_Len_Full()
            Dim Ecount As Integer = 1
            ' If there are no sections or the count cannot be read, Ecount stays 1 and no line is
            ' drawn.
            Try
                Ecount = CInt(secs(0).GetSecObj().uTCount)
            Catch ex As Exception
            End Try
            ' With baseline 10, dyt = 1, dt = 0.5 and Ecount = 3 the lines land at 11, 9 and 8.5;
            ' Ecount = 4 adds 11.5.
            If Ecount >= 2 Then
                ents.Add(acadnet_CreateImage_line(New piket(0, pos_rPlan.y + NizShapka + dyt), New piket(len * trs.ms.x, pos_rPlan.y + NizShapka + dyt), 0, LineWeight.LineWeight040, "Развернутый план", "", Nothing))
                ents.Add(acadnet_CreateImage_line(New piket(0, pos_rPlan.y + NizShapka - dyt), New piket(len * trs.ms.x, pos_rPlan.y + NizShapka - dyt), 0, LineWeight.LineWeight040, "Развернутый план", "", Nothing))
            End If
            If Ecount >= 3 Then
                ents.Add(acadnet_CreateImage_line(New piket(0, pos_rPlan.y + NizShapka - dyt - dt), New piket(len * trs.ms.x, pos_rPlan.y + NizShapka - dyt - dt), 0, LineWeight.LineWeight040, "Развернутый план", "", Nothing))
            End If
            If Ecount = 4 Then
                ents.Add(acadnet_CreateImage_line(New piket(0, pos_rPlan.y + NizShapka + dyt + dt), New piket(len * trs.ms.x, pos_rPlan.y + NizShapka + dyt + dt), 0, LineWeight.LineWeight040, "Развернутый план", "", Nothing))
            End If
        Else
            ' Here each section uses its own pipe count, and its lines run from AXE.x to
            ' AXE.base.x scaled by ms.x.
            For i As Integer = 0 To secs.Count - 1
                Dim h As Double = secs(i).AXE.x * trs.ms.x
                Dim h1 As Double = secs(i).AXE.base.x * trs.ms.x

                Dim Ecount As Integer = 1
                Try
                    Ecount = CInt(secs(i).GetSecObj().uTCount)
                Catch ex As Exception
                End Try
                ' The per-section layout puts the first two lines below the baseline (-dyt, -dyt -
                ' dt) and the third above (+dyt), unlike the full-route layout, which starts
                ' symmetric at ±dyt.
                If Ecount >= 2 Then
                    ents.Add(acadnet_CreateImage_line(New piket(h, pos_rPlan.y + NizShapka - dyt), New piket(h1, pos_rPlan.y + NizShapka - dyt), 0, LineWeight.LineWeight040, "Развернутый план", "", Nothing))
                    ents.Add(acadnet_CreateImage_line(New piket(h, pos_rPlan.y + NizShapka - dyt - dt), New piket(h1, pos_rPlan.y + NizShapka - dyt - dt), 0, LineWeight.LineWeight040, "Развернутый план", "", Nothing))
                End If
                If Ecount >= 3 Then
                    ents.Add(acadnet_CreateImage_line(New piket(h, pos_rPlan.y + NizShapka + dyt), New piket(h1, pos_rPlan.y + NizShapka + dyt), 0, LineWeight.LineWeight040, "Развернутый план", "", Nothing))
                End If
                If Ecount = 4 Then
                    ents.Add(acadnet_CreateImage_line(New piket(h, pos_rPlan.y + NizShapka + dyt + dt), New piket(h1, pos_rPlan.y + NizShapka + dyt + dt), 0, LineWeight.LineWeight040, "Развернутый план", "", Nothing))
                End If

            Next
        End If
        secs = Nothing
    End Sub

#End Region

End Class
