' Stand-in for the game's script hook: the base class of every script, with the events that the game
' raises on it and the members that a script calls.

''' <summary>
''' The game creates each script class and raises its events: Tick every Interval ms, KeyDown on a
''' key press, ConsoleCommand for a line typed in the game's console, PerFrameDrawing on every frame.
''' </summary>
Public MustInherit Class Script

    Public Event Tick As EventHandler
    Public Event KeyDown(ByVal sender As Object, ByVal e As KeyEventArgs)
    Public Event ConsoleCommand(ByVal sender As Object, ByVal e As ConsoleEventArgs)
    Public Event PerFrameDrawing(ByVal sender As Object, ByVal e As GraphicsEventArgs)

    Public Property Interval As Integer = 100

    ''' <summary>
    ''' A script is loaded as soon as it is made, so the frames drawn while its constructor waits
    ''' already reach it.
    ''' </summary>
    Protected Sub New()
        Game.Scripts.Add(Me)
    End Sub

    Public ReadOnly Property Player As Player
        Get
            Return Game.Player
        End Get
    End Property

    ''' <summary>
    ''' The INI file beside the script's assembly, with its name and the ending .ini.
    ''' </summary>
    Public ReadOnly Property Settings As SettingsFile
        Get
            Return New SettingsFile(IO.Path.ChangeExtension(Me.GetType().Assembly.Location, ".ini"))
        End Get
    End Property

    ''' <summary>
    ''' The game runs on for ms: the clock moves and one frame is drawn. Nothing sleeps.
    ''' </summary>
    Public Sub Wait(ByVal ms As Integer)
        Game.Wait(ms)
    End Sub

    Public Function Exists(ByVal ped As Ped) As Boolean
        Return ped IsNot Nothing AndAlso Not ped.Deleted
    End Function

    Friend Sub OnTick()
        RaiseEvent Tick(Me, EventArgs.Empty)
    End Sub

    Friend Sub OnKeyDown(ByVal key As Keys)
        RaiseEvent KeyDown(Me, New KeyEventArgs(key))
    End Sub

    Friend Sub OnConsoleCommand(ByVal command As String)
        RaiseEvent ConsoleCommand(Me, New ConsoleEventArgs(command))
    End Sub

    Friend Sub OnPerFrameDrawing(ByVal g As Graphics)
        RaiseEvent PerFrameDrawing(Me, New GraphicsEventArgs(g))
    End Sub

End Class

Public Class KeyEventArgs
    Inherits EventArgs

    Public ReadOnly Property KeyCode As Keys

    Friend Sub New(ByVal key As Keys)
        KeyCode = key
    End Sub
End Class

Public Class ConsoleEventArgs
    Inherits EventArgs

    Public ReadOnly Property Command As String

    Friend Sub New(ByVal text As String)
        Command = text
    End Sub
End Class

Public Class GraphicsEventArgs
    Inherits EventArgs

    Public ReadOnly Property Graphics As Graphics

    Friend Sub New(ByVal g As Graphics)
        Graphics = g
    End Sub
End Class

''' <summary>
''' One frame's drawing. It draws no pixels: it keeps the texts shown, each with the colour of its
''' topmost copy, for the screen output.
''' </summary>
Public Class Graphics

    Friend ReadOnly Texts As New List(Of String)

    Public Sub DrawRectangle(ByVal x As Single, ByVal y As Single, ByVal width As Single, ByVal height As Single, ByVal col As Color)
    End Sub

    Public Sub DrawText(ByVal text As String, ByVal x As Single, ByVal y As Single, ByVal col As Color)
        Texts.RemoveAll(Function(t) t.StartsWith(text & " ("))
        Texts.Add(text & " (" & col.Name & ")")
    End Sub

End Class
