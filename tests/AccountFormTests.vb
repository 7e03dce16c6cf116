''' <summary>
''' Exercises AccountForm both through MainForm's New menu item and on its own. A named account must
''' be written as newacc.xml in the account subfolder, selected in the main combo box and shown in
''' the window title. An empty name must raise exactly one message box and leave m_Account unset.
''' </summary>
Public Class AccountFormTests

    <Fact>
    Public Sub NewAccountIsSavedAndSelected()
        Dim main = OpenMain("")
        WithDialogs(Sub() main.NewToolStripMenuItem.PerformClick(),
                    Sub(f)
                        CType(f, AccountForm).NameTextBox.Text = "newacc"
                        CType(f, AccountForm).OkButton.PerformClick()
                    End Sub)
        Assert.Equal("newacc", main.AccNameComboBox.Text)
        Assert.Equal("EcoDresserver - newacc", main.Text)
        Assert.True(IO.File.Exists(IO.Path.Combine(theApp.m_Config.GetSubFolder(Config.SubFolder_E.Account), "newacc.xml")))
        main.Dispose()
    End Sub

    <Fact>
    Public Sub EmptyNameIsRefused()
        TestApp.Start()
        Dim f As New AccountForm
        f.Init(Nothing)
        f.Show()
        Dim texts = WithDialogs(Sub() f.OkButton.PerformClick())
        Assert.Equal({"アカウント名を入力してください。"}, texts)
        Assert.Null(f.m_Account)
        f.Dispose()
    End Sub
End Class
