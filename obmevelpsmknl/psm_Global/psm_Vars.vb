Imports obmevel.psm_knl.psm_Kernel
Imports obmevel.psm_knl.Sec_Clsses
Imports obmevel.psm_knl.psm_uni_Sec

Namespace psm_Global
    ''' <summary>
    ''' The program's shared state: the active route and section, the loaded collections, the
    ''' spatial index of the plan, the buffers of the editor and the settings.
    ''' </summary>
    Public Module psm_Vars

#Region "Routes and networks"
        ''' <summary>
        ''' Starts at -1, which matches no position in a list, until a route is made active.
        ''' </summary>
        Public ActiveTrassa As Trassa
        Public ActiveTrassaIndex As Integer = -1
        ''' <summary>Project routes.</summary>
        Public PrTrasses As New Trasses
        ''' <summary>Routes of the neighbouring plans.</summary>
        Public SvTrasses As New Trasses
        Public PrComms As New Communics
        Public SvComms As New Communics
        Public ExComms As New Communics
        Public ActiveExComm As Communic
        Public LastEditComm As Communic
        Public trbEdit As Communic
        Public COPY_TRS As Trassa
        Public PrevPiketTrassa As Trassa
        Public CurrPrTrsColor As Integer
        Public Fl_Remote_Trassa As Boolean
        Public OLD_VAL_PUB_UPD As String
        ''' <summary>
        ''' One Trsinfo per route axis handle, holding the heights read from that route's 3D
        ''' polyline.
        ''' </summary>
        Public TRS_INFO As New List(Of Trsinfo)
        ''' <summary>
        ''' Filled with BufferTrassa entries, each matched back to its route by the axis handle Hdl.
        ''' </summary>
        Public Buf_data_trasses As New List(Of BufferTrassa)
        Public izSpec_TroynikOtvPPU As New List(Of Troinik_otvetvlenie)
        Public CurrPOS_uch As psm_pos_classes.POS_UCHASTOK
        Public Del_List_type As New List(Of String)

        ''' <summary>
        ''' The pipe data of one route kept while the route is reloaded from the drawing; Hdl is
        ''' the handle of the route's axis.
        ''' </summary>
        <Serializable()>
        Public Class BufferTrassa
            Public Hdl As String
            Public Trubs As New List(Of String)
        End Class

        ''' <summary>Network types that have wells.</summary>
        Public Function GetListTypeNetWork_used_colodec() As String()
            ' A new array is built on every call, so a caller may change the one it gets without
            ' affecting later callers. Network types are found here only by an exact match with
            ' one of these seven names.
            Return {"Водопровод", "Бытовая канализация", "Напорная канализация", "Дождевая канализация",
                    "Дренаж", "Телефонная канализация", "Кабельная канализация"}
        End Function
#End Region

#Region "Pipe editor buffers"
        ''' <summary>
        ''' Three copy slots for the pipe editor. Each slot has a text and an index; the indexes
        ''' start at -1, which matches no grid row.
        ''' </summary>
        Public Buf_Communic1 As String
        Public Buf_Communic2 As String
        Public Buf_Communic3 As String
        Public Buf_Communic1_Index As Integer = -1
        Public Buf_Communic2_Index As Integer = -1
        Public Buf_Communic3_Index As Integer = -1
        Public Buf_Communic_As_moveLeft As Boolean
        Public Buf_Communic_As_moveRight As Boolean
        Public Buf_Communic_As_move_LR As Boolean
        ''' <summary>
        ''' The slopes of the left, right and master segments as they were before a buffered move.
        ''' </summary>
        Public Buf_Communic_old_Uklon_LF As Double
        Public Buf_Communic_old_Uklon_RT As Double
        Public Buf_Communic_old_Uklon_master As Double
        Public Trub_copySec As psm_Universal_Sec
        ''' <summary>
        ''' Starts at -1, below any real diameter, so it can be told apart from a diameter that was
        ''' copied.
        ''' </summary>
        Public Trub_copyDia As Double = -1
        Public Trub_copyMat As String
        Public Trub_copySw As Double
        Public Trub_copyTP As String
        Public FixatorSize As String
        Public FixatorAutoCalc As String
        ''' <summary>
        ''' Starts at -1, which is neither of the two point levels it can otherwise hold.
        ''' </summary>
        Public LastFixedValPiketH1orH1 As Integer = -1
        ''' <summary>Undo snapshots of the routes, one stack of XML texts per route.</summary>
        Public PrEditHistoryTrubs As New List(Of Stack)
        ''' <summary>Redo snapshots, one stack per route.</summary>
        Public PrEditRedoHistory As New List(Of Stack)
        Public Fmain As Object
        Public callSelectSecForTruba As Boolean
        Public Fl_SetSec As Boolean

        ''' <summary>
        ''' The grid shows a diameter as "Dia_project:sw[:presentation]"; this returns the
        ''' presentation part, or "" when the text has none.
        ''' </summary>
        Public Function SetPresentationDia(ByVal value As String) As String
            ' A missing text gives "" here, so callers never have to deal with Nothing.
            If value Is Nothing Then Return ""
            ' Example: "219:6:Ø219x6" splits into three parts and returns "Ø219x6". "219:6" has
            ' only two parts and returns "". Only the third field is returned, so anything after a
            ' further colon is dropped.
            Dim spl() As String = value.Split(":"c)
            If spl.Length > 2 Then Return spl(2).Trim
            Return ""
        End Function
#End Region

#Region "Sections and libraries"
        Public psm_lib As Libs
        Public psm_lib_remote As Libs
        ''' <summary>
        ''' -1 until a section of the library is chosen.
        ''' </summary>
        Public ActiveSecIndex As Integer = -1
        Public uActiveSec As psm_Universal_Sec
        Public Libs_Shaps As New Shaps
        Public ActiveShapIndex As Integer = -1
        Public oSHT As osnStamps
        Public GlobalDB_ As psm_db
        Public ActiveDBGlobalCatalog As psm_dbCatalog
        ''' <summary>Well catalogues by network: 0 water, 1 storm sewer and drainage, 2 household sewer.</summary>
        Public cat_cols As New List(Of ColodCatalog)(New ColodCatalog(2) {})
        Public db_Colodec_catalogTEL As ColodCatalog
        Public db_Colodec_catalogKKN As ColodCatalog
        Public trb_Maters As New List(Of String)
        Public psm_Base_Dicts As psmDictonaries
        Public CAT_CURR As String = ""
        Public ActiveSelType As String = ""
        ''' <summary>Pipe diameter table "diameter:W:K" read by Q_definition.</summary>
        Public DWK As String() = {}
        ''' <summary>The nine values of the GNB section window of syderia.</summary>
        Public GnbDataSec As New List(Of String)
        Public PrMng As psm_Manager.psm_Projects_Manager
#End Region

#Region "Points, surfaces and the spatial index of the plan"
        Public mggtPiketsAll As New arrPikets
        Public pridefenPiketsAll As New arrPikets
        Public RedPiketsAll As New arrPikets
        Public vPrPikets As arrPikets
        Public Treangles As New arrPikets
        Public RedTreangles As New arrPikets
        Public INJ_Treangles As New arrPikets
        Public GEO_Treangles_ As New arrPikets
        Public GeologyPikes As New arrPikets
        Public Dorogs As New arrPikets
        Public Source_Piket_Vectors As New arrPikets
        Public Source_PiketHVal_Black As New arrPikets
        Public Source_PiketHVal_Red As New arrPikets
        Public Pos_pokr As New arrPikets
        Public Poverhs As New ObjPoverhs
        Public LastEditPov As ObjPoverh
        Public BlkGrany As Object
        Public RedGrany As Object
        ''' <summary>
        ''' Starts as an empty array rather than Nothing, so loops over it work before any surfaces
        ''' are listed.
        ''' </summary>
        Public arrPOV As String() = {}
        ''' <summary>Cells of the plan index; cell (i, j) starts at indexRange + (i, j) * SizeLocal.</summary>
        Public LocalRange(,) As LocalRect
        ''' <summary>Index of the lower left cell of the plan.</summary>
        Public indexRange As piket
        ''' <summary>Extent of the plan in cells.</summary>
        Public SizeRange As piket
        ''' <summary>Side of one cell of the plan index.</summary>
        Public SizeLocal As Double = 50
        Public DrawAllTrg As Boolean
        Public DefinTypeZem As Boolean
        Public flFisrstOperationWithAddTrg As Boolean
        ''' <summary>
        ''' The last 3D point taken. It stays Nothing until one is set.
        ''' </summary>
        Public Lastpik3d As piket
        Public P_PATH_OTM As Object
        Public GetInfo As New List(Of prim_info)
        Public Info_Objects As New List(Of Object)
        Public GetMLinesNorm As New List(Of String)
        Public GetMLinesUP As New List(Of String)
        Public CurrTypeObjLoad As String = ""
        Public prog_load As psm_function_system.psm_Service_Progress
        Public SelectionFace As Object
        Public ForRed As Boolean
#End Region

#Region "Drawing"
        ''' <summary>
        ''' One pen shared by everyone who uses it. A caller that disposes it breaks every later
        ''' user.
        ''' </summary>
        Public global_BlackPen As New Pen(Color.Black, 1)
        Public ProjectWithPen As Single = 2
        Public PR_EXIST_COLOR As Color = Color.Gray
        Public PR_EXIST_COLOR_LIGHT_PESOK As Color = Color.Khaki
        Public PIC_INDICATE_COLOR As Color = Color.Magenta
        Public PIC_INDICATE_COPY_COLOR As Color = Color.Cyan
        Public PIC_INDICATE_NOT_MATER As Color = Color.OrangeRed
        Public INDICATE_COLOR_VINOSKA As Integer = 16
        ''' <summary>
        ''' Alpha 90 of 255 makes this brown fill see-through, so the profile lines under it stay
        ''' visible.
        ''' </summary>
        Public BrhZal As Brush = New SolidBrush(Color.FromArgb(90, Color.SaddleBrown))
        ''' <summary>
        ''' Alpha 120 of 255 gives a half-transparent red that still shows what lies beneath it.
        ''' </summary>
        Public BrhSignal As Brush = New SolidBrush(Color.FromArgb(120, Color.Red))
        Public BRUSH_PLAN As Brush
        Public DEFAULT_FONT_NAME As String = "Arial"
        ''' <summary>
        ''' Running totals of pens created, deleted, failed to delete and delete calls. Nothing in
        ''' the drawing depends on them.
        ''' </summary>
        Public CreatePensCount As Integer
        Public DeletePensCount As Integer
        Public ErrDeletePensCount As Integer
        Public CallDeletePensCount As Integer
        Public ExCommMarker1 As Object
        Public ExCommMarker2 As Object
        Public ExCommMarkerShow As Boolean = True
        Public AsCloneAcadEntity As Boolean
        Public prof_Format As String = "A3"
        Public prof_UserFormat As New piket(841, 297)
        Public prof_AutoFormatWithList As Boolean
        ''' <summary>
        ''' Stays (0, 0) until a sheet format is worked out.
        ''' </summary>
        Public ResFormatka As New piket(0, 0)
        Public oformlenie_Ramka_Out As Boolean = True
        Public Profil_Multy_Out As Boolean
        Public OutLastLen As Double
        Public NOT_PLOT_LAYERS As String() = {"Defpoints"}
        Public RegionColors As New List(Of RegionColor)

        ''' <summary>Format of project heights.</summary>
        Public Function F_PIK_PR() As String
            ' The format is read from the settings on every call, so a change to the settings
            ' takes effect at once. If the settings are not loaded, or format_otmetka is empty,
            ' "0.00" is used.
            Return FormatFromSetting(If(psmSettings Is Nothing, Nothing, psmSettings.format_otmetka), "0.00")
        End Function
        ''' <summary>Format of slopes.</summary>
        Public Function F_UKL() As String
            ' Same rule as F_PIK_PR, with slopes falling back to three decimals ("0.000").
            Return FormatFromSetting(If(psmSettings Is Nothing, Nothing, psmSettings.format_uklon), "0.000")
        End Function
        ''' <summary>
        ''' Nothing and "" are treated alike: both give the default.
        ''' </summary>
        Private Function FormatFromSetting(ByVal v As String, ByVal def As String) As String
            If String.IsNullOrEmpty(v) Then Return def
            Return v
        End Function
        ''' <summary>Name of a point that marks the critical place of a route rather than a vertex.</summary>
        Public Function CRIT_NAME() As String
            ' A function rather than a constant, so every call returns the same fixed text.
            Return "КТ"
        End Function
#End Region

#Region "Work state"
        Public MsgStart As Boolean
        Public INIT_LOAD As Boolean
        Public WAIT_CALC_PROFIL As Boolean
        Public WiteProces As Boolean
        Public CURR_PLAN_ZAKAZ As String = ""
        Public PLAN_NAME As String = ""
        Public OldDocName As String = ""
        Public FL_RELOD_DATA As Boolean = True
        Public AutoSaveTicMinute As Integer
        Public LangIndex As Integer = 1
        Public uStat As userStat.UserStatistic
        Public PlanDoc As Object
        Public __WorkDoc As Object
        Public IsSelPiks_ As Boolean
        Public IsSelPiks_RED As Boolean
        Public IsSelBAtt As Boolean
        Public IsSelList As Boolean
        Public IsSelDorg As Boolean
        Public IsSelBlok_ As Boolean
        Public IsSelBlok_red As Boolean
        Public IsSelcadT As Boolean
        Public IsSelectPSL As Boolean
        Public SSelectS As String = ""
        Public TestQ1 As String = ""
        Public TestQ2 As String = ""

        ''' <summary>Full name of the drawing the program works on, or "" without one.</summary>
        Public Function __GetFullNameActiveDocument() As String
            ' __WorkDoc is late bound. Any failure, such as no document, a closed document or an
            ' object without Name, is caught and gives "".
            Try
                Return CStr(__WorkDoc.Name)
            Catch ex As Exception
                Return ""
            End Try
        End Function
        ''' <summary>Name of the drawing without folder and extension.</summary>
        Public Function __GetOnlyNameActiveDocument() As String
            ' Relies on __GetFullNameActiveDocument returning "" when there is no document.
            Dim fn As String = __GetFullNameActiveDocument()
            If fn = "" Then Return ""
            ' Example: "C:\plans\road.dwg" becomes "C:/plans/road.dwg" and then "road".
            Return Path.GetFileNameWithoutExtension(fn.Replace("\", "/"))
        End Function
#End Region

#Region "Settings"
        Public psmSettings As Settings
        Public psmSettingsLocal As New List(Of SettingsLocal)
        Public psmSettingsUsers As New List(Of Settings)

        ''' <summary>Left edge of the main window from WinPos "left:top:width:height".</summary>
        Public Function GetLeftSetting() As Integer
            ' Example: a WinPos of "120:80:1024:768" gives 120. Missing settings, a missing
            ' WinPos, or a first field that is not an integer all fall back to 50.
            Try
                Return CInt(psmSettings.WinPos.Split(":"c)(0))
            Catch ex As Exception
                Return 50
            End Try
        End Function
#End Region

#Region "Licence and version"
        Public SRV_OTV As String = ""
        Public SRV_STATUS As String = ""
        Public OLD_OTVET As String = ""
        ''' <summary>
        ''' Date.MinValue is earlier than any real moment, so it always compares as already past.
        ''' </summary>
        Public NEXT_QUERY As Date = Date.MinValue
        Public USER_OPEN_ID As String = ""
        Public USER_PSW As String = ""
        ''' <summary>
        ''' A .NET custom numeric format string: 7 is written as "0007", and numbers with more than
        ''' four digits are written in full.
        ''' </summary>
        Public OrgID_FORMAT As String = "0000"
        Public End_Ver As Integer
        Public Date_Present_01 As String = ""

        ''' <summary>
        ''' Each of these six checks compares the normalised licence mode with a different fixed
        ''' word, so at most one of them can return True.
        ''' </summary>
        Public Function SERVER_VER() As Boolean
            Return LicMode() = "SERVER"
        End Function
        Public Function SERVER_CLOUDE() As Boolean
            Return LicMode() = "CLOUDE"
        End Function
        Public Function SERVER_LIC_35() As Boolean
            Return LicMode() = "SERVER_35"
        End Function
        Public Function STAB_VER() As Boolean
            Return LicMode() = "STAB"
        End Function
        Public Function LOCAL_SRV() As Boolean
            Return LicMode() = "LOCAL_SRV"
        End Function
        Public Function OPEN_KEY_VER() As Boolean
            Return LicMode() = "OPEN_KEY"
        End Function
        ''' <summary>
        ''' This has a side effect: it loads the global settings on first use, so the first licence
        ''' check may also trigger a settings load.
        ''' </summary>
        Private Function LicMode() As String
            If psmSettings Is Nothing Then psmSettings = psm_function_system.sys_Load_Settings()
            ' Without a LicMode setting this returns "", and all six mode checks return False.
            If psmSettings.LicMode Is Nothing Then Return ""
            ' Trimming and upper-casing let " server " still match "SERVER".
            Return psmSettings.LicMode.Trim.ToUpper
        End Function

        ''' <summary>Release date: the date the kernel was built.</summary>
        Public Function DATE_REL() As String
            Try
                ' Uses the write time of the kernel assembly file, written as day.month.year. A
                ' failure to read it, such as an empty Location, gives "".
                Return File.GetLastWriteTime(Reflection.Assembly.GetExecutingAssembly.Location).ToString("dd.MM.yyyy")
            Catch ex As Exception
                Return ""
            End Try
        End Function

        ''' <summary>Name of the organisation with the given code, from SETTINGS\psm_org.txt ("code:name" lines).</summary>
        Public Function getUserOrgNameByID(ByVal ID As Integer) As String
            Try
                ' The file is read again on every call, in code page 1251, so edits to it take
                ' effect without a restart.
                Dim fn As String = psm_function_system.sys_GetAppPathWork(True) & "\SETTINGS\psm_org.txt"
                For Each line As String In File.ReadAllLines(fn, Text.Encoding.GetEncoding(1251))
                    Dim ss() As String = line.Split(":"c)
                    ' The first line whose trimmed code equals the ID wins. Example: "12: Design
                    ' office" gives "Design office" for ID 12. "012" does not match 12, because
                    ' the text is compared and not the number. Only the second field is returned,
                    ' so text after a further colon is dropped.
                    If ss.Length > 1 AndAlso ss(0).Trim = ID.ToString Then Return ss(1).Trim
                Next
            Catch ex As Exception
            End Try
            ' Also reached when the file is missing or cannot be read, because the empty Catch
            ' swallows the error.
            Return ""
        End Function

        ''' <summary>Text kept in the hash file, or "" when there is none.</summary>
        Public Function ReadHash(ByVal FileName As String) As String
            Try
                ' A missing file and a read error both give "", so callers cannot tell them apart
                ' from an empty file.
                If Not File.Exists(FileName) Then Return ""
                ' The text is trimmed, so line breaks or spaces around the stored value are not
                ' part of the result.
                Return File.ReadAllText(FileName, Text.Encoding.GetEncoding(1251)).Trim
            Catch ex As Exception
                Return ""
            End Try
        End Function
#End Region

    End Module
End Namespace
