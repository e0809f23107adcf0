' Provides the property-grid editor that opens a modal dialog chosen by the name of the property
' being edited. Most dialogs are loaded by type name through Load_Class and work on global state
' in psm_Vars rather than on the passed value. Only the GTU branch edits and returns a value, and
' the GNB_SecData branch copies dialog results from a global array into the active route.
Imports System.ComponentModel
Imports System.Drawing.Design
Imports obmevel.psm_knl.psm_uni_Sec
Imports System.Windows.Forms

Namespace sys_prFilter
    Public Class myClassEditor
        Inherits UITypeEditor


        '' Indicates whether the UITypeEditor provides a form-based (modal) dialog,
        '' drop down dialog, or no GUI dialog box.
        Public Overloads Overrides Function GetEditStyle(ByVal context As ITypeDescriptorContext) As UITypeEditorEditStyle
            ' Modal gives the grid an ellipsis button whose click calls EditValue.
            Return UITypeEditorEditStyle.Modal
        End Function 'GetEditStyle


        '' Displays the UI used to edit the given object.
        Public Overloads Overrides Function EditValue(ByVal context As ITypeDescriptorContext, ByVal provider As System.IServiceProvider, ByVal value As Object) As Object
            ' Every branch except GTU ends at the final Return Nothing.
            Select Case context.PropertyDescriptor.Name
                Case "SettingsNet"
                    Dim fr = fExternal.psm_External_function.Load_Class(File_intf, "obmevel.FrmServFolders")
                    fr.ShowDialog()
                    fr = Nothing
                Case "GNB_SecData"
                    EditGnbSecData()
                Case "GTU"
                    Dim fr = fExternal.psm_External_function.Load_Class(File_intf, "obmevel.FrmEditMtext")
                    ' If the active section is Nothing, a placeholder string is returned instead
                    ' of opening the editor.
                    Dim SEC = psm_Global.psm_Vars.psm_lib.Secs(psm_Global.psm_Vars.ActiveSecIndex)
                    If SEC Is Nothing Then
                        Return "нет значения"
                    End If
                    With psm_Global.psm_Vars.psm_lib.Secs(psm_Global.psm_Vars.ActiveSecIndex)
                        ' GTU keeps line breaks as "@"; for example "a@b" is shown as two lines
                        ' and turned back into "a@b" on save.
                        fr.MT.Text = .GTU.ToString.Replace("@", vbCrLf)
                        fr.ShowDialog()
                        Dim Result As String = fr.MT.Text
                        Result = Result.Replace(vbCrLf, "@")
                        If fr.isOK Then
                            .GTU = Result
                        End If
                    End With
                    ' After OK, the change is saved and the section is reassigned to the grid so
                    ' it shows the new GTU.
                    If fr.isOK Then
                        psm_Global.psm_Vars.psm_lib.SaveLocalDisk()
                        If Fmain_ IsNot Nothing Then
                            Fmain_.PropObj.SelectedObject = psm_Global.psm_Vars.psm_lib.Secs(psm_Global.psm_Vars.ActiveSecIndex)
                        End If

                    End If
                    ' On cancel the original value goes back unchanged; on OK the converted text
                    ' from the form is returned.
                    If Not fr.isOK Then Return value
                    Dim Result1 As String = fr.MT.Text
                    Result1 = Result1.Replace(vbCrLf, "@")
                    Return Result1
                Case "ExDiams"

                    ' ExDiams opens no dialog.
                    Return Nothing

                Case "gnbDatas"
                    Dim fr = fExternal.psm_External_function.Load_Class(File_intf, "obmevel.Frm_GNB_Data")
                    fr.ShowDialog()
                    fr = Nothing
                Case Else
                    ' IsSelcadT is checked before IsSelectPSL, so when both are set only
                    ' FrmFilterClass opens; FrmList is the fallback.
                    If psm_Global.psm_Vars.IsSelcadT Then
                        Dim fr = fExternal.psm_External_function.Load_Class(File_intf, "obmevel.FrmFilterClass")
                        fr.ShowDialog()
                        fr = Nothing
                    ElseIf psm_Global.psm_Vars.IsSelectPSL Then
                        Dim fr = fExternal.psm_External_function.Load_Class(File_intf, "obmevel.FrmPiksTS")
                        fr.ShowDialog()
                        fr = Nothing
                    Else
                        Dim fr = fExternal.psm_External_function.Load_Class(File_intf, "obmevel.FrmList")
                        ' Selection flags are copied into the list form before it is shown, since
                        ' it decides its mode from them.
                        fr.forPikets_ = obmevel.psm_knl.psm_Global.psm_Vars.IsSelPiks_
                        fr.forPikets_RED = obmevel.psm_knl.psm_Global.psm_Vars.IsSelPiks_RED
                        fr.forbAtts = obmevel.psm_knl.psm_Global.psm_Vars.IsSelBAtt
                        fr.forComms = obmevel.psm_knl.psm_Global.psm_Vars.IsSelList
                        fr.forDorog = obmevel.psm_knl.psm_Global.psm_Vars.IsSelDorg
                        fr.forblockName_ = obmevel.psm_knl.psm_Global.psm_Vars.IsSelBlok_
                        fr.forblockName_red = obmevel.psm_knl.psm_Global.psm_Vars.IsSelBlok_red
                        fr.ShowDialog()
                        fr = Nothing
                    End If
            End Select

            Return Nothing
        End Function

        ''' <summary>
        ''' Opens the GNB section window of syderia.dll. It names WPF types, so it stays in a method of
        ''' its own: where WPF is missing only this editor fails and the others still open.
        ''' </summary>
        Private Sub EditGnbSecData()
            Dim fr = fExternal.psm_External_function.Load_Class(File_act, "syderia.FrmSec")
            ' The cast requires the loaded form to be a WPF Window; the interop call lets it
            ' receive keyboard input when opened from Windows Forms.
            System.Windows.Forms.Integration.ElementHost.EnableModelessKeyboardInterop(CType(fr, System.Windows.Window))
            Dim assAll As New List(Of String)
            ' One material list is filled and passed as both arguments.
            Call psm_User.functions.LOAD_MATERIAL(assAll, False)
            fr.initData(assAll, assAll)
            fr.ShowDialog()
            ' Results are read from the global GnbDataSec after the dialog closes, so the dialog
            ' must have filled it.
            Dim gnbDatas = psm_Global.psm_Vars.GnbDataSec
            With psm_Global.psm_Vars.ActiveTrassa
                ' A failure at any index from 0 to 6, other than 2, stops the later assignments
                ' and sets gnbFutMater to ""; fields already set keep their values.
                Try
                    .gnbtCount = gnbDatas(0)
                    .GNB_DPackTrb = gnbDatas(1)
                    ' A failure at index 2 alone sets GNB_DFut to 0 and lets the rest continue.
                    Try
                        .GNB_DFut = gnbDatas(2)
                    Catch ex As Exception
                        .GNB_DFut = 0
                    End Try
                    .gnbGlobalDia = gnbDatas(3)
                    .gnbTrbMater = gnbDatas(4)
                    .gnbOneTrbDia = gnbDatas(5)
                    .gnbFutMater = gnbDatas(6)
                Catch ex As Exception
                    .gnbFutMater = ""
                End Try
                ' Indices 7 and 8 are guarded separately, so they are set, or default to "0", even
                ' when the earlier block failed.
                Try
                    .gnbStenkaTrb = gnbDatas(7)
                Catch ex As Exception
                    .gnbStenkaTrb = "0"
                End Try
                Try
                    .gnbStenkaFutl = gnbDatas(8)
                Catch ex As Exception
                    .gnbStenkaFutl = "0"
                End Try
                Call .SaveLocal_MainData()
            End With
        End Sub
    End Class
End Namespace
