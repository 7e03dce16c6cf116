''' <summary>
''' Dialog that creates a new account. OK trims the typed name and rejects it if it is empty, holds
''' characters invalid in file names, or already has an XML file in the Account subfolder; that is
''' the same path EcoConnection.PrepareAccount loads at login. Otherwise it serializes a fresh
''' Account to that file. Only if that succeeds does it store the account in m_Account and close
''' with OK. Init only fills the name box, so no path here edits an existing account.
''' </summary>
Public Class AccountForm

    Public m_Account As Account

    Public Sub Init(ByVal acc As Account)
        m_Account = acc
        NameTextBox.Text = If(acc Is Nothing, "", acc.Name)
    End Sub

    Private Sub OkButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles OkButton.Click
        Dim name As String = Trim(NameTextBox.Text)
        If name = String.Empty Then
            MessageBox.Show("アカウント名を入力してください。", "情報", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            Return
        End If
        If name.IndexOfAny(IO.Path.GetInvalidFileNameChars) >= 0 Then
            MessageBox.Show("アカウント名に使用できない文字が含まれています。", "情報", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            Return
        End If
        Dim path As String = IO.Path.Combine(theApp.m_Config.GetSubFolder(Config.SubFolder_E.Account), name & ".xml")
        If IO.File.Exists(path) Then
            MessageBox.Show("そのアカウントは既に存在します。", "情報", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            Return
        End If

        Dim acc As New Account
        acc.Name = name
        If Account.Serialize(path, acc) = False Then Return
        m_Account = acc
        DialogResult = Windows.Forms.DialogResult.OK
        Close()
    End Sub

    Private Sub CloseButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CloseButton.Click
        DialogResult = Windows.Forms.DialogResult.Cancel
        Close()
    End Sub
End Class
