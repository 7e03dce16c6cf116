''' <summary>
''' Lets the user pick a partner, grouped by spec ID, metamorphose the session's character into that
''' partner's sealed monster, and then play motions on it. Loading fills the group combo box, whose
''' SelectedIndexChanged handler refills the partner list through the partner manager's Filter. OK
''' sends the metamorphose request and loads the matching motion list, and picking a motion sends it
''' over the same game connection. m_Session must be set before the form loads, because OK stays
''' disabled without it and the motion handler returns early.
''' </summary>
Public Class MetamorForm
    Public m_Session As Session

    Private Sub MetamorForm_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Dim PartnerManager As SubSystem.PartnerManager = theApp.GetPartnerManager()
        Dim AllSpecID As New List(Of String)
        GroupComboBox.Items.Clear()
        For Each Name As String In PartnerManager.m_SpecID
            ' One fixed spec ID is left out of both the group choices and the all-groups filter.
            If Name <> "騎乗" Then
                AllSpecID.Add(Name)
            End If
        Next
        ' Kept so that index 0 can filter by every listed spec ID at once.
        m_AllSpecID = AllSpecID.ToArray()
        Me.GroupComboBox.Items.Add(GROUP_NAME_00)
        Me.GroupComboBox.Items.AddRange(m_AllSpecID)
        ' This raises SelectedIndexChanged, which fills the partner list.
        Me.GroupComboBox.SelectedIndex = 0

        Me.OKButton.Enabled = (Me.m_Session IsNot Nothing)
    End Sub

    Private Const GROUP_NAME_00 As String = "(すべて)"
    Private m_AllSpecID As String()

    Private Sub GroupComboBox_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles GroupComboBox.SelectedIndexChanged
        Dim PartnerManager As SubSystem.PartnerManager = theApp.GetPartnerManager()
        Dim NewFile As CsvItemFile
        If Me.GroupComboBox.SelectedIndex = 0 Then
            NewFile = PartnerManager.Filter(m_AllSpecID, "")
        Else
            Dim Filter As String = Me.GroupComboBox.SelectedItem
            NewFile = PartnerManager.Filter(New String() {Filter}, "")
        End If

        Me.ParnerListBox.Items.Clear()
        Me.ParnerListBox.Items.AddRange(NewFile.m_Items.ToArray)
    End Sub

    'ボタンイベント
    Private Sub CloseButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CloseButton.Click
        Me.DialogResult = Windows.Forms.DialogResult.Cancel
        Close()
    End Sub

    Private Sub OKButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles OKButton.Click
        If Me.ParnerListBox.SelectedIndex < 0 Then
            MessageBox.Show("パートナーを選択してください。", "情報", MessageBoxButtons.OK, MessageBoxIcon.Information)
            Exit Sub
        End If

        ' The list items are the CsvItem objects from the filter result, so this assignment holds.
        Dim SelectedPartner As CsvItem = Me.ParnerListBox.SelectedItem
        Me.m_Session.GetGameConnection().UI_Metamorphose(SelectedPartner.m_SealedMonster)

        Dim MotionManager As SubSystem.MotionManager = theApp.GetMotionManager()
        Dim Pict As CsvPict = theApp.GetPartnerManager().GetMonsterPict(SelectedPartner.m_SealedMonster)
        Dim attr As String() = Pict.m_Attr0.Split("_"c)
        ' The first underscore-separated field of the picture attribute picks the list: "1200_x"
        ' gives 1200 and loads partner motions, while "50_x" loads character motions. CInt throws
        ' if that field is not numeric.
        If CInt(attr(0)) >= 1000 Then
            'モンスターモーション
            MotionManager.SetPartnerMortionList(Pict.m_Attr0, Me.MortionListBox)
        Else
            'キャラモーション
            MotionManager.SetCharaMotionList(Me.MortionListBox, True)
        End If
    End Sub

    Private Sub MortionListBox_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MortionListBox.SelectedIndexChanged
        If Me.m_Session Is Nothing Then
            Exit Sub
        End If

        If Me.MortionListBox.SelectedIndex < 0 Then
            Exit Sub
        End If

        Dim Mortion As SubSystem.Motion = CType(Me.MortionListBox.SelectedItem, SubSystem.Motion)
        If Mortion IsNot Nothing Then
            ' The motion's own loop flag is sent unchanged.
            Me.m_Session.GetGameConnection().UI_ExtMortion(CShort(Mortion.ID), Mortion.LoopFlag)
        End If
    End Sub
End Class
