' Fills the about box caption, product label and version label from the running assembly's
' metadata when the form loads, and closes the form when OK is clicked.
Partial Public NotInheritable Class AboutBoxForm

    Private Sub AboutBoxForm_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Dim title As String
        ' アプリケーションのタイトルを設定する
        If My.Application.Info.Title <> "" Then
            title = My.Application.Info.Title
        Else
            ' An empty title falls back to the assembly name, with any part after its last dot
            ' removed.
            title = System.IO.Path.GetFileNameWithoutExtension(My.Application.Info.AssemblyName)
        End If
        Me.Text = String.Format("バージョン情報 {0}", title)

        ' すべてのラベルをアセンブリ情報のデータ設定する
        LabelProductName.Text = My.Application.Info.ProductName
        LabelVersion.Text = String.Format("バージョン {0}", My.Application.Info.Version.ToString)

    End Sub

    Private Sub OKButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles OKButton.Click
        Me.Close()

    End Sub

End Class
