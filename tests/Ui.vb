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
        Dim ready As New ManualResetEventSlim
        Dim t As New Thread(Sub()
                                Host = New Form
                                Dim h = Host.Handle
                                ready.Set()
                                Application.Run()
                            End Sub)
        t.SetApartmentState(ApartmentState.STA)
        t.IsBackground = True
        t.Start()
        ready.Wait()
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
End Module

''' <summary>
''' The program as a player starts it: decks and chips built as at Startup, a player registered
''' for this PC on a fresh stand-in folder, and the main form shown and loaded.
''' </summary>
Public Class GameFixture
    Friend ReadOnly Game As Card.Game

    Public Sub New()
        Environment.SetEnvironmentVariable("CARD_SERVER_DIR", IO.Path.Combine(IO.Path.GetTempPath(), "card-tests-" & Guid.NewGuid.ToString("N")))
        Call New Card_Server.Player().registerPlayer("Tester", Environment.MachineName).Wait()
        Start()
        Game = Run(Function()
                       Card.GameSettings.ShowDealEffect = False
                       Card.PlayingDeck.InitCards(2)
                       Card.ChipDeck.InitChips()
                       Dim g = Card.My.MyProject.Forms.Game
                       g.Show()
                       Return g
                   End Function)
        WaitFor(Function() Card.Lobby.CurrentPlayer.Name = "Tester" AndAlso Not Game.LoadScreen.Visible)
    End Sub
End Class

<CollectionDefinition("Game")>
Public Class GameCollection
    Implements ICollectionFixture(Of GameFixture)
End Class
