''' <summary>
''' Shows a motion list for the session's selected character and plays the chosen motion through the
''' game connection. ShowList chooses the list: a metamorphosed character gets the list for its
''' monster picture, and any other character gets the character motion list filtered by
''' FilterCheckBox. ShowList runs on load and whenever the filter box changes. With no session, the
''' list is still built from character motions, but selecting an entry sends nothing.
''' </summary>
Public Class MortionForm
    Inherits System.Windows.Forms.Form
    Public m_Session As Session
    Private m_Data As Byte()

    Private Sub MortionForm_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ShowList()
    End Sub

    Private Sub ShowList()
        Dim MotionManager As SubSystem.MotionManager = theApp.GetMotionManager()
        Dim Chara As Character = Nothing
        If Me.m_Session IsNot Nothing Then
            Chara = Me.m_Session.GetSelectedCharacter()
        End If
        If Chara IsNot Nothing AndAlso Chara.m_IsMetamorphose Then
            ' While metamorphosed, slot 0 of the equip looks is read as the monster ID.
            Dim MonsterID As Integer = Chara.m_EquipLooks(0)
            Dim Pict As CsvPict = theApp.GetPartnerManager().GetMonsterPict(MonsterID)
            Dim attr As String() = Pict.m_Attr0.Split("_"c)

            ' A first attribute field of 1000 or more selects the partner motion list, as in the
            ' metamorphose form.
            If CInt(attr(0)) >= 1000 Then
                'モンスターモーション
                MotionManager.SetPartnerMortionList(Pict.m_Attr0, Me.MortionListBox)
            Else
                'キャラモーション
                MotionManager.SetCharaMotionList(Me.MortionListBox, Me.FilterCheckBox.Checked)
            End If
        Else
            'キャラモーション
            MotionManager.SetCharaMotionList(Me.MortionListBox, Me.FilterCheckBox.Checked)
        End If
    End Sub

    'ボタンイベント
    Private Sub CloseButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CloseButton.Click
        Me.DialogResult = Windows.Forms.DialogResult.Cancel
        Close()
    End Sub

    Private Sub OKButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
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
            Dim [Loop] As Byte = Mortion.LoopFlag
            ' A checked LoopCheckBox forces looping (1) whatever the motion's own flag is, and an
            ' unchecked box keeps that flag.
            If Me.LoopCheckBox.Checked Then
                [Loop] = 1
            End If
            Me.m_Session.GetGameConnection().UI_ExtMortion(CShort(Mortion.ID), [Loop])
        End If
    End Sub

    Private Sub FilterCheckBox_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles FilterCheckBox.CheckedChanged
        ShowList()
    End Sub
End Class
