' Holds shared helpers that rebuild objects from XML strings and compute levels for a Communic
' from its axis heights and its section object. The level functions follow one pattern. Each picks
' the end section (prSecEn when right, else prSecSt) and falls back to a default section. It
' derives offsets from the section kind (Log_Grunt, Log_AnyKanal, Log_Pov), then subtracts them
' from, or adds them to, the H1 height of the start or base point of AXE, or of kanalAXE when
' K_FREEZE_ is non-zero. NizTrnByX and psm_GetNizTranshei_Variant12 call psm_GetNizTranshei. The
' remaining helpers chain or reverse piket lists, map profile positions to plan, and read lock and
' section flags.
Imports System.IO
Imports System.Text
Imports System.Math
Imports System.IO.Path
Imports System.Net.Mail
Imports System.Xml.Serialization
Imports System.Runtime.Serialization.Formatters.Binary
Imports obmevel.psm_knl.psm_Kernel
Imports obmevel.psm_knl.psm_uni_Sec
Imports obmevel.psm_knl.psm_Global

Imports obmevel.psm_knl.psm_User

Namespace psm_User

    Partial Public Class functions

        ''' <summary>
        ''' Deserialises a Communic from XML text. Any exception puts its message in Serr and
        ''' returns Nothing, so callers test the result for Nothing instead of catching.
        ''' </summary>
        Public Shared Function PrComm_xmlFromString(ByVal xmlStr As String, Optional ByRef Serr As String = "") As Communic
            Dim W As XmlSerializer
            Dim reader As StringReader
            Try
                W = New XmlSerializer(GetType(Communic))
                reader = New StringReader(xmlStr)
                PrComm_xmlFromString = CType(W.Deserialize(reader), Communic)
            Catch ex As Exception
                Serr = ex.Message
                PrComm_xmlFromString = Nothing
            End Try
        End Function

        ''' <summary>
        ''' Uses the same pattern as PrComm_xmlFromString but for profil_per_offset, and the
        ''' exception message is discarded, so a failed parse gives Nothing with no reason.
        ''' </summary>
        Public Shared Function OformOffS_xmlFromString(ByVal xmlStr As String) As profil_per_offset
            Dim W As XmlSerializer
            Dim reader As StringReader
            Try
                W = New XmlSerializer(GetType(profil_per_offset))
                reader = New StringReader(xmlStr)
                OformOffS_xmlFromString = CType(W.Deserialize(reader), profil_per_offset)
            Catch ex As Exception
                OformOffS_xmlFromString = Nothing
            End Try
        End Function

        ''' <summary>
        ''' Rebuilds a psm_Universal_Sec from XML, returning Nothing on any exception. Usec_Copy
        ''' uses the same serializer type for its round trip.
        ''' </summary>
        Public Shared Function SecConfig_xmlFromString(ByVal xmlStr As String) As psm_Universal_Sec
            Dim W As XmlSerializer
            Dim reader As StringReader

            Try
                W = New XmlSerializer(GetType(psm_Universal_Sec))
                reader = New StringReader(xmlStr)
                SecConfig_xmlFromString = CType(W.Deserialize(reader), psm_Universal_Sec)

            Catch ex As Exception
                SecConfig_xmlFromString = Nothing
            End Try


        End Function

        ''' <summary>
        ''' Starts a chain with the start and base points of Lns(index), with dh added to both
        ''' heights. It then walks the following items while the previous item's base point
        ''' coincides in 2D with the next item's start point. Each joined item is marked FlRemove
        ''' and its base point is appended. For segments 0→10, 10→20 and 25→30 with index 0, the
        ''' result is 0, 10, 20; the second segment is flagged and the third is untouched because of
        ''' the gap.
        ''' </summary>
        Public Shared Function add_Next_Pnt(ByVal index As Integer, ByRef Lns As List(Of piket), Optional ByVal dh As Double = 0) As piket
            ' An item already absorbed into an earlier chain carries FlRemove and yields Nothing
            ' here.
            If (Lns.Item(index).FlRemove = True) Then Return Nothing
            add_Next_Pnt = Nothing
            Dim P1 As piket = New piket(Lns.Item(index).x, Lns.Item(index).H1.H + dh, Nothing, Nothing, Nothing, Nothing, "")
            Dim P2 As piket = New piket(Lns.Item(index).base.x, Lns.Item(index).base.H1.H + dh, Nothing, Nothing, Nothing, Nothing, "")

            For K As Integer = index + 1 To Lns.Count - 1
                Dim P1_1 As piket = New piket(Lns.Item(K - 1).base.x, Lns.Item(K - 1).base.H1.H + dh, Nothing, Nothing, Nothing, Nothing, "")
                Dim P1_2 As piket = New piket(Lns.Item(K).x, Lns.Item(K).H1.H + dh, Nothing, Nothing, Nothing, Nothing, "")
                ' Both compared points carry the same dh, so the shift does not affect the match;
                ' the two zero arguments are passed as the tolerances to PntEqual2D.
                If (P1_1.PntEqual2D(P1_2, 0, 0) = True) Then
                    ' The head is created on the first join, so P1 and P2 are added exactly once
                    ' however many segments follow.
                    If add_Next_Pnt Is Nothing Then
                        add_Next_Pnt = P1
                        add_Next_Pnt.Add(P2)
                    End If
                    Lns.Item(K).FlRemove = True
                    add_Next_Pnt.Add(New piket(Lns.Item(K).base.x, Lns.Item(K).base.H1.H + dh, Nothing, Nothing, Nothing, Nothing, ""))
                Else
                    Exit For
                End If
            Next

            ' When no following segment joins, the result is just the two-point piece for index.
            If add_Next_Pnt Is Nothing Then
                add_Next_Pnt = P1
                add_Next_Pnt.Add(P2)
            End If


        End Function


        'и опять фуекция для получения времянки

        Public Shared Function psm_GetNizTranshei_Variant12(ByVal trb As Communic, ByVal right As Boolean) As piket
            ' Returns a piket at 0,0 whose first descrH is the lower level Hby and whose second is
            ' the upper level HPod, both derived from psm_GetNizTranshei for the chosen end. With
            ' Podsypka zero, the computed level is the upper one and the lower sits 0.1 below it.
            ' Otherwise the computed level is the lower one, and the upper is Podsypka/1000 above
            ' it; for example, Podsypka 150 gives HPod = Hby + 0.15.
            psm_GetNizTranshei_Variant12 = Nothing
            Dim Hby As Double
            Dim HPod As Double = 0
            Hby = 0
            If (trb.Podsypka = 0) Then
                HPod = psm_GetNizTranshei(trb, right, False, False)
                Hby = HPod - 0.1
            Else
                Hby = psm_GetNizTranshei(trb, right, False, False)
                HPod = Hby + trb.Podsypka / 1000
            End If
            Return New piket(0, 0, New descrH(Hby, "не определен"), New descrH(HPod, "не определен"), Nothing, Nothing, "")
        End Function


        ''' <summary>
        ''' Builds a two-point piket line from AXE.x carrying the left level to AXE.base.x carrying
        ''' the right level, both from psm_GetNizTranshei. It then asks pGetCurrentH for the value
        ''' at X. Errors show message 331 and return Nothing.
        ''' </summary>
        Public Shared Function NizTrnByX(ByVal trb As Communic, ByVal X As Double) As piket

            NizTrnByX = Nothing
            Try
                Dim nizTrn As Double = psm_GetNizTranshei(trb, False, False, False)
                Dim nizTrnR As Double = psm_GetNizTranshei(trb, True, False, False)
                Dim P As piket = New piket(trb.AXE.x, 0, New descrH(nizTrn, "не определен"), Nothing, Nothing, Nothing, "")
                P.Add(New piket(trb.AXE.base.x, 0, New descrH(nizTrnR, "не определен"), Nothing, Nothing, Nothing, ""))
                Return P.pGetCurrentH(X, False)
            Catch ex As Exception
                MsgBox("Ошибка 331:" & ex.Message)
            End Try

        End Function

        ''' <summary>
        ''' Returns the axis height at the chosen end minus Faceplast_LOT minus an end-specific
        ''' extra: KANAL_NIZ for right, Faceplast_AXE for left. Faceplast_LOT comes from the section
        ''' kind. The extras come from Plita and TpIzo layers and from Podsypka, and all lengths are
        ''' divided by 1000 before use.
        ''' </summary>
        Public Shared Function psm_GetNizTranshei(ByVal trb As Communic, ByVal right As Boolean, ByVal isTrubaNiz As Boolean, ByVal isTrubaLot As Boolean) As Double
            Dim R As Double = trb.GetProjectRadius()
            Dim Faceplast_LOT, Faceplast_AXE, KANAL_NIZ As Double
            ' IIf evaluates both operands and returns Object, which is then narrowed to
            ' psm_Universal_Sec. Right selects prSecEn and left selects prSecSt.
            Dim SecObj As psm_Universal_Sec = IIf(right = True, trb.prSecEn, trb.prSecSt)
            If (SecObj Is Nothing) Then SecObj = psm_Global.psm_Vars.ActiveTrassa.prdefSec
            Faceplast_LOT = 0
            Faceplast_AXE = 0
            KANAL_NIZ = 0

            If (trb.Plita Is Nothing = False) Then
                Dim L_BY_X, R_BY_X As Double
                StdVal_SetHval(trb.Plita.Edit_RX, R_BY_X, False, True)
                StdVal_SetHval(trb.Plita.Edit_LX, L_BY_X, False, True)
                ' A layer counts toward an end only when its parsed X offset for that side is
                ' zero; its HP/1000 then becomes that end's extra.
                If (right = True And R_BY_X = 0) Then KANAL_NIZ = trb.Plita.HP / 1000
                If (right = False And L_BY_X = 0) Then Faceplast_AXE = trb.Plita.HP / 1000
            End If

            ' In the IsDwnTp branch, the TpIzo thickness is added onto any Plita value. In the
            ' other branch, it replaces that value. The position text is compared
            ' case-insensitively through ToUpper on both sides.
            If (trb.IsDwnTp() = True) Then
                Dim RX, LX As Double
                If (trb.TpIzo.TypePosIzo.ToUpper = "снизу".ToUpper) Then
                    StdVal_SetHval(trb.TpIzo.RX, RX, False, True)
                    StdVal_SetHval(trb.TpIzo.LX, LX, False, True)

                    If (right = True And RX = 0) Then KANAL_NIZ += trb.TpIzo.HP / 1000
                    If (right = False And LX = 0) Then Faceplast_AXE += trb.TpIzo.HP / 1000
                End If
            Else
                If (trb.TpIzo Is Nothing = False) Then
                    If (trb.TpIzo.TypePosIzo.ToUpper = "снизу".ToUpper) Then
                        Dim RX, LX As Double
                        StdVal_SetHval(trb.TpIzo.RX, RX, False, True)
                        StdVal_SetHval(trb.TpIzo.LX, LX, False, True)
                        If (right = True And RX = 0) Then KANAL_NIZ = trb.TpIzo.HP / 1000
                        If (right = False And LX = 0) Then Faceplast_AXE = trb.TpIzo.HP / 1000
                    End If
                End If
            End If

            ' With no section at all, Faceplast_LOT is R, or 0 when the trassa IsSamotek or
            ' IsKabel. isBlockKabKanaliz overrides this with (GetProjectDia + Podsypka)/1000.
            If (SecObj Is Nothing) Then
                Faceplast_LOT = IIf(trb.MyTrassa.IsSamotek = True Or trb.MyTrassa.IsKabel = True, 0, R)
                If psm_Global.psm_Vars.ActiveTrassa.isBlockKabKanaliz Then Faceplast_LOT = (trb.GetProjectDia + trb.Podsypka) / 1000
                ' For the listed TypeComm values or IsSamotek, a positive prFut.GetDF sets
                ' Faceplast_LOT to half the diameter plus the side offset. For example, GetDF 400
                ' and RY 100 give 0.2 + 0.1 = 0.3 on the right.
                If (psm_Global.psm_Vars.ActiveTrassa.TypeComm = "Газопровод" Or psm_Global.psm_Vars.ActiveTrassa.TypeComm = "Сеть электроснабжения от 110 кВ" Or psm_Global.psm_Vars.ActiveTrassa.TypeComm = "Водопровод" Or psm_Global.psm_Vars.ActiveTrassa.IsSamotek) Then
                    If (isTrubaNiz = False) Then
                        If (trb.prFut Is Nothing = False) Then
                            If (trb.prFut.GetDF > 0) Then
                                If (right) Then
                                    Faceplast_LOT = trb.prFut.GetDF / 2000 + trb.prFut.RY / 1000
                                Else
                                    Faceplast_LOT = trb.prFut.GetDF / 2000 + trb.prFut.LY / 1000
                                End If
                            Else
                                If (psm_Global.psm_Vars.ActiveTrassa.TypeComm = "Сеть электроснабжения от 110 кВ") Then Faceplast_LOT = 0
                            End If
                        End If
                    End If
                    ' For this TypeComm, Podsypka is added on top of the layer extras; for the
                    ' other listed types, it replaces them.
                    If (psm_Global.psm_Vars.ActiveTrassa.TypeComm = "Сеть электроснабжения от 110 кВ") Then
                        Faceplast_AXE += trb.Podsypka / 1000
                        KANAL_NIZ += trb.Podsypka / 1000
                    Else
                        Faceplast_AXE = trb.Podsypka / 1000
                        KANAL_NIZ = trb.Podsypka / 1000
                    End If
                End If
            Else
                ' A Log_Grunt section with R 0.25, Fniz 50 and Osnovanie.gH 100 gives
                ' Faceplast_LOT 0.25 + 0.15 = 0.4. Channel sections also subtract the side's
                ' DHLeft or DHRight.
                If (SecObj.Log_Grunt = True) Then
                    Faceplast_LOT = R + (SecObj.Fniz + SecObj.Osnovanie.gH) / 1000
                ElseIf (SecObj.Log_AnyKanal = True) Then
                    Dim LK As Double = trb.DHLeft
                    If (right = True) Then LK = trb.DHRight
                    Faceplast_LOT = R + (SecObj.Fniz + SecObj.GKanal.KHpol + SecObj.Osnovanie.gH) / 1000 - LK
                ElseIf (SecObj.Log_Pov = True) Then
                    Faceplast_LOT = R + (SecObj.Fniz + trb.Podsypka) / 1000
                End If
            End If

            ' Returns early from H2 of AXE minus Podsypka and Betonka, ignoring every offset above
            ' and the right flag. For example, H2 100.0 with Podsypka 100 and Betonka 100 gives
            ' 99.8.
            If (trb.IsKamera) Then
                Dim nh As Double = trb.AXE.H2.H
                nh = nh - trb.Podsypka / 1000
                nh = nh - trb.Betonka / 1000
                Return nh
            End If

            ' Either flag drops the end extras so the result rests on Faceplast_LOT. isTrubaLot
            ' then makes them negative SelectSW/1000, which raises the result by that amount.
            If (isTrubaNiz = True Or isTrubaLot = True) Then
                Faceplast_AXE = 0
                KANAL_NIZ = 0
            End If


            If (isTrubaLot = True) Then
                Faceplast_AXE = -trb.SelectSW() / 1000
                KANAL_NIZ = -trb.SelectSW() / 1000
            End If

            ' A non-zero K_FREEZE_ measures from kanalAXE instead of AXE.
            If (trb.K_FREEZE_ <> 0) Then
                psm_GetNizTranshei = IIf(right = True, trb.kanalAXE.base.H1.H - Faceplast_LOT - KANAL_NIZ, trb.kanalAXE.H1.H - Faceplast_LOT - Faceplast_AXE)
            Else
                psm_GetNizTranshei = IIf(right = True, trb.AXE.base.H1.H - Faceplast_LOT - KANAL_NIZ, trb.AXE.H1.H - Faceplast_LOT - Faceplast_AXE)
            End If
        End Function

        ''' <summary>
        ''' Works like psm_GetNizTranshei without the layer and Podsypka extras. The section falls
        ''' back to trb.GetSecObj rather than the trassa default. For Log_Grunt, Osnovanie.h is
        ''' included only when positive and onlyTrb is False. A positive main FUT diameter then
        ''' overrides the result with half of it; for example, 600 gives 0.3.
        ''' </summary>
        Public Shared Function psm_GetNiz_Truba_Or_Kanal_Or_Kamera(ByVal trb As Communic, ByVal right As Boolean, ByVal onlyTrb As Boolean) As Double
            Dim R As Double = trb.GetProjectRadius()
            Dim Faceplast_LOT, Faceplast_AXE As Double
            Dim SecObj As psm_Universal_Sec = IIf(right = True, trb.prSecEn, trb.prSecSt)
            If (SecObj Is Nothing) Then SecObj = trb.GetSecObj
            Faceplast_LOT = 0
            If (SecObj Is Nothing) Then
                Faceplast_LOT = IIf(trb.MyTrassa.IsSamotek = True, 0, R)
            Else
                If (SecObj.Log_Grunt = True) Then
                    If (SecObj.Osnovanie.h > 0 And onlyTrb = False) Then
                        Faceplast_LOT = R + (SecObj.Fniz + SecObj.Osnovanie.h) / 1000
                    Else
                        Faceplast_LOT = R
                    End If

                    If (SecObj.GetMain_FUT_DIA() > 0) Then
                        Faceplast_LOT = SecObj.GetMain_FUT_DIA() / 2000
                    End If

                ElseIf (SecObj.Log_AnyKanal = True) Then
                    Dim LK As Double = trb.DHLeft
                    If (right = True) Then LK = trb.DHRight
                    Faceplast_LOT = R + (SecObj.Fniz + SecObj.GKanal.KHpol) / 1000 - LK
                ElseIf (SecObj.Log_Pov = True) Then
                    Faceplast_LOT = R
                End If
            End If

            If (trb.IsKamera) Then

                ' For a Kamera, the result is H2 of AXE; if reading it throws, the exception is
                ' swallowed and the axis-based value below is returned.
                Try
                    Return trb.AXE.H2.H
                Catch ex As Exception

                End Try

            End If

            If (trb.K_FREEZE_ <> 0) Then
                Return IIf(right = True, trb.kanalAXE.base.H1.H - Faceplast_LOT, trb.kanalAXE.H1.H - Faceplast_LOT)
            Else
                Return IIf(right = True, trb.AXE.base.H1.H - Faceplast_LOT, trb.AXE.H1.H - Faceplast_LOT)
            End If

        End Function


        ''' <summary>
        ''' For a channel section, subtracts R + Fniz/1000 from the chosen end, honouring K_FREEZE_.
        ''' Other section kinds subtract only R from AXE, regardless of K_FREEZE_. With no section
        ''' anywhere, the value from HErrVAl is returned instead of a level.
        ''' </summary>
        Public Shared Function psm_GetLotKanal_or_NizTrbIzol(ByVal trb As Communic, ByVal right As Boolean) As Double
            Dim SecObj As psm_Universal_Sec = IIf(right = True, trb.prSecEn, trb.prSecSt)
            If (SecObj Is Nothing) Then SecObj = psm_Global.psm_Vars.ActiveTrassa.prdefSec
            If (SecObj Is Nothing = False) Then
                Dim R As Double = trb.GetProjectRadius
                If (SecObj.Log_AnyKanal = True) Then

                    Dim nR As Double = R + SecObj.Fniz / 1000

                    If (trb.K_FREEZE_ <> 0) Then
                        Return IIf(right = True, trb.kanalAXE.base.H1.H - nR, trb.kanalAXE.H1.H - nR)
                    Else
                        Return IIf(right = True, trb.AXE.base.H1.H - nR, trb.AXE.H1.H - nR)
                    End If

                Else
                    Return IIf(right = True, trb.AXE.base.H1.H - R, trb.AXE.H1.H - R)
                End If
            Else
                Return psm_function_system.HErrVAl()
            End If
        End Function
        ''' <summary>
        ''' Adds an offset above the axis. With no section, the offset is 2R for IsSamotek and R
        ''' otherwise. For a channel, it is R + (Fverh(True) + kHPER.h1)/1000 + the side's DH. For
        ''' example, R 0.2, Fverh 100, h1 50 and DHRight 0.05 give 0.4.
        ''' </summary>
        Public Shared Function psm_GetVerhSeti(ByVal trb As Communic, ByVal right As Boolean) As Double
            Dim R As Double = trb.GetProjectRadius()
            Dim Faceplast_AXE As Double
            Dim SecObj As psm_Universal_Sec = IIf(right = True, trb.prSecEn, trb.prSecSt)
            Faceplast_AXE = 0
            If (SecObj Is Nothing) Then SecObj = psm_Global.psm_Vars.ActiveTrassa.prdefSec
            If (SecObj Is Nothing) Then
                Faceplast_AXE = IIf(trb.MyTrassa.IsSamotek = True, 2 * R, R)
            Else
                If (SecObj.Log_Grunt = True) Then
                    Faceplast_AXE = R
                    If (SecObj.GetMain_FUT_DIA > 0) Then
                        Faceplast_AXE = SecObj.GetMain_FUT_DIA() / 2000
                    End If

                ElseIf (SecObj.Log_AnyKanal = True) Then
                    Dim LK As Double = trb.DHLeft
                    If (right = True) Then LK = trb.DHRight
                    Faceplast_AXE = R + (SecObj.Fverh(True) + SecObj.GKanal.kHPER.h1) / 1000 + LK
                ElseIf (SecObj.Log_Pov = True) Then
                    Faceplast_AXE = R
                End If
            End If

            If (trb.IsKamera) Then

                ' For a Kamera, the result is H2 plus the project diameter/1000; an exception
                ' falls through to the axis formula.
                Try
                    Dim nh As Double = trb.AXE.H2.H
                    Dim Tdim As Double = trb.GetProjectDia / 1000
                    Return nh + Tdim
                Catch ex As Exception

                End Try

            End If


            If (trb.K_FREEZE_ <> 0) Then
                psm_GetVerhSeti = IIf(right = True, trb.kanalAXE.base.H1.H + Faceplast_AXE, trb.kanalAXE.H1.H + Faceplast_AXE)
            Else
                psm_GetVerhSeti = IIf(right = True, trb.AXE.base.H1.H + Faceplast_AXE, trb.AXE.H1.H + Faceplast_AXE)
            End If
        End Function

        ''' <summary>
        ''' Copies a section by writing it with XmlToString and reading it back through
        ''' XmlSerializer, so only members that the serializer handles reach the copy. Any failure,
        ''' including a Nothing argument, shows a message and returns Nothing.
        ''' </summary>
        Public Shared Function Usec_Copy(ByVal sec As psm_Universal_Sec) As psm_Universal_Sec
            Dim reader As StringReader
            Dim W As XmlSerializer
            Try
                reader = New StringReader(sec.XmlToString())
                W = New XmlSerializer(GetType(psm_Universal_Sec))
                Return CType(W.Deserialize(reader), psm_Universal_Sec)
            Catch ex As Exception
                psm_Msg_Box("сечение не скопировалось", MsgBoxStyle.OkOnly, "ПС Профиль")
                Return Nothing
            End Try

        End Function

        ''' <summary>
        ''' Deserialises a UserStatistic; every failure, inner or outer, ends in Nothing with no
        ''' message.
        ''' </summary>
        Public Shared Function FromXmlUseStat(ByVal xmlStr As String) As userStat.UserStatistic
            Dim W As XmlSerializer
            Dim reader As StringReader
            Dim myErr As StringBuilder
            Try
                W = New XmlSerializer(GetType(userStat.UserStatistic))
                myErr = New StringBuilder
                reader = New StringReader(xmlStr)
                Try
                    Return CType(W.Deserialize(reader), userStat.UserStatistic)
                Catch ex As Exception

                End Try

            Catch ex As Exception
            End Try
            Return Nothing

        End Function

        ''' <summary>
        ''' Looks up offsets by axis ID and CrossPlan in the active trassa. For a project Communic,
        ''' the trassa's axis ID is used and also written back into per.AXE.ID as a side effect. It
        ''' returns Nothing when the trassa has no offSets.
        ''' </summary>
        Public Shared Function GetOffSets_Per_InActTrs(ByVal per As Communic) As profil_per_offset
            GetOffSets_Per_InActTrs = Nothing
            If (psm_Vars.ActiveTrassa.offSets Is Nothing = False) Then
                If (per.IsProject) Then
                    GetOffSets_Per_InActTrs = psm_Vars.ActiveTrassa.offSets.FindById(per.MyTrassa.AXE.ID, per.CrossPlan)
                    per.AXE.ID = per.MyTrassa.AXE.ID
                Else
                    GetOffSets_Per_InActTrs = psm_Vars.ActiveTrassa.offSets.FindById(per.AXE.ID, per.CrossPlan)
                End If
            End If
        End Function




        ''' <summary>
        ''' Sets the state image key of a Windows Forms TreeNode, reporting error 52 in a message
        ''' box if that throws.
        ''' </summary>
        Public Shared Sub SetNodeImage(ByRef n As TreeNode, ByVal imKey As String)
            Try
                n.StateImageKey = imKey
            Catch ex As Exception
                psm_Msg_Box("Ошибка №52" & vbNewLine & ex.Message, MsgBoxStyle.OkOnly, "ПС Профиль")
            End Try
        End Sub


        ''' <summary>
        ''' Returns a new arrPikets holding the same items from last to first; pks itself is not
        ''' reordered.
        ''' </summary>
        Public Shared Function InvertPikets(ByVal pks As arrPikets) As arrPikets
            Dim lst As New arrPikets
            For K As Integer = pks.Count - 1 To 0 Step -1
                lst.Add(pks.Item(K))
            Next
            Return lst
        End Function




        ''' <summary>
        ''' Converts realPntX.x to a profile distance by dividing by the trassa scale ms.x; for
        ''' example, 500 with ms.x 10 gives 50. The first pipe whose AXE span contains that
        ''' distance, bounds inclusive, is chosen, so a shared boundary goes to the earlier pipe.
        ''' Its index is returned through return_indexTrb and the plan point through ProfilToPlan.
        ''' When there is no active trassa, the result is the function default Nothing and the index
        ''' stays -1.
        ''' </summary>
        Public Shared Function GetPlanPos(ByRef return_indexTrb As Integer, ByVal realPntX As piket) As piket
            return_indexTrb = -1
            If (psm_Vars.ActiveTrassa Is Nothing) = False Then
                If (psm_Vars.ActiveTrassa.AXE Is Nothing = False) Then
                    Dim ms_actv As Double
                    Try
                        ms_actv = realPntX.x / psm_Vars.ActiveTrassa.ms.x
                        Dim Trbs As Communics = psm_Vars.ActiveTrassa.Trubs
                        For K As Integer = 0 To Trbs.Count - 1
                            If (ms_actv >= Trbs(K).AXE.x And ms_actv <= Trbs(K).AXE.base.x) Then
                                return_indexTrb = K
                                Exit For
                            End If
                        Next

                        If (return_indexTrb <> -1) Then
                            Return psm_Vars.ActiveTrassa.AXE.ProfilToPlan(Trbs.Item(return_indexTrb).AXE, ms_actv)
                        Else
                            Return Nothing
                        End If

                    Catch ex As Exception
                        Return Nothing
                    End Try
                Else
                    Return Nothing
                End If
            End If


        End Function


        ''' <summary>
        ''' A missing neighbour allows editing; otherwise, editing is allowed when the neighbour is
        ''' not locked.
        ''' </summary>
        Public Shared Function CanEditPrev(ByVal trb As Communic) As Boolean
            Dim prevTrb As Communic = trb.GetPrevTrb(1)
            CanEditPrev = True
            If (prevTrb Is Nothing = False) Then
                CanEditPrev = (prevTrb.isLock = False)
            End If
        End Function

        Public Shared Function CanEditNext(ByVal trb As Communic) As Boolean
            Dim nextTrb As Communic = trb.GetNextTrb(1)
            CanEditNext = True
            If (nextTrb Is Nothing = False) Then
                CanEditNext = (nextTrb.isLock = False)
            End If
        End Function

        ''' <summary>
        ''' Collects uTCount from each pipe that has a section, skipping values that CInt cannot
        ''' convert. It returns True as soon as two collected counts differ; for example, 2, 2, 3
        ''' returns True at the pair (2, 3). When all counts match or none are collected, no Return
        ''' runs and the Boolean default False results.
        ''' </summary>
        Public Shared Function IsNotCountRaznTrubs(ByVal trs As Trassa) As Boolean
            Dim trstt As New List(Of Integer), cnt As Integer = -1
            With trs
                For K As Integer = 0 To trs.Trubs.Count - 1
                    Dim sc As psm_Universal_Sec = trs.Trubs(K).GetSecObj()
                    If (sc Is Nothing = False) Then
                        Try
                            Dim trT As Integer = CInt(sc.uTCount)
                            trstt.Add(trT)
                        Catch ex As Exception

                        End Try
                    End If
                Next
            End With

            For K As Integer = 0 To trstt.Count - 1
                Dim t0 As Integer = trstt(K)
                For X As Integer = K To trstt.Count - 1
                    Dim tr1 As Integer = trstt(X)
                    If (t0 <> tr1) Then Return True
                Next
            Next
        End Function

        ''' <summary>
        ''' Checks prSecSt first and then the trassa's prdefSec. With neither, the function ends
        ''' without a Return and yields False; exceptions also yield False.
        ''' </summary>
        Public Shared Function is_TC_PrKanal(ByVal trb As Communic) As Boolean
            Try
                If (trb.prSecSt Is Nothing = False) Then Return trb.prSecSt.Log_AnyKanal
                If (trb.MyTrassa Is Nothing = False) Then
                    If (trb.MyTrassa.prdefSec Is Nothing = False) Then Return trb.MyTrassa.prdefSec.Log_AnyKanal
                End If
            Catch ex As Exception
                Return False
            End Try

        End Function

        ''' <summary>
        ''' Returns True when the section's Truba1.FUT_DIAMETR is positive; a zero diameter or a
        ''' missing section yields False.
        ''' </summary>
        Public Shared Function is_TC_PrFut(ByVal trb As Communic) As Boolean

            Dim sec As psm_Universal_Sec = trb.GetSecObj()
            If (sec Is Nothing = False) Then
                If (sec.Truba1.FUT_DIAMETR > 0) Then Return True
            Else
                Return False
            End If

        End Function

        ''' <summary>
        ''' Returns the absolute value of ArcCos applied to arg(p1, p2, p2.base); any exception in
        ''' that chain gives 0.
        ''' </summary>
        Public Shared Function PSM_COMM_GET_ANGEL(p1 As piket, p2 As piket) As Double
            Try
                Return Abs(ArcCos(arg(p1, p2, p2.base)))
            Catch ex As Exception
                Return 0
            End Try

        End Function

    End Class

End Namespace
