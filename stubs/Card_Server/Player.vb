' Stand-in for the Card_Server game server: not the real server. It keeps the players, the lobbies
' and the updates waiting for each player in one file in a folder that every instance of the
' program on this machine shares (CARD_SERVER_DIR, else Card_Server in the local application-data
' folder), so lobbies and games really run between program instances.
Imports System.IO
Imports System.Threading
Imports System.Threading.Tasks
Imports System.Xml.Serialization

Namespace Card_Server

    Public Class Player
        Public Property Name As String = ""
        ''' <summary>The host of the lobby hosted or joined last.</summary>
        Public Property Host As String = ""
        Public Event UpdateReceived(update As UpdatedValues)

        Public Sub New()
        End Sub

        Public Sub New(name As String)
            Me.Name = name
        End Sub

        Public Function getPlayerByPC_Name(pc As String) As Task(Of String)
            Return Later(Function() If(Store.Peek().Players.Find(Function(p) p.PC = pc)?.Name, ""))
        End Function

        ''' <summary>Registers name for this PC; False when another PC holds the name.</summary>
        Public Function registerPlayer(name As String, pc As String) As Task(Of Boolean)
            Return Later(Function() Store.Use(Function(s)
                                                     Dim p = s.Players.Find(Function(x) x.Name = name)
                                                     If p IsNot Nothing AndAlso p.PC <> "" AndAlso p.PC <> pc Then Return False
                                                     If p Is Nothing Then s.Players.Add(New PlayerRecord With {.Name = name, .PC = pc}) Else p.PC = pc
                                                     Return True
                                                 End Function))
        End Function

        Public Function GetPlayerStats() As Task(Of PlayerStats)
            Return Later(Function() Store.Use(Function(s) New PlayerStats With {.coins = Record(s).Coins}))
        End Function

        Public Function addCoins(n As Integer) As Task
            Return Later(Function()
                             Store.Change(Sub(s) Record(s).Coins += n)
                             Return n
                         End Function)
        End Function

        Public Function removeCoins(n As Integer) As Task
            Return addCoins(-n)
        End Function

        Public Sub addWin()
            Store.Change(Sub(s) Record(s).Wins += 1)
        End Sub

        ''' <summary>True once per player and calendar day.</summary>
        Public Function SpinTheWheel() As Task(Of Boolean)
            Return Later(Function() Store.Use(Function(s)
                                                     Dim p = Record(s)
                                                     If p.LastSpin = Date.Today Then Return False
                                                     p.LastSpin = Date.Today
                                                     Return True
                                                 End Function))
        End Function

        Public Sub hostGame(type As Integer, matchmaking As Boolean, level As Integer)
            Host = Name
            Store.Change(Sub(s)
                             s.Lobbies.RemoveAll(Function(l) l.Host = Name)
                             s.Lobbies.Add(New LobbyRecord With {.Host = Name, .Type = type, .Level = level, .IsPublic = matchmaking, .Players = New List(Of String) From {Name}})
                         End Sub)
        End Sub

        Public Function getActiveGames(type As Integer, level As Integer) As Task(Of List(Of String))
            Return Later(Function() Store.Peek().Lobbies.Where(Function(l) l.IsPublic And l.Type = type And l.Level = level).Select(Function(l) l.Host).ToList)
        End Function

        ''' <summary>Players is Nothing when host has no public lobby.</summary>
        Public Function joinGame(host As String) As Task(Of JoinedGame)
            Return Later(Function() Store.Use(Function(s)
                                                     Dim l = s.Lobbies.Find(Function(x) x.Host = host And x.IsPublic)
                                                     If l Is Nothing Then Return New JoinedGame
                                                     Me.Host = host
                                                     If Not l.Players.Contains(Name) Then l.Players.Add(Name)
                                                     Send(s, l.Players, New UpdatedValues With {.Type = UpdatedValues.ValuesTypes.Join, .Players = l.Players})
                                                     Return New JoinedGame With {.Players = l.Players}
                                                 End Function))
        End Function

        ''' <summary>Leaves the lobby of Host, which is kept for endGame.</summary>
        Public Sub leaveGame()
            Store.Change(Sub(s)
                             s.Updates.RemoveAll(Function(u) u.To = Name)
                             Dim l = Lobby(s)
                             If l IsNot Nothing AndAlso l.Players.Remove(Name) Then Send(s, l.Players, New UpdatedValues With {.Type = UpdatedValues.ValuesTypes.LeaveHost, .Players = l.Players})
                         End Sub)
        End Sub

        Public Sub endGame()
            Store.Change(Sub(s) s.Lobbies.RemoveAll(Function(l) l.Host = Name))
        End Sub

        Public Sub setGamePrivate()
            SetPublic(False)
        End Sub

        Public Sub setGamePublic()
            SetPublic(True)
        End Sub

        Public Sub DealCards(dealer As Integer, cards As Byte())
            SendOthers(New UpdatedValues With {.Type = UpdatedValues.ValuesTypes.Deal, .cards = cards, .Dealer = dealer})
        End Sub

        Public Sub throwCards(cards As Byte(), player As Integer)
            SendOthers(New UpdatedValues With {.Type = UpdatedValues.ValuesTypes.ThrowCards, .cards = cards})
        End Sub

        Public Sub Pass(player As Integer)
            SendOthers(New UpdatedValues With {.Type = UpdatedValues.ValuesTypes.PassTurn})
        End Sub

        Public Sub Fault()
            SendOthers(New UpdatedValues With {.Type = UpdatedValues.ValuesTypes.Fault}, Sub(u, i) u.Player_Called_Fault = i)
        End Sub

        Public Sub RemoveCards(amount As Integer)
            SendOthers(New UpdatedValues With {.Type = UpdatedValues.ValuesTypes.RemoveCards, .Amount = amount}, Sub(u, i) u.player = i)
        End Sub

        Public Sub SendMessage(text As String)
            SendOthers(New UpdatedValues With {.Type = UpdatedValues.ValuesTypes.Chat, .Message = text, .From = Name})
        End Sub

        Public Function deal_cards_animation_completed() As Task
            Return Later(Function() True)
        End Function

        ''' <summary>Takes this player's waiting updates and raises UpdateReceived for each, in order.</summary>
        Public Sub GetUpdate()
            If Not Store.Peek().Updates.Exists(Function(u) u.To = Name) Then Return
            Dim mine = Store.Use(Function(s)
                                     Dim r = s.Updates.Where(Function(u) u.To = Name).ToList
                                     s.Updates.RemoveAll(Function(u) u.To = Name)
                                     Return r
                                 End Function)
            For Each u In mine
                RaiseEvent UpdateReceived(u.Update)
            Next
        End Sub

        ''' <summary>
        ''' Runs the call after the caller has gone on, as an answer from a server comes: a caller's
        ''' Await never finds the task already complete.
        ''' </summary>
        Private Shared Async Function Later(Of T)(answer As Func(Of T)) As Task(Of T)
            Await Task.Yield()
            Return answer()
        End Function

        Private Function Record(s As State) As PlayerRecord
            Dim p = s.Players.Find(Function(x) x.Name = Name)
            If p Is Nothing Then
                p = New PlayerRecord With {.Name = Name}
                s.Players.Add(p)
            End If
            Return p
        End Function

        Private Function Lobby(s As State) As LobbyRecord
            Return s.Lobbies.Find(Function(l) l.Host = Host)
        End Function

        Private Sub SetPublic(value As Boolean)
            Store.Change(Sub(s)
                             Dim l = Lobby(s)
                             If l IsNot Nothing Then l.IsPublic = value
                         End Sub)
        End Sub

        ''' <summary>Sends update to every other player of the lobby; fill gets the sender's index.</summary>
        Private Sub SendOthers(update As UpdatedValues, Optional fill As Action(Of UpdatedValues, Integer) = Nothing)
            Store.Change(Sub(s)
                             Dim l = Lobby(s)
                             If l Is Nothing Then Return
                             fill?.Invoke(update, l.Players.IndexOf(Name))
                             Send(s, l.Players.Where(Function(p) p <> Name), update)
                         End Sub)
        End Sub

        Private Shared Sub Send(s As State, recipients As IEnumerable(Of String), update As UpdatedValues)
            For Each p In recipients
                s.Updates.Add(New PendingUpdate With {.To = p, .Update = update})
            Next
        End Sub
    End Class

    Public Class PlayerStats
        Public coins As Integer
    End Class

    Public Class JoinedGame
        Public Players As List(Of String)
    End Class

    Public Class UpdatedValues
        Public Enum ValuesTypes
            Deal
            ThrowCards
            PassTurn
            Fault
            LeaveHost
            Join
            Chat
            RemoveCards
        End Enum

        Public Type As ValuesTypes
        Public cards As Byte()
        Public Dealer As Integer
        Public Player_Called_Fault As Integer
        Public Players As List(Of String)
        Public Message As String
        Public From As String
        Public player As Integer
        Public Amount As Integer
    End Class

    Public Class State
        Public Players As New List(Of PlayerRecord)
        Public Lobbies As New List(Of LobbyRecord)
        Public Updates As New List(Of PendingUpdate)
    End Class

    Public Class PlayerRecord
        Public Name As String
        Public PC As String = ""
        Public Coins As Integer
        Public Wins As Integer
        Public LastSpin As Date
    End Class

    Public Class LobbyRecord
        Public Host As String
        Public Type As Integer
        Public Level As Integer
        Public IsPublic As Boolean
        Public Players As New List(Of String)
    End Class

    Public Class PendingUpdate
        Public [To] As String
        Public Update As UpdatedValues
    End Class

    ''' <summary>
    ''' The state file, changed under a lock file made with CreateNew and replaced whole, so that a
    ''' reader never sees half of it.
    ''' </summary>
    Friend Module Store
        Private ReadOnly Folder As String = If(Environment.GetEnvironmentVariable("CARD_SERVER_DIR"), Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.LocalApplicationData), "Card_Server"))
        Private ReadOnly StatePath As String = Path.Combine(Folder, "state.xml")
        Private ReadOnly LockPath As String = Path.Combine(Folder, "state.lock")
        Private ReadOnly Serializer As New XmlSerializer(GetType(State))

        Function Peek() As State
            If Not File.Exists(StatePath) Then Return New State
            Using f = File.OpenRead(StatePath)
                Return CType(Serializer.Deserialize(f), State)
            End Using
        End Function

        Sub Change(action As Action(Of State))
            Use(Function(s)
                    action(s)
                    Return True
                End Function)
        End Sub

        Function Use(Of T)(change As Func(Of State, T)) As T
            Directory.CreateDirectory(Folder)
            Do
                Try
                    File.Open(LockPath, FileMode.CreateNew).Dispose()
                    Exit Do
                Catch ex As IOException
                    ' A lock left by an instance that died is taken over after ten seconds.
                    If File.GetLastWriteTimeUtc(LockPath) < Date.UtcNow.AddSeconds(-10) Then File.Delete(LockPath)
                    Thread.Sleep(10)
                End Try
            Loop
            Try
                Dim s = Peek()
                Dim result = change(s)
                Dim temp = StatePath & "." & Process.GetCurrentProcess.Id & ".tmp"
                Using f = File.Create(temp)
                    Serializer.Serialize(f, s)
                End Using
                If File.Exists(StatePath) Then File.Replace(temp, StatePath, Nothing) Else File.Move(temp, StatePath)
                Return result
            Finally
                File.Delete(LockPath)
            End Try
        End Function
    End Module

End Namespace
