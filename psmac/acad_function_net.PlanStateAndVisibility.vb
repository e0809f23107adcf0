Imports Autodesk.AutoCAD.DatabaseServices

Partial Public Class acad_function_net

    ''' <summary>
    ''' Work state of a plan drawing, kept in PSM_DIC_PLAN_DATA (acadnet_Plan_isWorkState): not yet
    ''' set up, working alone (key "1" is "ONE"), or tied to an order (key "2" holds it).
    ''' </summary>
    Public Enum eStatePlanWork As Integer
        Not_Work = 1
        Simply = 2
        Opened_Plan = 3
    End Enum

    ''' <summary>
    ''' False only when the layer exists and is switched off.
    ''' </summary>
    Public Shared Function acadnet_Layer_isVisible(ByVal LName As String) As Boolean
        Dim db = acadnet_document_GetDatabase()
        Using trans As Transaction = db.TransactionManager.StartTransaction()
            Dim lt As LayerTable = trans.GetObject(db.LayerTableId, OpenMode.ForRead)
            Dim vis As Boolean = True
            If lt.Has(LName) Then vis = Not CType(trans.GetObject(lt(LName), OpenMode.ForRead), LayerTableRecord).IsOff
            trans.Commit()
            Return vis
        End Using
    End Function

    ''' <summary>
    ''' The ARGB value of the colour index with the given alpha.
    ''' </summary>
    Public Shared Function alpha_entity(ByVal alpha As Integer, ByVal colorIndex As Integer) As Double
        Dim c As System.Drawing.Color = Teigha.Colors.Color.FromColorIndex(Teigha.Colors.ColorMethod.ByAci, CShort(colorIndex)).ColorValue
        Return System.Drawing.Color.FromArgb(alpha, c).ToArgb
    End Function

End Class

''' <summary>
''' One selection criterion collected from a sample object (acad_function_net.IntersectionsAndImageData): object type for
''' the filter, layer, block name and the block's attribute tags. Kept in psm_Vars.Info_Objects.
''' </summary>
Public Class Info_primitive
    Public TypeObj As String
    Public NameSloy As String
    Public NameBlock As String
    Public BlockAttr As List(Of String)
End Class
