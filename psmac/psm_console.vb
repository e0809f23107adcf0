' Registers AutoCAD commands through CommandMethod, and each one forwards to a shared COMM_
' routine with fixed arguments, so the command name alone picks the mode. Several commands wrap
' the call in a Do…Loop While and repeat it as long as the routine returns True. This lets the
' user add objects one after another until the routine reports that it should stop. The class
' keeps no state of its own, and anything shared lives in the imported global modules such as
' psm_Vars.
Imports milania
Imports obmevel.psm_knl.psm_Kernel
Imports obmevel.psm_knl.psm_Global
Imports obmevel.psm_knl.psm_User
Imports obmevel.psm_dc.db_Var_DC
Imports Autodesk.AutoCAD.Geometry, Point3d = Autodesk.AutoCAD.Geometry.Point3d
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.Runtime
Imports obmevel.psm_atm.psm_atm_bas.atm_bas
Imports obmevel.dbmgd
Imports psm_ac.psm_Cmd.psm_commads
Imports psm_Vars = obmevel.psm_knl.psm_Global.psm_Vars
Public Class psm_console
    <CommandMethod("PSM_TRGS_COLOR")>
    Public Sub COM_TEST_SET_COLOR()
        ' Every name held by the server loader is passed, together with a fresh piket and the
        ' element type, to the load routine on the console object.
        Dim S() As String = psm_acad_Global.SRV_LDR.Names.ToArray
        Dim C As New obmevel.psm_knl.psm_Kernel.piket
        Dim adc As New milania.acad_cmd_console
        adc.PSM_LOAD_TRGS_FROM_SERVER(S, obmevel.psm_knl.psm_Global.povType_.povType_ELM, C)

    End Sub

    <CommandMethod("PSM_CONSOLE_LOAD_DATA")>
    Public Sub PSM_CONSOLE_RELOAD_ALL()

        ' Errors from the reload are reported to the user in a message box.
        Try

            ' Both flags are passed as False. Any exception from the reload is shown in the
            ' message box below instead of propagating out of the command.
            Call COMM_RELOAD_ALL_DATA(False, False)
        Catch ex As Exception
            System.Windows.Forms.MessageBox.Show(ex.Message)
        End Try

    End Sub
    <CommandMethod("PSM_CONSOLE_TRS_NEW")>
    Public Sub PSM_CONSOLE_TRASSA_NEW()


        Dim str As String = ""
        Do
            ' str is cleared before each pass, so every call starts with an empty string even if
            ' the routine filled it last time. The loop repeats while the routine returns True.
            str = ""
        Loop While COMM_ADD_TRASSES_AXE(False, Nothing, "", str, False)

    End Sub
    <CommandMethod("PSM_CONSOLE_TREANG_BLK_ADD_BY_TRASSES")>
    Public Sub PSM_CONSOLE_TRG_MAKE_TRSS()

        Call COMM_MAKE_TRG_DELONE(False, True, False, False, Nothing, Nothing, "0")

    End Sub
    <CommandMethod("PSM_CONSOLE_PIKET_EDIT_01")>
    Public Sub PSM_CONSOLE_OTMETKA_EDIT_01()

        ' This command differs from PSM_CONSOLE_PIKET_EDIT_02 only in the second flag, which is
        ' False here and True there.
        Call COMM_SET_OTMETKA_H(False, False)

    End Sub
    <CommandMethod("PSM_CONSOLE_PIKET_EDIT_02")>
    Public Sub PSM_CONSOLE_OTMETKA_EDIT_02()

        Call COMM_SET_OTMETKA_H(False, True)

    End Sub
    <CommandMethod("PSM_CONSOLE_PIKET_NEW")>
    Public Sub PSM_CONSOLE_OTMETKA_NEW()

        Dim tmpP As piket

        Do
            ' tmpP is cleared on each pass so no earlier point carries over. The loop ends only
            ' when picking a point fails.
            tmpP = Nothing

            If Not COMM_PIKET_SET_POINT2D_TO_PIKET("Укажите точку размещения отметки", tmpP) Then
                Exit Do
            End If
            ' The marker is created before the message box and deleted after it, so it stays
            ' visible only while the box is open.
            Call COMM_CREATE_POINT_MARKER(tmpP)
            System.Windows.Forms.MessageBox.Show("Требуется разработка новой формы WPF")
            Call COMM_DELETE_POINT_MARKER()
        Loop


    End Sub
    <CommandMethod("PSM_CONSOLE_PIKETS_BLK")>
    Public Sub PSM_CONSOLE_OTMETKA_NEWS()

        ' The empty loop body just repeats the call while it returns True. The first argument is 1
        ' here and 2 in PSM_CONSOLE_PIKETS_AND_TRG_BLK, and the second flag is True only in
        ' PSM_CONSOLE_PIKETS_RED.
        Do
        Loop While COMM_ADD_PIKETS(1, False)


    End Sub
    <CommandMethod("PSM_CONSOLE_PIKETS_AND_TRG_BLK")>
    Public Sub PSM_CONSOLE_OTMETKA_AND_TRG_NEW()

        Do
        Loop While COMM_ADD_PIKETS(2, False)

    End Sub
    <CommandMethod("PSM_CONSOLE_PIKETS_RED")>
    Public Sub PSM_CONSOLE_OTMETKA_NEW_RED()

        Do
        Loop While COMM_ADD_PIKETS(1, True)


    End Sub

    <CommandMethod("PSM_CONSOLE_TRG_NEW")>
    Public Sub PSM_CONSOLE_TREANG_NEW()
        Dim des As Boolean = False
        ' The global flag is cleared before the loop. des stays False for every call, and indexing
        ' of all objects runs once, after the loop ends.
        psm_Vars.DefinTypeZem = False
        Do
        Loop While COMM_ADD_TREANG_OLD(des)
        Call INDEX_ADD_ALL_OBJECTS(False)
    End Sub

    <CommandMethod("PSM_CONSOLE_COMMS_NEW_KABEL")>
    Public Sub PSM_CONSOLE_COMMS_KABEL()

        ' Only this command passes 1. PSM_CONSOLE_COMMS_NEW_TELEPH, _PIPE, _TELEPH_PIKET and
        ' _KANAL all pass 4, and PSM_CONSOLE_COMMS_NEW_ANY passes 5.
        Call COMM_ADD_EXIST(1)
    End Sub

    <CommandMethod("PSM_CONSOLE_COMMS_NEW_TELEPH")>
    Public Sub PSM_CONSOLE_COMMS_TELEPH()

        Call COMM_ADD_EXIST(4)
    End Sub

    <CommandMethod("PSM_CONSOLE_COMMS_NEW_PIPE")>
    Public Sub PSM_CONSOLE_COMMS_TRUBA()

        Call COMM_ADD_EXIST(4)
    End Sub

    <CommandMethod("PSM_CONSOLE_COMMS_NEW_TELEPH_PIKET")>
    Public Sub PSM_CONSOLE_COMMS_TLEPHO_OTM()

        Call COMM_ADD_EXIST(4)
    End Sub

    <CommandMethod("PSM_CONSOLE_COMMS_NEW_KANAL")>
    Public Sub PSM_CONSOLE_COMMS_KANAL()

        Call COMM_ADD_EXIST(4)
    End Sub


    <CommandMethod("PSM_CONSOLE_COMMS_NEW_ANY")>
    Public Sub PSM_CONSOLE_COMMS_ANY()

        Call COMM_ADD_EXIST(5)
    End Sub
End Class
