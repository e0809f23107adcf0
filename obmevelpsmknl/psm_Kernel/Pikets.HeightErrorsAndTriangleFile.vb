Imports System.IO

Namespace psm_Kernel
    Partial Public Class arrPikets

        ''' <summary>Number of points without a usable height, counted by Select_HErrors.</summary>
        Public CountErrPik As Integer

        ''' <summary>Selects the points without a usable height (H1 missing or at the error value) and counts them.</summary>
        Public Sub Select_HErrors()
            CountErrPik = 0
            For Each p As piket In Me
                p.selected = Not p.IsValid_H1
                If p.selected Then CountErrPik += 1
            Next
        End Sub

        ''' <summary>
        ''' Adds the triangles of a triangle file (as SaveAsTrg writes it) that touch the rectangle
        ''' Range (low corner, high corner in base; Nothing takes all), drawn in colour cl.
        ''' </summary>
        Public Sub LoadAsTrg(ByVal FileName As String, ByVal Range As piket, ByVal cl As Integer)
            Using f As New FileStream(FileName, FileMode.Open, FileAccess.Read), br As New BinaryReader(f)
                Dim cnt As Integer = 0
                Do
                    Dim arrPik As piket() = {psm_IO.LoadPnt(br, False, True, cnt), psm_IO.LoadPnt(br, False, False, cnt), psm_IO.LoadPnt(br, False, False, cnt)}
                    If arrPik(0) Is Nothing Or arrPik(1) Is Nothing Or arrPik(2) Is Nothing Then Exit Do
                    If Range IsNot Nothing AndAlso Not (Range.InRect(arrPik(0)) Or Range.InRect(arrPik(1)) Or Range.InRect(arrPik(2))) Then Continue Do
                    Dim trg As piket = New piket().CreateTreang(arrPik(0), arrPik(1), arrPik(2))
                    trg.ID_trg = arrPik(0).ID
                    trg.DrawColor = cl
                    Me.Add(trg)
                Loop
            End Using
        End Sub

    End Class
End Namespace
