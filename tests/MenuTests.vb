''' <summary>
''' Exercises the main-window menu commands end to end. A test clicks a menu item, answers the
''' dialog it opens inside WithDialogs, then checks the packets the connected EcoClient receives,
''' the session's server-side state, and the files or config values the app saved. Most tests run
''' inside WithClient, which connects a fresh account, opens MainForm and disposes both afterwards;
''' forms not reached through a menu are created and shown directly. Each test uses its own account
''' name so GetSession finds only its session. Tests run one at a time because they share theApp and
''' its config.
''' </summary>
Public Class MenuTests

    <Fact>
    Public Sub MotionSendForcesTheLoopAndListsAMonstersMotions()
        WithClient("menu1", Sub(client, main)
                                Dim sent As Short = 0
                                ' The answer callback runs on the dialog through BeginInvoke once
                                ' the dialog is modal; it sets the loop box and a motion before
                                ' closing, and those choices are what the client receives.
                                WithDialogs(Sub() main.SendMortionToolStripMenuItem.PerformClick(),
                                            Sub(f)
                                                Dim m = CType(f, MortionForm)
                                                m.LoopCheckBox.Checked = True
                                                ' FindIndex gives -1 when motion 135 is not listed,
                                                ' leaving nothing selected so the packet checks
                                                ' below fail.
                                                m.MortionListBox.SelectedIndex = m.MortionListBox.Items.Cast(Of SubSystem.Motion).ToList().FindIndex(Function(x) x.ID = "135")
                                                f.Close()
                                            End Sub)
                                ' ReceiveUntil skips earlier packets up to the first &H121C; after
                                ' a leading Int32 it holds motion 135 as an Int16 and the loop
                                ' flag 1 as a byte.
                                Dim r = client.m_Game.ReceiveUntil(&H121C)
                                r.ReadInt32()
                                Assert.Equal(135, r.ReadInt16())
                                Assert.Equal(1, r.ReadByte())

                                ' Turning the character into 10010100 on the server changes which
                                ' motions the dialog lists: afterwards only 113, 700 and 800.
                                GetSession("menu1").GetGameConnection().UI_Metamorphose(10010100)
                                Dim ids As List(Of String) = Nothing
                                WithDialogs(Sub() main.SendMortionToolStripMenuItem.PerformClick(),
                                            Sub(f)
                                                ids = CType(f, MortionForm).MortionListBox.Items.Cast(Of SubSystem.Motion).Select(Function(x) x.ID).ToList()
                                                f.Close()
                                            End Sub)
                                Assert.Equal({"113", "700", "800"}, ids)
                            End Sub)
    End Sub

    <Fact>
    Public Sub WarehouseLoadsTheChosenFilesAndOpensInTheClient()
        ' theApp must exist to resolve the warehouse folder, and wh1.txt has to be in it before
        ' the form lists its files.
        TestApp.Start()
        Dim folder As String = theApp.m_Config.GetSubFolder(Config.SubFolder_E.Warehouse)
        ' Tab-separated lines of ID and count: one line for 30004300 with count 5, then 300 lines
        ' for 10022700 with count 1, 301 lines in all; the session is later expected to hold 300
        ' entries in m_Warehouse1.
        IO.File.WriteAllText(IO.Path.Combine(folder, "wh1.txt"), "30004300" & vbTab & "5" & vbCrLf & String.Concat(Enumerable.Repeat("10022700" & vbTab & "1" & vbCrLf, 300)))
        WithClient("menu2", Sub(client, main)
                                WithDialogs(Sub() main.WarehouseToolStripMenuItem.PerformClick(),
                                            Sub(f)
                                                Dim w = CType(f, WarehouseForm)
                                                w.Wh1ComboBox.SelectedIndex = w.Wh1ComboBox.Items.IndexOf("wh1.txt")
                                                w.OKButton.PerformClick()
                                            End Sub)
                                ' These game packets must come in this order; 2552 is listed
                                ' twice, so two of them are expected.
                                Expect(client, 1500, 1528, 1519, 2550, 2552, 2552, 2553)
                                ' The chosen file name is kept in config slot 0, which is why a
                                ' new WarehouseForm preselects it.
                                Assert.Equal("wh1.txt", theApp.m_Config.m_Warehouse(0))
                                Assert.Equal(300, GetSession("menu2").GetGameConnection().m_Warehouse1.Count)
                                Dim again As New WarehouseForm
                                again.Show()
                                Assert.Equal("wh1.txt", again.Wh1ComboBox.Text)
                                again.Dispose()
                            End Sub)
    End Sub

    <Fact>
    Public Sub MapMoveFilterFindAndMove()
        WithClient("menu3", Sub(client, main)
                                Dim texts = WithDialogs(Sub() main.MoveMapToolStripMenuItem.PerformClick(),
                                            Sub(f)
                                                Dim m = CType(f, MapForm)
                                                ' OK with no map or location chosen must first give
                                                ' the message collected in texts.
                                                m.OKButton.PerformClick()
                                                ' Filtering by ダウン leaves two maps; Find with 西 then
                                                ' selects index 1 of that filtered list.
                                                m.KeywordComboBox.Text = "ダウン"
                                                m.FilterButton.PerformClick()
                                                Assert.Equal(2, m.MapListBox.Items.Count)
                                                m.KeywordComboBox.Text = "西"
                                                m.FindButton.PerformClick()
                                                Assert.Equal(1, m.MapListBox.SelectedIndex)
                                                ' Choosing the first filtered map and its second
                                                ' location makes OK send the move.
                                                m.MapListBox.SelectedIndex = 0
                                                m.LocationListView.Items(1).Selected = True
                                                m.OKButton.PerformClick()
                                                f.Close()
                                            End Sub)
                                Assert.Equal({"マップと座標を選択してください。"}, texts)
                                ' Keywords are remembered newest first: 西, then ダウン.
                                Assert.Equal({"西", "ダウン"}, theApp.m_Config.m_SeachKeyword.Take(2))
                                ' The move packet carries map ID 10024000 as an Int32 and the grid
                                ' cell 100, 180 as two bytes, and the window then shows the new
                                ' map's name.
                                Dim r = client.m_Game.ReceiveUntil(&H11FD)
                                Assert.Equal(10024000, r.ReadInt32())
                                Assert.Equal({100, 180}, {r.ReadByte(), r.ReadByte()}.Select(Function(b) CInt(b)))
                                WaitFor(Function() main.MapTextBox.Text = "ダウンタウン")
                            End Sub)
    End Sub

    <Fact>
    Public Sub MetamorphoseTurnsIntoThePartnersMonster()
        WithClient("menu4", Sub(client, main)
                                Dim ids As List(Of String) = Nothing
                                Dim lists As New List(Of String)
                                Dim texts = WithDialogs(Sub() main.MetamorToolStripMenuItem.PerformClick(),
                                            Sub(f)
                                                Dim m = CType(f, MetamorForm)
                                                ' Renders the group text and the partner IDs listed,
                                                ' so the list can be compared before and after a
                                                ' group is chosen.
                                                Dim listed = Function() m.GroupComboBox.Text & ": " & String.Join(" ", m.ParnerListBox.Items.Cast(Of CsvItem).Select(Function(x) x.m_ItemID))
                                                lists.Add(listed())
                                                ' Choosing ネコマタ narrows the three partners to
                                                ' 10050100 and 10050300.
                                                m.GroupComboBox.SelectedItem = "ネコマタ"
                                                lists.Add(listed())
                                                ' OK before any partner is selected yields the
                                                ' message asserted below; after the first partner is
                                                ' selected, OK transforms the character and fills
                                                ' the motion list.
                                                m.OKButton.PerformClick()
                                                m.ParnerListBox.SelectedIndex = 0
                                                m.OKButton.PerformClick()
                                                ids = m.MortionListBox.Items.Cast(Of SubSystem.Motion).Select(Function(x) x.ID).ToList()
                                                ' Selecting index 1 sends motion 700; it is the
                                                ' second of the two &H121C packets read below, after
                                                ' 113.
                                                m.MortionListBox.SelectedIndex = 1
                                                f.Close()
                                            End Sub)
                                Assert.Equal({"パートナーを選択してください。"}, texts)
                                Assert.Equal({"(すべて): 10050100 10050300 10050400", "ネコマタ: 10050100 10050300"}, lists)
                                Expect(client, &H1389, &H20D)
                                ' Equip looks slot 0 now holds 10010100, and packets &H1389 and
                                ' &H20D have arrived in that order.
                                Assert.Equal(10010100, GetSession("menu4").GetSelectedCharacter().m_EquipLooks(0))
                                Assert.Equal({"113", "700", "800"}, ids)
                                Dim sentMotions As New List(Of Short)
                                For i As Integer = 1 To 2
                                    Dim r = client.m_Game.ReceiveUntil(&H121C)
                                    r.ReadInt32()
                                    sentMotions.Add(r.ReadInt16())
                                Next
                                Assert.Equal(New Short() {113, 700}, sentMotions)
                            End Sub)
    End Sub

    <Fact>
    Public Sub InventoryAddsSavesLoadsAndClears()
        WithClient("menu5", Sub(client, main)
                                Dim chara = GetSession("menu5").GetSelectedCharacter()
                                Dim f As New InventoryForm
                                f.Show()
                                ' Category index 2 must list 31000100 and 31070100, or the
                                ' FindIndex lookups leave nothing selected.
                                f.Cat1ComboBox.SelectedIndex = 2
                                f.ItemListBox.SelectedIndex = f.ItemListBox.Items.Cast(Of CsvItem).ToList().FindIndex(Function(i) i.m_ItemID = 31000100)
                                f.CountTextBox.Text = "5"
                                f.AddButton.PerformClick()
                                ' Each add is confirmed by packet &H9D4 and appears as the last
                                ' entry of the character's items.
                                Expect(client, &H9D4)
                                Assert.Equal(5, chara.m_Items.Last().m_Count)
                                ' If the list allows several selections, setting SelectedIndex
                                ' adds to the selection, so it is cleared first and only 31070100
                                ' is added.
                                f.ItemListBox.ClearSelected()
                                f.ItemListBox.SelectedIndex = f.ItemListBox.Items.Cast(Of CsvItem).ToList().FindIndex(Function(i) i.m_ItemID = 31070100)
                                f.AddButton.PerformClick()
                                Expect(client, &H9D4)
                                Assert.Equal(1, chara.m_Items.Last().m_Count)

                                f.FilenameComboBox.Text = "bag"
                                ' Save shows a confirmation box; any message other than that one
                                ' fails the test.
                                Assert.Empty(WithDialogs(Sub() f.SaveButton.PerformClick()).Where(Function(t) t <> "保存しました。"))
                                ' The saved file is read as Shift-JIS, one item per line as ID,
                                ' count and item name separated by tabs.
                                Dim saved = IO.File.ReadAllLines(IO.Path.Combine(f.FolderTextBox.Text, "bag.txt"), Text.Encoding.GetEncoding("SJIS"))
                                Assert.Contains("31000100" & vbTab & "5" & vbTab & "木の箱", saved)

                                ' Clear empties the body storage, confirmed by packet &H9CE; Load
                                ' then restores one body item per saved line.
                                f.ClearButton.PerformClick()
                                Expect(client, &H9CE)
                                Assert.Empty(chara.m_Items.Where(Function(i) i.m_StoragePos = Item.StoragePos.SP_Body))
                                f.LoadButton.PerformClick()
                                Assert.Equal(saved.Length, chara.m_Items.Where(Function(i) i.m_StoragePos = Item.StoragePos.SP_Body).Count())

                                ' A slash in the name makes Save refuse with a single message.
                                f.FilenameComboBox.Text = "a/b"
                                Assert.Equal({"ファイル名に使用できない文字が含まれています。"}, WithDialogs(Sub() f.SaveButton.PerformClick()))
                                f.Dispose()
                            End Sub)
    End Sub

    <Fact>
    Public Sub GardenSaveAndLoadWithAGardenOut()
        WithClient("menu6", Sub(client, main)
                                Dim chara = GetSession("menu6").GetSelectedCharacter()
                                ' Opcode 2500 carries the inventory index of item 10022700, a
                                ' zero, and the bytes 10 and 20, so that a garden is out before
                                ' saving; the server answers with 2501, 2502, 3000 and 5005.
                                Dim pw As New PacketWriter()
                                pw.Init(2500)
                                pw.WD(chara.m_Items.First(Function(i) i.m_ItemID = 10022700).m_Index).WD(0).WB(10).WB(20)
                                client.m_Game.Send(pw)
                                Expect(client, 2501, 2502, 3000, 5005)
                                Dim f As New GardenForm
                                f.Show()
                                f.FilenameComboBox.Text = "g1"
                                WithDialogs(Sub() f.SaveButton.PerformClick())
                                Assert.True(IO.File.Exists(IO.Path.Combine(f.FolderTextBox.Text, "g1.xml")))
                                ' Zeroing base unit 3 lets the load prove it restores 30001200
                                ' from g1.xml.
                                theApp.m_GardenManager.m_Garden.BaseUnit(3) = 0
                                ' Save appended .xml to g1, while Load is given the full file
                                ' name.
                                f.FilenameComboBox.Text = "g1.xml"
                                WithDialogs(Sub() f.LoadButton.PerformClick())
                                Assert.Equal(30001200, theApp.m_GardenManager.m_Garden.BaseUnit(3))
                                f.FilenameComboBox.Text = "none.xml"
                                Assert.Equal({"ファイルが存在しません。"}, WithDialogs(Sub() f.LoadButton.PerformClick()))
                                f.Dispose()
                            End Sub)
    End Sub

    <Fact>
    Public Sub CharacterEditorShowsEditsAndSaves()
        Dim acc = NewAccount("menu7")
        ' The second character, named 二人目 with face 4, is written to the account file before the
        ' main window lists the account.
        acc.m_Character(1).chara_name = "二人目"
        acc.m_Character(1).face = 4
        Dim file As String = IO.Path.Combine(theApp.m_Config.GetSubFolder(Config.SubFolder_E.Account), "menu7.xml")
        Account.Serialize(file, acc)
        Dim main = OpenMain("menu7")
        Dim edit = Sub(f As Form)
                       Dim c = CType(f, CharaEditForm)
                       ' SelChara2Label_Click is private, so reflection selects the second
                       ' character; the editor then shows its name and face 4, and face is changed
                       ' to 8.
                       GetType(CharaEditForm).GetMethod("SelChara2Label_Click", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(c, {Nothing, Nothing})
                       Assert.Equal("二人目", c.NameTextBox.Text)
                       Assert.Equal("4", c.FaceTextBox.Text)
                       c.FaceTextBox.Text = "8"
                   End Sub
        WithDialogs(Sub() main.キャラクターCToolStripMenuItem.PerformClick(), Sub(f)
                                                                                   edit(f)
                                                                                   CType(f, CharaEditForm).CloseButton.PerformClick()
                                                                               End Sub)
        ' Close discarded the edit: the file still holds face 4.
        Assert.Equal(4, Account.Deserialize(file).m_Character(1).face)
        Dim texts = WithDialogs(Sub() main.キャラクターCToolStripMenuItem.PerformClick(), Sub(f)
                                                                                               edit(f)
                                                                                               CType(f, CharaEditForm).OKButton.PerformClick()
                                                                                           End Sub)
        ' OK asks whether to save, WithDialogs answers Yes, a confirmation follows, and the file
        ' then holds face 8.
        Assert.Equal({"保存しますか？", "保存しました。"}, texts)
        Assert.Equal(8, Account.Deserialize(file).m_Character(1).face)
        main.Dispose()
    End Sub

    <Fact>
    Public Sub PreferencesSaveOnlyAFolderHoldingEco()
        TestApp.Start()
        Dim f As New PreferanceForm
        f.Show()
        ' The path starts at EcoFolder because Start wrote a config holding it.
        Assert.Equal(EcoFolder, f.PathTextBox.Text)
        f.PathTextBox.Text = IO.Path.GetTempPath()
        ' The temp folder is expected to lack the ECO files, so OK refuses it; only the start of
        ' the message is fixed.
        Assert.StartsWith("対象のパスが存在しません。", WithDialogs(Sub() f.OkButton.PerformClick()).Single())
        Dim config As String = IO.Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "Config.xml")
        ' Deleting Config.xml first means finding EcoFolder in it proves OK saved the config.
        IO.File.Delete(config)
        f.PathTextBox.Text = EcoFolder
        f.OkButton.PerformClick()
        Assert.Contains(EcoFolder, IO.File.ReadAllText(config))
    End Sub

    <Fact>
    Public Sub VersionInfoGoesToTheClientAndTheAboutBox()
        WithClient("menu8", Sub(client, main)
                                Dim product As String = Nothing
                                WithDialogs(Sub() main.VersionInfoMenuItem.PerformClick(), Sub(f)
                                                                                              product = CType(f, AboutBoxForm).LabelProductName.Text
                                                                                              f.Close()
                                                                                          End Sub)
                                Assert.Equal("EcoDresserver", product)
                                ' The version text also reaches the client as message packet &HBF,
                                ' whose string after a leading Int32 is バージョン情報.
                                Dim r = client.m_Message.ReceiveUntil(&HBF)
                                r.ReadInt32()
                                Assert.Equal("バージョン情報", r.ReadTSTR())
                            End Sub)
    End Sub
End Class
