Imports System.ComponentModel

Namespace Sec_Clsses
    Partial Public Class OsnGabarit

        ''' <summary>Monolithic concrete slab under the bedding, mm.</summary>
        <DisplayName("5. Монолит. высота слоя"), Description("Высота монолитной плиты основания, мм.")>
        Public Property hmonolit As Integer

        ''' <summary>Side offset of the base past the channel or trench, mm (w as a number).</summary>
        <Browsable(False)>
        Public ReadOnly Property dx_osnovanie As Integer
            Get
                Dim v As Integer = 0
                Integer.TryParse(w, v)
                Return v
            End Get
        End Property

        ''' <summary>Height of the bedding layers together, mm.</summary>
        <Browsable(False)>
        Public ReadOnly Property dy_osnovanie As Integer
            Get
                Return gH
            End Get
        End Property

    End Class
End Namespace
