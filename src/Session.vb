''' <summary>
''' Groups one account's login, message and game connections. A Session is created from the login
''' connection. SessionList then attaches later message and game connections to every session whose
''' account Name matches, and each attached connection receives the session through SetSession.
''' CloseSession shuts all three connections, while CloseAccount leaves the login connection open.
''' The m_FG fields and m_MenuID hold per-character garden state that SelectCharacter resets through
''' ClearGarden.
''' </summary>
Public Class Session
    Implements System.IDisposable

    Private m_LoginConnection As LoginConnection
    Private m_MessageConnection As MessageConnection
    Private m_GameConnection As GameConnection
    Private m_Account As Account
    Private m_Character As Character

    Public m_FGID As Int32
    Public m_FGRopeX As Byte
    Public m_FGRopeY As Byte
    Public m_FGRopeMapID As Int32
    Public m_FGItemID As Int32
    Public m_FGMapID As Int32
    Public m_FGHouseMapID As Int32
    Public m_FGSkillObjID As Int32
    Public m_MenuID As Int32

    Public Sub New(ByVal LoginConnection As LoginConnection)
        m_LoginConnection = LoginConnection
        m_Account = LoginConnection.GetAccount()
        m_LoginConnection.SetSession(Me)
    End Sub

    Public Sub AddMessageConnection(ByVal Connection As MessageConnection)
        m_MessageConnection = Connection
        m_MessageConnection.SetSession(Me)
    End Sub

    Public Sub AddMapConnection(ByVal Connection As GameConnection)
        m_GameConnection = Connection
        m_GameConnection.SetSession(Me)
    End Sub

    ''' <summary>
    ''' Each field becomes Nothing once closed, so a repeated call closes nothing twice.
    ''' </summary>
    Public Sub CloseSession()
        If m_LoginConnection IsNot Nothing Then
            m_LoginConnection.CloseConnection()
            m_LoginConnection = Nothing
        End If


        If m_MessageConnection IsNot Nothing Then
            m_MessageConnection.CloseConnection()
            m_MessageConnection = Nothing
        End If

        If m_GameConnection IsNot Nothing Then
            m_GameConnection.CloseConnection()
            m_GameConnection = Nothing
        End If
    End Sub

    ''' <summary>
    ''' Only the message and game connections are closed; the login connection and the account stay
    ''' attached.
    ''' </summary>
    Public Sub CloseAccount()
        If m_MessageConnection IsNot Nothing Then
            m_MessageConnection.CloseConnection()
            m_MessageConnection = Nothing
        End If

        If m_GameConnection IsNot Nothing Then
            m_GameConnection.CloseConnection()
            m_GameConnection = Nothing
        End If
    End Sub

    Public Function GetAccount() As Account
        Return m_Account
    End Function

    Public Function GetSelectedCharacter() As Character
        Return m_Character
    End Function

    ''' <summary>
    ''' The index must name an existing entry in the account's character list. The character gets a
    ''' fresh instance ID, and garden state from any earlier selection is cleared.
    ''' </summary>
    Public Sub SelectCharacter(ByVal index As Int32)
        m_Character = m_Account.m_Character(index)

        m_Character.StartChar(m_Account, theApp.GetNextInstanceID(EcoDresserver.EcoDresserverApp.InstanceIDSpec.Character))

        ClearGarden()
    End Sub

    Public Sub ClearGarden()
        m_FGID = 0
        m_FGRopeX = 0
        m_FGRopeY = 0
        m_FGRopeMapID = 0
        m_FGItemID = 0
        m_FGMapID = 0
        m_FGHouseMapID = 0
        m_FGSkillObjID = 0
        m_MenuID = 0
    End Sub

    ''' <summary>
    ''' Needs a selected character. After ClearGarden the house map ID is 0, so the result is True
    ''' only for a character on map 0.
    ''' </summary>
    Public Function MapIsFGRoom() As Boolean
        Return m_Character.m_MapID = m_FGHouseMapID
    End Function

    Public Function GetMessageConnection() As MessageConnection
        Return m_MessageConnection
    End Function
    Public Function GetGameConnection() As GameConnection
        Return m_GameConnection
    End Function


#Region "IDisposable Support"
    Private disposedValue As Boolean = False        ' 重複する呼び出しを検出するには

    ' IDisposable
    Protected Overridable Sub Dispose(ByVal disposing As Boolean)
        ' CloseSession runs on the first call only, whatever disposing is; later calls just set
        ' the flag again.
        If Not Me.disposedValue Then
            CloseSession()
        End If
        Me.disposedValue = True
    End Sub

#Region " IDisposable Support "
    Public Sub Dispose() Implements IDisposable.Dispose
        Dispose(True)
        GC.SuppressFinalize(Me)
    End Sub
#End Region

#End Region

End Class

''' <summary>
''' Holds sessions in creation order; CreateSession adds them and Remove drops them.
''' </summary>
Public Class SessionList
    Private m_SessionList As List(Of Session)

    Public Sub New()
        m_SessionList = New List(Of Session)

    End Sub

    Public Function GetCount() As Int32
        Return m_SessionList.Count
    End Function

    Public Sub CreateSession(ByVal Connection As LoginConnection)
        Dim NewSession = New Session(Connection)
        m_SessionList.Add(NewSession)
    End Sub

    ''' <summary>
    ''' Names are compared exactly. If several sessions match, each one takes the connection in
    ''' turn; with no match the connection is left unattached.
    ''' </summary>
    Public Sub AddMessageConnection(ByVal Connection As MessageConnection)
        For Each s In m_SessionList
            If s.GetAccount().Name = Connection.GetAccount().Name Then
                s.AddMessageConnection(Connection)
            End If
        Next
    End Sub

    Public Sub AddMapConnection(ByVal Connection As GameConnection)
        For Each s In m_SessionList
            If s.GetAccount().Name = Connection.GetAccount().Name Then
                s.AddMapConnection(Connection)
            End If
        Next
    End Sub


    ''' <summary>
    ''' Walks the list from its end: LoginConnection.CloseConnection removes each session from it.
    ''' </summary>
    Public Sub CloseAllSession()
        For i = m_SessionList.Count - 1 To 0 Step -1
            m_SessionList(i).CloseSession()
        Next
    End Sub


    ''' <summary>
    ''' An index at or past the end yields Nothing instead of an exception.
    ''' </summary>
    Public Function GetSession(ByVal i As Int32) As Session
        If m_SessionList.Count <= i Then
            Return Nothing
        End If
        Return m_SessionList(i)
    End Function

    Public Sub Remove(ByVal s As Session)
        m_SessionList.Remove(s)
    End Sub
End Class
