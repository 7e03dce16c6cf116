' Lets the user save the current garden to an XML file in the configured garden folder, or load
' one from there. On load the form takes the first session and the garden subfolder, then fills
' the file combo with the file being edited first, followed by the folder's other files. Save
' checks the typed name, asks before overwriting and serializes through the garden manager. Load
' asks for confirmation, deserializes, then stores the bare file name on the manager so the next
' listing puts it first.
Imports EcoDresserver.SubSystem
Imports System.IO
Imports EcoDresserver.Config

Public Class GardenForm
    Public m_Session As Session

    Private Sub ShowFilelist()
        Dim showname As String = String.Empty
        FilenameComboBox.Items.Clear()
        If m_Session IsNot Nothing Then
            Dim manager = theApp.GetGardenManager
            ' The name being edited is added first and preselected; showname stays empty when
            ' there is no session or no name.
            If manager.m_Filename <> String.Empty Then
                showname = manager.m_Filename
                FilenameComboBox.Items.Add(showname)
                FilenameComboBox.Text = showname
            End If
        End If

        Dim folder = FolderTextBox.Text
        Try
            Dim AryFileName() As String
            ' A missing or unreadable folder throws here, and the message box reports it; the
            ' combo then keeps only the edited name, if any.
            AryFileName = System.IO.Directory.GetFiles(folder)
            Dim theList As New List(Of String)
            For i = 0 To AryFileName.Length - 1
                Dim filename = Path.GetFileName(AryFileName(i))
                '編集中のファイル以外を列挙
                If showname = String.Empty OrElse showname <> filename Then
                    theList.Add(filename)
                End If
            Next
            FilenameComboBox.Items.AddRange(theList.ToArray)
        Catch ex As Exception
            MessageBox.Show(ex.Message)
        End Try
    End Sub

    Private Sub GardenForm_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        m_Session = theApp.m_Sessions.GetSession(0)
        FolderTextBox.Text = theApp.m_Config.GetSubFolder(SubFolder_E.Garden)
        ShowFilelist()

        Dim manager As GardenManager = theApp.m_GardenManager
        Dim buttons() As Button = New Button() {LoadButton, SaveButton}
        For Each button As Button In buttons
            ' The Integer result converts to Boolean: 0 disables and 1 enables, so both buttons
            ' need a session and a loaded garden.
            button.Enabled = If(m_Session Is Nothing OrElse manager.m_Garden Is Nothing, 0, 1)
        Next
    End Sub

    ''' <summary>
    ''' ファイル名をチェックして、不正な文字が含まれているような場合はメッセージを表示
    ''' </summary>
    Private Function CheckFilename() As Boolean
        Dim filename = Trim(FilenameComboBox.Text)
        If filename = String.Empty Then
            MessageBox.Show("ファイル名を入力してください。", "情報", _
                            MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            Return False
        End If
        ' Rejects names with characters that Path.GetInvalidFileNameChars reports, such as a path
        ' separator.
        If filename.IndexOfAny(Path.GetInvalidFileNameChars) >= 0 Then
            MessageBox.Show("ファイル名に使用できない文字が含まれています。", "情報", _
                            MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            Return False
        End If
        '拡張子がない場合は付加する
        If Path.GetExtension(filename) = "" Then
            ' Only a name without an extension changes: "plan" becomes "plan.xml", while
            ' "plan.txt" stays as typed.
            FilenameComboBox.Text = Path.ChangeExtension(filename, "xml")
        End If
        Return True
    End Function

    Private Sub SaveButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles SaveButton.Click
        If CheckFilename() = False Then Return

        ' CheckFilename may have rewritten the combo text, so the name is read again after the
        ' check.
        Dim filename As String = Path.Combine(FolderTextBox.Text, FilenameComboBox.Text)

        If m_Session IsNot Nothing Then
            Dim manager = theApp.GetGardenManager
            If manager IsNot Nothing Then
                If File.Exists(filename) Then
                    If MessageBox.Show("ファイルを上書きしますか？", "確認", _
                        MessageBoxButtons.YesNo, MessageBoxIcon.Question) = Windows.Forms.DialogResult.No Then Return
                End If

                ' The success message appears only when Serialize returns True.
                If manager.Serialize(filename) Then
                    MessageBox.Show("保存しました。", "情報", _
                            MessageBoxButtons.OK, MessageBoxIcon.Information)

                End If
            End If
        End If
    End Sub

    Private Sub LoadButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles LoadButton.Click
        Dim filename = Trim(FilenameComboBox.Text)
        ' Relative to the folder box, so a name typed from outside the list still resolves against
        ' that folder.
        filename = Path.Combine(FolderTextBox.Text, filename)
        If m_Session IsNot Nothing Then
            Dim manager = theApp.m_GardenManager
            If manager IsNot Nothing Then
                If File.Exists(filename) Then
                    If MessageBox.Show("読み込みますか？", "確認", _
                        MessageBoxButtons.YesNo, MessageBoxIcon.Question) = Windows.Forms.DialogResult.No Then Return

                    manager.Deserialize(filename)
                    ' The bare file name, as Create stores it and the file list compares it.
                    manager.m_Filename = Path.GetFileName(filename)
                Else
                    MessageBox.Show("ファイルが存在しません。", "情報", _
                            MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                End If
            End If
        End If
    End Sub

    Private Sub CloseButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CloseButton.Click
        Me.Close()
    End Sub

End Class
