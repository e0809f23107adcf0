' Builds AutoCAD image primitives for rows of a route's profile table header: a vertical depth
' text for one element, channel floor marks per element, and boxed channel slope and length runs.
' Each row builder first asks psm_shapka_Proverka_Key whether the route's header holds its row
' key, and returns with no output if not. The row's centre y is NizShapka plus the key's y, and
' its half height is the key's H2.H over two. X positions come from each element's AXE start and
' AXE.base end multiplied by the route scale trs.ms.x. Primitives are appended to the caller's
' ents list, not returned.
Imports acad_function_net
Imports obmevel.psm_knl.psm_Kernel
Imports obmevel.psm_knl.psm_User
Imports obmevel.psm_knl.psm_uni_Sec
Imports psm_ac.psm_Cmd
Imports Autodesk.AutoCAD.Colors
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.Geometry, Point3d = Autodesk.AutoCAD.Geometry.Point3d


Partial Public Class psm_out
    ''' <summary>
    ''' Writes one vertical text: the absolute difference between Hzem's H1 (or H2 when AsRed) and
    ''' the network top that psm_GetVerhSeti returns for the chosen side, with two decimals. Nothing
    ''' is added when PosZal_ver is Nothing; its y offsets the text above NizShapka, while Xt gives
    ''' x.
    ''' </summary>
    Public Shared Sub OUT_ZAL_VERH(ByVal PosZal_ver As piket, ByVal trb As Communic, ByVal AsRed As Boolean, ByVal Hzem As piket, ByVal NizShapka As Double, ByRef ents As List(Of acad_ImageDataPrimitive), ByVal Xt As Double, ByVal _DEF_H_TXT As Double, ByVal right As Boolean)
        If PosZal_ver Is Nothing Then Exit Sub
        ' An angle of π/2 makes the text run vertically, centred on its insertion point.
        Dim _DEF_ANGL_TXT = Math.PI / 2
        Dim _DEF_JUST_TXT As TextHorizontalMode = TextHorizontalMode.TextMid 'выравнивание
        Dim _DEF_VERT_TXT As TextVerticalMode = TextVerticalMode.TextVerticalMid
        Dim _DEF_COLOR_TXT = trb.MyTrassa.color
        Dim seti As descrH = New descrH(functions.psm_GetVerhSeti(trb, right), "не определен")
        Dim znak = "не определен"
        Dim Txt As String = ""
        If Not AsRed Then
            Dim H As descrH = New descrH(Math.Abs(Hzem.H1.H - seti.H), znak)
            Txt = H.FH(False, "#0.00")
        Else
            Dim H As descrH = New descrH(Math.Abs(Hzem.H2.H - seti.H), znak)
            Txt = H.FH(False, "#0.00")
        End If
        ents.Add(acadnet_CreateImage_Text(New piket(Xt, NizShapka + PosZal_ver.y), Txt, _DEF_H_TXT _
                                             , _DEF_ANGL_TXT, _DEF_JUST_TXT, _DEF_VERT_TXT, _DEF_COLOR_TXT, "_PSM_TABL_TXT_TRASSA_ZAL", True, True))
    End Sub
    ''' <summary>
    ''' Returns True when the header holds KeyName, and hands the found row back through KeyOut,
    ''' which is Nothing otherwise.
    ''' </summary>
    Public Shared Function psm_shapka_Proverka_Key(ByVal trs As Trassa, ByVal KeyName As String, ByRef KeyOut As piket) As Boolean
        Dim Shp As Shap = trs.MyShapka
        KeyOut = Shp.GetStringByKey(KeyName)
        Return Not KeyOut Is Nothing
    End Function
    ''' <summary>
    ''' For each element whose section has any channel, writes the left and right channel floor
    ''' values at the row centre line (left aligned by its top, right by its bottom) and draws
    ''' vertical ticks spanning the full row.
    ''' </summary>
    Public Shared Sub psm_Shapka_FillData_Pol_Kanal(ByVal trs As Trassa, ByRef ents As List(Of acad_ImageDataPrimitive), ByVal NizShapka As Double)
        Dim KeyOut As piket = Nothing
        If Not psm_shapka_Proverka_Key(trs, "PIK_POL_KANAL", KeyOut) Then Exit Sub
        Dim kf = trs.ms.x
        Dim _DEF_LAUER As String = "_PSM_KANAL_OTMETKA_POLA"
        Dim Y1 = NizShapka + KeyOut.y
        ' проставляем метку координаты 
        Dim _DEF_JUST_TXT As TextHorizontalMode = TextHorizontalMode.TextMid 'выравнивание
        Dim _DEF_VERT_TXT_TOP As TextVerticalMode = TextVerticalMode.TextTop
        Dim _DEF_VERT_TXT_BOT As TextVerticalMode = TextVerticalMode.TextBottom
        Dim _DEF_LAUERWEIGHT As LineWeight = LineWeight.ByLayer
        ' Half the row height, so ticks reach from Y1 - H to Y1 + H.
        Dim H As Double = KeyOut.H2.H / 2
        Dim sm = 0.15
        For i As Integer = 0 To trs.Trubs.Count - 1
            Dim Trb As Communic = trs.Trubs(i)
            Dim Sc = Trb.GetSecObj()
            If Sc Is Nothing Then Continue For
            If Not Sc.Log_AnyKanal Then Continue For
            Dim KanalLeft = Trb.Kanal_GetPol(False)
            Dim KanalRight = Trb.Kanal_GetPol(True)
            ' Texts are inset by sm from the element ends, and the ticks subtract it back: with
            ' AXE.x = 10 and kf = 1, the left text sits at 10.15 and its tick at exactly 10.0.
            Dim x1 = Trb.AXE.x * kf + sm
            Dim x2 = Trb.AXE.base.x * kf - sm
            Dim Pntx() As piket = {New piket(x1 - sm, Y1 - H), _
                                   New piket(x1 - sm, Y1 + H), _
                                   New piket(x2 + sm, Y1 - H), _
                                   New piket(x2 + sm, Y1 + H)}

            ' The tick at an element's end is built only for the last index. If that last element
            ' has no section or no channel, the loop skips it before here, so no closing tick is
            ' drawn.
            Dim Prims() As Object = {acadnet_CreateImage_Text(New piket(x1, Y1), KanalLeft, psm_commads.DEF_HTXT, KeyOut.Rotate, _DEF_JUST_TXT, _
                                _DEF_VERT_TXT_TOP, 0, _DEF_LAUER, True, True), _
                           acadnet_CreateImage_Text(New piket(x2, Y1), KanalRight, psm_commads.DEF_HTXT, KeyOut.Rotate, _DEF_JUST_TXT, _
                                _DEF_VERT_TXT_BOT, 0, _DEF_LAUER, True, True), _
                           acadnet_CreateImage_line(Pntx(0), Pntx(1), 0, _DEF_LAUERWEIGHT, _DEF_LAUER, "", Nothing), _
                           IIf(i = trs.Trubs.Count - 1, acadnet_CreateImage_line(Pntx(2), Pntx(3), 0, _DEF_LAUERWEIGHT, _DEF_LAUER, "", Nothing), Nothing)}
            ' IIf yields Nothing for non-last elements, and those entries are dropped here.
            For Each Prim As Object In Prims
                If Not Prim Is Nothing Then ents.Add(Prim)
            Next
        Next
    End Sub
    ''' <summary>
    ''' Draws one boxed diagonal per run of consecutive elements sharing a channel slope, labelled
    ''' with the slope magnitude and the run length.
    ''' </summary>
    Public Shared Sub psm_Shapka_FillData_LenUklon_Kanal(ByVal trs As Trassa, ByRef ents As List(Of acad_ImageDataPrimitive), ByVal NizShapka As Double)
        Dim KeyOut As piket = Nothing
        If Not psm_shapka_Proverka_Key(trs, "LEN_UKL_KANAL", KeyOut) Then Exit Sub
        Dim kf = trs.ms.x
        Dim StrUklon = ""
        Dim StrUklonOsnov = ""
        Dim xn = 0.0
        Dim xk = 0.0
        Dim IsUklon As Boolean = False
        Dim IsCont As Boolean = False
        Dim s As String
        For i As Integer = 0 To trs.Trubs.Count - 1
            Dim Trb As Communic = trs.Trubs(i)
            Dim Trbnext = Trb.GetNextTrb(1)
            Dim UklN = ""
            ' UklN stays empty when there is no next element, the next one is a chamber, or its
            ' section has no channel. An empty UklN never equals StrUklon, so the open run closes
            ' on this element.
            If Not Trbnext Is Nothing AndAlso Not Trbnext.IsKamera Then
                Dim Uklon = Trbnext.func_Uklon()
                Dim z = CStr(Math.Round(Uklon, 3))
                Dim Sc = Trbnext.GetSecObj()
                If Not Sc Is Nothing Then
                    If Sc.Log_AnyKanal Then
                        UklN = CStr(Math.Round(Trbnext.Uklon_Kanal(), 3))
                    End If
                End If
            End If
            Dim Sc1 = Trb.GetSecObj()
            ' Slopes are compared as strings rounded to three decimals, so 0.0051 and 0.0049 both
            ' count as 0.005.
            If Not Sc1 Is Nothing And Not Trb.IsKamera Then
                StrUklonOsnov = CStr(Math.Round(Trb.func_Uklon(), 3))
                If Sc1.Log_AnyKanal Then
                    StrUklon = CStr(Math.Round(Trb.Uklon_Kanal(), 3))
                    Dim IsDiff As Boolean = StrUklonOsnov <> StrUklon
                    ' Если старт не запущен и разные уклоны то запускаем старт 
                    If Not IsUklon AndAlso IsDiff Then
                        xn = Trb.AXE.x
                        xk = Trb.AXE.base.x
                        IsUklon = True
                    End If
                    If IsUklon Then ' проверяем закрытие строки уклона 
                        ' While the next element's channel slope matches, xk moves to the next
                        ' element's end and the run stays open for the next pass. Any mismatch
                        ' sets IsCont, so the run is drawn now.
                        If StrUklon = UklN Then
                            If Trbnext.IsKamera Then
                                IsCont = True
                            Else
                                xk = Trbnext.AXE.base.x
                                IsCont = False
                            End If
                        Else
                            IsCont = True
                        End If
                    End If
                End If
            End If
            s = "_PSM_KANAL_LEN_UKLON"
            If IsCont Then
                Dim Sm = 0.07
                Dim Sm1 = 0.03
                ' SignUkl flips the diagonal: a positive slope runs from the bottom of the start
                ' to the top of the end, and a negative one from top to bottom.
                Dim SignUkl As Integer = IIf(CDbl(StrUklon) < 0, -1, 1)
                Dim _DEF_ALIGN_TXT As TextHorizontalMode = TextHorizontalMode.TextLeft '0=влево 1=центр 2=вправо
                Dim _DEF_ALIGN_TXT_BACK As TextHorizontalMode = TextHorizontalMode.TextRight
                Dim DEF_JUST_TXT1 = IIf(CDbl(StrUklon) < 0, _DEF_ALIGN_TXT_BACK, _DEF_ALIGN_TXT)
                Dim DEF_JUST_TXT2 = IIf(CDbl(StrUklon) < 0, _DEF_ALIGN_TXT, _DEF_ALIGN_TXT_BACK)
                Dim _DEF_VERT_TXT() As TextVerticalMode = {TextVerticalMode.TextBottom, TextVerticalMode.TextTop}
                Dim H As Double = KeyOut.H2.H / 2
                Dim pnt1 = New piket(xn * kf, NizShapka + KeyOut.y - SignUkl * H)
                Dim pnt2 = New piket(xn * kf, NizShapka + KeyOut.y + SignUkl * H)

                Dim pnt3 = New piket(xk * kf, NizShapka + KeyOut.y + SignUkl * H)
                Dim pnt4 = New piket(xk * kf, NizShapka + KeyOut.y - SignUkl * H)

                ' The slope text drops its minus sign because the diagonal already shows the
                ' direction.
                Dim Len As String = StrUklon.Replace("-", "")
                ' The length is xk - xn in unscaled route units; for example, xn = 0 and xk = 25
                ' gives "25.00".
                Dim Len2 As String = Format(xk - xn, "##0.00")
                ' Both texts sit in the empty corners beside the diagonal. For slope 0.005, the
                ' slope text goes top-left, left-aligned and nudged 0.03 right and 0.07 down, and
                ' the length goes bottom-right, right-aligned; a negative slope mirrors this.
                Dim pntLen1 As piket = IIf(CDbl(StrUklon) < 0, pnt4, pnt2)
                Dim pntLen2 As piket = IIf(CDbl(StrUklon) < 0, pnt2, pnt4)
                ents.AddRange({acadnet_CreateImage_line(pnt1, pnt2, 0, -1, s, "", Nothing), acadnet_CreateImage_line(pnt1, pnt3, 0, -1, s, "", Nothing), _
                               acadnet_CreateImage_line(pnt3, pnt4, 0, -1, s, "", Nothing), _
                                acadnet_CreateImage_Text(New piket(pntLen1.x + SignUkl * Sm1, pntLen1.y - Sm), Len, psm_commads.DEF_HTXT, 0,
                                                 DEF_JUST_TXT1, _DEF_VERT_TXT(1), 0, s, True, True), _
                               acadnet_CreateImage_Text(pntLen2, Len2, psm_commads.DEF_HTXT, 0, DEF_JUST_TXT2, _DEF_VERT_TXT(0), 0, s, True, True)})
                ' Both flags are reset so the next element can start a new run.
                IsUklon = False
                IsCont = False
            End If
        Next
    End Sub
End Class
