''' <summary>
''' アプリケーション全体(設定、ゲームデータ、セッション、サーバー)
''' </summary>
Public Class EcoDresserverApp

    ''' <summary>
    ''' Each value indexes m_NextInstanceID, so members and array entries must stay in the same
    ''' order; Character draws from 1000001 and SkillObj from 4000001.
    ''' </summary>
    Public Enum InstanceIDSpec
        Character
        Partner
        FlyGuarden
        FlyGuardenMap
        SkillObj
    End Enum

    Public m_Config As Config
    Public m_Sessions As New SessionList
    Public m_ItemManager As SubSystem.ItemManager
    Public m_MapManager As SubSystem.MapManager
    Public m_GardenManager As SubSystem.GardenManager
    Public m_EcoItemFile As CsvItemFile
    Public m_EcoItem7File As CsvItemFile

    Private m_PartnerManager As SubSystem.PartnerManager
    Private m_MotionManager As SubSystem.MotionManager
    Private m_LoginServer As LoginServerListener
    Private m_MessageServer As MessageServerListener
    Private m_GameServer As GameServerListener

    ''' <summary>
    ''' InstanceIDSpec順の次のID(家具の60001～、マップの70000000～とは重ならない)
    ''' </summary>
    Private m_NextInstanceID() As Integer = {1000001, 2000001, 3000001, 70000001, 4000001}

    ''' <summary>
    ''' 実行ファイルと同じフォルダーのConfig.xmlを読み込む(なければ新規)
    ''' </summary>
    Public Sub New()
        ' A missing file keeps the default Config; a malformed one throws from the constructor.
        Dim path As String = IO.Path.Combine(My.Application.Info.DirectoryPath, "Config.xml")
        m_Config = New Config
        If IO.File.Exists(path) Then
            Using sr As New IO.StreamReader(path)
                m_Config = CType(New Xml.Serialization.XmlSerializer(GetType(Config)).Deserialize(sr), Config)
            End Using
        End If
    End Sub

    ''' <summary>
    ''' ゲームデータを読んでサーバーを開始する
    ''' 読めない場合は設定画面でECOフォルダーを選ばせ、選ばれなければFalse
    ''' </summary>
    Public Function Start() As Boolean
        ' Retries after each PreferanceForm; leaving the ECO folder unchanged ends it with False,
        ' and the three listeners are created only once data has loaded.
        Do Until LoadData()
            Dim folder As String = m_Config.m_EcoFolder
            Dim f As New PreferanceForm
            f.ShowDialog()
            If m_Config.m_EcoFolder = folder Then Return False
        Loop
        m_LoginServer = New LoginServerListener
        m_MessageServer = New MessageServerListener
        m_GameServer = New GameServerListener
        Return True
    End Function

    Private Function LoadData() As Boolean
        ' Stops at the first failure, leaving managers made before it in place; the item manager
        ' is chosen by the native library's version number.
        If String.IsNullOrEmpty(m_Config.m_EcoFolder) OrElse LibEcoDr.InitializeW(m_Config.m_EcoFolder) = 0 Then Return False
        m_ItemManager = SubSystem.ItemManager.Create(LibEcoDr.GetVersionNumber())
        If m_ItemManager Is Nothing Then Return False
        m_EcoItemFile = m_ItemManager.m_CsvItemFile
        m_EcoItem7File = m_ItemManager.m_CsvItemFile7
        m_MapManager = SubSystem.MapManager.Create()
        If m_MapManager Is Nothing Then Return False
        m_GardenManager = New SubSystem.GardenManager
        Return True
    End Function

    Public Function GetGardenManager() As SubSystem.GardenManager
        ' Lazily made here too, since LoadData may not have reached its GardenManager.
        If m_GardenManager Is Nothing Then
            m_GardenManager = New SubSystem.GardenManager
        End If
        Return m_GardenManager
    End Function

    Public Function GetPartnerManager() As SubSystem.PartnerManager
        If m_PartnerManager Is Nothing Then
            ' Depends on the item file LoadData sets; before that it receives Nothing.
            m_PartnerManager = SubSystem.PartnerManager.Create(m_EcoItemFile)
        End If
        Return m_PartnerManager
    End Function

    Public Function GetMotionManager() As SubSystem.MotionManager
        If m_MotionManager Is Nothing Then
            m_MotionManager = SubSystem.MotionManager.Create()
        End If
        Return m_MotionManager
    End Function

    Public Function GetNextInstanceID(ByVal spec As InstanceIDSpec) As Integer
        ' Returns the current value and then increments it under a lock: the first Character call
        ' gives 1000001, the next 1000002.
        SyncLock m_NextInstanceID
            GetNextInstanceID = m_NextInstanceID(spec)
            m_NextInstanceID(spec) += 1
        End SyncLock
    End Function

    Public Function GetNewUniqueCharID() As Integer
        ' Increments the counter stored in Config before returning it, so a stored 5 yields 6.
        m_Config.m_UniqueCharID += 1
        Return m_Config.m_UniqueCharID
    End Function

    Public Sub ShutDown()
        ' Requires a successful Start; otherwise the listeners are Nothing.
        m_LoginServer.ShutDown()
        m_MessageServer.ShutDown()
        m_GameServer.ShutDown()
    End Sub
End Class
