' Translates Windows Forms UI text through a dictionary kept in an XML file under the
' application's RESOURCES folder. INIT_DICT must run first to fill the shared Dict from Load, or
' with an empty dictionary if loading fails. psm_Translate then looks strings up by the current
' language index, records unknown ones with placeholder values and saves the file each time.
' ScanControls walks a control tree depth-first and hands each control to Control_Translate, which
' rewrites Text or ToolTipText according to the control type.
Imports System.Windows.Forms
Imports System.IO
Imports System.Runtime.InteropServices

Public Module Translate

    ''' <summary>
    ''' Shared by psm_Translate and Save and Nothing until INIT_DICT runs, so any lookup before then
    ''' ends in the catch and returns the key unchanged.
    ''' </summary>
    Public Dict As psm_Dict_Data

    Public Function fn() As String
        Return _sys_GetAppPathWork(True) & ("\RESOURCES\dict.xml")
    End Function

    ''' <summary>
    ''' The return type is not declared, so it returns Object. The source text is the key: index 0
    ''' returns the key itself, and index N returns element N-1 of the stored array, e.g. index 2
    ''' with {"a","b","c","d"} gives "b".
    ''' </summary>
    Public Function psm_Translate(ByVal key As String)

        Try

            Dim LI As Integer

            LI = psm_Global.psm_Vars.LangIndex

            If Dict.dict.ContainsKey(key) = True Then
                If LI = 0 Then
                    Return key
                End If

                Return Dict.dict(key)(LI - 1)

            End If

            ' An unseen key is stored with four placeholder strings and written to disk at once,
            ' so the XML file gathers every new text. With index 0, kkey(-1) raises and the catch
            ' returns the key, after the entry has already been added and saved.
            Dim kkey() As String = {"Eng_Val", "Litva_Val", "Ukr_val", "De_Val"}

            Dict.dict.Add(key, kkey)
            Save()

            Return kkey(LI - 1)

        Catch ex As Exception

        End Try

        Return key

    End Function

    Public Sub Save()

        ' Serialization sits outside the Try, so its errors reach the caller, and only a failed
        ' file write is swallowed; the StringWriter formats with the invariant culture.
        Dim x As New System.Xml.Serialization.XmlSerializer(GetType(psm_Dict_Data))

        Dim sb As New System.Text.StringBuilder()
        Dim x_s As New StringWriter(sb, System.Globalization.CultureInfo.InvariantCulture)
        x.Serialize(x_s, Dict)

        Try
            File.WriteAllText(fn, sb.ToString)
        Catch ex As Exception
        End Try

    End Sub

    Public Function Load() As psm_Dict_Data

        ' Any failure, such as a missing file or invalid XML, returns Nothing, which INIT_DICT
        ' treats as a cue to start an empty dictionary.
        Try

            Dim text As String = System.IO.File.ReadAllText(fn)

            Dim m_d_vars As psm_Dict_Data
            Dim deserializer As New System.Xml.Serialization.XmlSerializer(GetType(psm_Dict_Data))
            Dim r_text As IO.StringReader = New IO.StringReader(text)
            m_d_vars = deserializer.Deserialize(r_text)

            Return m_d_vars

        Catch ex As Exception
        End Try

        Return Nothing

    End Function

    Public Sub INIT_DICT()

        Dict = Load()

        ' The inner check runs only for the freshly created object; a loaded object keeps whatever
        ' dict the XML supplied.
        If Dict Is Nothing Then
            Dict = New psm_Dict_Data
            If Dict.dict Is Nothing Then
                Dict.dict = New Dictionary(Of String, String())
            End If

        End If

    End Sub


    ''' <summary>
    ''' par is late-bound, so HasChildren and Controls are resolved at run time. The parent itself
    ''' is not translated; each child is translated before its own children, so a NO_TRANSLATE tag
    ''' skips only that control, not its descendants.
    ''' </summary>
    Public Sub ScanControls(ByVal par As Object)

        Dim cnt As Control

        If par.haschildren = True Then
            For Each cnt In par.Controls
                Control_Translate(cnt)
                ScanControls(cnt)
            Next
        End If

    End Sub

    Public Sub Control_Translate(ByVal cnt As Object)

        ' The Tag check casts to Control first, so the argument must be a Control.
        If CType(cnt, Control).Tag IsNot Nothing Then
            If CType(cnt, Control).Tag.ToString = "NO_TRANSLATE" Then Exit Sub
        End If

        ' Branches are tried in order and the first matching type wins, so a subclass is handled
        ' by whichever of its base types appears earlier.
        If TypeOf cnt Is TabControl Then

            Dim tp As TabPage

            With CType(cnt, TabControl)
                For Each tp In .TabPages
                    ' Only tab captions change here; the pages and their contents are reached when
                    ' ScanControls recurses into the TabControl.
                    tp.Text = psm_Translate(tp.Text)
                Next
            End With

            Exit Sub

        ElseIf TypeOf (cnt) Is Label Then

            With CType(cnt, Label)

                .Text = psm_Translate(.Text)

            End With

            Exit Sub

        ElseIf TypeOf (cnt) Is CheckBox Then

            With CType(cnt, CheckBox)

                .Text = psm_Translate(.Text)

            End With

            Exit Sub
        ElseIf TypeOf (cnt) Is Button Then

            With CType(cnt, Button)

                .Text = psm_Translate(.Text)

            End With

            Exit Sub

        ElseIf TypeOf (cnt) Is TextBox Then

        ElseIf TypeOf (cnt) Is LinkLabel Then

        ElseIf TypeOf (cnt) Is GroupBox Then

            With CType(cnt, GroupBox)

                .Text = psm_Translate(.Text)

            End With

        ElseIf TypeOf (cnt) Is StatusStrip Then

            With CType(cnt, StatusStrip)

            End With

        ElseIf TypeOf (cnt) Is ProgressBar Then

        ElseIf TypeOf (cnt) Is ToolStrip Then
            ' An exception on any item ends the loop, leaving the later items untranslated.
            Try
                With CType(cnt, ToolStrip)

                    ' Button and label items get only their tooltip translated, text boxes get
                    ' tooltip and Text, and split buttons also translate the Text of their direct
                    ' menu drop-down items.
                    For Each itm In .Items

                        If TypeOf itm Is ToolStripSplitButton Then
                            With CType(itm, ToolStripSplitButton)
                                .ToolTipText = psm_Translate(.ToolTipText)

                                For Each itmi In .DropDownItems
                                    If TypeOf itmi Is ToolStripMenuItem Then
                                        With CType(itmi, ToolStripMenuItem)
                                            itmi.Text = psm_Translate(.Text)

                                        End With
                                    End If
                                Next
                            End With

                        End If

                        If TypeOf itm Is ToolStripButton Then
                            With CType(itm, ToolStripButton)
                                .ToolTipText = psm_Translate(.ToolTipText)

                            End With

                        End If

                        If TypeOf itm Is ToolStripTextBox Then
                            With CType(itm, ToolStripTextBox)
                                .ToolTipText = psm_Translate(.ToolTipText)
                                .Text = psm_Translate(.Text)
                            End With

                        End If

                        If TypeOf itm Is ToolStripLabel Then
                            With CType(itm, ToolStripLabel)
                                .ToolTipText = psm_Translate(.ToolTipText)

                            End With

                        End If

                    Next

                End With
            Catch ex As Exception

            End Try

            Exit Sub

        ElseIf TypeOf (cnt) Is ListBox Then

        ElseIf TypeOf (cnt) Is TreeView Then
        ElseIf TypeOf (cnt) Is ComboBox Then

            Exit Sub

        ElseIf TypeOf cnt Is RadioButton Then

            With CType(cnt, RadioButton)

                .text = psm_Translate(.Text)

            End With

            Exit Sub

        ElseIf TypeOf cnt Is MenuItem Then

        End If



    End Sub

End Module
