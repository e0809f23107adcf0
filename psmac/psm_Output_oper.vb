' Builds and changes drawing primitives for profile output. It adds vertical table lines to an
' image list, and it rotates, scales and recolours entities. Methods that start their own
' transaction open the entity for write and commit the change. Methods without a transaction apply
' the matrix directly, so the caller must already hold the entity open for write. The two Union
' helpers merge arrays into distinct values, and the namespaces below hold an add-mode enum and a
' module-level Lcm field.
Imports psm_dc.CModDB
Imports psm_intf.c_drawing
Imports obmevel.psm_knl.psm_Global
Imports CAD = psm_intf.CModDrw

Imports psm_atm
Imports acad_function_net
Imports obmevel.psm_knl.psm_Kernel
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.Colors
Imports Autodesk.AutoCAD.Geometry, Point3d = Autodesk.AutoCAD.Geometry.Point3d

Partial Public Class psm_out

    Public Shared Sub COMM_OUT_LOCAL_ORDINATE(ByVal X As Double, ByVal NizShapka As Double, ByVal TabPik As piket, ByVal H2 As Double, ByVal OutYes As Boolean, ByRef ents As List(Of acad_ImageDataPrimitive))
        ' Nothing is added unless ControlNamePoint accepts the station X on the active route.
        If ControlNamePoint(psm_Vars.ActiveTrassa, X) Then

            ' Skips output only when the setting asks for marks without lines and OutYes is False.
            If Not (psm_Vars.psmSettings.OutOtm = "Вывод отметки без линии" And OutYes = False) Then
                If TabPik IsNot Nothing Then
                    If TabPik.H2 IsNot Nothing Then
                        ' A positive TabPik.H2.H replaces the passed H2 with half of it, so the
                        ' line is centred on the row. For example, NizShapka 100, y 20 and H 8
                        ' give a line from 116 to 124.
                        If TabPik.H2.H > 0 Then H2 = TabPik.H2.H / 2
                    End If
                    ents.Add(acadnet_CreateImage_line(New piket(X, NizShapka + TabPik.y - H2, Nothing, Nothing, Nothing, Nothing, "", False), New piket(X, NizShapka + TabPik.y + H2, Nothing, Nothing, Nothing, Nothing, "", False), 0, LineWeight.ByLayer, "_PSM_GEO_ZEM_BLACK_VERT_TABL", "", Nothing))
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Поворот примитивов функция работающая с примитивами, которые находятся в чертеже
    ''' </summary>
    ''' <param name="ent"></param>
    ''' <param name="angGradus"></param>
    ''' <param name="basePnt"></param>
    ''' <remarks></remarks>
    Public Shared Sub acadnet_Primitive_Rotate_ByEnt(Ent As Entity, angGradus As Double, Optional basePnt As piket = Nothing)
        ' With no base point, the entity turns about the centre that
        ' acadnet_primitive_GetCentr_ByEnt returns.
        Dim CenT As piket = basePnt
        If basePnt Is Nothing Then
            CenT = acadnet_primitive_GetCentr_ByEnt(Ent)
        End If
        Dim Rad As Double
        ' Converts degrees to radians for Matrix3d.Rotation, so 90 becomes PI/2.
        Rad = angGradus * Math.PI / 180

        Dim tr As Transaction = Ent.Database.TransactionManager.StartTransaction()
        Using tr
            Dim Uz As Vector3d = Vector3d.ZAxis
            Dim tPnt As New Point3d(CenT.x, CenT.y, 0)
            ' Rotates in the XY plane about the Z axis through the base point. The Z of the base
            ' point is forced to 0.
            Dim Rot As Matrix3d = Matrix3d.Rotation(Rad, Uz, tPnt)
            Ent.UpgradeOpen()
            Ent.TransformBy(Rot)
            tr.Commit()
        End Using
    End Sub

    ''' <summary>
    ''' Поворот примитивов
    ''' </summary>
    ''' <param name="Ent"></param>
    ''' <param name="angGradus"></param>
    ''' <param name="basePnt"></param>
    ''' <remarks></remarks>
    Public Shared Sub acadnet_Primitive_Rotate_ByRefEnt(ByRef Ent As Entity, angGradus As Double, basePnt As piket)
        ' basePnt has no fallback here and must not be Nothing. No transaction or UpgradeOpen is
        ' used, so Ent must already be open for write.
        Dim CenT As piket = basePnt
        Dim Rad As Double
        Rad = angGradus * Math.PI / 180
        Dim Uz As Vector3d = Vector3d.ZAxis
        Dim tPnt As New Point3d(CenT.x, CenT.y, 0)
        Dim Rot As Matrix3d = Matrix3d.Rotation(Rad, Uz, tPnt)
        Ent.TransformBy(Rot)
    End Sub

    ''' <summary>
    ''' Масштаб примитива
    ''' </summary>
    ''' <param name="ent"></param>
    ''' <param name="scaleVal">Значение отношения размеров после преобразования к размерам до преобразования. Отношение,
    '''         большее единицы, увеличивает размер объекта, меньшее — уменьшает.</param>
    ''' <remarks></remarks>
    Public Shared Sub acadnet_Primitive_Scale_ByEnt(ByRef ent As Entity, scaleVal As Double)
        ' A factor of 1 changes nothing, so no transaction is started.
        If scaleVal = 1 Then Exit Sub
        Dim tr As Transaction = ent.Database.TransactionManager.StartTransaction()
        Using tr
            ent.UpgradeOpen()
            ' Scales about the origin, not the entity, so position moves too. With factor 2, a
            ' point at (10,5) ends at (20,10).
            Dim tPnt As New Point3d(0, 0, 0)
            Dim scaleMatr As Matrix3d = Matrix3d.Scaling(scaleVal, tPnt)
            ent.TransformBy(scaleMatr)
            tr.Commit()
        End Using
    End Sub

    ''' <summary>
    ''' Масштаб объекта относительно его центра
    ''' </summary>
    ''' <param name="ent"></param>
    ''' <param name="scaleVal"></param>
    ''' <remarks></remarks>
    Public Shared Sub acadnet_Primitive_Scale_ByEnt_Ref(ByRef ent As Entity, scaleVal As Double)
        Dim ext As Extents3d = ent.GeometricExtents
        ' Uses the midpoint of the bounding box as the base point, so the object grows or shrinks
        ' in place. Extents (0,0)-(10,4) give (5,2).
        Dim CentrX As Double = ext.MinPoint.X + (ext.MaxPoint.X - ext.MinPoint.X) / 2
        Dim CentrY As Double = ext.MinPoint.Y + (ext.MaxPoint.Y - ext.MinPoint.Y) / 2
        Dim BasePnt As New Point3d(CentrX, CentrY, 0)
        Dim scaleMatr As Matrix3d = Matrix3d.Scaling(scaleVal, BasePnt)
        ' No transaction is started here, so the caller must hold ent open for write.
        ent.TransformBy(scaleMatr)
    End Sub
    ''' <summary>
    ''' Масштаб ходового примитива 
    ''' </summary>
    ''' <param name="img"></param>
    ''' <remarks></remarks>
    Public Shared Sub acadnet_Primitive_Scale_ByImage(ByRef img As acad_ImageDataPrimitive)
        Dim ScaleVal As Double
        ' Unlike acadnet_Primitive_Scale_ByEnt, a factor of 1 is not skipped, and scaling is again
        ' about the origin.
        ScaleVal = img.ScaleVal
        Dim tr As Transaction = img.Ent.Database.TransactionManager.StartTransaction()
        Using tr
            Dim ent As Entity = img.Ent
            ent.UpgradeOpen()
            Dim tPnt As New Point3d(0, 0, 0)
            Dim scaleMatr As Matrix3d = Matrix3d.Scaling(ScaleVal, tPnt)
            ent.TransformBy(scaleMatr)
            tr.Commit()
        End Using

    End Sub

    Public Shared Sub acadnet_Primitive_SetColorByImg_2016(ByRef img As acad_ImageDataPrimitive, ByRef Ent As Entity)
        Dim colorIndex As Integer
        ' The index is read from img before Ent is checked, so img must be set even when Ent is
        ' Nothing.
        colorIndex = img.ColorIndex

        If Ent Is Nothing Then Exit Sub
        Ent.UpgradeOpen()
        ' Opens Ent for write first, because _primitive_SetColor_ modifies it.
        _primitive_SetColor_(Ent, colorIndex)

    End Sub
    '********************************Unicum_Integer**************************************************
    Public Function Unicum_Integer(ByVal int1() As Integer, ByVal int2() As Integer) As IEnumerable
        Try
            ' Union yields the distinct values of both arrays in first-seen order, so {1,2,2} and
            ' {2,3} give 1,2,3. If the call throws, the function returns Nothing.
            Return int1.Union(int2)
        Catch ex As Exception
            Return Nothing
        End Try
    End Function
    '********************************Unicum_String***************************************************
    Public Function Unicum_String(ByVal str1() As String, ByVal str2() As String) As IEnumerable
        ' Same as Unicum_Integer but for strings, compared with the default string equality. These
        ' two are instance methods, unlike the shared members above.
        Try
            Return str1.Union(str2)
        Catch ex As Exception
            Return Nothing
        End Try
    End Function

    Public Sub acadnet_Primitive_StreatchTxt(txts As List(Of acad_ImageDataPrimitive), MinDist As Double, XHar() As Double)

    End Sub

End Class

Namespace Panel_POS_Commands
    ''' <summary>
    ''' Members start at 1, so a default value of 0 matches no named mode.
    ''' </summary>
    Public Enum modeAdd As Integer
        point = 1
        Line = 2
    End Enum


End Namespace
Namespace PanelCommands
    Public Module GLOBAL_AC

        ''' <summary>
        ''' Module fields are shared by all code in the program, so every reader and writer sees the
        ''' same Lcm instance.
        ''' </summary>
        Public Lcm As psm_u_data.Lcm


    End Module
End Namespace
