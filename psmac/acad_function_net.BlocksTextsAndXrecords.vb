' Provides helpers over a CAD drawing database for several jobs: renaming block definitions,
' counting and listing blocks, resolving block names from references or hex handles, building new
' entities, and storing strings as Xrecords in named dictionaries under the named objects
' dictionary. Most methods lock a document, open a transaction, read or change a symbol table or
' dictionary, and commit. acadnet_Xrecord_Set_String calls acadnet_add_dict to create a missing
' dictionary before it writes; the Xrecord readers return Nothing when the dictionary or key is
' absent. The acadnet_Create_* factories return new entities without appending them to any
' database, so the caller must add them.
Imports Autodesk.AutoCAD.DatabaseServices
Imports obmevel.psm_knl
Imports obmevel.psm_knl.psm_Global
Imports obmevel.psm_knl.psm_function_system
Imports Autodesk.AutoCAD.Geometry, Point3d = Autodesk.AutoCAD.Geometry.Point3d
Imports Autodesk.AutoCAD.Colors
Imports Autodesk.AutoCAD.ApplicationServices
Imports Autodesk.AutoCAD.EditorInput
Imports obmevel.psm_knl.psm_Kernel
Imports System.Windows.Forms


Partial Public Class acad_function_net

    ''' <summary>
    ''' Prompts for a new name for the reference's dynamic block definition, so a reference to an
    ''' anonymous variant still renames the named parent. It locks psm_Cmd.psm_commads._WorkDoc, not
    ''' necessarily the document that owns db.
    ''' </summary>
    Public Shared Sub acadnet_blockRemaneByBlockRef(ByVal db As Teigha.DatabaseServices.Database, ByVal blockref As Teigha.DatabaseServices.BlockReference)
        Using pLock As HostMgd.ApplicationServices.DocumentLock = psm_Cmd.psm_commads._WorkDoc.LockDocument()
            Using tt As Transaction = db.TransactionManager.StartTransaction()
                Dim bt As BlockTable = CType(tt.GetObject(db.BlockTableId, OpenMode.ForRead), BlockTable)
                Dim btr As BlockTableRecord = CType(tt.GetObject(blockref.DynamicBlockTableRecord, OpenMode.ForWrite, False, False), BlockTableRecord)
                If Not btr Is Nothing Then
                    Dim blkname As String = btr.Name
                    Dim name As String = InputBox("Новое имя блока", "ПС Профиль", blkname)
                    ' InputBox returns an empty string on Cancel, so Cancel, like blank or
                    ' whitespace-only input, keeps the old name; the transaction is committed
                    ' either way.
                    If name.Trim <> "" Then
                        btr.UpgradeOpen()
                        btr.Name = name
                    End If
                End If
                tt.Commit()
            End Using
        End Using
    End Sub

    Public Shared Function GetCountBlock(ByRef db As Teigha.DatabaseServices.Database) As Integer
        Dim rez As Long = 0
        Using tr As Transaction = db.TransactionManager.StartTransaction
            Dim bt2 As BlockTable
            bt2 = DirectCast(tr.GetObject(db.BlockTableId, OpenMode.ForRead), BlockTable)
            Dim enumerator As SymbolTableEnumerator = bt2.GetEnumerator
            Do While enumerator.MoveNext
                Dim BlkId As ObjectId = enumerator.Current
                Dim rec As BlockTableRecord = CType(tr.GetObject(BlkId, OpenMode.ForWrite, False, False), BlockTableRecord)
                Dim Bname = Mid(rec.Name, 1, 1)
                If Not Bname = "*" Then
                    rez = rez + 1
                End If
            Loop
        End Using
        Return rez
    End Function

  ''' <summary>
  ''' Renames block definitions using entries of the form "old?x?new", taking only entries that
  ''' contain FileName. Example: with FileName "plan1", the entry "KOLODEC?plan1?X" makes a block
  ''' named "kolodec" become "X_psm_rename_KOLODEC". The name comparison ignores case, and arr(1) is
  ''' not used in it.
  ''' </summary>
  Public Shared Sub acadnet_Block_ReNames(ByRef db As Teigha.DatabaseServices.Database, _
                                          ByVal BList As List(Of String), _
                                          ByVal FileName As String, ByRef _txtItm As Label, ByRef prog As ProgressBar)

        Dim Кол_во_Блоков As Integer = GetCountBlock(db)
        Try
            ' A failure to set the maximum is only reported, and the method goes on with the
            ' rename.
            prog.Maximum = Кол_во_Блоков
        Catch ex As Exception
            MsgBox("Ошибка 78:" + ex.Message)
        End Try
        ' IndexOf > 0 skips entries where FileName is absent (-1) or begins the string (0). An
        ' empty FileName gives IndexOf 0, so no entry matches at all.
        Dim que = From n In BList Where n.IndexOf(FileName) > 0

        If Not que Is Nothing Then
            Dim lst2 As List(Of String) = que.ToList
            ' When several entries share the same old name, the first one in sorted order wins
            ' because of the Exit For below.
            lst2.Sort()
            Dim rename As Long = 0
            Dim i As Integer = 0
            Using tr As Transaction = db.TransactionManager.StartTransaction
                Dim bt2 As BlockTable
                bt2 = DirectCast(tr.GetObject(db.BlockTableId, OpenMode.ForRead), BlockTable)
                Dim enumerator As SymbolTableEnumerator = bt2.GetEnumerator
                Do While enumerator.MoveNext
                    Dim BlkId As ObjectId = enumerator.Current
                    Dim rec As BlockTableRecord = CType(tr.GetObject(BlkId, OpenMode.ForWrite, False, False), BlockTableRecord)

                    Dim nm As String = rec.Name
                    ' Definitions that Str_FindSubStr flags for PIKET, KREST or DEREVO are neither
                    ' renamed nor counted in i.
                    Dim flagIsDimBlock As Boolean = _
                                    Str_FindSubStr(nm, "PIKET", True, 0) Or _
                                    Str_FindSubStr(nm, "KREST", True, 0) Or _
                                    Str_FindSubStr(nm, "DEREVO", True, 0)


                    Dim Bname = Mid(nm, 1, 1)
                    If (Not Bname = "*") And Not flagIsDimBlock Then
                        ' The label and bar refresh at i = 0, 100, 200 and so on. i counts only
                        ' eligible blocks, while Maximum counts every non-"*" block, so the bar
                        ' can stop short of full.
                        If (i Mod 100) = 0 Then
                            _txtItm.Text = "Обработано блоков: " + i.ToString + " из " + _
                                            Кол_во_Блоков.ToString + _
                                            " (переименовано блоков " + rename.ToString + ")"
                            _txtItm.Refresh()
                            ' The Try absorbs errors from setting prog.Value, so the rename loop
                            ' continues.
                            Try
                                prog.Value = i
                                prog.Refresh()
                            Catch ex As Exception
                            End Try
                        End If
                        i = i + 1
                        For Each s As String In lst2
                            ' Entries that do not split into exactly three parts are ignored.
                            Dim arr() As String = s.Split("?"c)
                            If arr.Length = 3 Then
                                If nm.ToUpper = arr(0).ToUpper Then
                                    rec.Name = arr(2) + "_psm_rename_" + arr(0)
                                    rename = rename + 1
                                    Exit For
                                End If
                            End If
                        Next
                    End If
                Loop
                tr.Commit()
            End Using
        End If
    End Sub
    ''' <summary>
    ''' Works only when NameBlock is empty. It then returns the names of definitions that
    ''' Str_FindSubStr finds in the psmSettings.wsBlkATT setting. Any non-empty NameBlock yields an
    ''' empty list.
    ''' </summary>
    Public Shared Function acadnet_Block_GetAttr(ByVal NameBlock As String) As List(Of String)
        Dim rez As New List(Of String)
        Dim db As Database = acadnet_document_GetDatabase()
        Using pLock As HostMgd.ApplicationServices.DocumentLock = acadnet_document_Get().LockDocument()
            Using tr As Transaction = db.TransactionManager.StartTransaction
                Dim bt2 As BlockTable
                bt2 = DirectCast(tr.GetObject(db.BlockTableId, OpenMode.ForWrite), BlockTable)
                Dim enumerator As SymbolTableEnumerator = bt2.GetEnumerator
                Do While enumerator.MoveNext
                    Dim BlkId As ObjectId = enumerator.Current
                    Dim rec As BlockTableRecord = CType(tr.GetObject(BlkId, OpenMode.ForWrite, False, False), BlockTableRecord)
                    Dim Bname = rec.Name
                    If NameBlock = "" Then
                        If Str_FindSubStr(psmSettings.wsBlkATT, rec.Name, True, 0) Then
                            rez.Add(rec.Name)
                        End If

                    End If


                Loop
                tr.Commit()
            End Using
        End Using
        Return rez

    End Function
    ''' <summary>
    ''' Returns the definition name for a reference. When blockRef is Nothing, it finds the
    ''' reference through the hex handle H. If the dynamic name and the actual name differ, the
    ''' result is "dynamic,actual", with a backquote before an anonymous actual name. Example:
    ''' "VALVE" with variant "*U12" gives "VALVE,`*U12"; equal names give just "VALVE"; two empty
    ''' names give "".
    ''' </summary>
    Public Shared Function acadnet_Block_GetNameByBlockRef(ByVal blockRef As Teigha.DatabaseServices.BlockReference, ByVal H As String) As String
        Dim rez As String = ""
        Dim db As Database = acadnet_document_GetDatabase()
        Using pLock As HostMgd.ApplicationServices.DocumentLock = acadnet_document_Get().LockDocument()
            Using tr As Transaction = db.TransactionManager.StartTransaction
                If blockRef Is Nothing Then
                    ' Convert.ToInt64 with base 16 throws on text that is not hex, and that
                    ' exception leaves the method.
                    Dim val As Long = Convert.ToInt64(H, 16)
                    Dim han As Teigha.DatabaseServices.Handle = New Teigha.DatabaseServices.Handle(val)
                    ' False asks only for an existing id, and erased objects may still be opened
                    ' on the next line.
                    Dim ID As Teigha.DatabaseServices.ObjectId = db.GetObjectId(False, han, 0)
                    blockRef = CType(tr.GetObject(ID, OpenMode.ForRead, False, True), BlockReference)
                End If


                Dim acBlkTblRec As BlockTableRecord = Nothing
                Dim Name As String = ""
                Dim Name2 As String = ""
                acBlkTblRec = TryCast(tr.GetObject(blockRef.BlockTableRecord, OpenMode.ForRead), BlockTableRecord)
                If Not acBlkTblRec Is Nothing Then
                    Name = acBlkTblRec.Name
                End If
                Dim dynBlkTblRec As BlockTableRecord = TryCast(tr.GetObject(blockRef.DynamicBlockTableRecord, OpenMode.ForRead), BlockTableRecord)
                If Not dynBlkTblRec Is Nothing Then
                    Name2 = dynBlkTblRec.Name
                End If

                ' Or lets one non-empty name produce a result. If only Name is set, the output
                ' starts with a comma.
                If Name <> "" Or Name2 <> "" Then
                    If Not Name = Name2 Then
                        rez = Name2 + "," + IIf(Mid$(Name, 1, 1) = "*", "`" + Name, Name)
                    Else
                        rez = Name2
                    End If
                End If
                tr.Commit()
            End Using
        End Using

        Return rez
    End Function
    ''' <summary>
    ''' Reads the name straight from BlockTableRecord of the given database without locking any
    ''' document. For a modified dynamic block this can be the anonymous variant's name, unlike
    ''' acadnet_Block_GetNameByBlockRef.
    ''' </summary>
    Public Shared Function acadnet_Block_GetNameByBlockRef_FromDatabase(blk As Teigha.DatabaseServices.BlockReference, db As Teigha.DatabaseServices.Database) As String
        Dim S As String = ""
        Using tr As Transaction = db.TransactionManager.StartTransaction
            Dim id2 As ObjectId = blk.BlockTableRecord
            Dim br As BlockTableRecord = CType(tr.GetObject(id2, OpenMode.ForRead, False, False), BlockTableRecord)
            S = br.Name
            tr.Commit()
        End Using
        Return S
    End Function
    ''' <summary>
    ''' Finds a dimension style by name, ignoring case. A match returns from inside the Using, so
    ''' the transaction is disposed without a commit. No match returns the default ObjectId.
    ''' </summary>
    Public Shared Function acadnet_Block_GetdimStyleByName(ByVal StName As String) As ObjectId
        Dim db As Database = acadnet_document_GetDatabase()
        Using pLock As HostMgd.ApplicationServices.DocumentLock = acadnet_document_Get().LockDocument()
            Using tr As Transaction = db.TransactionManager.StartTransaction()
                Dim dimStyles As Teigha.DatabaseServices.DimStyleTable
                dimStyles = DirectCast(tr.GetObject(db.DimStyleTableId, OpenMode.ForWrite), DimStyleTable)
                Dim dimStyleId As ObjectId
                For Each dimStyleId In dimStyles
                    Dim dimStyle As DimStyleTableRecord = CType(tr.GetObject(dimStyleId, OpenMode.ForRead, False, False), DimStyleTableRecord)
                    If dimStyle.Name.ToUpper = StName.ToUpper Then
                        Return dimStyleId
                    End If
                Next
                tr.Commit()
            End Using
        End Using
    End Function
    ''' <summary>
    ''' Both version branches are empty, so every version goes through
    ''' acadnet_Block_GetNameByBlockRef.
    ''' </summary>
    Public Shared Function acadnet_Block_GetName(ByVal Blk As Teigha.DatabaseServices.BlockReference, ByVal H As String) As String
        Dim vers As String = get_acVersion()

        If vers = "2006" Then
        End If
        If vers = "2007" Then
        End If

        Return acadnet_Block_GetNameByBlockRef(Blk, H)
    End Function

    ''' <summary>
    ''' Makes a reference at the origin to the definition found by name. Any exception during lookup
    ''' or construction returns Nothing, and the reference is not added to a database.
    ''' </summary>
    Public Shared Function acadnet_Create_BlockReference(ByVal bName As String) As Teigha.DatabaseServices.BlockReference
        Dim bRef As Teigha.DatabaseServices.BlockReference
        Dim rr As Integer
        Try
            Dim bDefId As ObjectId = acadnet_blocks_GetByName(bName, rr)
            bRef = New Teigha.DatabaseServices.BlockReference(New Teigha.Geometry.Point3d(0, 0, 0), bDefId)
        Catch ex As Exception
            bRef = Nothing
        End Try
        Return bRef
    End Function
    ''' <summary>
    ''' Builds a line from the piket to its base point, with both ends at z = 0.
    ''' </summary>
    Public Shared Function acadnet_Create_Line(ByVal p As psm_Kernel.piket) As Teigha.DatabaseServices.Line
        Dim rez As Teigha.DatabaseServices.Line
        Dim st As New Teigha.Geometry.Point3d(p.x, p.y, 0)
        Dim endP As New Teigha.Geometry.Point3d(p.base.x, p.base.y, 0)
        rez = New Teigha.DatabaseServices.Line(st, endP)
        Return rez

    End Function

    ''' <summary>
    ''' Builds an arc on layer NameSloy. The angles are passed to Arc as given.
    ''' </summary>
    Public Shared Function acadnet_create_acr(ByVal cp As piket, ByVal r As Double, ByVal stAng As Double, ByVal endAng As Double, ByVal clr As Color, ByVal NameSloy As String) As Arc
        Dim pnt As New Teigha.Geometry.Point3d(cp.x, cp.y, 0)
        Dim acr As New Arc(pnt, r, stAng, endAng)
        acr.Layer = NameSloy
        ' A colour that isacadColorBlack reports as black is replaced by index 7, which shows
        ' as black or white depending on the background.
        If isacadColorBlack(clr) Then
            acr.ColorIndex = 7
        Else
            acr.Color = clr
        End If
        Return acr
    End Function
    ''' <summary>
    ''' rot is in degrees and is applied only when it is not zero: 90 becomes PI/2. Segments marked
    ''' with "^" are turned into stacked text, and the text style "psm_mtxt" is applied last.
    ''' </summary>
    Public Shared Function acadnet_Create_Mtext(ByVal pos As piket, ByVal s As String, ByVal H As Double, ByVal rot As Integer, Optional SubTextScalse As String = "0.6") As Entity
        Dim M As New MText
        M.TextHeight = H
        M.Location = New Teigha.Geometry.Point3d(pos.x, pos.y, 0)
        If rot <> 0 Then M.Rotation = Math.PI * rot / 180
        M.Contents = s
        Call acadnet_Mtext_UpContecst(M, SubTextScalse, False)
        acadnet_primitive_SetTextStyle(M, "psm_mtxt")
        Return M
    End Function


    ''' <summary>
    ''' The rotation is always converted from degrees. The default color index 0 means ByBlock.
    ''' AlignmentPoint is set equal to Position so that modes other than left/base keep the text at
    ''' pos.
    ''' </summary>
    Public Shared Function acadnet_Create_Text(ByVal pos As piket, ByVal s As String, ByVal H As Double, Optional ByVal rot As Integer = 0, Optional ByVal modeHor As TextHorizontalMode = TextHorizontalMode.TextLeft, Optional ByVal modeVer As TextVerticalMode = TextVerticalMode.TextBase, Optional ByVal aColorIndex As Integer = 0) As Entity
        Dim txt As New DBText
        txt.Height = H
        txt.Position = New Teigha.Geometry.Point3d(pos.x, pos.y, 0)
        txt.Rotation = Math.PI * rot / 180
        txt.TextString = s
        txt.ColorIndex = aColorIndex
        txt.HorizontalMode = modeHor
        txt.VerticalMode = modeVer
        txt.AlignmentPoint = txt.Position
        Return txt
    End Function

    Public Shared Sub acadnet_Mtext_UpContecst(ByRef _mtxt As Teigha.DatabaseServices.MText, ByVal HSubStr As String, ByVal SubModeDwn As Boolean)
        '\A1;1^10;
        Dim stContext As String = _mtxt.Contents
        Try
            ' Even-index pieces stay as plain text and odd-index pieces become stacked text at
            ' HSubStr times the height, behind a leading \A1;. Example: "1^10" with "0.6" gives
            ' "\A1;1{\H0.6x;\S10^;}", or "\A1;1{\H0.6x;\S^10;}" in "Надстрочный" mode. "a^b^c"
            ' stacks only b.
            Dim arr() As String = stContext.Split("^"c)
            If arr Is Nothing Then
                Exit Sub
            End If
            Dim stRez As String = "\A1;"
            For i As Integer = 0 To arr.Length - 1
                If i Mod 2 = 0 Then
                    stRez += arr(i)
                Else
                    If Not psmSettings.Oforml_Out_pik_mode = "Надстрочный" Then

                        stRez += "{\H" + HSubStr + "x;\S" + arr(i) + "^;}"
                    Else

                        stRez += "{\H" + HSubStr + "x;\S^" + arr(i) + ";}"
                    End If
                End If

            Next
            ' The contents are replaced only if the whole rebuild succeeds; any exception leaves
            ' them as they were.
            _mtxt.Contents = stRez.ToString
        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Returns the first TypedValue of the Xrecord as a string under the given document's lock. The
    ''' result is Nothing when the dictionary or key is missing; a read error is shown as message 66
    ''' and also gives Nothing.
    ''' </summary>
    Public Shared Function acadnet_xrecord_Get_String(dictName As String, keyRec As String, ByRef doc As HostMgd.ApplicationServices.Document, ByRef db As Database) As String
        Dim rez As String = Nothing
        Using pLock As HostMgd.ApplicationServices.DocumentLock = doc.LockDocument()
            Using tr As Transaction = db.TransactionManager.StartTransaction
                Dim namedObjDict As DBDictionary = tr.GetObject(db.NamedObjectsDictionaryId, OpenMode.ForRead, False)
                If namedObjDict.Contains(dictName) Then
                    Dim elemdict As DBDictionary = tr.GetObject(namedObjDict.GetAt(dictName), OpenMode.ForRead, False)
                    If elemdict.Contains(keyRec) Then
                        Try
                            Dim ssr As Xrecord = tr.GetObject(elemdict.GetAt(keyRec), OpenMode.ForRead, False)
                            rez = ssr.Data.AsArray()(0).Value.ToString()
                        Catch ex As Exception
                            MsgBox("Ошибка 66:" + ex.Message)
                        End Try
                    End If
                End If
                tr.Commit()
            End Using
        End Using
        Return rez
    End Function
    ''' <summary>
    ''' Same lookup without a document lock, and read errors are swallowed, so the result is then
    ''' Nothing with no message.
    ''' </summary>
    Public Shared Function acadnet_xrecord_Get_String(dictName As String, keyRec As String, ByVal db As Database) As String
        Dim rez As String = Nothing

        Using tr As Transaction = db.TransactionManager.StartTransaction
            Dim namedObjDict As DBDictionary = tr.GetObject(db.NamedObjectsDictionaryId, OpenMode.ForRead, False)
            If namedObjDict.Contains(dictName) Then
                Dim elemdict As DBDictionary = tr.GetObject(namedObjDict.GetAt(dictName), OpenMode.ForRead, False)
                If elemdict.Contains(keyRec) Then
                    Try
                        Dim ssr As Xrecord = tr.GetObject(elemdict.GetAt(keyRec), OpenMode.ForRead, False)
                        rez = ssr.Data.AsArray()(0).Value.ToString()
                    Catch ex As Exception

                    End Try
                End If
            End If
            tr.Commit()
        End Using

        Return rez
    End Function
    ''' <summary>
    ''' Stores val as one Text item in a new Xrecord under keyRec and replaces any existing entry
    ''' with that key. A missing dictionary is first created in the active drawing through
    ''' acadnet_add_dict, which uses its own lock and transaction.
    ''' </summary>
    Public Shared Sub acadnet_Xrecord_Set_String(ByVal dictName As String, ByVal keyRec As String, ByVal val As String, _
                                            Optional ByVal test As Boolean = False)
        Dim doc As HostMgd.ApplicationServices.Document = acadnet_document_Get()
        Dim db As Database = acadnet_document_GetDatabase()

        Using pLock As HostMgd.ApplicationServices.DocumentLock = doc.LockDocument()

            Using tr As Transaction = db.TransactionManager.StartTransaction
                Dim namedObjDict As DBDictionary = tr.GetObject(db.NamedObjectsDictionaryId, OpenMode.ForRead, False)

                Try

                    If Not namedObjDict.Contains(dictName) Then
                        acadnet_add_dict(dictName)
                    End If

                    ' The Contains check is repeated, so nothing is written if the new dictionary
                    ' is still not visible through namedObjDict.
                    If namedObjDict.Contains(dictName) Then

                        Dim elemdict As DBDictionary = tr.GetObject(namedObjDict.GetAt(dictName), OpenMode.ForWrite, False)

                        Dim xRec As New Xrecord
                        xRec.Data = New ResultBuffer( _
                                                    New TypedValue((DxfCode.Text), val))

                        elemdict.UpgradeOpen()

                        elemdict.SetAt(keyRec, xRec)
                        tr.AddNewlyCreatedDBObject(xRec, True)

                    End If

                    ' Both the success path and the error path commit, so changes made before a
                    ' failure are kept and then reported with the dictionary name, key and value
                    ' length.
                    tr.Commit()
                Catch ex As Exception
                    tr.Commit()
                    psm_Msg_Box("Ошибка записи в словарь AutoCAD. Имя словаря: " + dictName + vbCrLf + "Ключевое значение записи: " + keyRec + _
                               vbCrLf + "размер значения:" + CStr(val.Length) + vbCrLf + ex.Message, MsgBoxStyle.OkOnly, "ПС Профиль")

                End Try
            End Using
        End Using
    End Sub
    ''' <summary>
    ''' Returns the id of the named dictionary and passes the dictionary back through elem_dict. An
    ''' existing one comes back opened for read; otherwise an empty one is created and added. This
    ''' overload does not lock a document.
    ''' </summary>
    Public Shared Function acadnet_add_dict(ByVal dict_Name As String, ByRef elem_dict As DBDictionary, ByVal Db As Teigha.DatabaseServices.Database) As ObjectId
        Dim ID As ObjectId

        Using tr As Transaction = Db.TransactionManager.StartTransaction()

            Dim namedObjDict As DBDictionary = _
                tr.GetObject(Db.NamedObjectsDictionaryId, _
                                    OpenMode.ForWrite, False)
            If (namedObjDict.Contains(dict_Name)) Then
                elem_dict = tr.GetObject(namedObjDict.GetAt(dict_Name), _
                                    OpenMode.ForRead)
                ID = elem_dict.ObjectId
            Else
                elem_dict = New DBDictionary
                namedObjDict.UpgradeOpen()
                ID = namedObjDict.SetAt(dict_Name, elem_dict)
                tr.AddNewlyCreatedDBObject(elem_dict, True)
            End If
            tr.Commit()
        End Using
        Return ID
    End Function
    ''' <summary>
    ''' Same create-or-get logic for the active drawing under its document lock, returning only the
    ''' id.
    ''' </summary>
    Public Shared Function acadnet_add_dict(ByVal dict_Name As String) As ObjectId
        Dim doc As HostMgd.ApplicationServices.Document = acadnet_document_Get()
        Dim Rez As ObjectId
        Dim db As Database = acadnet_document_GetDatabase()
        Using pLock As HostMgd.ApplicationServices.DocumentLock = doc.LockDocument()
            Using tr As Transaction = db.TransactionManager.StartTransaction

                Dim namedObjDict As DBDictionary = _
                    tr.GetObject(db.NamedObjectsDictionaryId, _
                                        OpenMode.ForWrite, False)
                If (namedObjDict.Contains(dict_Name)) Then

                    Rez = tr.GetObject(namedObjDict.GetAt(dict_Name), _
                                        OpenMode.ForRead).ObjectId

                Else
                    Dim elem_dict As New DBDictionary
                    namedObjDict.UpgradeOpen()
                    Rez = namedObjDict.SetAt(dict_Name, elem_dict)
                    tr.AddNewlyCreatedDBObject(elem_dict, True)
                End If
                tr.Commit()
            End Using
        End Using
        Return Rez
    End Function
    ''' <summary>
    ''' Returns the id of the text style, or the default ObjectId when no style has that name.
    ''' </summary>
    Public Shared Function acadnet_TextStyle_GetIDByName(ByVal sName As String) As Teigha.DatabaseServices.ObjectId
        Dim ID As ObjectId
        Dim doc As HostMgd.ApplicationServices.Document = acadnet_document_Get()
        Dim db As Database = doc.Database
        Using pLock As HostMgd.ApplicationServices.DocumentLock = doc.LockDocument()
            Using tr As Transaction = db.TransactionManager.StartTransaction()
                Dim acTextStyleTable As Teigha.DatabaseServices.TextStyleTable
                acTextStyleTable = tr.GetObject(db.TextStyleTableId, OpenMode.ForRead)
                If acTextStyleTable.Has(sName) Then
                    ID = acTextStyleTable(sName)

                End If
                tr.Commit()
            End Using
        End Using
        Return ID
    End Function
    ''' <summary>
    ''' Loads the default section config for "Теплосеть" routes from the entry PSM_TRS_DEF_SEC in
    ''' the dictionary "PSM_DIC_DEF_SEC_" plus the AXE id. The active document is locked even when
    ''' another db is passed in.
    ''' </summary>
    Public Shared Sub acadnet_XRecord_defaultSec_load(ByVal trs As Trassa, Optional ByVal db As Database = Nothing)
        If trs.TypeComm = "Теплосеть" Then
            Dim sscName As String = "PSM_DIC_DEF_SEC_" & trs.AXE.ID
            ' A Nothing db means the active drawing.
            If db Is Nothing Then db = acadnet_document_GetDatabase()
            Using pLock As HostMgd.ApplicationServices.DocumentLock = acadnet_document_Get().LockDocument()
                Using tr As Transaction = db.TransactionManager.StartTransaction
                    Dim namedObjDict As DBDictionary = tr.GetObject(db.NamedObjectsDictionaryId, OpenMode.ForRead, False)
                    If namedObjDict.Contains(sscName) Then
                        Dim elemdict As DBDictionary = tr.GetObject(namedObjDict.GetAt(sscName), OpenMode.ForRead)
                        ' A missing entry or a parse failure is swallowed, which leaves
                        ' trs.prDefSec unchanged.
                        Try
                            Dim pointerCategory = elemdict.Item("PSM_TRS_DEF_SEC")
                            Dim checkedCat As ObjectId = If(Not pointerCategory Is Nothing, CType(pointerCategory, ObjectId), Nothing)
                            Dim DbObject2 As DBObject = tr.GetObject(checkedCat, OpenMode.ForRead)
                            If Not DbObject2 Is Nothing Then
                                Dim ssr As Xrecord = DbObject2
                                Dim tt As TypedValue() = ssr.Data.AsArray()
                                trs.prDefSec = psm_User.functions.SecConfig_xmlFromString(tt(0).Value.ToString)
                            End If

                        Catch ex As Exception

                        End Try

                    End If
                    tr.Commit()
                End Using
            End Using
        End If
    End Sub
    ''' <summary>
    ''' A red triangle uses layer "_PSM_RED_TREANG" and the color from settings; otherwise it uses
    ''' the settings layer and color 6. On success the polyline id is stored in trg.ID_trg, its line
    ''' weight is set to ByLayer, and xdata is attached. An empty id returns Nothing.
    ''' </summary>
    Public Shared Function acadnet_add_Treangle(ByRef trg As psm_Kernel.piket, ByVal flRed As Boolean, Optional goToBack As Boolean = False) As String
        Dim sltTreang As Object = IIf((flRed), "_PSM_RED_TREANG", psmSettings.wsTreangles)
        Dim cl As Integer = IIf(flRed, psmSettings.RED_TREANG_COLOR, 6)
        Dim PolID As String = acadnet_add_polyLine2d(trg, True, False, "", sltTreang, cl, 1, 0, 0)
        If PolID <> "" Then
            trg.ID_trg = PolID
            acadnet_primitive_SetLineWeight(PolID, LineWeight.ByLayer)
            acadnet_Treang_SetXdata(trg, flRed)
            Return PolID
        End If
        Return Nothing
    End Function

End Class
