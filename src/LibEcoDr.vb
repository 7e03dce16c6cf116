Imports System.Runtime.InteropServices

''' <summary>
''' Cdecl P/Invoke entry points into the native LibEcoDr library. The W functions take UTF-16
''' strings.
''' </summary>
Public Class LibEcoDr
    ''' <summary>
    ''' LoadData passes the result to ItemManager.Create to choose its item manager.
    ''' </summary>
    <DllImport("LibEcoDr", EntryPoint:="GetVersionNumber", CharSet:=CharSet.Unicode, CallingConvention:=CallingConvention.Cdecl)>
    Public Shared Function GetVersionNumber() As Integer
    End Function

    ''' <summary>
    ''' LoadData calls this first and treats 0 as failure.
    ''' </summary>
    <DllImport("LibEcoDr", EntryPoint:="InitializeW", CharSet:=CharSet.Unicode, CallingConvention:=CallingConvention.Cdecl)>
    Public Shared Function InitializeW(EcoAppPath As String) As Integer
    End Function

    ''' <summary>
    ''' FileSize receives the file's size through ByRef; LoadArchive treats a 0 result as not found
    ''' and reads the data with GetReadBuffer afterwards.
    ''' </summary>
    <DllImport("LibEcoDr", EntryPoint:="TestNamedDatFileW", CharSet:=CharSet.Unicode, CallingConvention:=CallingConvention.Cdecl)>
    Public Shared Function TestNamedDatFileW(FileIndex As Integer, Filename As String, ByRef FileSize As Integer) As Integer
    End Function

    <DllImport("LibEcoDr", EntryPoint:="SearchAnimW", CharSet:=CharSet.Unicode, CallingConvention:=CallingConvention.Cdecl)>
    Public Shared Function SearchAnimW(Filename As String) As Integer
    End Function

    <DllImport("LibEcoDr", EntryPoint:="GetFileCount", CallingConvention:=CallingConvention.Cdecl)>
    Public Shared Function GetFileCount() As Integer
    End Function

    ''' <summary>
    ''' A blittable Byte array is pinned during the call, so bytes the native side writes land in
    ''' the caller's array.
    ''' </summary>
    <DllImport("LibEcoDr", EntryPoint:="GetReadBuffer", CallingConvention:=CallingConvention.Cdecl)>
    Public Shared Sub GetReadBuffer(recieve() As Byte, size As Integer)
    End Sub

    ''' <summary>
    ''' For a String return, the marshaler copies the native UTF-16 text and frees the pointer with
    ''' CoTaskMemFree, so the native side must allocate it that way.
    ''' </summary>
    <DllImport("LibEcoDr", EntryPoint:="GetDatFilenameW", CharSet:=CharSet.Unicode, CallingConvention:=CallingConvention.Cdecl)>
    Public Shared Function GetDatFilenameW(Index As Integer) As String
    End Function

    <DllImport("LibEcoDr", EntryPoint:="GetFileindexW", CharSet:=CharSet.Unicode, CallingConvention:=CallingConvention.Cdecl)>
    Public Shared Function GetFileindexW(Filename As String) As Integer
    End Function

    ''' <summary>
    ''' Values run consecutively from 7 after ARCHIVE_XLS_TABLE = 1. For example,
    ''' ARCHIVE_MAP_TEX is 8 and ARCHIVE_MAPOBJ_ATTR is 11. Inserting or reordering a member
    ''' shifts every later value. FILE_COUNT is one past the last member.
    ''' </summary>
    Enum FileIndex
        ARCHIVE_XLS_TABLE = (1)
        ''' <summary>
        ''' No members take 2 through 6.
        ''' </summary>
        ARCHIVE_MAP_ATTR = 7
        ARCHIVE_MAP_TEX
        ARCHIVE_MAP_MRB
        ARCHIVE_MAP_CT

        ARCHIVE_MAPOBJ_ATTR
        ARCHIVE_MAPOBJ_TEX
        ARCHIVE_MAPOBJ_MRB
        ARCHIVE_MAPOBJ_CT

        ARCHIVE_CHARA_ATTR
        ARCHIVE_CHARA_TEX
        ARCHIVE_CHARA_MRB
        ARCHIVE_CHARA_ANIM
        ARCHIVE_CHARA_CT

        ARCHIVE_EFFECT_ATTR
        ARCHIVE_EFFECT_TEX
        ARCHIVE_EFFECT_MRB
        ARCHIVE_EFFECT_CT

        ARCHIVE_MONSTER_ATTR
        ARCHIVE_MONSTER_TEX
        ARCHIVE_MONSTER_MRB
        ARCHIVE_MONSTER_ANIM

        ARCHIVE_NPC_ATTR
        ARCHIVE_NPC_TEX
        ARCHIVE_NPC_MRB
        ARCHIVE_NPC_ANIM

        ARCHIVE_MARIONETTE_ATTR
        ARCHIVE_MARIONETTE_TEX
        ARCHIVE_MARIONETTE_MRB
        ARCHIVE_MARIONETTE_ANIM

        ''' <summary>
        ''' This is 36, which ArchiveType.ID_MAP names; ARCHIVE_MAP_EEF, 40, is ID_MAP_ARC.
        ''' </summary>
        ARCHIVE_MAP_MAP
        ARCHIVE_MAP_MOD
        ARCHIVE_MAP_OTL
        ARCHIVE_MAP_MOF
        ARCHIVE_MAP_EEF
        ARCHIVE_MAP_ESE

        ARCHIVE_OTHER_ATTR
        ARCHIVE_OTHER_TEX
        ARCHIVE_OTHER_MRB
        ARCHIVE_OTHER_ANIM
        ARCHIVE_OTHER_CT

        ARCHIVE_CHARA2_ATTR
        ARCHIVE_CHARA2_TEX
        ARCHIVE_CHARA2_MRB
        ARCHIVE_CHARA2_ANIM

        ARCHIVE_FURNITURE_ATTR
        ARCHIVE_FURNITURE_TEX
        ARCHIVE_FURNITURE_MRB
        ARCHIVE_FURNITURE_ANIM
        ARCHIVE_FURNITURE_CT

        ARCHIVE_CHARA3_ATTR
        ARCHIVE_CHARA3_TEX
        ARCHIVE_CHARA3_MRB
        ARCHIVE_CHARA3_ANIM

        ARCHIVE_CHARA4_ATTR
        ARCHIVE_CHARA4_TEX
        ARCHIVE_CHARA4_MRB
        ARCHIVE_CHARA4_ANIM

        ARCHIVE_FACE_ATTR
        ARCHIVE_FACE_TEX
        ARCHIVE_FACE_MRB
        ARCHIVE_FACE_ANIM

        ARCHIVE_CHARA5_ATTR
        ARCHIVE_CHARA5_TEX
        ARCHIVE_CHARA5_MRB
        ARCHIVE_CHARA5_ANIM

        ARCHIVE_CHARA6_ATTR
        ARCHIVE_CHARA6_TEX
        ARCHIVE_CHARA6_MRB
        ARCHIVE_CHARA6_ANIM

        ARCHIVE_FACE2_ATTR
        ARCHIVE_FACE2_TEX
        ARCHIVE_FACE2_MRB
        ARCHIVE_FACE2_ANIM

        ARCHIVE_CHARA7_ATTR
        ARCHIVE_CHARA7_TEX
        ARCHIVE_CHARA7_MRB
        ARCHIVE_CHARA7_ANIM

        ARCHIVE_CHARA8_ATTR
        ARCHIVE_CHARA8_TEX
        ARCHIVE_CHARA8_MRB
        ARCHIVE_CHARA8_ANIM

        ARCHIVE_FACE3_ATTR
        ARCHIVE_FACE3_TEX
        ARCHIVE_FACE3_MRB
        ARCHIVE_FACE3_ANIM

        ARCHIVE_CHARA9_ATTR
        ARCHIVE_CHARA9_TEX
        ARCHIVE_CHARA9_MRB
        ARCHIVE_CHARA9_ANIM

        ARCHIVE_MONSTER2_ATTR
        ARCHIVE_MONSTER2_TEX
        ARCHIVE_MONSTER2_MRB
        ARCHIVE_MONSTER2_ANIM

        ARCHIVE_CHARA10_ATTR
        ARCHIVE_CHARA10_TEX
        ARCHIVE_CHARA10_MRB
        ARCHIVE_CHARA10_ANIM


        ''' <summary>
        ''' Counting on from 7 through ARCHIVE_CHARA10_ANIM at 103 makes this 104.
        ''' </summary>
        FILE_COUNT
    End Enum

    ''' <summary>
    ''' Defined from FileIndex, so these follow any renumbering there: 1, 36 and 40 now.
    ''' </summary>
    Enum ArchiveType
        ID_MASTER = FileIndex.ARCHIVE_XLS_TABLE
        ID_MAP = FileIndex.ARCHIVE_MAP_MAP
        ID_MAP_ARC = FileIndex.ARCHIVE_MAP_EEF
    End Enum

    ''' <summary>
    ''' Returns Nothing when TestNamedDatFileW returns 0. GetReadBuffer copies what that call
    ''' loaded, so it must come second.
    ''' </summary>
    Public Shared Function LoadArchive(Index As Integer, Filename As String) As Byte()
        Dim FileSize As Integer
        ' Index is a FileIndex value passed as Integer.
        Dim Ret As Integer = TestNamedDatFileW(Index, Filename, FileSize)
        If Ret = 0 Then Return Nothing
        ' The upper bound is inclusive, so the array is FileSize + 1 bytes long.
        Dim Buffer(0 To FileSize) As Byte
        GetReadBuffer(Buffer, FileSize)
        Return Buffer
    End Function
End Class
