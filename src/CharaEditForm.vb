''' <summary>
''' Edits four characters held in m_Character: one slot at a time is copied into text boxes for
''' editing and read back when the user leaves it. Each slot-selection label first calls GetChara on
''' the slot in m_CurEditIndex, then calls ShowChara on the new slot, which updates m_CurEditIndex.
''' Characters can be replaced from an edfx file or a string through Character.ImportDresserFile,
''' and the current slot can be exported. OK asks for confirmation and closes with DialogResult.OK,
''' while Close returns Cancel.
''' </summary>
Public Class CharaEditForm

    ''' <summary>
    ''' Must be filled with at least four entries before the form loads, because ShowChara reads
    ''' indexes 0 to 3.
    ''' </summary>
    Public m_Character() As Character

    ''' <summary>
    ''' Slot now shown in the text boxes; GetChara, import and export all act on it.
    ''' </summary>
    Dim m_CurEditIndex As Integer

    Private Sub CharaEditForm_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        ' Slot 0 is shown first, so m_CurEditIndex starts at 0.
        ShowChara(0)
    End Sub

    Private Sub SelChara1Label_Click(sender As Object, e As EventArgs) Handles SelChara1Label.Click
        GetChara(m_CurEditIndex)
        ShowChara(0)
    End Sub

    Private Sub SelChara2Label_Click(sender As Object, e As EventArgs) Handles SelChara2Label.Click
        GetChara(m_CurEditIndex)
        ShowChara(1)
    End Sub

    Private Sub SelChara3Label_Click(sender As Object, e As EventArgs) Handles SelChara3Label.Click
        GetChara(m_CurEditIndex)
        ShowChara(2)
    End Sub

    Private Sub SelChara4Label_Click(sender As Object, e As EventArgs) Handles SelChara4Label.Click
        GetChara(m_CurEditIndex)
        ShowChara(3)
    End Sub

    Private Sub ShowChara(ByVal Index As Integer)
        Dim c As Character
        Dim lblArray() As Label = {SelChara1Label, SelChara2Label, SelChara3Label, SelChara4Label}

        ' Only the selected label is drawn white on green; the other three get the default system
        ' colors.
        For i As Integer = 0 To 3
            If i = Index Then
                lblArray(i).ForeColor = Color.White
                lblArray(i).BackColor = Color.Green
            Else
                lblArray(i).ForeColor = SystemColors.WindowText
                lblArray(i).BackColor = SystemColors.Control
            End If
        Next

        c = m_Character(Index)
        NameTextBox.Text = c.chara_name
        SexTextBox.Text = c.sex.ToString()
        RaceTextBox.Text = c.race.ToString()
        FaceTextBox.Text = c.face.ToString()
        HairTextBox.Text = c.hair.ToString()
        HairColorTextBox.Text = c.haircolor.ToString()
        WigTextBox.Text = c.wig.ToString()
        Ex1TextBox.Text = c.ex.ToString()
        Ex2TextBox.Text = c.wing.ToString()
        Ex3TextBox.Text = c.wingcolor.ToString()
        ' Set last, so the next label click stores the text boxes into this slot.
        m_CurEditIndex = Index
    End Sub

    ''' <summary>
    ''' Numeric text that is invalid or out of range is stored as 0, not rejected, so a typo
    ''' silently becomes 0.
    ''' </summary>
    Private Sub GetChara(ByVal Index As Integer)
        Dim c As Character

        c = m_Character(Index)
        c.chara_name = NameTextBox.Text
        c.sex = ConvertByte(SexTextBox.Text)
        c.race = ConvertByte(RaceTextBox.Text)
        c.face = ConvertShort(FaceTextBox.Text)
        c.hair = ConvertShort(HairTextBox.Text)
        c.haircolor = ConvertByte(HairColorTextBox.Text)
        c.wig = ConvertShort(WigTextBox.Text)
        c.ex = ConvertByte(Ex1TextBox.Text)
        c.wing = ConvertByte(Ex2TextBox.Text)
        c.wingcolor = ConvertByte(Ex3TextBox.Text)
    End Sub

    Private Function ConvertByte(ByVal s As String) As Byte
        Dim n As Decimal

        ' For example, "12.6" gives 13, "300" gives 0 because it is over 255, and "abc" gives 0.
        ' Convert.ToByte rounds the decimal.
        If IsNumeric(s) Then
            n = CDec(s)
            If n >= 0 AndAlso n <= 255 Then
                Return Convert.ToByte(n)
            End If
        End If

        Return 0
    End Function

    Private Function ConvertShort(ByVal s As String) As Short
        Dim n As Decimal

        If IsNumeric(s) Then
            n = CDec(s)
            ' The range is checked before rounding, so 32767.4 is rejected even though it would
            ' round to 32767.
            If n >= -32768 AndAlso n <= 32767 Then
                Return Convert.ToInt16(n)
            End If
        End If

        Return 0
    End Function

    Private Sub OKButton_Click(sender As Object, e As EventArgs) Handles OKButton.Click
        ' The text boxes are stored before the prompt, so choosing No keeps the edits and leaves
        ' the form open.
        GetChara(m_CurEditIndex)

        If MessageBox.Show("保存しますか？", "確認", MessageBoxButtons.YesNo, MessageBoxIcon.Question) = Windows.Forms.DialogResult.No Then
            Return
        End If

        Me.DialogResult = Windows.Forms.DialogResult.OK
        Me.Close()
    End Sub

    Private Sub CloseButton_Click(sender As Object, e As EventArgs) Handles CloseButton.Click
        Me.DialogResult = Windows.Forms.DialogResult.Cancel
        Me.Close()
    End Sub

    Private Sub ImpButton_Click(sender As Object, e As EventArgs) Handles ImpButton.Click
        Dim fo As New OpenFileDialog()
        Dim sr As System.IO.StreamReader
        Dim c As Character
        Dim r As Integer

        fo.Title = "edfxファイルを選択してください"
        fo.Filter = "EcoDresser File (*.edfx)|*.edfx||"
        fo.InitialDirectory = My.Computer.FileSystem.SpecialDirectories.MyDocuments

        If fo.ShowDialog() = Windows.Forms.DialogResult.OK Then
            ' The file is read as Shift-JIS text.
            sr = My.Computer.FileSystem.OpenTextFileReader(fo.FileName, System.Text.Encoding.GetEncoding("SJIS"))
            c = New Character()
            r = c.ImportDresserFile(sr)
            ' Only a result of 0 replaces the slot; otherwise the existing character stays.
            If r = 0 Then
                ' When ticked, the imported character keeps the current slot's name.
                If NameCheckBox.Checked = True Then
                    c.chara_name = m_Character(m_CurEditIndex).chara_name
                End If
                m_Character(m_CurEditIndex) = c
            End If
            sr.Close()
            ' Redisplaying overwrites the text boxes, so any edits not yet stored by GetChara are
            ' lost.
            ShowChara(m_CurEditIndex)
        End If
    End Sub

    Public Sub Import(ByVal s As String)
        Dim sr As System.IO.StringReader
        Dim c As Character
        Dim r As Integer

        sr = New System.IO.StringReader(s)
        c = New Character()
        r = c.ImportDresserFile(sr)
        If r = 0 Then
            If NameCheckBox.Checked = True Then
                c.chara_name = m_Character(m_CurEditIndex).chara_name
            End If
            m_Character(m_CurEditIndex) = c
        End If
        sr.Close()
        ShowChara(m_CurEditIndex)
    End Sub

    Public Function Export() As String
        ' Exports the stored character, not the text boxes, so edits made since the last GetChara
        ' are not included.
        Return m_Character(m_CurEditIndex).ExportDresserFile()
    End Function
End Class
