Imports System.ComponentModel

Namespace psm_Kernel
    Partial Public Class DataColdec

#Region "Well table data"
        ''' <summary>Concreting of the well, as written in the well table.</summary>
        Public Property Obetonirovanie As String = "-"
        ''' <summary>Type of the well's base.</summary>
        Public Property Osnovanie As String = "-"
        ''' <summary>Where the hatch stands (lawn, pavement, roadway).</summary>
        Public Property Pokrytie As String = "-"
        ''' <summary>Position of the main-line well that this well joins; -1 when it joins none.</summary>
        Public Property IndexColl As Integer = -1

        ''' <summary>Position of the well along its route: the index of the pipe that starts at it, or the count of pipes for the end well.</summary>
        <Browsable(False)>
        Public ReadOnly Property IndexCol As Integer
            Get
                If _RightTrb IsNot Nothing Then Return _RightTrb.IndexColl
                If _LeftTrb IsNot Nothing Then Return _LeftTrb.IndexColl + 1
                Return -1
            End Get
        End Property

        ''' <summary>A well built from catalogue elements (a typical solution) on a rain sewer.</summary>
        <Browsable(False)>
        Public ReadOnly Property is_RESH_DK As Boolean
            Get
                Return GetTypeComm() = "Дождевая канализация" AndAlso Materials IsNot Nothing AndAlso Materials.Count > 0
            End Get
        End Property

        ''' <summary>Ground level at the well, m.</summary>
        Public Function TopZem() As Double
            If Hzem0 Is Nothing Then CalcZem()
            If Hzem0 Is Nothing Then Return cVerh
            Return Hzem0.H1.H
        End Function

        ''' <summary>The bottom element (form 1), or Nothing.</summary>
        Public Function GetElemDno() As Colodec_Izdelie
            If Materials Is Nothing Then Return Nothing
            Return Materials.Find(Function(m) m.Forma = 1)
        End Function

        ''' <summary>Number of elements of the grade marka, as table text.</summary>
        Public Function GetElementCount(ByVal marka As String) As String
            If Materials Is Nothing Then Return "-"
            Dim n As Integer = Materials.FindAll(Function(m) m.Marka = marka).Count
            If n = 0 Then Return "-"
            Return n.ToString
        End Function

        ''' <summary>Height of the neck rings (form 7), mm, each with its joint shov, mm.</summary>
        Public Function GetHGorlovina_Ring(ByVal shov As Integer) As Integer
            Dim h As Integer = 0
            If Materials Is Nothing Then Return 0
            For Each m In Materials
                If m.isGorlRing Then h += m.Gabarit.Y + shov
            Next
            Return h
        End Function

        ''' <summary>Height of the neck with the cover slab (forms 2, 4), mm, each element with its joint shov, mm.</summary>
        Public Function GetHGorlovina_With_PP(ByVal shov As Integer) As Integer
            Dim h As Integer = GetHGorlovina_Ring(shov)
            If Materials Is Nothing Then Return h
            For Each m In Materials
                If m.Forma = 2 Or m.Forma = 4 Then h += m.Gabarit.Y + shov
            Next
            Return h
        End Function

        ''' <summary>Level of the underside of the cover slab, m, as table text.</summary>
        Public Function OtmNizPer() As String
            Dim nizPlita As Double = 0
            Get_Otmetka_Colodec_Verh_prekr(cDno, nizPlita)
            Return Math.Round(nizPlita, 2).ToString.Replace(".", ",")
        End Function

        ''' <summary>Full depth of the well, mm: from the ground down to the underside of its bottom element.</summary>
        Public Function GetHFull() As Integer
            Dim dno As Colodec_Izdelie = GetElemDno()
            Dim hDno As Double = If(dno Is Nothing, 0, dno.Gabarit.Y / 1000.0)
            Dim niz As Double = cDno - cZazor / 1000.0 - hDno
            Return CInt(Math.Round((TopZem() - niz) * 1000))
        End Function

        ''' <summary>Climbing staples of the well, one per 300 mm of working chamber and neck rings, as table text.</summary>
        Public Function SkobaCount() As String
            If Materials Is Nothing Then Return "-"
            Dim n As Integer = (GetWorkH() + GetHGorlovina_Ring(0)) \ 300
            If n = 0 Then Return "-"
            Return n.ToString
        End Function
#End Region

    End Class
End Namespace
