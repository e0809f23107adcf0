' Supports output of a network profile to a drawing. It fits text labels into a given width by
' swapping in shorter colon-separated alternatives from psm_Vars.arrPOV. It checks that
' heating-network routes have cross sections before output. It numbers pipe sections across all
' routes so that pipes sharing a section name share a label, and it fills each pipe's base type
' from its bedding value. pov_EditMiniText writes text through acadnet_Primitive_SetText_1, and
' psm_sec_genericNumberSec gets its labels from str_ReplaseNames.
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.Geometry, Point3d = Autodesk.AutoCAD.Geometry.Point3d
Imports Autodesk.AutoCAD.Colors

Imports obmevel.psm_knl
Imports obmevel.psm_atm
Imports obmevel.milania
Imports obmevel.psm_intf

Imports Bricscad.EditorInput

Partial Public Class acad_function_outprofil
    ''' <summary>
    ''' Values that psm_sec_genericTypeOsn assigns to Osnovanie: EST when Podsypka is zero, PES
    ''' otherwise.
    ''' </summary>
    Public Const EST As String = "естественное"
    Public Const PES As String = "песчаное"

    ''' <summary>
    ''' Shortens a DBText label in two stages, so that its measured extent fits within x2 - x1. Any
    ''' failure is swallowed, and NewText may then be left unset.
    ''' </summary>
    Public Shared Sub pov_EditMiniText(ByVal IDtxt As ObjectId, ByVal x1 As Double, _
                             ByVal x2 As Double, _
                             ByVal origName As String, ByRef NewText As String, ByRef db As Database)
        Try
            Dim ent As Teigha.DatabaseServices.Entity = acad_function_net.acadnet_Primitive_GetByID(IDtxt, db, "", Nothing)
            Dim pnt As psm_Kernel.psm_point2d
            pnt = acad_function_net.acadnet_Primitive_GetExtents_ByID_or_Ent(IDtxt, True, ent)

            Dim s As String = CType(ent, DBText).TextString

            ' Tries field 1 first, then field 2. The second check uses the extents measured after
            ' field 1 is written.
            s = pov_select_name(pnt.x, x2 - x1, s, 1, origName)
            acadnet_Primitive_SetText_1(IDtxt, s, db)
            ' The entity is fetched again after the write so that the stage-2 test measures the
            ' text that field 1 produced.
            ent = acad_function_net.acadnet_Primitive_GetByID(IDtxt, db, "", Nothing)
            pnt = acad_function_net.acadnet_Primitive_GetExtents_ByID_or_Ent(IDtxt, True, ent)

            NewText = pov_select_name(pnt.x, x2 - x1, s, 2, origName)
            ' Writes a second time only when field 2 actually changed the string.
            If NewText <> s Then acadnet_Primitive_SetText_1(IDtxt, NewText, db)

        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' The transaction is committed in the catch branch too, so it is never left uncommitted and
    ''' disposed.
    ''' </summary>
    Public Shared Sub acadnet_Primitive_SetText_1(ByRef ID As ObjectId, _
                      ByVal s As String, ByRef db As Database)
        Using myT = db.TransactionManager.StartTransaction
            Try
                Dim ent As DBText = myT.GetObject(ID, OpenMode.ForWrite, False, True)
                ent.UpgradeOpen()
                ent.TextString = s
                myT.Commit()
            Catch ex As Exception
                myT.Commit()
            End Try
        End Using
    End Sub

    ''' <summary>
    ''' Returns povName unchanged when it already fits, meaning the available width dx is greater
    ''' than the text extent dxtxt. Otherwise it returns field indexSplit of the first arrPOV entry
    ''' that contains OrigName. For example, with an entry "long:mid:short" and indexSplit 2, the
    ''' result is "short". An entry with too few fields throws, the error is caught, and the scan
    ''' moves on; if nothing matches, povName comes back.
    ''' </summary>
    Public Shared Function pov_select_name(ByVal dxtxt As Double, ByVal dx As Double, ByVal povName As String, ByVal indexSplit As Integer, ByVal OrigName As String) As String
        If dx > dxtxt Then Return povName
        For i = 0 To psm_Global.psm_Vars.arrPOV.Length - 1
            Try
                If psm_function_system.Str_FindSubStr(psm_Global.psm_Vars.arrPOV(i), OrigName, True, 0) = True Then
                    pov_select_name = psm_Global.psm_Vars.arrPOV(i).Split(":")(indexSplit)
                    Return pov_select_name
                End If
            Catch ex As Exception

            End Try
        Next
        Return povName
    End Function

    ''' <summary>
    ''' Routes with no network type other than "Теплосеть" pass, and so does a network with a
    ''' default section. Otherwise it fails if any non-chamber pipe lacks its own section, listing
    ''' those pipes by 1-based position.
    ''' </summary>
    Public Shared Function trassa_Correct_sec(ByVal trs As psm_Kernel.Trassa, ByVal OutMsgErr As Boolean) As Boolean
        If trs Is Nothing Then Return False
        If trs.TypeComm <> "Теплосеть" Then Return True
        If trs.prdefSec Is Nothing = False Then Return True
        Dim str As String = "Профиль не будет выведен в dwg-файл. " & vbNewLine
        str += "Для участков сети c номерами:" & vbNewLine
        Dim s As String = ""
        With trs.Trubs
            For i = 0 To .Count - 1
                If .Item(i).IsKamera = False Then
                    If .Item(i).prSecSt Is Nothing Then
                        s = s & (i + 1).ToString & ", "
                    End If
                End If
            Next
        End With
        If s <> "" Then
            ' Drops the trailing ", ", so that "2, 5, " becomes "2, 5".
            s = Mid(s, 1, s.Length - 2)
            If OutMsgErr = True Then
                str = str & s & vbNewLine & "не выбраны поперечные сечения." & vbNewLine & _
                   "Выберите сечения для указанных участков сети или" & vbNewLine & _
                   "задайте общее сечение всей сети, в меню через правую клавишеу мыши."
                psm_function_system.psm_Msg_Box(str, MsgBoxStyle.OkOnly, "ПС Профиль")
            End If
            Return False
        End If
        Return True
    End Function

    ''' <summary>
    ''' Проверка коректности входных данных
    ''' </summary>
    Private Function Errors_For_Profil_out_AutoCAD(ByVal trs As psm_Kernel.Trassa) As String
        Dim retS As String = ""
        If psm_Global.psm_Vars.ActiveTrassa.MyShapka Is Nothing Then
            retS = "Шапка профильной таблицы не выбрана" & vbNewLine
        End If
        If psm_Global.psm_Vars.ActiveTrassa.AXE Is Nothing Then
            retS = retS & "Ось сети не определена" & vbNewLine
        End If
        Return retS
    End Function

    ''' <summary>
    ''' Генерация номера по сечениям для всей сети
    ''' </summary>
    Public Shared Sub psm_sec_genericNumberSec(ByRef trs As psm_Kernel.Trasses)
        Try
            Dim m() As String = Nothing
            Dim count As Integer = 0
            For i_tr = 0 To trs.Count - 1
                With trs.Item(i_tr)
                    For i_trName = 0 To .Trubs.Count - 1
                        Dim sec As psm_uni_Sec.psm_Universal_Sec = .Trubs.Item(i_trName).prSecSt
                        If sec Is Nothing Then sec = .prdefSec
                        If .Trubs.Item(i_trName).IsKamera = False Then
                            If sec Is Nothing = False Then
                                ReDim Preserve m(count)
                                m(count) = sec.Name
                                count = count + 1
                            End If
                        End If
                    Next
                End With
            Next
            Dim m2() As String = Nothing
            ' When no pipe has a section, m is Nothing, str_ReplaseNames returns Nothing, and m2
            ' is never indexed.
            m2 = str_ReplaseNames(m)
            count = 0
            For i_tr = 0 To trs.Count - 1
                With trs.Item(i_tr)
                    For i_trName = 0 To .Trubs.Count - 1
                        If .Trubs.Item(i_trName).IsKamera = False Then
                            If .Trubs.Item(i_trName).prSecSt Is Nothing = False OrElse .prdefSec Is Nothing = False Then
                                .Trubs.Item(i_trName).AXE.Name = m2(count)
                                count = count + 1
                            End If
                        Else
                            .Trubs.Item(i_trName).AXE.Name = "камера"
                        End If
                    Next
                End With
            Next
        Catch ex As Exception
        End Try
    End Sub

    Public Shared Sub psm_sec_genericTypeOsn(ByRef trs As psm_Kernel.Trassa)
        With trs.Trubs
            For i_Osn = 0 To .Count - 1
                If .Item(i_Osn).Podsypka = 0 Then
                    .Item(i_Osn).Osnovanie = EST
                Else
                    .Item(i_Osn).Osnovanie = PES
                End If
            Next
        End With
    End Sub

    Public Shared Function str_ReplaseNames(ByRef a() As String) As String()
        Try
            Dim rs As String = ""
            For i = 0 To a.Length - 1
                rs = rs & vbNewLine & a(i) & vbNewLine
            Next
            Dim count As Integer
            Dim ss As String
            count = 1
            ss = Nothing
            For i = 0 To a.Length - 1
                ss = rs
                ' Replace changes all copies at once, so a repeated name reuses the first name's
                ' number, and count rises only when something was replaced.
                rs = rs.Replace(vbNewLine & a(i) & vbNewLine, "&" & count.ToString & "@-@" & count.ToString & "@")
                If ss <> rs Then
                    count = count + 1
                End If
            Next
            rs = rs.Replace("@-@", "-")
            rs = rs.Replace("&", "")
            rs = rs.Replace("@", vbNewLine)
            Return rs.Split(New String() {vbNewLine}, StringSplitOptions.RemoveEmptyEntries)
        Catch ex As Exception
            ' A Nothing input array fails on a.Length and also lands here.
            Return Nothing
        End Try
    End Function
End Class
