' Builds drawing primitives for a longitudinal profile: height labels and station ticks for a gas
' pipeline at one horizontal position, and aligned dimensions. The profile routine finds the route
' pipe whose span contains the given X. It interpolates three height lines across that pipe and
' appends tick lines and text primitives to the caller's list. The dimension builder resolves its
' style by name through the dimension style lookup and returns an AlignedDimension tagged with a
' layer name. The block lookup returns an existing block definition's id, or has one created, and
' reports which case occurred through its return code.
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.Geometry, Point3d = Autodesk.AutoCAD.Geometry.Point3d
Imports obmevel.psm_dc.psm.DB
Imports Microsoft.VisualBasic.FileIO
Imports System.Math
Imports Autodesk.AutoCAD.Colors
Imports psm_ac.psm_out
Imports obmevel.psm_knl.psm_Kernel.Profiles
Imports obmevel.psm_knl.psm_Kernel
Imports obmevel.psm_knl.psm_User
Imports obmevel.psm_knl.psm_Global

Partial Public Class psm_out
    ''' <summary>
    ''' pXk is a drawing-space X; each pipe's ends are in route units and are multiplied by the
    ''' route's horizontal scale trs.ms.x before being compared with it. The PosB1 rows give the row
    ''' offsets and heights above NizShapka for the ticks and labels.
    ''' </summary>
    Public Shared Sub COMM_PROFIL_OUT_DATA_BY_CONTEXT_POSITION_X(ByVal pXk As Double, ByVal otstupX As Double, ByVal trs As psm_Kernel.Trassa, ByRef ents As System.Collections.Generic.List(Of acad_function_net.acad_ImageDataPrimitive), ByVal NizShapka As Double, ByVal posB As psm_Kernel.piket, ByVal pos_Trn_Niz As psm_Kernel.piket, ByVal pos_Pik_Ver As psm_Kernel.piket, ByVal pos_Pik_Niz As psm_Kernel.piket, ByVal posZal As psm_Kernel.piket, ByVal posNum As psm_Kernel.piket, ByVal _DEF_H_TXT As Double, ByVal col As Integer, Optional ByVal pikSoor As piket = Nothing)
        ' Only routes typed "Газопровод" (gas pipeline) produce output; for any other type, ents
        ' is left untouched.
        If trs.TypeComm = "Газопровод" Then
            Dim hor As TextHorizontalMode = TextHorizontalMode.TextMid
            Dim vert As TextVerticalMode = TextVerticalMode.TextVerticalMid
            Dim ms As Double = trs.ms.x
            Dim hms As Double = trs.ms.y

            With trs.Trubs
                For i As Integer = 0 To .Count - 1
                    Dim xn1 As Double = .Item(i).AXE.x * ms
                    Dim xn2 As Double = .Item(i).AXE.base.x * ms
                    ' Both bounds are inclusive, so an X lying exactly on an end shared by two
                    ' adjacent pipes is processed for both of them.
                    If pXk >= xn1 And pXk <= xn2 Then
                        Dim trb As psm_Kernel.Communic = trs.Trubs.Item(i)
                        ' Any exception skips the rest of this pipe silently, and primitives
                        ' already added to ents for it stay in the list.
                        Try
                            ' Dividing by the scale turns the drawing X back into a route station,
                            ' which is the form every pGetCurrentH call here expects.
                            trb.AXE.pGetCurrentH(pXk / trs.ms.x, False)
                            Dim x_Pos_POS = pXk - otstupX
                            With trb.AXE
                                ' The False/True flags pair with the pipe's start (.x) and end
                                ' (.base.x) below, and each height carries the fallback text "не
                                ' определен" (not defined).
                                Dim pHV = New descrH(psm_GetVerhSeti(trb, False), "не определен")
                                Dim pHN = New descrH(psm_GetVerhSeti(trb, True), "не определен")
                                Dim pPn = New descrH(psm_GetNizTranshei(trb, False, False, False), "не определен")
                                Dim pPv = New descrH(psm_GetNizTranshei(trb, True, False, False), "не определен")
                                Dim pTn = New descrH(psm_GetNiz_Truba_Or_Kanal_Or_Kamera(trb, False, True), "не определен")
                                Dim pTv = New descrH(psm_GetNiz_Truba_Or_Kanal_Or_Kamera(trb, True, True), "не определен")

                                ' Builds three straight lines from the pipe start to its end: top
                                ' of network, trench bottom and pipe or channel bottom. Each is
                                ' later sampled at the same station.
                                Dim pPik() As piket = {
                                    MakeLine(New piket(.x, 0, pHV), New piket(.base.x, 0, pHN)),
                                    MakeLine(New piket(.x, 0, pPn), New piket(.base.x, 0, pPv)),
                                    MakeLine(New piket(.x, 0, pTn), New piket(.base.x, 0, pTv))
                                }

                                Dim pHVer = pPik(0).pGetCurrentH(pXk / trs.ms.x, False)
                                Dim pHNiz = pPik(1).pGetCurrentH(pXk / trs.ms.x, False)
                                Dim pHLow = pPik(2).pGetCurrentH(pXk / trs.ms.x, False)

                                Dim PosB1 As piket() = {posNum, posB, posZal, pos_Trn_Niz, pos_Pik_Niz, pos_Pik_Ver}
                                Dim c_ As Integer = 0
                                If trs.TypeComm = "Теплосеть" Then c_ = 1

                                ' Rows left as Nothing get no tick, so a caller can suppress any
                                ' row by passing Nothing.
                                For iik As Integer = c_ To PosB1.Length - 1
                                    If PosB1(iik) IsNot Nothing Then
                                        ' Each tick is centred on its row and spans the row's
                                        ' height. For example, NizShapka=100, row y=20 and H=8
                                        ' give a tick from 116 to 124.
                                        Dim yp1 As Double = NizShapka + PosB1(iik).y - PosB1(iik).H2.H / 2
                                        Dim yp2 As Double = NizShapka + PosB1(iik).y + PosB1(iik).H2.H / 2
                                        ' Snaps the tick to a whole station. For example,
                                        ' pXk=1234.6 with scale 10 gives CInt(123.46)=123 and then
                                        ' xP=1230, while the labels use pXk minus otstupX.
                                        Dim xP As Double = CInt(pXk / trs.ms.x) * trs.ms.x
                                        ents.Add(acadnet_CreateImage_line(New piket(xP, yp1), New piket(xP, yp2), 0, -1, "_PSM_LINE_100", "", Nothing))
                                    End If
                                Next

                                ' The trench row shows the trench-bottom line (pPik(1)), the top
                                ' row shows the network top (pPik(0)) and the bottom row shows the
                                ' pipe bottom (pPik(2)). All three are formatted with two
                                ' decimals.
                                If pos_Trn_Niz IsNot Nothing Then
                                    Dim posY = New piket(x_Pos_POS, NizShapka + pos_Trn_Niz.y)

                                    ' When psmSettings.txtDupDel is "Да" (yes), the label goes to
                                    ' a table-text layer; otherwise it goes to a crossing layer.
                                    ents.Add(acadnet_CreateImage_Text(posY, pHNiz.H1.FH(True, "#.00"),
                                                                        _DEF_H_TXT, pos_Trn_Niz.Rotate, hor, vert, col,
                                                                        IIf(psmSettings.txtDupDel = "Да", "_PSM_TABL_TXT_TRASSA_NIZ_TRANSH", "_PSM_PERES_NIZ"), True, True))
                                End If

                                If pos_Pik_Ver IsNot Nothing Then
                                    Dim posY = New piket(x_Pos_POS, NizShapka + pos_Pik_Ver.y)
                                    ents.Add(acadnet_CreateImage_Text(posY, pHVer.H1.FH(True, "#.00"),
                                                                        _DEF_H_TXT, pos_Pik_Ver.Rotate, hor, vert, col,
                                                                        IIf(psmSettings.txtDupDel = "Да", "_PSM_TABL_TXT_TRASSA_VERH", "_PSM_PERES_VER"), True, True))
                                End If

                                If pos_Pik_Niz IsNot Nothing Then
                                    Dim posY = New piket(x_Pos_POS, NizShapka + pos_Pik_Niz.y)
                                    ents.Add(acadnet_CreateImage_Text(posY, pHLow.H1.FH(True, "#.00"),
                                                                        _DEF_H_TXT, pos_Pik_Niz.Rotate, hor, vert, col,
                                                                        IIf(psmSettings.txtDupDel = "Да", "_PSM_TABL_TXT_TRASSA_NIZ", "_PSM_PERES_NIZ_TRB"), True, True))
                                End If
                            End With
                        Catch ex As Exception

                        End Try
                    End If
                Next
            End With

        End If
    End Sub



    ''' <summary>
    ''' Returns the id of the named block and sets retCode to 0 when the block exists. Otherwise it
    ''' asks acadnet_Blocks_AddByName to create the block and sets retCode to -1.
    ''' </summary>
    Public Shared Function acadnet_blocks_GetByName_fromdatabase(ByVal bName As String, ByRef retCode As Integer,
                                                         ByVal db As Database) As ObjectId

        ' The transaction is committed on both branches, so the read of the block table is closed
        ' cleanly before the id is returned.
        Using trans As Transaction = db.TransactionManager.StartTransaction
            Dim blTable As BlockTable = trans.GetObject(db.BlockTableId, OpenMode.ForRead)
            Dim result As New ObjectId
            If blTable.Has(bName) = True Then
                result = blTable.Item(bName)
                retCode = 0
            Else
                ' имя блока не найдено в таблице
                Dim isNew As Boolean
                result = acad_function_net.acadnet_Blocks_AddByName(bName, isNew, db)
                retCode = -1
            End If
            trans.Commit()
            Return result
        End Using
    End Function
    Public Shared Function acadnet_add_dimention(p1 As psm_Kernel.piket, p2 As psm_Kernel.piket, th As Double,
                                            blkName As String, Optional vert As Boolean = False, Optional VJ As Object = Nothing, Optional stName As String = "") As Object
        Return Nothing

    End Function

    ''' <summary>
    ''' Walks every dimension style record and returns the first whose name matches, ignoring case.
    ''' When none matches, the function ends without a Return and yields the default ObjectId value.
    ''' </summary>
    Public Shared Function acadnet_Block_GetdimStyleByName_fromDatabase(ByVal StName As String, ByRef db As Database) As ObjectId


        Using trans As Transaction = db.TransactionManager.StartTransaction

            Dim dimStTable As DimStyleTable = trans.GetObject(db.DimStyleTableId, OpenMode.ForWrite)
            Using e As SymbolTableEnumerator = dimStTable.GetEnumerator()

                While e.MoveNext()

                    Dim dstId As ObjectId = e.Current
                    Dim dstRec As DimStyleTableRecord = trans.GetObject(dstId, OpenMode.ForRead, False, False)

                    If dstRec.Name.ToUpper = StName.ToUpper Then
                        ' Returning here leaves both Using blocks, disposing the enumerator and
                        ' the transaction without reaching Commit.
                        Return dstId
                    End If
                End While
            End Using
            trans.Commit()
        End Using
    End Function

    Public Shared Function acadnet_createImage_dimention_Angel(AngTxt As String, p1 As psm_Kernel.piket, p2 As psm_Kernel.piket) As Object
        Return Nothing

    End Function


    ''' <summary>
    ''' The result is null when the two points are too close along the measured axis. Otherwise it
    ''' is an AlignedDimension between p1 and p2, placed on layer Sloy and using the style named
    ''' stName from dbDoc.
    ''' </summary>
    Public Shared Function acadnet_CreateImage_dimention(p1 As psm_Kernel.piket, p2 As psm_Kernel.piket, th As Double,
                                            blkName As String, Sloy As String, dbDoc As Database, Optional vert As Boolean = False, Optional VJ As Object = Nothing, Optional stName As String = "", Optional perp As Boolean = False) _
                                            As acad_function_net.acad_ImageDataPrimitive
        Dim res As New acad_function_net.acad_ImageDataPrimitive
        ' The dimension line sits th away from the measured points. For example, horizontal
        ' p1(0,0), p2(10,0) and th=2 give p3(5,2), while vertical mode shifts X by th at the mid
        ' Y.
        Dim p3 As psm_Kernel.piket = IIf(vert,
                                        New psm_Kernel.piket(p1.x + th, (p1.y + p2.y) / 2),
                                        New psm_Kernel.piket((p1.x + p2.x) / 2, p1.y + th))
        ' A span under 0.01 along the measured axis (Y when vertical, X otherwise) returns
        ' Nothing, so callers must check for a missing primitive.
        If vert Then If Abs(p1.y - p2.y) < 0.01 Then Return Nothing
        If Not vert Then If Abs(p1.x - p2.x) < 0.01 Then Return Nothing

        Dim pn1 As Point3d = New Point3d(p1.x, p1.y, 0)
        Dim pn2 As Point3d = New Point3d(p2.x, p2.y, 0)
        Dim pn3 As Point3d = New Point3d(p3.x, p3.y, 0)

        Dim pc As psm_Kernel.piket = psm_Kernel.piket.Center(p1, p2)
        ' With perp set, the dimension line passes through the centre point between p1 and p2, and
        ' the th offset is ignored.
        If perp Then pn3 = New Point3d(pc.x, pc.y, 0)

        ' The style id comes from a case-insensitive name search, so stName must match an existing
        ' dimension style in dbDoc for that style to be applied.
        Dim _idR As ObjectId = acadnet_Block_GetdimStyleByName_fromDatabase(stName, dbDoc)
        res.Ent = New AlignedDimension(pn1, pn2, pn3, Nothing, _idR)
        res.LayerName = Sloy
        Return res
    End Function


End Class
