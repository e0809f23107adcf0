' Works on the well at the left or right end of a pipe: it reads the well's ground elevation,
' measures the height drop to the neighbouring pipe, and automatically picks neck rings to fill
' the gap between the well's top slab and the ground. The automatic pick runs in steps.
' COLODEC_GORLOVINA_AUTO_PODBORKA measures the gap in millimetres and passes it to G_podborka.
' AuotoComplectData and clac_kol then build strings such as "1000x1+200x1+", and these are parsed
' back into single ring heights. Old category-9 items are removed with SpecDelete, the new rings
' are added, and SortOrderDraw orders the list by indexDraw_And_Add.
Imports System.Drawing
Public Module psm_colodec_konstructor

    ''' <summary>
    ''' For the right end, the next pipe's left well is used when a next pipe exists. Otherwise this
    ''' pipe's own right or left well is used. The computed Hzem0 level is the default. A
    ''' user-selected value replaces it only when it is above HErrVAl(), so values at or below that
    ''' mark count as unset.
    ''' </summary>
    Public Function GET_COLODEC_ZEM(ByVal trb As psm_Kernel.Communic, ByVal asRight As Boolean) As Double
        Dim col As psm_Kernel.DataColdec = IIf(asRight, trb.dtColRight, trb.dtColLeft)
        Dim trbN As Object
        trbN = Nothing
        If asRight Then
            Dim trbNext As psm_Kernel.Communic = trb.GetNextTrb(1)
            If trbNext IsNot Nothing Then
                col = trbNext.dtColLeft
                trbN = trbNext
            End If
        End If
        col.CalcZem()
        Dim SelectedZemValForColodec As Double = col.Hzem0.H1.H
        If asRight Then
            ' The selected value comes from the same pipe whose well was chosen above: the next
            ' pipe's left value, or else this pipe's right value.
            If trbN IsNot Nothing Then
                If trbN.L_SelectZemValForColodec > psm_function_system.HErrVAl() Then SelectedZemValForColodec = trbN.L_SelectZemValForColodec
            Else
                If trb.R_SelectZemValForColodec > psm_function_system.HErrVAl() Then SelectedZemValForColodec = trb.R_SelectZemValForColodec
            End If
        Else
            If trb.L_SelectZemValForColodec > psm_function_system.HErrVAl() Then SelectedZemValForColodec = trb.L_SelectZemValForColodec
        End If
        Return SelectedZemValForColodec
    End Function

    ''' <summary>
    ''' Compares the elevation at the chosen end of this pipe with the adjoining end of the
    ''' neighbour, which is the next pipe for the right end and the previous pipe for the left. With
    ''' no neighbour it returns at once, and the ByRef outputs keep the caller's values.
    ''' </summary>
    Public Sub Get_Perepad_Data(ByVal active_Truba As psm_Kernel.Communic, ByVal AsRight As Boolean, ByRef dh As Double, _
                                ByRef diaNizTrb As Integer, ByRef otmVerHtrb As Double)
        Dim col As psm_Kernel.DataColdec = IIf(AsRight, active_Truba.dtColRight, active_Truba.dtColLeft)
        Dim diaVerhTrb As Integer
        Dim otmLoc_Base As Double = IIf(AsRight, active_Truba.AXE.base.H1.H, active_Truba.AXE.H1.H)
        Dim otmLoc_BaseNext As Double
        Dim otmVerhCalc As Double
        Dim trb As psm_Kernel.Communic = IIf(AsRight, active_Truba.GetNextTrb(1), active_Truba.GetPrevTrb(1))
        If trb Is Nothing Then Exit Sub
        otmLoc_BaseNext = IIf(AsRight, trb.AXE.H1.H, trb.AXE.base.H1.H)
        otmVerhCalc = Math.Min(otmLoc_Base, otmLoc_BaseNext)
        ' For example, elevations 10.0 and 9.5 with a 300 mm neighbour give dh 0.5, diaNizTrb 300
        ' and otmVerHtrb 10.0 + 0.3 = 10.3.
        dh = Math.Abs(otmLoc_Base - otmLoc_BaseNext)
        diaVerhTrb = trb.GetProjectDia
        ' Both diaVerhTrb and diaNizTrb end up as the diameter of the lower-lying pipe. They
        ' differ only when the elevations are equal: diaVerhTrb then takes the neighbour's
        ' diameter and diaNizTrb the active pipe's.
        If otmLoc_Base < otmLoc_BaseNext Then diaVerhTrb = active_Truba.GetProjectDia
        diaNizTrb = 0
        If otmLoc_Base > otmLoc_BaseNext Then
            'диаметр перепада исходя из разницы отыетки
            'диаметр нижней трубы
            diaNizTrb = trb.GetProjectDia
        Else
            'диаметр нижней трубы
            diaNizTrb = active_Truba.GetProjectDia
        End If

        'отыетка верха нижней трубы
        otmVerHtrb = Math.Max(otmLoc_Base, otmLoc_BaseNext) + diaVerhTrb / 1000.0

    End Sub

    Public Sub COLODEC_GORLOVINA_AUTO_PODBORKA(ByVal trs As psm_Kernel.Trassa, ByVal active_Truba As psm_Kernel.Communic, ByVal AsRight As Boolean, ByVal NewDno As Double, baseName As String)
        baseName = "К-7"
        ' Only the exact setting text "Да" enables the selection; any other value leaves the
        ' materials untouched.
        If psm_Global.psm_Vars.psmSettings.Auto_podborka_golrovina <> "Да" Then Exit Sub

        Dim col As psm_Kernel.DataColdec = IIf(AsRight, active_Truba.dtColRight, active_Truba.dtColLeft)
        Dim trb As Object

        trb = Nothing
        If AsRight Then
            Dim trbNext As psm_Kernel.Communic = active_Truba.GetNextTrb(1)
            If trbNext IsNot Nothing Then
                col = trbNext.dtColLeft
                trb = trbNext
            End If
        End If

        If col.AutoPodborka_K7 = False Then Exit Sub
        If col.Materials Is Nothing Then col.Materials = New List(Of psm_Kernel.Colodec_Izdelie)

        ' If any material has the mark "ВД-8", the category-9 items are removed and no rings are
        ' selected.
        For Each mat As psm_Kernel.Colodec_Izdelie In col.Materials
            If mat.Marka = "ВД-8" Then
                col.RemoveCategory(9)
                Exit Sub
            End If
        Next
        col.CalcZem()
        ' The ground elevation is chosen with the same rules as in GET_COLODEC_ZEM.
        Dim SelectedZemValForColodec As Double = col.Hzem0.H1.H
        If AsRight Then
            If trb IsNot Nothing Then
                If trb.L_SelectZemValForColodec > psm_function_system.HErrVAl() Then SelectedZemValForColodec = trb.L_SelectZemValForColodec
            Else
                If active_Truba.R_SelectZemValForColodec > psm_function_system.HErrVAl() Then SelectedZemValForColodec = active_Truba.R_SelectZemValForColodec
            End If
        Else
            If active_Truba.L_SelectZemValForColodec > psm_function_system.HErrVAl() Then SelectedZemValForColodec = active_Truba.L_SelectZemValForColodec
        End If

        Dim verhPrekr As Integer = 0
        Dim Otmetka_Colodec_Verh As Double = col.Get_Otmetka_Colodec_Verh_prekr(NewDno, verhPrekr)
        Dim Hgorl As Double = 0
        ' Hgorl adds up the heights of items with Forma 3 or 5, converting Gabarit.Y from
        ' millimetres to metres.
        For Each mat_ As psm_Kernel.Colodec_Izdelie In col.Materials
            If mat_.Forma = 3 Or mat_.Forma = 5 Then
                Hgorl += mat_.Gabarit.Y / 1000
            End If
        Next
        ' For example, ground 105.20, slab top 103.90 and Hgorl 0.30 leave a 1.00 m gap, which is
        ' passed on as 1000 mm.
        Dim Dif_Hzem_Hgorl As Double = SelectedZemValForColodec - Otmetka_Colodec_Verh - Hgorl
        Dim H_perepokr As New List(Of Integer)
        Dim Res_podb As List(Of String)

        If Dif_Hzem_Hgorl > 0 Then

            ' Only the first combination is used. It is the one built starting from the largest
            ' ring height.
            Res_podb = G_podborka(Dif_Hzem_Hgorl * 1000, baseName = "К-8")
            If Res_podb.Count > 0 Then
                Dim iz As String()
                Dim map As String = Res_podb(0)
                Try
                    ' "1000x1+200x1+" yields the heights 1000 and 200. The empty piece after the
                    ' last "+" fails IsNumeric and is skipped. A parse error is swallowed, keeping
                    ' any heights already added.
                    iz = map.Split("+")
                    Dim kol As String()
                    Dim IntKol As Integer

                    For Each key As String In iz
                        kol = key.Split("x")
                        If IsNumeric(kol(0)) AndAlso IsNumeric(kol(1)) Then
                            IntKol = Integer.Parse(kol(1))
                            For j = 0 To IntKol - 1
                                H_perepokr.Add(Integer.Parse(kol(0)))
                            Next
                        End If
                    Next
                Catch ex As Exception

                End Try
            End If
        End If

        Dim indexCat As Integer
        indexCat = 9
        ' The category-9 removal also runs when the gap is zero or negative, and in that case
        ' nothing is added back.
        SpecDelete(col.Materials, {indexCat})

        Dim colI As Integer = 0
        For Each Dia As Integer In H_perepokr
            Dim ASDia As Integer = 700
            If baseName = "К-8" Then ASDia = 800
            Dim gabK As New Point(ASDia, Dia)
            ' The height is written in decimetres with a comma, so 150 becomes "К-7-1,5".
            Dim mark As String = baseName & "-" & (Dia / 100).ToString.Replace(".", ",")
            ' colI numbers the new rings 0, 1, 2… in their selection order.
            Dim elemObj As New psm_Kernel.Colodec_Izdelie(indexCat, mark, gabK, 4, colI, "КОЛЬЦА ГОРЛОВИНЫ", "")
            col.Materials.Add(elemObj)
            colI += 1
        Next


        If col.Materials.Count > 1 Then
            SortOrderDraw(col.Materials, 0, col.Materials.Count - 1)
        End If

    End Sub

    ''' <summary>
    ''' Walks the list backwards so that removing an item never shifts an item that has not been
    ''' checked yet.
    ''' </summary>
    Public Sub SpecDelete(ByRef Maters As List(Of psm_Kernel.Colodec_Izdelie), ByRef arrType() As Integer)
        For i As Integer = Maters.Count - 1 To 0 Step -1
            If Maters.Count > 0 Then
                For Each element As Integer In arrType
                    If element = Maters(i).Forma Then
                        Maters.Remove(Maters(i))
                    End If
                Next
            End If
        Next

    End Sub

    ''' <summary>
    ''' Quicksort over the inclusive range First..Last, ascending by indexDraw_And_Add, with the
    ''' middle element as pivot. It is not stable. Callers pass a range of at least two items.
    ''' </summary>
    Public Sub SortOrderDraw(ByRef elem As List(Of psm_Kernel.Colodec_Izdelie), First As Integer, Last As Integer)
        Dim Low As Integer = First
        Dim High As Integer = Last
        Dim pivot = elem((First + Last) \ 2)

        Do
            While elem(Low).indexDraw_And_Add < pivot.indexDraw_And_Add
                Low += 1
            End While
            While elem(High).indexDraw_And_Add > pivot.indexDraw_And_Add
                High -= 1
            End While
            If Low <= High Then
                ' The list items are passed ByRef through the indexer; VB writes the values back
                ' after the call, so the two slots really swap.
                SwapObj(elem(Low), elem(High))
                Low += 1
                High -= 1
            End If
        Loop While Low <= High

        If First < High Then
            SortOrderDraw(elem, First, High)
        End If
        If Low < Last Then
            SortOrderDraw(elem, Low, Last)
        End If
    End Sub

    Private Sub SwapObj(ByRef p1 As Object, ByRef p2 As Object)
        Dim tmp As Object
        tmp = p1
        p1 = p2
        p2 = tmp
    End Sub

    ''' <summary>
    ''' Returns an empty list when h is 0 or below. Otherwise it returns combinations of ring
    ''' heights in millimetres.
    ''' </summary>
    Public Function G_podborka(h As Double, isK8 As Boolean) As List(Of String)
        isK8 = False
        Dim listK7() As Integer = {1000, 700, 500, 300, 200, 150, 100}
        Dim listK8() As Integer = {1000, 500, 250}
        Dim lis() As Integer

        lis = If(isK8 = True, listK8, listK7)
        Dim Res As New List(Of String)
        If h > 0 Then AuotoComplectData(h, Res, lis)

        Return Res
    End Function

    ''' <summary>
    ''' Each start index i tries a greedy fill beginning with hg(i) and moving on to smaller
    ''' heights. So the first result starts from the largest height.
    ''' </summary>
    Public Sub AuotoComplectData(h As Double, ByRef Res As List(Of String), hg() As Integer)
        h = Math.Abs(Math.Round(h))
        ' Math.Round rounds half to even, so 1275 becomes 1300 and 1225 becomes 1200. Any result
        ' below 100 is raised to 100.
        h = Math.Round(h / 50) * 50
        If h < 100 Then h = 100
        Dim H_val As Integer
        Dim kn As String
        For i = 0 To hg.Length - 1
            H_val = h
            kn = ""
            Dim jj = i
            ' The loop stops once 50 mm or less remains, leaving that remainder uncovered. For
            ' example, 1260 rounds to 1250, which gives "1000x1+200x1+".
            While H_val > 50
                clac_kol(H_val, hg(jj), kn)
                jj += 1
            End While
            If kn <> "" Then
                kn.Substring(1, kn.Length - 1)
                ' A combination is added only if the list does not already hold the same string.
                Dim flag As Boolean = (Res.Count = 0) Or Res.IndexOf(kn) = -1
                If flag = True Then Res.Add(kn)
            End If
        Next

    End Sub

    ''' <summary>
    ''' Adds whole rings only. With H 700 and hg 300, it appends "300x2+" and leaves H at 100.
    ''' </summary>
    Public Sub clac_kol(ByRef H As Integer, ByRef hg As Integer, ByRef kn As String)
        Dim kol_ As Decimal = Decimal.Truncate(H / hg)
        If kol_ > 0 Then
            'прибавленеи количеста к строке
            kn = kn & hg & "x" & kol_ & "+"
            'высота из расматриваемой высоты
            H = H - Convert.ToInt32(kol_) * hg
        End If

    End Sub

    ''' <summary>
    ''' Shared fields hold a single copy for the whole process. indexElem starts at -1 and NameElem
    ''' starts empty.
    ''' </summary>
    Public Class Info_Delete
        Public Shared col As psm_Kernel.DataColdec
        Public Shared asRight As Boolean
        Public Shared dataDel As String
        Public Shared NameElem As String = ""
        Public Shared indexElem As Integer = -1
        Public Shared FlagMnuOpen As Boolean = False
        Public Shared post As Boolean = False
    End Class

End Module
