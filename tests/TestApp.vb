<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' Starts the program's own EcoDresserverApp once, on the ECO folder stand-in, and drives clients
''' and dialogs for the tests.
''' </summary>
Public Module TestApp
    Public ReadOnly EcoFolder As String = IO.Path.GetFullPath(IO.Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "..", "..", "..", "..", "stubs", "eco"))
    Private s_Started As Boolean

    Public Sub Start()
        If s_Started Then Return
        For Each folder In {"Account", "Warehouse", "Inventory", "Garden"}
            Dim path As String = IO.Path.Combine(AppDomain.CurrentDomain.BaseDirectory, folder)
            If IO.Directory.Exists(path) Then IO.Directory.Delete(path, True)
        Next
        Dim c As New Config With {.m_EcoFolder = EcoFolder}
        c.Serialize()
        theApp = New EcoDresserverApp
        Assert.True(theApp.Start())
        s_Started = True
    End Sub

    Public Function NewAccount(ByVal name As String) As Account
        Start()
        Dim acc As New Account With {.Name = name}
        Account.Serialize(IO.Path.Combine(theApp.m_Config.GetSubFolder(Config.SubFolder_E.Account), name & ".xml"), acc)
        Return acc
    End Function

    ''' <summary>A client with a character in slot 0, logged in to the three servers and in its map</summary>
    Public Function Connect(ByVal name As String) As EcoClient
        NewAccount(name)
        Dim client As New EcoClient(name, "pw")
        Assert.Equal(0, client.LoginToLoginServer("127.0.0.1", 12200))
        client.LoginToMessageServer("127.0.0.1", 12000)
        Assert.Equal(0, client.CreateCharacter(0, name, 0, 0))
        client.SelectCharacter(0)
        Assert.Equal(0, client.LoginToGameServer())
        client.EnterMap()
        client.m_Game.ReceiveUntil(8600)
        WaitFor(Function() GetSession(name) IsNot Nothing AndAlso GetSession(name).GetGameConnection() IsNot Nothing)
        Return client
    End Function

    Public Function GetSession(ByVal name As String) As Session
        Try
            For i As Integer = 0 To theApp.m_Sessions.GetCount() - 1
                Dim s As Session = theApp.m_Sessions.GetSession(i)
                If s IsNot Nothing AndAlso s.GetAccount().Name = name Then Return s
            Next
        Catch ex As ArgumentOutOfRangeException
            ' a session ended on the server's thread meanwhile
            Return GetSession(name)
        End Try
        Return Nothing
    End Function

    Public Sub Disconnect(ByVal client As EcoClient)
        client.Close()
        WaitFor(Function() GetSession(client.m_Account) Is Nothing)
    End Sub

    ''' <summary>The main window, with the account chosen in its list ("" for none)</summary>
    Public Function OpenMain(ByVal account As String) As MainForm
        Start()
        Dim main As New MainForm
        main.Show()
        main.AccNameComboBox.SelectedIndex = Math.Max(0, main.AccNameComboBox.Items.IndexOf(account))
        Return main
    End Function

    ''' <summary>Runs action with a connected client and the main window open</summary>
    Public Sub WithClient(ByVal name As String, ByVal action As Action(Of EcoClient, MainForm))
        Dim client = Connect(name)
        Dim main = OpenMain("")
        Try
            action(client, main)
        Finally
            main.Dispose()
            Disconnect(client)
        End Try
    End Sub

    ''' <summary>Reads the client's game packets until each opcode has come, in this order</summary>
    Public Sub Expect(ByVal client As EcoClient, ByVal ParamArray ops() As Short)
        For Each op In ops
            Assert.True(client.m_Game.ReceiveUntil(op) IsNot Nothing, "no " & Hex(op))
        Next
    End Sub

    Public Sub WaitFor(ByVal condition As Func(Of Boolean))
        Dim limit As Date = Now.AddSeconds(10)
        While Not condition()
            Assert.True(Now < limit, "timed out")
            Application.DoEvents()
            Threading.Thread.Sleep(20)
        End While
    End Sub

    ''' <summary>
    ''' Runs action while answering every modal dialog that opens: answer gets the dialog and acts
    ''' on it; a message box is answered OK/Yes. Returns the message boxes' texts.
    ''' </summary>
    Public Function WithDialogs(ByVal action As Action, Optional ByVal answer As Action(Of Form) = Nothing) As List(Of String)
        Dim texts As New List(Of String)
        Dim seen As New HashSet(Of Form)
        Dim t As New Timer With {.Interval = 50}
        AddHandler t.Tick, Sub()
                               For Each f As Form In Application.OpenForms.Cast(Of Form).ToList()
                                   If Not f.Modal OrElse seen.Contains(f) Then Continue For
                                   Dim field = f.GetType().GetField("msgbox_text", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance)
                                   If field IsNot Nothing Then
                                       seen.Add(f)
                                       texts.Add(CStr(field.GetValue(f)))
                                       f.DialogResult = If(f.Controls.Cast(Of Control).Any(Function(c) c.Text.Contains("はい") OrElse c.Text = "Yes" OrElse c.Text = "&Yes"), DialogResult.Yes, DialogResult.OK)
                                   ElseIf answer IsNot Nothing Then
                                       seen.Add(f)
                                       f.BeginInvoke(answer, f)
                                   End If
                               Next
                           End Sub
        t.Start()
        Try
            action()
        Finally
            t.Stop()
            t.Dispose()
        End Try
        Return texts
    End Function
End Module
