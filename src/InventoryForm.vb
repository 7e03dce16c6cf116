''' <summary>
''' Lets the user pick items from game item lists and add them to the selected character's inventory
''' over the session's game connection, and save or load inventory files in a chosen folder. On
''' load, the form builds one spec-ID list per top-level category, and the category combo selection
''' decides which item file and spec IDs the list box shows. The second combo box narrows the list
''' to one spec ID, and SetList runs the keyword filter against that choice. The add, load and clear
''' actions all pass through the session's selected character, and each does nothing when there is
''' no session or no selected character.
''' </summary>
Public Class InventoryForm
    Public m_Session As Session

    Private m_TargetList As CsvItemFile
    ''' <summary>
    ''' Holds one spec ID and a name. ToString returns the ID, so the category combo box shows the
    ''' bare spec ID.
    ''' </summary>
    Private Class SpecID
        Public m_SpecID As String
        Public m_Name As String
        Public Overrides Function ToString() As String
            Return m_SpecID
        End Function
    End Class
    ''' <summary>
    ''' Groups the spec IDs of one top-level category together with the item file they are filtered
    ''' from.
    ''' </summary>
    Private Class SpecIDList
        Inherits List(Of SpecID)
        Protected m_ItemFile As CsvItemFile
        Public ReadOnly Property ItemFile As CsvItemFile
            Get
                Return m_ItemFile
            End Get
        End Property
        Public Sub New(ByVal ItemFile As CsvItemFile)
            m_ItemFile = ItemFile
        End Sub
        Public Sub AddSpecID(ByVal s As String, ByVal n As String)
            Dim i As New SpecID
            i.m_SpecID = s
            i.m_Name = n
            Me.Add(i)
        End Sub
        ''' <summary>
        ''' Returns the IDs in the order they were added. SetList passes this array to Filter when
        ''' the "all" entry is selected.
        ''' </summary>
        Public Function GetSpecIDList() As String()
            Dim l As New List(Of String)
            For Each sp In Me
                l.Add(sp.m_SpecID)
            Next
            Return l.ToArray
        End Function
    End Class
    ''' <summary>
    ''' Its index matches Cat1ComboBox's index, so entry 0 is Item7, 1 is Partner and 2 is
    ''' Furniture, following the order the combo items are added in the Load handler.
    ''' </summary>
    Private m_SpecIDList() As SpecIDList

    ''' <summary>
    ''' Puts the selected character's inventory filename first, followed by every other file in the
    ''' folder. Any exception from reading the folder, such as a missing path, is shown in a message
    ''' box, leaving only the character's filename listed.
    ''' </summary>
    Private Sub ShowFilelist()
        Dim CurrentInventoryFilename = String.Empty
        FilenameComboBox.Items.Clear()
        If (m_Session IsNot Nothing) AndAlso (m_Session.GetSelectedCharacter IsNot Nothing) Then
            CurrentInventoryFilename = m_Session.GetSelectedCharacter.m_InventoryFilename
            FilenameComboBox.Items.Add(CurrentInventoryFilename)
        End If

        Dim folder As String = FolderTextBox.Text
        Try
            Dim files As String() = System.IO.Directory.GetFiles(folder)
            Dim li As New List(Of String)
            For i = 0 To files.Length - 1
                Dim f As String = System.IO.Path.GetFileName(files(i))
                ' Skips the folder's copy of the current filename so that it is not listed twice.
                If CurrentInventoryFilename = String.Empty OrElse CurrentInventoryFilename <> f Then
                    li.Add(f)
                End If
            Next
            FilenameComboBox.Items.AddRange(li.ToArray)
            If CurrentInventoryFilename <> String.Empty Then
                FilenameComboBox.SelectedText = CurrentInventoryFilename
            End If
        Catch ex As Exception
            MessageBox.Show(ex.Message)
        End Try
    End Sub

    Private Sub InventoryForm_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        ' Replaces any session set on the public field with the application's session 0.
        m_Session = theApp.m_Sessions.GetSession(0)
        Me.FolderTextBox.Text = theApp.m_Config.GetSubFolder(Config.SubFolder_E.Inventory)
        KeywordComboBox.Items.Clear()
        KeywordComboBox.Items.AddRange(theApp.m_Config.m_SeachKeyword.ToArray)
        Me.ItemCountLabel.Text = "現在のアイテム数："

        ShowFilelist()
        Cat1ComboBox.Items.Add("装備")
        Cat1ComboBox.Items.Add("パートナー")
        Cat1ComboBox.Items.Add("家具")
        Dim Furniture As New SpecIDList(theApp.m_EcoItemFile)
        Dim Item7 As New SpecIDList(theApp.m_EcoItem7File)
        Dim Partner As New SpecIDList(theApp.GetPartnerManager)

        Furniture.AddSpecID("FG_FLYING_SAIL", "")
        Furniture.AddSpecID("FG_GARDEN_FLOOR", "")
        Furniture.AddSpecID("FG_GARDEN_MODELHOUSE", "")
        Furniture.AddSpecID("FG_ROOM_FLOOR", "")
        Furniture.AddSpecID("FG_ROOM_WALL", "")
        Furniture.AddSpecID("FURNITURE", "")

        For Each sp In theApp.m_EcoItem7File.GetSpecIDList
            Item7.AddSpecID(sp, "")
        Next
        For Each sp In theApp.GetPartnerManager.m_SpecID
            Partner.AddSpecID(sp, "")
        Next
        ' This must be assigned before SelectedIndex is set below. Setting the index raises
        ' Cat1ComboBox_SelectedIndexChanged, which reads this array.
        m_SpecIDList = New SpecIDList() {Item7, Partner, Furniture}
        Cat1ComboBox.SelectedIndex = 0

        ' Without a session every inventory action would do nothing, so its buttons are disabled.
        For Each b In New Button() {Me.LoadButton, Me.SaveButton, Me.ClearButton, Me.Add1Button, Me.AddButton}
            b.Enabled = (m_Session IsNot Nothing)
        Next

    End Sub

    ''' <summary>
    ''' On success it may rewrite the combo text, and callers then build the path from
    ''' FilenameComboBox.Text. For example, "bag" becomes "bag.txt", while "bag.dat" stays
    ''' unchanged.
    ''' </summary>
    Private Function CheckFilename() As Boolean
        Dim filename As String = Trim(FilenameComboBox.Text)
        If filename = String.Empty Then
            MessageBox.Show("ファイル名を入力してください。", "情報", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            Return False
        ElseIf filename.IndexOfAny(System.IO.Path.GetInvalidFileNameChars) >= 0 Then
            MessageBox.Show("ファイル名に使用できない文字が含まれています。", "情報", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            Return False
        ElseIf System.IO.Path.GetExtension(filename) = "" Then
            FilenameComboBox.Text = System.IO.Path.ChangeExtension(filename, "txt")
        End If
        Return True
    End Function

    Private Sub SaveButton_Click(sender As Object, e As EventArgs) Handles SaveButton.Click
        If CheckFilename() = False Then
            Return
        End If

        Dim filename As String = System.IO.Path.Combine(FolderTextBox.Text, FilenameComboBox.Text)
        If m_Session IsNot Nothing Then
            Dim chara As Character = m_Session.GetSelectedCharacter
            If chara IsNot Nothing Then
                ' Asks before overwriting. Answering No aborts without saving.
                If System.IO.File.Exists(filename) Then
                    If MessageBox.Show("ファイルを上書きしますか？", "確認", MessageBoxButtons.YesNo, MessageBoxIcon.Question) = Windows.Forms.DialogResult.No Then
                        Return
                    End If
                End If
                If chara.m_Items.SaveFile(filename, True) = True Then
                    MessageBox.Show("保存しました。", "情報", MessageBoxButtons.OK, MessageBoxIcon.Information)
                End If
            End If
        End If
    End Sub

    Private Sub LoadButton_Click(sender As Object, e As EventArgs) Handles LoadButton.Click
        If CheckFilename() = False Then
            Return
        End If

        Dim filename As String = System.IO.Path.Combine(FolderTextBox.Text, FilenameComboBox.Text)
        If m_Session IsNot Nothing Then
            Dim chara As Character = m_Session.GetSelectedCharacter
            If chara IsNot Nothing Then
                If System.IO.File.Exists(filename) Then
                    m_Session.GetGameConnection.UI_ClearItemInventory()
                    ' Counts read from the file are clamped to the range 1 to 999 before being
                    ' sent. For example, 0 becomes 1 and 1500 becomes 999.
                    Dim ItemList As New ItemList(-1, Item.StoragePos.Inventory, 0, 100 - chara.m_Items.Count)
                    ItemList.LoadFile(filename)
                    Dim idl As New List(Of Integer)
                    Dim cl As New List(Of Short)
                    For Each i In ItemList
                        idl.Add(i.m_ItemID)
                        Dim c As Short = i.m_Count
                        If c < 1 Then
                            c = 1
                        ElseIf c > 999 Then
                            c = 999
                        End If
                        cl.Add(c)
                    Next
                    ' The inventory is cleared right before the add call, so the file's contents
                    ' replace the current inventory instead of adding to it.
                    m_Session.GetGameConnection.UI_ClearItemInventory()
                    m_Session.GetGameConnection.UI_AddItemInventory(idl.ToArray, cl.ToArray)
                Else
                    MessageBox.Show("ファイルが存在しません。", "情報", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                End If
            End If
        End If
    End Sub

    Private Sub ClearButton_Click(sender As Object, e As EventArgs) Handles ClearButton.Click
        If m_Session IsNot Nothing Then
            Dim chara As Character = m_Session.GetSelectedCharacter
            If chara IsNot Nothing Then
                m_Session.GetGameConnection.UI_ClearItemInventory()
            End If
        End If
    End Sub

    ''' <summary>
    ''' Changing the category resets the sub-category to entry 0. That raises
    ''' Cat2ComboBox_SelectedIndexChanged, which refreshes the list through SetList.
    ''' </summary>
    Private Sub Cat1ComboBox_SelectedIndexChanged(sender As Object, e As EventArgs) Handles Cat1ComboBox.SelectedIndexChanged
        m_TargetList = m_SpecIDList(Cat1ComboBox.SelectedIndex).ItemFile
        Cat2ComboBox.Items.Clear()
        Cat2ComboBox.Items.Add("(すべて)")
        Cat2ComboBox.Items.AddRange(m_SpecIDList(Cat1ComboBox.SelectedIndex).ToArray)
        Cat2ComboBox.SelectedIndex = 0
    End Sub

    Private Sub Cat2ComboBox_SelectedIndexChanged(sender As Object, e As EventArgs) Handles Cat2ComboBox.SelectedIndexChanged
        SetList(Trim(KeywordComboBox.Text))
    End Sub

    ''' <summary>
    ''' Requires m_TargetList to be set by a prior category selection. Index 0 filters by all spec
    ''' IDs of the category, and any other index filters by the single SpecID object stored in the
    ''' combo.
    ''' </summary>
    Private Sub SetList(FilterText As String)
        Dim flist As CsvItemFile
        If (Cat2ComboBox.SelectedIndex = 0) Then
            flist = m_TargetList.Filter(m_SpecIDList(Cat1ComboBox.SelectedIndex).GetSpecIDList, FilterText)
        Else
            Dim category As SpecID = Cat2ComboBox.SelectedItem
            flist = m_TargetList.Filter({category.m_SpecID}, FilterText)
        End If
        ItemListBox.Items.Clear()
        ItemListBox.Items.AddRange(flist.m_Items.ToArray)
    End Sub

    Private Sub CloseButton_Click(sender As Object, e As EventArgs) Handles CloseButton.Click
        Me.Close()
    End Sub

    ''' <summary>
    ''' Records the keyword in the history only after the list has been refiltered.
    ''' </summary>
    Private Sub FilterButton_Click(sender As Object, e As EventArgs) Handles FilterButton.Click
        SetList(Trim(KeywordComboBox.Text))
        UpdateList()
    End Sub

    ''' <summary>
    ''' Searches forward from the item after the current selection and wraps around to the top. With
    ''' 5 items and index 2 selected, it checks 3 to 4 and then 0 to 2. If the last item or nothing
    ''' is selected, the start is 0, and the second loop is empty.
    ''' </summary>
    Private Sub FindButton_Click(sender As Object, e As EventArgs) Handles FindButton.Click
        If KeywordComboBox.Text = String.Empty Then
            Return
        End If

        Dim InitialIndex As Integer = ItemListBox.SelectedIndex + 1
        Dim LastIndex As Integer = ItemListBox.Items.Count - 1
        If InitialIndex > LastIndex Then
            InitialIndex = 0
        End If
        For i = InitialIndex To LastIndex
            If ItemListBox.Items(i).ToString.Contains(KeywordComboBox.Text) Then
                ItemListBox.ClearSelected()
                ItemListBox.SelectedIndex = i
                UpdateList()
                Return
            End If
        Next
        For i = 0 To InitialIndex - 1
            If ItemListBox.Items(i).ToString.Contains(KeywordComboBox.Text) Then
                ItemListBox.ClearSelected()
                ItemListBox.SelectedIndex = i
                UpdateList()
                Return
            End If
        Next
    End Sub

    ''' <summary>
    ''' Puts a new, non-blank keyword at the front of the combo history and stores it in the config.
    ''' Keywords already present are not moved.
    ''' </summary>
    Private Sub UpdateList()
        Dim NewKeyword As String = KeywordComboBox.Text
        If (Trim(NewKeyword) <> "") AndAlso (KeywordComboBox.Items.Contains(NewKeyword) = False) Then
            KeywordComboBox.Items.Insert(0, NewKeyword)
            theApp.m_Config.AddSearchKeyword(NewKeyword)
        End If
    End Sub
    Private Sub ItemListBox_KeyDown(sender As Object, e As KeyEventArgs) Handles ItemListBox.KeyDown
        ' Ctrl+A selects every item. BeginUpdate and EndUpdate stop the list from redrawing after
        ' each SetSelected call.
        If e.Control AndAlso (e.KeyCode = Keys.A) Then
            ItemListBox.BeginUpdate()
            For i = 0 To ItemListBox.Items.Count - 1
                ItemListBox.SetSelected(i, True)
            Next
            ItemListBox.EndUpdate()
        End If
    End Sub

    Private Sub Add1Button_Click(sender As Object, e As EventArgs) Handles Add1Button.Click
        AddInventory(1)
    End Sub

    ''' <summary>
    ''' Falls back to a count of 1 when the text box is not numeric.
    ''' </summary>
    Private Sub AddButton_Click(sender As Object, e As EventArgs) Handles AddButton.Click
        Dim Count As Short = 1
        If IsNumeric(CountTextBox.Text) Then
            Count = CountTextBox.Text
        End If
        AddInventory(Count)
    End Sub

    ''' <summary>
    ''' Sends every selected item in one call. Non-stackable items always get a count of 1. For
    ''' example, with Count 5 and a stackable item A plus a non-stackable item B, the counts sent
    ''' are {5, 1}.
    ''' </summary>
    Private Sub AddInventory(ByVal Count As Short)
        If m_Session IsNot Nothing Then
            Dim chara As Character = m_Session.GetSelectedCharacter
            If chara IsNot Nothing Then
                Dim idl As New List(Of Integer)
                Dim cl As New List(Of Short)
                For Each o In ItemListBox.SelectedItems
                    Dim c As CsvItem = o
                    idl.Add(c.m_ItemID)
                    cl.Add(IIf(c.m_Stackable, Count, 1))
                Next
                m_Session.GetGameConnection.UI_AddItemInventory(idl.ToArray, cl.ToArray)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Adds the selected items with a count of 1, the same as Add1Button.
    ''' </summary>
    Private Sub ItemListBox_DoubleClick(sender As Object, e As EventArgs) Handles ItemListBox.DoubleClick
        AddInventory(1)
    End Sub
End Class
