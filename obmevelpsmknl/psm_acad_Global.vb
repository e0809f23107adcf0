' Holds process-wide handles to classes loaded by name from a companion library, plus paths of
' further libraries in the application work folder. The fields initialize in declaration order
' when the module is first used, so File_psm_ac_dll must be set before the Load_Class calls, and
' SRV_LDR depends on ObjAcCmd above it.
Imports obmevel.psm_knl.fExternal
Imports obmevel.psm_knl.psm_Kernel
Public Module psm_acad_Global
    Public Fmain_ As Object
    'Интерфейс модули программ
    Public File_psm_ac_dll As String = psm_function_system.get_psm_ac_Name("ac")
    ''' <summary>
    ''' Each handle is typed Object, so its members are called late-bound, and a missing member
    ''' fails only when it is called.
    ''' </summary>
    Public ObjAcCmdPanel As Object = psm_External_function.Load_Class(File_psm_ac_dll, "psm_ac.PanelCommands.Commander")
    Public ObjAcCmd_Panel_POS As Object = psm_External_function.Load_Class(File_psm_ac_dll, "psm_ac.Panel_POS_Commands.acad_pos_commands")
    Public ObjAcfNet As Object = psm_External_function.Load_Class(File_psm_ac_dll, "psm_ac.acad_function_net")
    Public ObjAcfPPU As Object = psm_External_function.Load_Class(File_psm_ac_dll, "psm_ac.acad_ppu_function")
    Public ObjAcCmd As Object = psm_External_function.Load_Class(File_psm_ac_dll, "psm_ac.psm_Cmd.psm_commads")
    Public ObjExec As Object = psm_External_function.Load_Class(File_psm_ac_dll, "psm_ac.acad_function_outprofil")
    Public File_intf As String = sys_GetAppPathWork(False) & "\psm_intf.dll"
    Public File_act As String = sys_GetAppPathWork(False) & "\syderia.dll"
    Public SRV_LDR As Object = ObjAcCmd.CreateLoaders
    ''' <summary>The multileaders selected for editing (a host selection set).</summary>
    Public SELECT_ML As Object
    ''' <summary>The kernel functions for callers that need an instance.</summary>
    Public FUNC As New psm_function_system
End Module
