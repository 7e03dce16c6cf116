''' <summary>
''' Drives the main window's start button and its close path against the running app. A start with
''' an account launches the client into its map, and the session ends once that client process dies.
''' A start without an account, or with a bad server list, only shows a message. Closing the window
''' ends the connected sessions and writes Config.xml. Each test opens and disposes its own
''' MainForm, and the close test starts theApp again so later tests find it running.
''' </summary>
Public Class LaunchTests

    <Fact>
    Public Sub EcoStartRunsTheClientIntoItsMap()
        NewAccount("launch1")
        Dim main = OpenMain("launch1")
        main.StartButton.PerformClick()
        ' The button stays disabled while a client process runs and is enabled again only after
        ' that process exits, as the end of this test waits for.
        Assert.False(main.StartButton.Enabled)
        ' The map name appears only after the client has entered its map, so it is polled rather
        ' than read at once.
        WaitFor(Function() main.MapTextBox.Text = "アップタウン")
        Assert.Equal("( 127, 142, 0 )", main.GLocTextBox.Text)
        Assert.Equal("launch1", GetSession("launch1").GetSelectedCharacter().chara_name)

        ' m_EcoProccess is private, so reflection fetches the launched Process to kill it.
        CType(GetType(MainForm).GetField("m_EcoProccess", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).GetValue(main), Process).Kill()
        WaitFor(Function() main.StartButton.Enabled)
        WaitFor(Function() GetSession("launch1") Is Nothing)
        main.Dispose()
    End Sub

    <Fact>
    Public Sub EcoStartWithoutAccountOrWithAWrongServerListStartsNothing()
        Dim main = OpenMain("")
        Assert.Equal({"アカウントを作成または選択して下さい。"}, WithDialogs(Sub() main.StartButton.PerformClick()))

        NewAccount("launch2")
        main.Dispose()
        main = OpenMain("launch2")
        ' A temp folder holding an empty eco.exe and a one-line server.lst becomes the ECO folder;
        ' the start must reject that list and leave the button enabled.
        Dim folder As String = IO.Path.Combine(IO.Path.GetTempPath(), "eco_wrong")
        IO.Directory.CreateDirectory(folder)
        IO.File.WriteAllText(IO.Path.Combine(folder, "eco.exe"), "")
        IO.File.WriteAllText(IO.Path.Combine(folder, "server.lst"), "Emil chronicle online,127.0.0.1:12200," & vbCrLf)
        theApp.m_Config.m_EcoFolder = folder
        Try
            Assert.Equal({"server.lstの内容が正しくありません。"}, WithDialogs(Sub() main.StartButton.PerformClick()))
            Assert.True(main.StartButton.Enabled)
        Finally
            ' Restored in Finally so a failed assertion cannot leave later tests using the temp
            ' folder.
            theApp.m_Config.m_EcoFolder = EcoFolder
            main.Dispose()
        End Try
    End Sub

    <Fact>
    Public Sub ClosingTheMainWindowEndsTheSessionsAndSavesTheConfig()
        Dim clients = {Connect("close1"), Connect("close2")}
        Dim main = OpenMain("")
        Dim config As String = IO.Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "Config.xml")
        ' Deleting Config.xml first lets the Exists check below prove that closing wrote it.
        IO.File.Delete(config)
        main.Close()
        Try
            For Each client In clients
                Assert.Null(client.m_Game.ReceiveUntil(-1))
                Assert.Null(GetSession(client.m_Account))
            Next
            Assert.True(IO.File.Exists(config))
        Finally
            ' Runs even when a check fails, so the tests that follow find theApp started.
            Assert.True(theApp.Start())
        End Try
    End Sub
End Class
