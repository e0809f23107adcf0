''' <summary>
''' Form class whose only code is one empty handler wired to a CheckedChanged event and eight
''' AutoSizeChanged events.
''' </summary>
Public Class FrmCatalog
    ''' <summary>
    ''' Fires on any listed event, but the empty body changes nothing.
    ''' </summary>
    Private Sub Disct_Dicts_CheckedChanged(sender As System.Object, e As System.EventArgs) Handles Disct_Maters.CheckedChanged, Dict_ElemType.AutoSizeChanged, Dict_EdIzm.AutoSizeChanged, Dict_Manufact.AutoSizeChanged, Dict_GOST_izd.AutoSizeChanged, Dicts_GOST_m.AutoSizeChanged, DictAngel.AutoSizeChanged, Dict_Diams.AutoSizeChanged, GroupBox1.AutoSizeChanged

    End Sub
End Class
