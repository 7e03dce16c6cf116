''' <summary>
''' Lets the user choose a CSV file from the configured warehouse folder for each of four
''' warehouses, and loads the choices into the current session's game item lists. Load fills each
''' combo box with a "(なし)" entry followed by the folder's file names, and preselects the name saved
''' in config when that file still exists. OKButton_Click writes the choices back into config and
''' saves it. OK is enabled only when m_Session is set.
''' </summary>
Public Class WarehouseForm
    Public m_Session As Session

    Private Sub WarehouseForm_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        WHFolderfTextBox.Text = theApp.m_Config.GetSubFolder(Config.SubFolder_E.Warehouse)

        Try
            Dim files = IO.Directory.GetFiles(WHFolderfTextBox.Text)
            For i = 0 To files.Length - 1
                files(i) = IO.Path.GetFileName(files(i))
            Next
            '
            Dim Wh() As ComboBox = {Wh1ComboBox, Wh2ComboBox, Wh3ComboBox, Wh4ComboBox}
            Dim WhName = theApp.m_Config.m_Warehouse
            For i = 0 To 3
                Wh(i).Items.Add("(なし)")
                Wh(i).Items.AddRange(files)
                If WhName(i) <> "" AndAlso files.Contains(WhName(i)) Then
                    Wh(i).Text = WhName(i)
                End If
            Next
        Catch ex As Exception
            MessageBox.Show(ex.Message)
        End Try

        For Each b In {OKButton}
            b.Enabled = m_Session IsNot Nothing
        Next
    End Sub

    Private Sub OKButton_Click(sender As Object, e As EventArgs) Handles OKButton.Click
        Dim game = m_Session.GetGameConnection()

        Dim Wh() As ComboBox = {Wh1ComboBox, Wh2ComboBox, Wh3ComboBox, Wh4ComboBox}
        Dim IL() As ItemList = {game.m_Warehouse1, game.m_Warehouse2, game.m_Warehouse3, game.m_Warehouse4}

        Dim csvFile As String

        For i = 0 To 3
            ' Index 0 is the "(なし)" entry, so choosing it leaves that warehouse's list and its
            ' saved name untouched.
            If Wh(i).SelectedIndex > 0 Then
                csvFile = IO.Path.Combine(WHFolderfTextBox.Text, Wh(i).Text)
                IL(i).Clear()
                IL(i).LoadFile(csvFile)
                theApp.m_Config.m_Warehouse(i) = Wh(i).Text
            End If
        Next

        theApp.m_Config.Serialize()

        DialogResult = Windows.Forms.DialogResult.OK
        Close()
    End Sub

    Private Sub CloseButton_Click(sender As Object, e As EventArgs) Handles CloseButton.Click
        DialogResult = Windows.Forms.DialogResult.Cancel
        Close()
    End Sub
End Class
