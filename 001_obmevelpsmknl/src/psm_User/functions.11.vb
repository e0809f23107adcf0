Imports obmevel.psm_knl.psm_Kernel

Namespace psm_User
Partial Public Class functions

    ''' <summary>
    ''' Data of the subcatalog named name in the records of a catalog, which hold a name and then
    ''' its data; "" when the catalog has no such subcatalog. Names match without regard to case.
    ''' </summary>
    Public Shared Function Get_DB_SubCatalog_ByName(ByVal name As String, ByVal records As List(Of String)) As String
        If records Is Nothing Or name Is Nothing Then Return ""
        For i As Integer = 0 To records.Count - 2 Step 2
            If records(i) IsNot Nothing AndAlso records(i).Trim.ToUpper = name.Trim.ToUpper Then
                Return If(records(i + 1), "")
            End If
        Next
        Return ""
    End Function

    ''' <summary>Leader text of a GNB point: its name, the kind of level and the level, "1 в.скв. 100,25".</summary>
    Public Shared Function FORMAT_GNB_POINT(ByVal name As String, ByVal h As descrH) As String
        Return name & " " & h.type & " " & h.FH(True)
    End Function

    ''' <summary>
    ''' Name of an existing network read from its layer: the network type the layer names, or the
    ''' layer name itself.
    ''' </summary>
    Public Shared Function Set_comm_Name_ByLaeyr(ByVal layername As String) As String
        If layername Is Nothing Then Return ""
        For Each t As String In {psm_sys.TC_VDP, psm_sys.TC_KSM, psm_sys.TC_VDS, psm_sys.TC_LOT, psm_sys.TC_TEL, psm_sys.TC_TPS,
                                 psm_sys.TC_ELE, psm_sys.TC_GAZ, psm_sys.TC_KLL, psm_sys.TC_MET, psm_sys.TC_DRN}
            If Str_FindSubStr(layername, t, True, 0) Then Return t
        Next
        Return layername.Trim
    End Function

    ''' <summary>True when the text is a level value; retH receives it (or the error value).</summary>
    Public Shared Function str_Value_IsCorrectHval(ByVal txt As String, ByRef retH As Double) As Boolean
        If txt Is Nothing Then Return False
        Return psm_function_system.StdVal_SetHval(txt.Trim, retH, True, False)
    End Function

End Class
End Namespace
