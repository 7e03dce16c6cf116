''' <summary>
''' Checks what TestApp.Start loads and opens, then drives the map, motion and inventory forms and
''' the partner and garden managers against that data. The exact counts, IDs and names asserted come
''' from the test data files, not from code here.
''' </summary>
Public Class DataTests

    <Fact>
    Public Sub StartLoadsTheDataAndOpensTheListeners()
        TestApp.Start()
        Assert.Equal("見習い兵士の制服", theApp.m_EcoItemFile.GetElement(10022700).m_Name)
        Assert.Equal("ボディスーツ", theApp.m_ItemManager.GetElement(50010100).m_Name)
        ' Each of the three ports must accept a TCP connection once Start has run; each client is
        ' disposed at once.
        For Each port In {12200, 12000, 12102}
            Using c As New Net.Sockets.TcpClient("127.0.0.1", port)
                Assert.True(c.Connected)
            End Using
        Next
    End Sub

    <Fact>
    Public Sub StartWithoutEcoFolderOpensThePreferences()
        TestApp.Start()
        ' theApp is swapped for a fresh instance whose ECO folder does not exist, and it is
        ' restored in Finally so later tests keep the started app.
        Dim app As EcoDresserverApp = theApp
        Try
            theApp = New EcoDresserverApp
            theApp.m_Config.m_EcoFolder = IO.Path.Combine(EcoFolder, "missing")
            Dim opened As Form = Nothing
            Dim started As Boolean
            ' The handler records whatever form Start opens and closes it so Start can return; the
            ' form must be PreferanceForm and Start must return False.
            WithDialogs(Sub() started = theApp.Start(), Sub(f)
                                                            opened = f
                                                            f.Close()
                                                        End Sub)
            Assert.IsType(Of PreferanceForm)(opened)
            Assert.False(started)
        Finally
            theApp = app
            LibEcoDr.InitializeW(EcoFolder)
        End Try
    End Sub

    <Fact>
    Public Sub MapListWarpsAndSize()
        TestApp.Start()
        Dim f As New MapForm
        f.Show()
        Assert.Equal(5, f.MapListBox.Items.Count)
        ' Map index 2 has two locations and size 0,0; map index 1 reports 200 by 200 and shows 100
        ' in the fourth column of its first location.
        f.MapListBox.SelectedIndex = 2
        Assert.Equal(2, f.LocationListView.Items.Count)
        Assert.Equal("サイズ：0,0", f.MapSizeLabel.Text)
        f.MapListBox.SelectedIndex = 1
        Assert.Equal("100", f.LocationListView.Items(0).SubItems(3).Text)
        Assert.Equal("サイズ：200,200", f.MapSizeLabel.Text)
        f.Dispose()
    End Sub

    <Fact>
    Public Sub MotionListsWithAndWithoutFilterAndOfAMonster()
        TestApp.Start()
        Dim f As New MortionForm
        f.Show()
        ' With the filter off the list holds every motion including ID 0; with it on, ID 0 is gone
        ' and 502 and 700 carry names.
        f.FilterCheckBox.Checked = False
        Dim all = f.MortionListBox.Items.Cast(Of SubSystem.Motion).Select(Function(m) m.ID).ToList()
        f.FilterCheckBox.Checked = True
        Dim named = f.MortionListBox.Items.Cast(Of SubSystem.Motion).ToList()
        Assert.Contains("0", all)
        Assert.DoesNotContain("0", named.Select(Function(m) m.ID))
        Assert.Equal("気絶", named.First(Function(m) m.ID = "502").Name)
        Assert.Equal("パートナー連動", named.First(Function(m) m.ID = "700").Name)

        theApp.GetMotionManager().SetPartnerMortionList("1200_3", f.MortionListBox)
        ' For partner 1200_3 only three motions are listed; ToString output is normalized by
        ' collapsing double spaces and trimming, so 800 appears with no name after it.
        Assert.Equal({"113 座る", "700 パートナー連動", "800"}, f.MortionListBox.Items.Cast(Of Object).Select(Function(m) m.ToString().Replace("  ", " ").Trim()))
        f.Dispose()
    End Sub

    <Fact>
    Public Sub PartnerGroups()
        TestApp.Start()
        Dim pm = theApp.GetPartnerManager()
        ' Filter takes group names and a keyword: ネコマタ alone yields two partners, and adding the
        ' keyword 衣装 narrows that to 10050300.
        Assert.Equal({10050100, 10050300}, pm.Filter({"ネコマタ"}, "").m_Items.Select(Function(i) i.m_ItemID))
        Assert.Equal({10050200}, pm.Filter({"騎乗"}, "").m_Items.Select(Function(i) i.m_ItemID))
        Assert.Equal({10050400}, pm.Filter({"ハートメイト"}, "").m_Items.Select(Function(i) i.m_ItemID))
        Assert.Equal({10050300}, pm.Filter({"ネコマタ"}, "衣装").m_Items.Select(Function(i) i.m_ItemID))
    End Sub

    <Fact>
    Public Sub InventoryKindsAndCategories()
        TestApp.Start()
        Dim f As New InventoryForm
        f.Show()
        ' The list starts with 18 items and the SHOES category leaves three. Cat1 indexes 1 and 2
        ' then give 4 and 9 items, and the keyword 椅子 narrows the list to 31070100.
        Assert.Equal(18, f.ItemListBox.Items.Count)
        f.Cat2ComboBox.SelectedIndex = f.Cat2ComboBox.Items.Cast(Of Object).ToList().FindIndex(Function(o) o.ToString() = "SHOES")
        Assert.Equal({50240600, 50060300, 50060350}, f.ItemListBox.Items.Cast(Of CsvItem).Select(Function(i) i.m_ItemID))
        f.Cat1ComboBox.SelectedIndex = 1
        Assert.Equal(4, f.ItemListBox.Items.Count)
        f.Cat1ComboBox.SelectedIndex = 2
        Assert.Equal(9, f.ItemListBox.Items.Count)
        f.KeywordComboBox.Text = "椅子"
        f.FilterButton.PerformClick()
        Assert.Equal({31070100}, f.ItemListBox.Items.Cast(Of CsvItem).Select(Function(i) i.m_ItemID))
        f.Dispose()
    End Sub

    <Fact>
    Public Sub FurnitureUseAndGardenSaveLoad()
        TestApp.Start()
        Dim gm As New SubSystem.GardenManager
        gm.Create("gardenacc", 1)
        Dim ids As New List(Of Integer)
        For Each id In {31070100, 31300100, 31163201, 31000100}
            ids.Add(gm.PutFurniture(False, New Item With {.m_ItemID = id, .m_Count = 1}, {1, 2, 3, 0, 0, 0}).InstanceID)
        Next
        Dim m1, m2 As Short, ev As Integer
        ' UseFurniture returns what the piece does and fills m1, m2 and ev by reference; the first
        ' use of 31070100 gives motion 622 and the second gives 111.
        Assert.Equal(SubSystem.GardenManager.UseResult.Motion, gm.UseFurniture(ids(0), m1, m2, ev))
        Assert.Equal(622, m1)
        gm.UseFurniture(ids(0), m1, m2, ev)
        Assert.Equal(111, m1)
        ' 31300100 opens the partner menu with event 31300000, and 31163201 opens the sky menu,
        ' whose event maps to sky 4. 31000100 and the unknown instance ID 99999 both give None.
        Assert.Equal(SubSystem.GardenManager.UseResult.PartnerMenu, gm.UseFurniture(ids(1), m1, m2, ev))
        Assert.Equal(31300000, ev)
        Assert.Equal(SubSystem.GardenManager.UseResult.SkyMenu, gm.UseFurniture(ids(2), m1, m2, ev))
        Assert.Equal(4, gm.GetSkyID(ev))
        Assert.Equal(SubSystem.GardenManager.UseResult.None, gm.UseFurniture(ids(3), m1, m2, ev))
        Assert.Equal(SubSystem.GardenManager.UseResult.None, gm.UseFurniture(99999, m1, m2, ev))

        Dim file As String = IO.Path.Combine(theApp.m_Config.GetSubFolder(Config.SubFolder_E.Garden), "saved.xml")
        ' The saved file is read into a fresh manager, which must keep base unit 3 and find the
        ' furniture under the same instance ID.
        Assert.True(gm.Serialize(file))
        Dim loaded As New SubSystem.GardenManager
        Assert.True(loaded.Deserialize(file))
        Assert.Equal(30001200, loaded.m_Garden.BaseUnit(3))
        Assert.Equal(31163201, loaded.GetFurniture(ids(2)).m_ItemID)
    End Sub
End Class
