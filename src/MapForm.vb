''' <summary>
''' Lets the user pick a map and a location on it, then asks the session's game connection to move
''' there. Loading fills the map list unfiltered and the keyword box from the saved config keywords.
''' Selecting a map loads its warp locations into the list view. Filter and Find both use the
''' keyword text, and each new non-blank keyword is put at the top of the box and saved to the
''' config. OK is enabled only if m_Session was set before the form loaded.
''' </summary>
Public Class MapForm
    Public m_Session As Session
    Private Sub MapForm_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        theApp.m_MapManager.SetListBox(MapListBox, String.Empty)

        KeywordComboBox.Items.Clear()
        KeywordComboBox.Items.AddRange(theApp.m_Config.m_SeachKeyword.ToArray)

        OKButton.Enabled = (m_Session IsNot Nothing)
    End Sub
    Private Sub MapListBox_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MapListBox.SelectedIndexChanged
        Dim map As SubSystem.Map = MapListBox.SelectedItem
        ' The warps are loaded and listed whatever LoadMAP returns; only the size label depends on
        ' it.
        map.LoadWarp()
        map.SetListView(LocationListView)
        If map.LoadMAP() Then

            MapSizeLabel.Text = "サイズ：" & map.m_MapSize.Width.ToString & "," & map.m_MapSize.Height.ToString
        Else
            MapSizeLabel.Text = "サイズ：不明"
        End If
    End Sub
    Private Sub CloseButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CloseButton.Click
        Me.DialogResult = Windows.Forms.DialogResult.Cancel
        Me.Close()
    End Sub
    Private Sub OKButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles OKButton.Click
        If MapListBox.SelectedIndex >= 0 AndAlso LocationListView.SelectedItems.Count > 0 Then
            Dim map As SubSystem.Map = MapListBox.SelectedItem
            ' The Tag of the first selected row holds the EEF whose X and Y are sent as the
            ' destination.
            Dim eef As SubSystem.Map.EEF = LocationListView.SelectedItems(0).Tag
            m_Session.GetGameConnection.UI_MoveMap(map.m_MapID, eef.m_X, eef.m_Y)
        Else
            MessageBox.Show("マップと座標を選択してください。", "情報", MessageBoxButtons.OK, MessageBoxIcon.Information)
        End If
    End Sub

    Private Sub FilterButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles FilterButton.Click
        ' Rebuilds the map list from the manager, filtered by the keyword, then records the
        ' keyword.
        theApp.m_MapManager.SetListBox(MapListBox, KeywordComboBox.Text)
        UpdateList()
    End Sub

    Private Sub FindButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles FindButton.Click
        If KeywordComboBox.Text = String.Empty Then
            Return
        End If
        ' Search starts just after the current selection and wraps to the top. With 10 items and
        ' item 9 selected, sidx 10 passes eidx and restarts at 0, so the first loop scans every
        ' item and the second scans none.
        Dim sidx As Integer = MapListBox.SelectedIndex + 1
        Dim eidx As Integer = MapListBox.Items.Count - 1
        If sidx > eidx Then
            sidx = 0
        End If

        ' With item 3 of 10 selected, this loop scans items 4 to 9, then the second loop scans 0
        ' to 3, so the current item is checked last.
        For idx As Integer = sidx To eidx
            If MapListBox.Items(idx).ToString.Contains(KeywordComboBox.Text) Then
                MapListBox.SelectedIndex = idx
                UpdateList()
                Return
            End If
        Next
        For idx As Integer = 0 To sidx - 1
            If MapListBox.Items(idx).ToString.Contains(KeywordComboBox.Text) Then
                MapListBox.SelectedIndex = idx
                UpdateList()
                Return
            End If
        Next
    End Sub
    Private Sub UpdateList()
        Dim text As String = KeywordComboBox.Text
        If Trim(text) = "" Then
            Return
        End If
        ' The duplicate check is an exact match, so the same word with different spacing is stored
        ' again.
        If KeywordComboBox.Items.Contains(text) Then
        Else
            KeywordComboBox.Items.Insert(0, text)
            theApp.m_Config.AddSearchKeyword(text)
        End If
    End Sub
End Class
