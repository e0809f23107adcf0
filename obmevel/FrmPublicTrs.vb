' Implements a form that collects an order and an author for publishing the active route solution
' to a server. Each input handler only updates the local fields and enables Timer1. The timer tick
' then does the shared work: it syncs the order into ActiveTrassa, sets the Send button through
' SetOK, recomputes the publication file name and rebuilds the summary text. The constructor seeds
' the author from the default and the profile, and Load prefills the order when a plan order is
' already current.
Imports obmevel.psm_knl
Imports obmevel.psm_knl.psm_acad_Global
Imports obmevel.psm_knl.psm_Global.psm_Vars

Public Class FrmPublicTrs

    ''' <summary>
    ''' Suffix that the summary appends to lines accepted by finalOK and to lines that are always
    ''' shown as passing.
    ''' </summary>
    Private Const DEF_OK As String = " - OK!"

    ''' <summary>
    ''' Target file name, recomputed on Load and on every timer tick from the order and the document
    ''' name, then handed to the server call.
    ''' </summary>
    Private PUB_FILE_NAME As String
    ''' <summary>
    ''' Current order text, taken from ZakNew in input mode or from ZakList in select mode.
    ''' </summary>
    Private LOCAL_ZAK As String
    Private LOCAL_AUTOR As String

    ''' <summary>
    ''' Author text captured before the profile override. SetOK requires LOCAL_AUTOR to differ from
    ''' it, so an author left at the default blocks sending.
    ''' </summary>
    Private DEF_USER As String

    Private Sub FrmPublicTrs_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

        Try

            ' Only with an order already current: the info block is locked, input mode is chosen
            ' and the order is shown in ZakNew.
            If CURR_PLAN_ZAKAZ <> "" Then
                'Заказ уже выбран
                'Инициалищируем блок ввода
                Infomain.Enabled = False
                ModeInput.Checked = True
                ZakNew.Text = CURR_PLAN_ZAKAZ
                ZakList.Visible = False
                ZakNew.Visible = True

                'Имя файла публикации 
                Dim DName As String = __WorkDoc.Name

                'Заказ уже выбран
                'Определяем имя будующего файла публикации
                PUB_FILE_NAME = ActiveTrassa.SetPublicFile(CURR_PLAN_ZAKAZ, DName)
            End If

        Catch ex As Exception

        End Try

    End Sub

    Public Sub New()

        ' Этот вызов является обязательным для конструктора форм Windows Form.
        InitializeComponent()

        ' Send stays disabled until a timer tick runs SetOK.
        bSend.Enabled = False

        Dim UserName As String = ObjAcfNet.acadnet_plan_getDefautAutor()

        If UserName <> "" Then txtUser.Text = UserName

        'Текущее имя автора
        DEF_USER = txtUser.Text

        'Устанавливаем автора из профиля
        If psmSettings.PROJ_USER <> "" Then
            ' The profile author overrides the default, for example default "X" and profile "Y"
            ' give DEF_USER "X" and LOCAL_AUTOR "Y", which passes the author check.
            txtUser.Text = psmSettings.PROJ_USER
            LOCAL_AUTOR = txtUser.Text
        End If

        'Устанавливаем шрифт заголовка при инициализации
        txtUser.Font = ZakNew.Font
        txtUser.ForeColor = Color.Black

    End Sub

    Private Sub Button2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles bCancel.Click
        Me.Close()
    End Sub

    Private Sub ZakInput_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ModeInput.CheckedChanged

        ZakNew.Visible = True
        ZakList.Visible = False

        ' Guards against changes made while the form is hidden, so they don't start the timer.
        If Not Visible Then Exit Sub

        If ModeInput.Checked Then
            LOCAL_ZAK = ZakNew.Text
            Timer1.Enabled = True
        End If

    End Sub

    Private Sub RadioButton1_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ModeSelect.CheckedChanged

        ' The order list is reloaded on every change of this radio, whether it is becoming checked
        ' or unchecked.
        psm_function_system.sys_LOAD_ZAKS(ZakList)

        ZakNew.Visible = False
        ZakList.Visible = True

        If ModeSelect.Checked Then
            ' Placeholder value that SetOK and finalOK treat as no order until a list item is
            ' picked.
            LOCAL_ZAK = "не выбран..."
            Try
                ' With nothing selected, SelectedIndex is -1, so the lookup throws and ZakName
                ' keeps its old value.
                ActiveTrassa.ZakName = ZakList.Items.Item(ZakList.SelectedIndex)
            Catch ex As Exception

            End Try

            Timer1.Enabled = True
        End If

    End Sub

    Private Sub txtUser_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtUser.TextChanged

        If Not Visible Then Exit Sub

        Dim Tb As TextBox = sender

        Dim currText As String = Tb.Text

        Dim Result As Boolean

        ' Without a captured default, no styling change is made.
        If DEF_USER Is Nothing Then
            'Нет имени пользователя
            Result = True
        Else
            'Проверяем имя пользователя
            Result = (currText = DEF_USER)
        End If

        ' Once the text differs from the default, it switches to the normal font and black colour.
        If Not Result Then
            Tb.Font = ZakNew.Font
            Tb.ForeColor = Color.Black
        End If

        LOCAL_AUTOR = Tb.Text

        Tb = Nothing

        ' Each handler only enables the timer, so a burst of edits results in one recalculation on
        ' the next tick.
        Timer1.Enabled = True

    End Sub

    Private Sub SetOK()
        ' Enables Send only with a non-blank author that differs from DEF_USER, an order that is
        ' neither empty nor the placeholder, and a network type that is set.
        bSend.Enabled = Trim(LOCAL_AUTOR) <> "" And Trim(LOCAL_ZAK <> "") And Trim(LOCAL_ZAK <> "не выбран...") And ActiveTrassa.ZakName <> "не выбран..." And LOCAL_AUTOR <> DEF_USER And ActiveTrassa.TypeComm <> "(не установлен)"
    End Sub

    Private Sub ZakList_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ZakList.SelectedIndexChanged

        If ModeSelect.Checked Then
            Try
                ' The same out-of-range guard as in the mode handler.
                LOCAL_ZAK = ZakList.Items.Item(ZakList.SelectedIndex)
            Catch ex As Exception

            End Try
            Timer1.Enabled = True
        End If

    End Sub

    Private Sub ZakNew_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ZakNew.TextChanged

        If Not Visible Then Exit Sub

        If ModeInput.Checked Then
            'Режим ввода
            Try
                Dim Tb As TextBox = sender

                Dim nCaption As String = Tb.Text

                LOCAL_ZAK = nCaption

            Catch ex As Exception

            End Try

            Timer1.Enabled = True

        End If

    End Sub

    Private Sub bSend_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles bSend.Click

        Try

            Dim DName As Object = __WorkDoc.Name

            ' A False return and an exception both end in a message box. Nothing is retried.
            If Not ObjAcCmd.COMM_PUBLIC_TO_SERVER(ActiveTrassa, PUB_FILE_NAME, LOCAL_ZAK, LOCAL_AUTOR, DName, "_") Then
                MessageBox.Show("Не могу опубликовать данные.", "ПС Профиль", MessageBoxButtons.OK)
            End If

        Catch ex As Exception
            MessageBox.Show("Не могу опубликовать данные. " & ex.Message, "ПС Профиль", MessageBoxButtons.OK)
        End Try

    End Sub

    Private Sub Timer1_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Timer1.Tick

        ' ZakName is synced first so that SetOK's placeholder check sees the current order.
        ActiveTrassa.ZakName = LOCAL_ZAK

        'Проверяем заполение критических полей
        SetOK()

        Dim DName As String = __WorkDoc.Name

        'Имя файла публикации 
        PUB_FILE_NAME = ActiveTrassa.SetPublicFile(LOCAL_ZAK, DName)

        ' sender is Timer1, and disabling it makes each burst of changes produce one tick.
        sender.Enabled = False

        txtResume.Text = "Данные публикации Вашего решения:" + Chr(13) + Chr(10) + Chr(13) + Chr(10) + _
            "Дата и время: " + Now().ToString() + DEF_OK + Chr(13) + Chr(10) + _
            "       Заказ: " + LOCAL_ZAK + finalOK(LOCAL_ZAK, "не выбран...") + Chr(13) + Chr(10) + _
            "       Автор: " + LOCAL_AUTOR + finalOK(LOCAL_AUTOR, DEF_USER) + Chr(13) + Chr(10) + _
            "Имя пр. сети: " + ActiveTrassa.SolutionName + finalOK(ActiveTrassa.SolutionName, "") + Chr(13) + Chr(10) + _
            "Тип пр. сети: " + ActiveTrassa.TypeComm + finalOK(ActiveTrassa.TypeComm, "(не установлен)") + Chr(13) + Chr(10) + _
            "  Обновление: " + ActiveTrassa.AutoUpdate + DEF_OK + Chr(13) + Chr(10) + _
            "  Размещение: " + PUB_FILE_NAME + DEF_OK

    End Sub

    ''' <summary>
    ''' Returns DEF_OK only for a non-blank value that differs from defval, for example ("A-12",
    ''' placeholder) gives " - OK!", while the placeholder itself or "  " gives "".
    ''' </summary>
    Private Function finalOK(ByVal val As String, ByVal defval As String) As String

        If Trim(val) = "" Then Return ""

        If val <> defval Then Return DEF_OK

        Return ""

    End Function

    Private Sub AutoUpdate_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles AutoUpdate.CheckedChanged

        Dim bx As CheckBox = sender

        If bx.Checked Then
            ' This text appears on the summary's update line.
            ActiveTrassa.AutoUpdate = "Обновлять автоматически (при каждом изменении сети)"
        Else
            ActiveTrassa.AutoUpdate = "Не обновлять"
        End If

        Timer1.Enabled = True

    End Sub
End Class
