' Validates a picked drawing entity as a height mark and turns it into single-height entries for a
' triangulation list. It also provides helpers for the active document, its database and model
' space. The mark path is fixed: acad_primitive_user_piket_OK checks the entity type, finds the
' stored mark by handle in either the planned (red) set or the existing set, and rejects repeat
' picks. acad_Primitive_AddPiket_ForTrg then adds one or two single-height copies to rets, either
' directly or through a height dialog. Both steps share psm_Vars.LastFixedValPiketH1orH1, which
' holds the height choice remembered from the dialog. Each entity helper works on the active
' document, locking it and opening a transaction on model space.
Imports System.Math

Imports Autodesk.AutoCAD.ApplicationServices
Imports Autodesk.AutoCAD.EditorInput
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.Geometry, Point3d = Autodesk.AutoCAD.Geometry.Point3d
Imports Autodesk.AutoCAD.Colors

Imports obmevel.psm_knl.psm_Funcs
Imports obmevel.psm_knl.psm_function_string
Imports obmevel.psm_knl.psm_function_doc
Imports obmevel.psm_knl.psm_function_file
Imports obmevel.psm_knl.psm_function_system
Imports obmevel.psm_knl.psm_function_plan

Imports obmevel.psm_knl.psm_Kernel
Imports obmevel.psm_knl.psm_Global
Imports obmevel.psm_knl.psm_Geom

Partial Public Class acad_function_net

    ''' <summary>
    ''' Builds the text of error 115 for a mark that is not loaded. For a block reference the block
    ''' name is inserted, and forRed chooses whether the message names the planned or the existing
    ''' settings entries to check.
    ''' </summary>
    Public Shared Function STD_MSG_PIKET_ERROR_115(ByVal acadObj As Entity, ByVal forRed As Boolean, ByVal Hobj As String) As String
        ' Starts as a single space so the message reads correctly with no block name: "...отметки"
        ' & " " & "не загружен...".
        Dim s_txt As String = " "

        If TypeOf acadObj Is BlockReference Then
            ' Hobj is passed to the block-name lookup together with the reference.
            s_txt = acadnet_Block_GetNameByBlockRef(DirectCast(acadObj, BlockReference), Hobj)
            s_txt = " (имя блока = " & s_txt & ") "
        End If

        Dim s As String = IIf(forRed, "ПЛАНИРУЕМЫХ отметок", "СУЩЕСТВУЮЩИХ отметок")

        Dim s1 As String = "01 Слои сущ. отм.;"
        Dim s2 As String = "03 Блоки сущ. отм.;"

        If forRed Then
            s1 = "02 Слои пл. отм.;"
            s2 = "04 Блоки пл. отм.;"
        End If

        Return "Ошибка 115. Выбранный элемент отметки" & s_txt & "не загружен в перечень " & s & " ПС Профиль " & vbCrLf & vbCrLf & _
        "Для загрузки отметки: " & vbCrLf & _
        "1) задайте правильные параметры настроек ПС Профиль раздела ""Управление загрузкой данных""." & vbCrLf & _
        "   Проверить параметры: " & vbCrLf & _
        "       - " & s1 & vbCrLf & _
        "       - " & s2 & vbCrLf & _
        "       - 05 Имена атрибутов;" & vbCrLf & _
        "       - 07 Типы примитивов." & vbCrLf & _
        "2) воспользуйтесь командой ""Обновить данные с чертежа""."
    End Function

    ''' <summary>
    ''' Returns the stored mark for handle Hobj, or Nothing after showing a message. forRed is ByRef
    ''' and goes to the type check in both branches, so the set searched below follows its value
    ''' after that call.
    ''' </summary>
    Public Shared Function acad_primitive_user_piket_OK(ByVal acadObj As Entity, ByVal rets As arrPikets, ByRef forRed As Boolean, ByVal Hobj As String) As piket
        ' DefinTypeZem chooses which of the two entity-type checks is used; either one returning
        ' False ends the pick with Nothing.
        If psm_Vars.DefinTypeZem = False Then
            If acad_Primitive_IsPiketRedOrBlk(acadObj, "Выбранный элемент может быть только: окружностью, " & vbCrLf & _
                               "эллипсом, точкой, дугой, полилинией, штриховкой или блоком, " & vbCrLf & _
                                "(перечень имен блоков определен в настройках программы Профиль.)", forRed, True, Hobj) = False Then Return Nothing
        Else
            If psm_Cmd.psm_commads.acad_Primitive_IsPiket(acadObj, "Выбранный элемент может быть только: окружностью, " & vbCrLf & _
                                                            "эллипсом, точкой, дугой, полилинией, штриховкой или блоком, " & vbCrLf & _
                                                                "(перечень имен блоков определен в настройках программы Профиль.)", True, forRed, Hobj, Nothing) = False Then Return Nothing
        End If

        ' The mark comes from the loaded set, not from the entity, so an entity that passes the
        ' type check can still be unknown here.
        Dim pp As piket = Nothing
        If forRed Then
            pp = psm_Vars.RedPiketsAll.FindById(Hobj)
        Else
            pp = psm_Vars.mggtPiketsAll.FindById(Hobj)
        End If

        If pp Is Nothing Then
            psm_Msg_Box(STD_MSG_PIKET_ERROR_115(acadObj, forRed, Hobj), MsgBoxStyle.OkOnly, "ПС Профиль")
            Return Nothing
        Else
            ' Counts how many entries in rets already carry this ID. A two-height mark split into
            ' two entries counts as 2.
            Dim cntSame As Integer = 0
            For I As Integer = 0 To rets.Count - 1
                ' A repeat pick of an ID already in rets is allowed only when the stored mark has
                ' two heights and no choice of one is remembered, so each height can be taken once.
                If rets(I).ID = pp.ID Then
                    cntSame += 1
                    ' Worked example with no remembered choice (0): rets holds one entry from a
                    ' two-height mark, so cntSame is 1 and Is2H is true, and the pick is allowed.
                    ' A third pick reaches cntSame 2 and is rejected. Any remembered choice above
                    ' 0 rejects every repeat. Is2H looks up the stored mark by ID, so it tests the
                    ' original heights, not the single-height copy held in rets.
                    If psm_piket_Is2H(rets(I), forRed) = False OrElse cntSame >= 2 OrElse psm_Vars.LastFixedValPiketH1orH1 > 0 Then
                        psm_Msg_Box("Отметка уже указана.", MsgBoxStyle.OkOnly, "ПС Профиль")
                        Return Nothing
                    End If
                End If
            Next
            Return pp
        End If
    End Function


    ''' <summary>
    ''' True only when both H1 heights are exactly equal, with no tolerance. Any exception, such as
    ''' a missing H1, yields False.
    ''' </summary>
    Public Shared Function psm_piket_isValGetPovtor(ByVal oldp As piket, ByVal newp As piket) As Boolean
        Try
            If oldp.H1.H = newp.H1.H Then
                Return True
            Else
                Return False
            End If
        Catch ex As Exception
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Looks up the stored mark by p.ID in the set chosen by asRed. If the lookup returns Nothing,
    ''' reading pp.H1 throws and the catch returns False.
    ''' </summary>
    Public Shared Function psm_piket_Is2H(ByRef p As piket, ByVal asRed As Boolean) As Boolean
        Try
            Dim pp As piket = Nothing
            If asRed Then
                pp = psm_Vars.RedPiketsAll.FindById(p.ID)
            Else
                pp = psm_Vars.mggtPiketsAll.FindById(p.ID)
            End If

            If pp.H1 IsNot Nothing And pp.H2 IsNot Nothing Then
                ' Both heights must be above HErrVAl(); a height equal to that value counts as
                ' missing.
                Return pp.H1.H > psm_function_system.HErrVAl() And pp.H2.H > psm_function_system.HErrVAl()
            Else
                Return False
            End If

        Catch ex As Exception
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Appends single-height copies of p to rets. Each copy keeps p.ID, and MasterH is 0 for a
    ''' value from H1 and 1 for a value from H2. The result is rets.Count &gt; 0, so it is also True
    ''' when nothing was added but rets already held entries from earlier calls.
    ''' </summary>
    Public Shared Function acad_Primitive_AddPiket_ForTrg(ByRef rets As arrPikets, ByVal forRed As Boolean, _
                                                            ByVal p As piket, ByVal WithOutDialogH2 As Boolean) As Boolean
        ' A remembered choice turns a two-height mark into a single-height copy before validation;
        ' the stored mark keeps both. With 1 only H1 is kept. With 2 the value of H2 moves into H1
        ' and its entry gets MasterH 1.
        Dim fixedH As Integer = 0
        If p.H1 IsNot Nothing And p.H2 IsNot Nothing Then
            If psm_Vars.LastFixedValPiketH1orH1 = 1 Then
                p = p.Copy(True)
                p.H2 = Nothing
            End If

            If psm_Vars.LastFixedValPiketH1orH1 = 2 Then
                p = p.Copy(True)
                p.H1 = p.H2
                p.H2 = Nothing
                fixedH = 1
            End If
        End If

        ' Reached with both heights valid only when no remembered choice reduced p to one height
        ' above.
        If p.IsValid_H1() And p.IsValid_H2() Then
            ' An H2 of -1 is treated as absent: only H1 is added, through SETH1.
            If p.H2.H = -1 Then
                GoTo SETH1
            End If

            ' Without the dialog, both heights are added as two entries, H1 first.
            If WithOutDialogH2 = True Then
                Dim pH1 As New piket(p.x, p.y, New descrH(p.H1.H, "не определен"), Nothing, Nothing, Nothing, "", False)
                Dim pH2 As New piket(p.x, p.y, New descrH(p.H2.H, "не определен"), Nothing, Nothing, Nothing, "", False)
                pH1.ID = p.ID
                pH1.MasterH = 0
                pH2.ID = p.ID
                pH2.MasterH = 1
                rets.Add(pH1)
                rets.Add(pH2)
            Else
                Using SDC As New obmevel.FrmHDia()
                SDC.SELECT_PNT = p
                SDC.SelectPiketForTreang = True

                ' "###.00" always shows two decimals and drops a leading zero: 125.5 gives
                ' "125.50", 0.5 gives ".50".
                SDC.cH1.Text = Format(p.H1.H, "###.00")
                SDC.cH2.Text = Format(p.H2.H, "###.00")

                SDC.ShowDialog()
                ' The remembered choice is saved before the result is checked, so it is kept even
                ' when the dialog is cancelled. Later calls with 1 or 2 skip the dialog, because
                ' the top of the method reduces p to one height.
                psm_Vars.LastFixedValPiketH1orH1 = SDC.FixVal

                ' RES_H_SELECT 0 ends without adding anything and returns False. 1 adds H1, 2 adds
                ' H2, and 3 adds both in that order.
                If SDC.RES_H_SELECT = 0 Then
                    Return False
                ElseIf SDC.RES_H_SELECT = 1 Then
                    rets.Add(New piket(p.x, p.y, New descrH(p.H1.H, "не определен"), Nothing, Nothing, Nothing, "", False))
                    rets(rets.Count - 1).ID = p.ID
                    rets(rets.Count - 1).MasterH = 0
                ElseIf SDC.RES_H_SELECT = 2 Then
                    rets.Add(New piket(p.x, p.y, New descrH(p.H2.H, "не определен"), Nothing, Nothing, Nothing, "", False))
                    rets(rets.Count - 1).ID = p.ID
                    rets(rets.Count - 1).MasterH = 1
                ElseIf SDC.RES_H_SELECT = 3 Then
                    rets.Add(New piket(p.x, p.y, New descrH(p.H1.H, "не определен"), Nothing, Nothing, Nothing, "", False))
                    rets(rets.Count - 1).ID = p.ID
                    rets(rets.Count - 1).MasterH = 0

                    rets.Add(New piket(p.x, p.y, New descrH(p.H2.H, "не определен"), Nothing, Nothing, Nothing, "", False))
                    rets(rets.Count - 1).ID = p.ID
                    rets(rets.Count - 1).MasterH = 1
                End If
                End Using
            End If
        ElseIf p.H1 IsNot Nothing Then
            ' This branch is for a mark whose H1 exists but whose two heights are not both valid.
            ' Without the dialog such a mark is refused, because that mode expects two heights.
            If WithOutDialogH2 = True Then
                psm_Msg_Box("Отметка должна быть двухвысотной.", MsgBoxStyle.OkOnly, "ПС Профиль")
                Return False
            End If
' Reached by falling through from the branch above or by the jump for H2 = -1. A mark with no H1
' adds nothing.
SETH1:
            rets.Add(New piket(p.x, p.y, New descrH(p.H1.H, "не определен"), Nothing, Nothing, Nothing, "", False))
            rets(rets.Count - 1).ID = p.ID
            ' fixedH is 1 only when remembered choice 2 moved H2 into H1, so the entry still
            ' records that it is the second height.
            rets(rets.Count - 1).MasterH = fixedH
        End If


        Return (rets.Count > 0)
    End Function

    '***ЖИЗНЬ ПЛАНА ОБЩЕЕ ПОНЯТИЕ
    Public Shared Function acad_Plan_isZakazLife() As Boolean
        ' The dictionary is created before reading and outside the Try, so a failure there is not
        ' caught here. A non-empty xrecord under key "2" is copied into CURR_PLAN_ZAKAZ and
        ' returns True; empty or failing input returns False.
        acadnet_add_dict("PSM_DIC_PLAN_DATA")
        Try

            Dim doc As Document = acadnet_document_Get()
            Dim db As Database = acadnet_document_GetDatabase()
            Dim s As String = acadnet_xrecord_Get_String("PSM_DIC_PLAN_DATA", "2", doc, db)
            If s <> "" Then
                psm_Vars.CURR_PLAN_ZAKAZ = s
                Return True
            Else
                Return False
            End If

        Catch ex As Exception
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Reads string xrecords under keys "0", "1", "2"... in order. It stops at the first Nothing or
    ''' exception and keeps only paths of existing files, each once.
    ''' </summary>
    Public Shared Function acad_Xrecord_LoadToList(ByVal dName As String) As List(Of String)
        Dim StrList As New List(Of String)
        Dim ind As Integer = 0

        Dim doc As Document = acadnet_document_Get()
        Dim db As Database = acadnet_document_GetDatabase()

        While True
            Try
                Dim sn As String = acadnet_xrecord_Get_String(dName, ind.ToString, doc, db)
                ' In VB, comparing a string with = Nothing is also true for "", so an empty entry
                ' ends the list. A missing file does not end it, since that entry is only skipped.
                If sn = Nothing Then Exit While
                If StrList.IndexOf(sn) = -1 AndAlso FileIO.FileSystem.FileExists(sn) Then
                    StrList.Add(sn)
                End If
            Catch ex As Exception
                Exit While
            End Try

            ind += 1
        End While

        Return StrList
    End Function


    Public Shared Function get_acVersion() As String
        ' Takes the first four characters of ACADVER and maps them to a release year. For example,
        ' "24.1" gives "2022", and any unlisted value gives "2023".
        Dim num As String = Mid(HostMgd.ApplicationServices.Application.GetSystemVariable("ACADVER"), 1, 4)
        Select Case num
            Case "16.1"
                Return "2005"
            Case "16.2"
                Return "2006"
            Case "17.0"
                Return "2007"
            Case "17.1"
                Return "2008"
            Case "17.2"
                Return "2009"
            Case "18.0"
                Return "2010"
            Case "18.1"
                Return "2011"
            Case "18.2"
                Return "2012"
            Case "19.0"
                Return "2013"
            Case "19.1"
                Return "2014"
            Case "20.0"
                Return "2015"
            Case "20.1"
                Return "2016"
            Case "21.0"
                Return "2017"
            Case "22.0"
                Return "2018"
            Case "23.0"
                Return "2019"
            Case "23.1"
                Return "2020"
            Case "24.0"
                Return "2021"
            Case "24.1"
                Return "2022"
            Case "24.2"
                Return "2023"
            Case "24.3"
                Return "2024"
            Case Else
                Return "2023"
        End Select

    End Function

    '# Document Functions
    Public Shared Function acadnet_document_add_and_activate(Optional ByVal TemplFileName As String = "acad.dwt") As Document
        Try
            Dim dm As DocumentCollection = HostMgd.ApplicationServices.Application.DocumentManager
            ' FILEDIA 0 makes _NEW read the template name from the command line. The trailing
            ' space acts as Enter. FILEDIA 1 is queued after _NEW, so it is restored once _NEW has
            ' run.
            HostMgd.ApplicationServices.Application.SetSystemVariable("FILEDIA", 0)
            dm.MdiActiveDocument.SendStringToExecute("_NEW " & TemplFileName & " ", True, False, False)
            dm.MdiActiveDocument.SendStringToExecute("FILEDIA 1 ", True, False, False)

            ' Always returns Nothing. The queued commands run only after this code returns, so the
            ' new document cannot be known here.
            Return Nothing
        Catch ex As Exception
            Return Nothing
        End Try
    End Function


    Public Shared Function acadnet_document_Get() As Document
        Try
            ' Nothing when there is no active document or the lookup throws.
            Return HostMgd.ApplicationServices.Application.DocumentManager.MdiActiveDocument
        Catch ex As Exception
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' Sets the shape scale at the first three dash positions of the named linetype. It takes no
    ''' document lock of its own. An unknown name changes nothing.
    ''' </summary>
    Public Shared Sub acadnet_SetScale_lineType(ByRef db As Database, ByVal ScaleVal As Double, ByVal LineStyleName As String)

        Using tran As Transaction = db.TransactionManager.StartTransaction()
            ' Сначала получаем таблицу типов линий
            Dim linetypeTable As LinetypeTable = DirectCast(tran.GetObject(db.LinetypeTableId, OpenMode.ForWrite), LinetypeTable)

            If linetypeTable.Has(LineStyleName) Then
                Dim linetypeTableRecord As LinetypeTableRecord = DirectCast(tran.GetObject(linetypeTable(LineStyleName), OpenMode.ForWrite, False), LinetypeTableRecord)
                linetypeTableRecord.SetShapeScaleAt(0, ScaleVal)
                linetypeTableRecord.SetShapeScaleAt(1, ScaleVal)
                linetypeTableRecord.SetShapeScaleAt(2, ScaleVal)
            End If
            ' Committing applies the scale changes; a transaction disposed without Commit would
            ' undo them.
            tran.Commit()    '!!!
        End Using
    End Sub

    ''' <summary>
    ''' Counts model-space entities by enumerating the record's ObjectIds, which opens none of them.
    ''' It needs an active document, or the lock throws.
    ''' </summary>
    Public Shared Function acadnet_document_GetCount() As Integer
        Dim doc As Document = acadnet_document_Get()
        Dim db As Database = acadnet_document_GetDatabase()
        Dim CountEnt As Integer = 0

        ' Start a transaction
        Using doc.LockDocument()
            Using tr As Transaction = db.TransactionManager.StartTransaction()
                ' Open the Block table for read
                Dim acBlkTbl As BlockTable
                acBlkTbl = tr.GetObject(db.BlockTableId, OpenMode.ForRead)
                ' Open the model space for read
                Dim acBlkTblRec As BlockTableRecord
                acBlkTblRec = tr.GetObject(acBlkTbl(BlockTableRecord.ModelSpace), OpenMode.ForRead)
                For Each objID As ObjectId In acBlkTblRec
                    CountEnt += 1
                Next

                tr.Commit()
            End Using
        End Using
        Return CountEnt
    End Function

    Public Shared Function acadnet_document_GetDatabase() As Database
        Try
            ' Any failure, such as no active document, gives Nothing instead of an exception.
            Return acadnet_document_Get().Database
        Catch ex As Exception
            Return Nothing
        End Try
    End Function

    Public Shared Function acadnet_document_GetEditor() As Editor
        Try
            Return acadnet_document_Get().Editor
        Catch ex As Exception
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' Lists the named objects dictionary as "key = ... val = ..." strings, where val is the
    ''' ObjectId's text. Returning inside the Using blocks still ends the transaction and releases
    ''' the lock.
    ''' </summary>
    Public Shared Function acadnet_dict_get_list() As List(Of String)
        Dim doc As Document = acadnet_document_Get()
        Dim db As Database = doc.Database
        Dim strs As New List(Of String)
        ' Start a transaction
        Using doc.LockDocument()
            Using tr As Transaction = db.TransactionManager.StartTransaction()
                ' Open the named objects dictionary for read
                Dim acNSDict As DBDictionary
                acNSDict = tr.GetObject(db.NamedObjectsDictionaryId, OpenMode.ForRead, False, False)

                For Each Entry As System.Collections.DictionaryEntry In acNSDict
                    strs.Add("key = " & Entry.Key.ToString & "  val = " & Entry.Value.ToString)
                Next
                tr.Commit()
                Return strs
            End Using
        End Using
    End Function

    '### Entity
    Public Shared Function acadnet_add_entity(ByVal ent As Entity, Optional ByRef H As String = "", Optional ByVal LN As String = "") As ObjectId
        ' A Nothing entity returns the default ObjectId. Otherwise the entity is appended to model
        ' space, its handle goes to H, and layer LN is applied when given.
        If ent Is Nothing Then Return Nothing

        ' Get the current document and database, and start a transaction
        Dim doc As Document = acadnet_document_Get()
        Dim db As Database = doc.Database
        Dim ObjId As ObjectId = Nothing
        Using doc.LockDocument()
            Using tr As Transaction = db.TransactionManager.StartTransaction()
                ' Open the Block table for write
                Dim acBlkTbl As BlockTable
                acBlkTbl = tr.GetObject(db.BlockTableId, OpenMode.ForWrite)
                ' Open the model space for write
                ObjId = DirectCast(tr.GetObject(acBlkTbl(BlockTableRecord.ModelSpace), OpenMode.ForWrite), BlockTableRecord).AppendEntity(ent)

                tr.AddNewlyCreatedDBObject(ent, True)
                ' The handle is read before the entity is disposed and is the caller's only way to
                ' refer to it by handle.
                H = ent.Handle.ToString()
                ent.Dispose()
                ent = Nothing
                ' Save the new entity to the database
                tr.Commit()
            End Using

        End Using

        ' The layer is set after the transaction has committed, by looking the entity up through
        ' its handle.
        If Not LN = "" Then
            acadnet_primitive_SetLayer(H, LN)
        End If

        Return ObjId
    End Function

    ''' <summary>
    ''' Adds all entities in one transaction and returns the ObjectId of the last one. It returns
    ''' Nothing for a Nothing list and the default ObjectId for an empty list.
    ''' </summary>
    Public Shared Function acadnet_add_entity_list(ByVal ents As List(Of Entity))
        If ents Is Nothing Then Return Nothing
        Dim ObjId As ObjectId = Nothing
        ' Get the current document and database, and start a transaction
        Dim doc As Document = acadnet_document_Get()
        Dim db As Database = doc.Database
        Using doc.LockDocument()
            Using tr As Transaction = db.TransactionManager.StartTransaction()
                For Each ent As Entity In ents
                    ' Open the Block table for write
                    Dim acBlkTbl As BlockTable
                    acBlkTbl = tr.GetObject(db.BlockTableId, OpenMode.ForWrite)
                    ' Open the model space for write
                    ObjId = DirectCast(tr.GetObject(acBlkTbl(BlockTableRecord.ModelSpace), OpenMode.ForWrite), BlockTableRecord).AppendEntity(ent)

                    tr.AddNewlyCreatedDBObject(ent, True)
                    ent.Dispose()
                    ent = Nothing
                Next

                ' Save the new entities to the database
                tr.Commit()
            End Using


        End Using
        Return ObjId
    End Function

    ''' <summary>
    ''' Creates the text through acadnet_Create_Text, passing colorIndex (default 192) along, then
    ''' adds it and moves it to layer sloy.
    ''' </summary>
    Public Shared Function acadnet_add_text(ByVal pos As piket, ByVal s As String, ByVal H As Double, ByVal rot As Double, ByVal sloy As String, ByVal HorMode As TextHorizontalMode, ByVal VerMode As TextVerticalMode, Optional ByVal colorIndex As Integer = 192) As ObjectId
        Dim ac_text As Entity = acadnet_Create_Text(pos, s, H, rot, HorMode, VerMode, colorIndex)

        ' "" is passed for the ByRef handle, so the handle is dropped and the ObjectId is used for
        ' the layer step.
        Dim textId As ObjectId = acadnet_add_entity(ac_text, "")
        ' The text goes to layer sloy; an empty name leaves the layer it was made on.
        acadnet_primitive_SetLayerByID(textId, sloy, Nothing)
        Return textId
    End Function

End Class
