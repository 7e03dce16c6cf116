Imports System.Runtime.InteropServices

Public Class DresserTests

    ''' <summary>
    ''' Mirrors the Win32 COPYDATASTRUCT that a WM_COPYDATA (0x4A) message points to: a user value,
    ''' a byte count and the text.
    ''' </summary>
    <StructLayout(LayoutKind.Sequential)>
    Private Structure CopyData
        Public dwData As IntPtr
        Public cbData As Integer
        Public lpData As String
    End Structure

    ''' <summary>
    ''' The tool's export is looked for in received.edfx under the EcoDresser folder beside the test
    ''' binaries.
    ''' </summary>
    Private Shared ReadOnly Received As String = IO.Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "EcoDresser", "received.edfx")

    ''' <summary>Hands MainForm the tool's answer as the window message it would receive</summary>
    Private Shared Sub SendCopyData(ByVal main As MainForm, ByVal text As String)
        ' cbData counts the text plus one for its terminator.
        Dim cds As New CopyData With {.lpData = text, .cbData = text.Length + 1}
        Dim p As IntPtr = Marshal.AllocHGlobal(Marshal.SizeOf(cds))
        Marshal.StructureToPtr(cds, p, False)
        ' WndProc is protected, so it is called by reflection with the built message; the
        ' unmanaged block is freed only after that call has returned.
        Dim m As Message = Message.Create(main.Handle, &H4A, IntPtr.Zero, p)
        GetType(MainForm).GetMethod("WndProc", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(main, {m})
        Marshal.FreeHGlobal(p)
    End Sub

    Private Shared Function WaitExport() As String
        ' Waiting for the closing tag, not just for the file, avoids reading an export that is
        ' still being written.
        WaitFor(Function() IO.File.Exists(Received) AndAlso IO.File.ReadAllText(Received).Contains("</EcoDresserExp>"))
        Return IO.File.ReadAllText(Received)
    End Function

    <Fact>
    Public Sub ExportAndImportWithTheSessionsCharacter()
        Dim client = Connect("dress1")
        Dim main = OpenMain("")
        ' Deleting any earlier export keeps a stale file from satisfying WaitExport.
        IO.File.Delete(Received)
        main.EcoDresserMenuItem.PerformClick()
        Assert.Contains("<Name>dress1</Name>", WaitExport())

        ' The third FundamentalV2 value, 9, becomes the character's face and the item lands in
        ' equipment slot 5, while the name x is not applied.
        SendCopyData(main, "<Name>x</Name>" & vbCrLf & "<FundamentalV2>0,0,9,4,1,-1,0,0,0,0,0</FundamentalV2>" & vbCrLf & "<Item>50010100</Item>")
        Dim added = client.m_Game.ReceiveUntil(&H9D4)
        ' In the 0x9D4 reply the item ID follows five leading bytes.
        added.ReadBytes(5)
        Assert.Equal(50010100, added.ReadInt32())
        Assert.NotNull(client.m_Game.ReceiveUntil(&H9E8))
        Assert.NotNull(client.m_Game.ReceiveUntil(&H20D))
        Dim c = GetSession("dress1").GetSelectedCharacter()
        Assert.Equal(9, c.face)
        Assert.Equal(50010100, c.Equip(5))
        Assert.Equal("dress1", c.chara_name)
        main.Dispose()
        Disconnect(client)
    End Sub

    <Fact>
    Public Sub ExportAndImportWithTheCharacterEditorOpen()
        Dim acc = NewAccount("dress2")
        acc.m_Character(0).chara_name = "エディタ"
        Account.Serialize(IO.Path.Combine(theApp.m_Config.GetSubFolder(Config.SubFolder_E.Account), "dress2.xml"), acc)
        Dim main = OpenMain("dress2")
        IO.File.Delete(Received)
        Dim exported As String = Nothing
        Dim face As String = Nothing
        WithDialogs(Sub() main.キャラクターCToolStripMenuItem.PerformClick(),
                    Sub(f)
                        ' The export and import run inside the dialog handler while the character
                        ' editor is open, so the face value 12 must reach its FaceTextBox.
                        main.EcoDresserMenuItem.PerformClick()
                        exported = WaitExport()
                        SendCopyData(main, "<FundamentalV2>0,0,12,4,1,-1,0,0,0,0,0</FundamentalV2>")
                        face = CType(f, CharaEditForm).FaceTextBox.Text
                        f.Close()
                    End Sub)
        Assert.Contains("<Name>エディタ</Name>", exported)
        Assert.Equal("12", face)
        main.Dispose()
    End Sub

    <Fact>
    Public Sub NoExportWithoutACharacterOrWithoutTheTool()
        Dim main = OpenMain("")
        IO.File.Delete(Received)
        main.EcoDresserMenuItem.PerformClick()
        ' A second is waited before checking that no export file appeared.
        Threading.Thread.Sleep(1000)
        Assert.False(IO.File.Exists(Received))

        Dim folder As String = IO.Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "EcoDresser")
        ' Renaming the folder hides the tool, which must produce a single message box; Finally
        ' moves the folder back for the other tests.
        IO.Directory.Move(folder, folder & "_")
        Try
            Assert.Equal({"アプリケーションが見つかりません"}, WithDialogs(Sub() main.EcoDresserMenuItem.PerformClick()))
        Finally
            IO.Directory.Move(folder & "_", folder)
            main.Dispose()
        End Try
    End Sub
End Class
