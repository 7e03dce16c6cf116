' Main window that picks an account, starts the game client against a local server entry, and
' exchanges character looks with an external dresser tool. On startup it restores the window
' position and default account from theApp.m_Config, and on closing it writes them back after
' shutting the app and its sessions down. Choosing an account deserializes it into m_Account,
' which the launch and the character editor then read. A timer polls the launched client to
' re-enable the form and refreshes map and position for session 0. Looks go out to EcoDresser
' through its standard input and come back as WM_COPYDATA messages handled in WndProc.
Imports System.Text
Imports System.IO

Partial Public Class MainForm

    ''' <summary>
    ''' Mirror of the Win32 COPYDATASTRUCT; WndProc marshals the incoming lParam into it, with
    ''' lpData read as a string rather than a raw pointer.
    ''' </summary>
    Private Structure COPYDATASTRUCT
        Public dwData As IntPtr
        Public cbData As Integer
        Public lpData As String
    End Structure

    Private Declare Function SendMessage Lib "User32.Dll" Alias "SendMessage" _
    (ByVal hWnd As IntPtr, ByVal Msg As Integer, ByVal wParam As Integer, _
    ByVal lParam As COPYDATASTRUCT) As Integer
    ''' <summary>
    ''' Windows message number that WndProc compares incoming messages against.
    ''' </summary>
    Const WM_COPYDATA As Integer = &H4A

    Const APP_TITLE As String = "EcoDresserver"

    ''' <summary>
    ''' Currently selected account; Nothing until one is created, chosen or loaded, and
    ''' StartButton_Click refuses to launch while it is Nothing.
    ''' </summary>
    Private m_Account As Account
    Private m_TestClientForm As TestClientForm
    ''' <summary>
    ''' Launched client process, kept so Timer1_Tick can detect its exit and re-enable the account
    ''' controls.
    ''' </summary>
    Private m_EcoProccess As Process

    ''' <summary>
    ''' Serialize runs last, after the window position and any default-account change have been
    ''' stored in the config.
    ''' </summary>
    Private Sub MainForm_FormClosing(ByVal sender As System.Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        theApp.m_Config.m_MainFormPos = Me.Location
        theApp.ShutDown()
        theApp.m_Sessions.CloseAllSession()

        theApp.m_Config.Serialize()
    End Sub

    Private Sub MainForm_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Location = theApp.m_Config.m_MainFormPos

        Dim DefAcc As String = theApp.m_Config.m_DefaultAccount
        ' A default account that fails to load is cleared from the config and saved at once, so
        ' the next start does not try it again, and the combo box opens on the placeholder entry.
        If DefAcc <> "" Then
            If LoadAccount(DefAcc, False) = False Then
                theApp.m_Config.m_DefaultAccount = ""
                theApp.m_Config.Serialize()
                DefAcc = ""
            End If
        End If
        ' Selecting the entry here raises SelectedIndexChanged, which calls LoadAccount again for
        ' the same name.
        SetAccountList(DefAcc)
    End Sub

    ''' <summary>
    ''' Locks account selection and launch while the client runs; Timer1_Tick unlocks them once the
    ''' process has exited.
    ''' </summary>
    Private Sub SetFormEnable(ByVal enabled As Boolean)
        AccNameComboBox.Enabled = enabled
        StartButton.Enabled = enabled
    End Sub

    Private Sub StartButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles StartButton.Click
        If m_Account Is Nothing Then
            MessageBox.Show("アカウントを作成または選択して下さい。", "情報", MessageBoxButtons.OK, MessageBoxIcon.Information)
            Return
        End If
        Dim EcoPath As String = IO.Path.Combine(theApp.m_Config.m_EcoFolder, "eco.exe")
        ' Loops until eco.exe exists in the configured folder; each pass keeps only the chosen
        ' file's directory, so picking a file not named eco.exe leads to another prompt, and
        ' cancelling returns without launching.
        Do While IO.File.Exists(EcoPath) = False
            Dim ofd As New OpenFileDialog()

            ofd.Title = "アプリケーションを選択してください"
            ofd.Filter = "Exe File (*.exe)|*.exe||"

            If ofd.ShowDialog() <> Windows.Forms.DialogResult.OK Then
                Return
            End If

            theApp.m_Config.m_EcoFolder = IO.Path.GetDirectoryName(ofd.FileName)
            EcoPath = IO.Path.Combine(theApp.m_Config.m_EcoFolder, "eco.exe")
        Loop
        Dim ss As String = My.Computer.FileSystem.ReadAllText(IO.Path.Combine(theApp.m_Config.m_EcoFolder, "server.lst"))
        ' server.lst must equal this exact text, so any other content, including a trailing
        ' newline, stops the launch.
        If ss <> "Emil chronicle online,127.0.0.1:12200," Then
            MessageBox.Show("server.lstの内容が正しくありません。", "エラー", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Return
        End If
        Dim HashKey As String = "cdcdcdcdcdcdcdcdcdcdcdcdcdcdcdcd"
        ' The client receives the account name as user and the fixed HashKey as password in its
        ' /launch arguments.
        Dim opt As String = "/launch -u:" & m_Account.Name & " -p:" & HashKey
        Dim startInfo As ProcessStartInfo = New ProcessStartInfo(EcoPath, opt)
        startInfo.WorkingDirectory = ""
        ' The process is kept and the controls disabled until Timer1_Tick sees it exit.
        m_EcoProccess = Process.Start(startInfo)
        SetFormEnable(False)
    End Sub

    Private Sub NewToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles NewToolStripMenuItem.Click
        Dim f As New AccountForm
        f.Top = Me.Top + 50
        f.Left = Me.Left + 50

        ' Init(Nothing) opens the dialog for a new account; on OK the new name becomes the default
        ' only in memory, since the config is serialized here only on closing.
        f.Init(Nothing)
        If f.ShowDialog() = DialogResult.OK Then
            m_Account = f.m_Account

            Me.Text = APP_TITLE & " - " & m_Account.Name
            SetAccountList(m_Account.Name)

            theApp.m_Config.m_DefaultAccount = m_Account.Name
        End If
    End Sub

    ''' <summary>
    ''' Rebuilds the combo box from the *.xml files in the account folder with a placeholder at
    ''' index 0, so file i sits at index i + 1. Example: with A.xml and B.xml and Sel = "B", items
    ''' are placeholder, A, B and index 2 is selected. If the folder does not exist the list is left
    ''' as it was.
    ''' </summary>
    Private Sub SetAccountList(ByVal Sel As String)
        If IO.Directory.Exists(theApp.m_Config.GetSubFolder(Config.SubFolder_E.Account)) = False Then
            Return
        End If
        Dim files As String() = IO.Directory.GetFiles(theApp.m_Config.GetSubFolder(Config.SubFolder_E.Account), "*.xml")
        AccNameComboBox.Items.Clear()
        AccNameComboBox.Items.Add("(アカウントを選択してください)")
        AccNameComboBox.SelectedIndex = 0
        For i As Integer = 0 To files.Length - 1
            Dim AccName As String = IO.Path.GetFileNameWithoutExtension(files(i))
            AccNameComboBox.Items.Add(AccName)

            If AccName = Sel Then
                AccNameComboBox.SelectedIndex = i + 1
            End If
        Next i
    End Sub

    ''' <summary>
    ''' Deserializes &lt;AccountName&gt;.xml into m_Account, replacing the previous account even
    ''' when the result is Nothing, in which case the title loses the name and False is returned. On
    ''' success the default account changes in memory and is saved only when SaveDefault is True.
    ''' </summary>
    Private Function LoadAccount(ByVal AccountName As String, ByVal SaveDefault As Boolean) As Boolean
        Dim FilePath As String = IO.Path.Combine(theApp.m_Config.GetSubFolder(Config.SubFolder_E.Account), AccountName & ".xml")
        m_Account = Account.Deserialize(FilePath)
        If m_Account IsNot Nothing Then
            theApp.m_Config.m_DefaultAccount = m_Account.Name
            If SaveDefault = True Then
                theApp.m_Config.Serialize()
            End If
            Me.Text = APP_TITLE & " - " & m_Account.Name
            Return True
        Else
            Me.Text = APP_TITLE
            Return False
        End If
    End Function

    Private Sub AccNameComboBox_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles AccNameComboBox.SelectedIndexChanged
        ' Index 0 is the placeholder, so it clears m_Account; other entries load by the displayed
        ' text, which is the file name without extension.
        If AccNameComboBox.SelectedIndex = 0 Then
            m_Account = Nothing
        Else
            LoadAccount(AccNameComboBox.Text, False)
        End If
    End Sub

    Private Sub PrefToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles PrefToolStripMenuItem.Click
        Dim f As New PreferanceForm
        f.Top = Me.Top + 50
        f.Left = Me.Left + 50
        f.ShowDialog()
    End Sub

    Private Sub SendMortionToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles SendMortionToolStripMenuItem.Click
        Dim f As New MortionForm
        f.Top = Me.Top + 50
        f.Left = Me.Left + 50
        ' The motion dialog is bound to session 0.
        f.m_Session = theApp.m_Sessions.GetSession(0)
        f.ShowDialog()
    End Sub

    Private Sub WarehouseToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles WarehouseToolStripMenuItem.Click
        Dim session As Session = theApp.m_Sessions.GetSession(0)
        Dim f As New WarehouseForm
        f.Top = Me.Top + 50
        f.Left = Me.Left + 50
        f.m_Session = session
        ' On OK the warehouse is opened through session 0's game connection.
        If f.ShowDialog() = DialogResult.OK Then
            session.GetGameConnection.UI_OpenWarehouse()
        End If
    End Sub

    Private Sub ExitToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ExitToolStripMenuItem.Click
        Me.Close()
    End Sub

    ''' <summary>
    ''' Set only while the character editor dialog is open; EcoDresserMenuItem_Click and WndProc use
    ''' it to send looks to the editor instead of the session.
    ''' </summary>
    Private m_CharaEditForm As CharaEditForm
    Private Sub CharaEditToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles キャラクターCToolStripMenuItem.Click
        Dim session As Session = theApp.m_Sessions.GetSession(0)
        ' A live session 0 supplies the account, taking precedence over the one chosen in the
        ' combo box.
        If session IsNot Nothing Then
            m_Account = session.GetAccount
        End If
        If m_Account Is Nothing Then
            Return
        End If
        m_CharaEditForm = New CharaEditForm
        m_CharaEditForm.Top = Me.Top + 50
        m_CharaEditForm.Left = Me.Left + 50

        ' Indexes 0 to 3 are copied, so the editor works on copies and m_Account changes only on
        ' OK, when the looks are copied back and the account file rewritten.
        Dim chara_org(3) As Character
        For i As Integer = 0 To 3
            chara_org(i) = New Character
            chara_org(i).CopyLooks(m_Account.m_Character(i))
        Next i
        m_CharaEditForm.m_Character = chara_org
        If m_CharaEditForm.ShowDialog() = DialogResult.OK Then
            For i As Integer = 0 To 3
                m_Account.m_Character(i).CopyLooks(m_CharaEditForm.m_Character(i))
            Next i

            Dim file As String = IO.Path.Combine(theApp.m_Config.GetSubFolder(Config.SubFolder_E.Account), m_Account.Name & ".xml")
            If Account.Serialize(file, m_Account) = True Then
                MessageBox.Show("保存しました。", "情報", MessageBoxButtons.OK, MessageBoxIcon.Information)
            Else
                MessageBox.Show("保存失敗。", "情報", MessageBoxButtons.OK, MessageBoxIcon.Error)
            End If
        End If
        ' Cleared after the dialog closes so later dresser messages go to the session instead.
        m_CharaEditForm = Nothing
    End Sub

    Private m_TimerCount As Integer
    Private Sub Timer1_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Timer1.Tick
        ' m_TimerCount cycles 0 to 9, so the process exit check runs on one tick in ten while the
        ' display below updates every tick.
        m_TimerCount = (m_TimerCount + 1) Mod 10
        If m_TimerCount = 0 Then
            If m_EcoProccess IsNot Nothing Then
                If m_EcoProccess.HasExited = True Then
                    SetFormEnable(True)
                    m_EcoProccess = Nothing
                End If
            End If
        End If

        ' Only session 0 is shown and driven, and MovePartner runs on every tick while it has a
        ' game connection and a selected character.
        If theApp.m_Sessions.GetCount = 0 Then
            Return
        End If
        Dim session As Session = theApp.m_Sessions.GetSession(0)
        If session Is Nothing Then
            Return
        End If

        Dim gc As GameConnection = session.GetGameConnection

        If gc IsNot Nothing AndAlso session.GetSelectedCharacter IsNot Nothing Then
            Dim chara As Character = session.GetSelectedCharacter

            ' The map name comes from the map manager by the character's map ID; the position box
            ' shows grid X, Y and direction.
            MapTextBox.Text = theApp.m_MapManager.GetElement(chara.m_MapID).m_MapName
            Dim pos As Point = chara.m_GridPos
            GLocTextBox.Text = String.Format("( {0}, {1}, {2} )", pos.X, pos.Y, chara.m_Dir)

            gc.MovePartner()
        End If
    End Sub

    Private Sub MoveMapToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MoveMapToolStripMenuItem.Click
        Dim f As New MapForm
        f.Top = Me.Top + 50
        f.Left = Me.Left + 50
        Dim session As Session = theApp.m_Sessions.GetSession(0)
        If session IsNot Nothing Then
            f.m_Session = session
        End If
        f.ShowDialog()
    End Sub

    Private Sub MetamorToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MetamorToolStripMenuItem.Click
        Dim f As New MetamorForm
        f.Top = Me.Top + 50
        f.Left = Me.Left + 50
        Dim session As Session = theApp.m_Sessions.GetSession(0)
        If session IsNot Nothing Then
            f.m_Session = session
        End If
        f.ShowDialog()
    End Sub

    Private Sub EcoDresserMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles EcoDresserMenuItem.Click
        ' EcoDresser.exe is looked for in an EcoDresser folder beside this program.
        Dim dir As String = System.IO.Path.Combine(My.Application.Info.DirectoryPath, "EcoDresser")
        Dim dressera As String = System.IO.Path.Combine(dir, "EcoDresser.exe")
        If IO.File.Exists(dressera) = False Then
            MessageBox.Show("アプリケーションが見つかりません", "情報", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            Return
        End If
        ' When the dresser's .ini is missing, one is written in Shift-JIS holding the client
        ' folder under [SYSTEM].
        If System.IO.File.Exists(System.IO.Path.ChangeExtension(dressera, "ini")) = False Then
            Dim lines As String = "[SYSTEM]" & vbCrLf & "EcoAppPath=" & theApp.m_Config.m_EcoFolder & vbCrLf
            My.Computer.FileSystem.WriteAllText(System.IO.Path.ChangeExtension(dressera, "ini"), lines, False, System.Text.Encoding.GetEncoding("SJIS"))
        End If
        Dim eds As New ProcessStartInfo
        eds.FileName = dressera
        ' Passes this window's handle so the dresser can send WM_COPYDATA back to WndProc;
        ' redirecting standard input needs UseShellExecute set to False.
        eds.Arguments = "-bundle:" & Me.Handle.ToInt32.ToString
        eds.RedirectStandardInput = True
        eds.UseShellExecute = False
        Dim buf As String
        ' Export source is the open editor if any, otherwise session 0's game connection, which
        ' also needs a selected character; with neither, the dresser is not started.
        If m_CharaEditForm IsNot Nothing Then
            buf = m_CharaEditForm.Export
        Else
            Dim session As Session = theApp.m_Sessions.GetSession(0)
            If session Is Nothing Then
                Return
            End If
            Dim t As Character = session.GetSelectedCharacter
            If t Is Nothing Then
                Return
            End If
            buf = session.GetGameConnection.Export
        End If
        Dim exporter As Process = Process.Start(eds)
        ' The exported text goes to the dresser's standard input, which is then closed to mark the
        ' end of input.
        exporter.StandardInput.Write(buf)
        exporter.StandardInput.Close()
    End Sub

    ''' <summary>
    ''' Common shape of the editor's and the game connection's Import methods, letting WndProc pick
    ''' one target.
    ''' </summary>
    Public Delegate Sub ImportDelegate(ByVal s As String)

    ''' <summary>
    ''' EcoDresserからの着せ替え(WM_COPYDATA)を開いているキャラクター編集、なければセッションへ渡す
    ''' </summary>
    Protected Overrides Sub WndProc(ByRef m As Message)
        ' Without the editor or a game connection the received data is dropped; the base WndProc
        ' runs for every message afterwards.
        If m.Msg = WM_COPYDATA Then
            Dim cds As COPYDATASTRUCT = CType(m.GetLParam(GetType(COPYDATASTRUCT)), COPYDATASTRUCT)
            Dim import As ImportDelegate = Nothing
            Dim session As Session = theApp.m_Sessions.GetSession(0)
            If m_CharaEditForm IsNot Nothing Then
                import = AddressOf m_CharaEditForm.Import
            ElseIf session IsNot Nothing AndAlso session.GetGameConnection IsNot Nothing Then
                import = AddressOf session.GetGameConnection.Import
            End If
            If import IsNot Nothing Then import(cds.lpData)
        End If
        MyBase.WndProc(m)
    End Sub

    Private Sub VersionInfoMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles VersionInfoMenuItem.Click
        ' Version info is requested from session 0's message connection only when a session
        ' exists; the about box opens either way.
        If theApp.m_Sessions.GetCount > 0 Then
            Dim session As Session = theApp.m_Sessions.GetSession(0)
            session.GetMessageConnection.UI_VersionInfo()
        End If
        Dim f As New AboutBoxForm
        f.ShowDialog()
    End Sub

    Private Sub InventoryMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles InventoryMenuItem.Click
        Dim f As New InventoryForm
        f.Top = Me.Top + 50
        f.Left = Me.Left + 50
        ' Unlike the other dialogs, the inventory window opens modeless and gets no session
        ' reference.
        f.Show()
    End Sub

    Private Sub FlyGardenMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles FlyGardenMenuItem.Click
        Dim f As New GardenForm
        f.Top = Me.Top + 50
        f.Left = Me.Left + 50
        ' The garden window also opens modeless with no session reference.
        f.Show()
    End Sub

End Class
