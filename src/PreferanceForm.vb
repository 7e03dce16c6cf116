''' <summary>
''' Lets the user pick the folder holding eco.exe: Load fills the path box from
''' theApp.m_Config.m_EcoFolder, browsing replaces it with a chosen exe's folder, and OK stores it
''' and calls Serialize only if eco.exe exists there.
''' </summary>
Public Class PreferanceForm

    Private Sub SelFileButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles SelFileButton.Click
        Dim FileDialog As New OpenFileDialog()

        FileDialog.Title = "アプリケーションを選択してください"
        FileDialog.Filter = "Exe File (*.exe)|*.exe||"
        FileDialog.InitialDirectory = Me.PathTextBox.Text

        If FileDialog.ShowDialog() = DialogResult.OK Then
            ' Only the folder is kept. OK appends eco.exe, so choosing another exe name fails the
            ' check.
            Me.PathTextBox.Text = System.IO.Path.GetDirectoryName(FileDialog.FileName)
        End If
    End Sub

    Private Sub OkButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles OkButton.Click
        ' For a box holding C:\Game this checks C:\Game\eco.exe.
        Dim Path As String = System.IO.Path.Combine(Me.PathTextBox.Text, "eco.exe")
        ' On failure nothing is saved and the dialog stays open.
        If Not System.IO.File.Exists(Path) Then
            MessageBox.Show("対象のパスが存在しません。" & vbCrLf & Path)
            Exit Sub
        End If

        ' The folder text, not the full exe path, is stored, and it is serialized before the form
        ' closes.
        theApp.m_Config.m_EcoFolder = Me.PathTextBox.Text
        theApp.m_Config.Serialize()
        Close()
    End Sub

    Private Sub CloseButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CloseButton.Click
        ' Leaves the stored config untouched, so any edits in the path box are discarded.
        Close()
    End Sub

    Private Sub PreferanceForm_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Me.PathTextBox.Text = theApp.m_Config.m_EcoFolder
    End Sub

End Class
