Imports System.Reflection
Imports System.Threading
Imports System.Windows.Forms
Imports Xunit

''' <summary>
''' Runs the program's forms on one thread with a message loop, as the program does, and reaches
''' the members that the program keeps private.
''' </summary>
Friend Module Ui
    Private Host As Form

    Sub Start()
        Dim ready As New ManualResetEventSlim, failure As Exception = Nothing
        Dim t As New Thread(Sub()
                                Try
                                    Host = New Form
                                    Dim h = Host.Handle
                                Catch ex As Exception
                                    failure = ex
                                End Try
                                ready.Set()
                                If failure Is Nothing Then Application.Run()
                            End Sub)
        t.SetApartmentState(ApartmentState.STA)
        t.IsBackground = True
        t.Start()
        ready.Wait()
        If failure IsNot Nothing Then Throw New InvalidOperationException("No display for the forms", failure)
    End Sub

    Function Run(Of T)(f As Func(Of T)) As T
        Return CType(Host.Invoke(f), T)
    End Function

    Sub Run(a As Action)
        Host.Invoke(a)
    End Sub

    ''' <summary>Lets the message loop run until the condition holds on the UI thread.</summary>
    Sub WaitFor(condition As Func(Of Boolean), Optional seconds As Integer = 15)
        Dim until = Date.Now.AddSeconds(seconds)
        Do Until Run(condition)
            If Date.Now > until Then Throw New TimeoutException
            Thread.Sleep(20)
        Loop
    End Sub

    Private Const Any As BindingFlags = BindingFlags.Instance Or BindingFlags.Static Or BindingFlags.Public Or BindingFlags.NonPublic

    ''' <summary>Calls a method of target, or of the type target, chosen by the types of args.</summary>
    Function Invoke(target As Object, name As String, ParamArray args() As Object) As Object
        Dim t = If(TryCast(target, Type), target.GetType)
        Dim m = t.GetMethods(Any).First(Function(x) x.Name = name AndAlso x.GetParameters.Length = args.Length AndAlso
                                            x.GetParameters.Zip(args, Function(p, a) a Is Nothing OrElse p.ParameterType.IsInstanceOfType(a)).All(Function(ok) ok))
        Return m.Invoke(If(TypeOf target Is Type, Nothing, target), args)
    End Function

    ''' <summary>Reads a field or property of target, or of the type target.</summary>
    Function Member(target As Object, name As String) As Object
        Dim t = If(TryCast(target, Type), target.GetType)
        Dim instance = If(TypeOf target Is Type, Nothing, target)
        Dim f = t.GetField(name, Any)
        If f IsNot Nothing Then Return f.GetValue(instance)
        Return t.GetProperty(name, Any).GetValue(instance)
    End Function

    Sub SetMember(target As Object, name As String, value As Object)
        Dim t = target.GetType
        Dim f = t.GetField(name, Any)
        If f IsNot Nothing Then f.SetValue(target, value) Else t.GetProperty(name, Any).SetValue(target, value)
    End Sub

    ''' <summary>Cards of the deck by short names: "3C" is the three of clubs, "10H", "AS", "JK" a joker.</summary>
    Function Cards(ParamArray names() As String) As List(Of PlayingCard)
        Return names.Select(Function(n)
                                If n = "JK" Then Return PlayingDeck.StandardDeck.First(Function(c) c.Value = PlayingDeck.CardValue.Joker)
                                Dim value = Array.IndexOf({"A", "2", "3", "4", "5", "6", "7", "8", "9", "10", "J", "Q", "K"}, n.Substring(0, n.Length - 1)) + 1
                                Dim suit = "SHCDV".IndexOf(n.Last) + 1
                                Return PlayingDeck.AllCards.Find(Function(c) c.Value = value And c.Suit = suit)
                            End Function).ToList
    End Function

    ''' <summary>Lays the plays on the table's stack and asks the game whether the last is a fault.</summary>
    Function CheckFault(game As Control, plays As String()()) As Boolean
        Dim table = CType(Member(game, "Game"), CardGame)
        table.UsedCards.Clear()
        For Each p In plays
            table.UsedCards.Add(Cards(p))
        Next
        Return CBool(Invoke(game, "CheckFault"))
    End Function

    ''' <summary>Waits for a stand-in call away from the test's own synchronization context.</summary>
    Function Ask(Of T)(request As Func(Of Task(Of T))) As T
        Return Task.Run(request).Result
    End Function

    ''' <summary>A hand's card titles in order, so hands compare whichever of two like jokers they hold.</summary>
    Function Titles(hand As IEnumerable(Of PlayingCard)) As String()
        Return hand.Select(Function(c) c.Title).OrderBy(Function(t) t).ToArray
    End Function

    ''' <summary>Seats the lobby's players by name; the test's own player is "Tester".</summary>
    Sub SeatPlayers(ParamArray names() As String)
        Lobby.Players.Clear()
        For Each n In names
            Lobby.Players.Add(If(n = "Tester", Lobby.CurrentPlayer, New Card_Server.Player(n)))
        Next
    End Sub
End Module

''' <summary>
''' The program as a player starts it: decks and chips built as at Startup, a player registered
''' for this PC on a fresh stand-in folder, and the main form shown and loaded.
''' </summary>
Public Class GameFixture
    Implements IDisposable
    Friend ReadOnly Main As Game

    Public Sub New()
        Environment.SetEnvironmentVariable("CARD_SERVER_DIR", IO.Path.Combine(IO.Path.GetTempPath(), "card-tests-" & Guid.NewGuid.ToString("N")))
        Ask(Function() New Card_Server.Player().registerPlayer("Tester", Environment.MachineName))
        Start()
        Main = Run(Function()
                       GameSettings.ShowDealEffect = False
                       PlayingDeck.InitCards(2)
                       ChipDeck.InitChips()
                       Dim g = Global.Card.My.MyProject.Forms.Game
                       g.Show()
                       Return g
                   End Function)
        WaitFor(Function() Lobby.CurrentPlayer.Name = "Tester" AndAlso Not Main.LoadScreen.Visible)
    End Sub

    ''' <summary>Back at the main menu with no lobby and no game, as each test begins.</summary>
    Friend Sub Reset()
        Run(Sub()
                If Main.LobbyC.Visible Then Main.LobbyC.LeaveLobby()
                Main.President.Visible = False
                Main.Lie.Visible = False
                Main.Lie.Game.CloseDialog()
                Lobby.CurrentPlayer.Name = "Tester"
                Invoke(Main, "GoToMain")
            End Sub)
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Run(Sub()
                Main.Close()
                Application.ExitThread()
            End Sub)
    End Sub
End Class

<CollectionDefinition("Game")>
Public Class GameCollection
    Implements ICollectionFixture(Of GameFixture)
End Class
