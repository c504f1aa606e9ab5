' Stand-in for the game: the host program. It loads a script assembly, creates its scripts as the
' game does, and plays the game's part from the commands typed on standard input.

Public Module Host

    Public Sub Main(ByVal args() As String)
        Start(args(0))
        Dim line As String = System.Console.ReadLine()
        Do While line IsNot Nothing
            Try
                Run(line)
            Catch ex As Exception
                System.Console.WriteLine("[host] " & ex.Message)
            End Try
            line = System.Console.ReadLine()
        Loop
    End Sub

    ''' <summary>
    ''' Starts a fresh game and creates every class in the assembly that inherits Script.
    ''' </summary>
    Public Sub Start(ByVal assemblyPath As String)
        Game.Reset()
        For Each t As Type In Reflection.Assembly.LoadFrom(assemblyPath).GetTypes()
            If t.IsSubclassOf(GetType(Script)) AndAlso Not t.IsAbstract Then Activator.CreateInstance(t)
        Next
    End Sub

    ''' <summary>
    ''' key NAME, tick [N], health I V, wanted V, status; any other line is a console command.
    ''' </summary>
    Public Sub Run(ByVal line As String)
        Dim words() As String = line.Split(New Char() {" "c}, StringSplitOptions.RemoveEmptyEntries)
        Select Case If(words.Length = 0, "", words(0))
            Case "key"
                Dim key As Keys = CType([Enum].Parse(GetType(Keys), words(1), True), Keys)
                For Each s As Script In Game.Scripts.ToArray()
                    s.OnKeyDown(key)
                Next
            Case "tick"
                For n As Integer = 1 To If(words.Length > 1, CInt(words(1)), 1)
                    For Each s As Script In Game.Scripts.ToArray()
                        s.OnTick()
                        Game.Wait(s.Interval)
                    Next
                Next
            Case "health"
                Game.Peds(CInt(words(1))).Health = CInt(words(2))
            Case "wanted"
                Game.Player.Wanted = CInt(words(1))
            Case "status"
                Dim character As Ped = Game.Player.Character
                System.Console.WriteLine("clock " & Game.Clock & " ms, player health " & character.Health & ", money " & Game.Player.Money &
                                         ", wanted " & Game.Player.Wanted & ", weapon " & character.Weapon & " with " & character.Ammo & " ammo")
                For i As Integer = 1 To Game.Peds.Count - 1
                    Dim p As Ped = Game.Peds(i)
                    System.Console.WriteLine("ped " & i & ": exists " & (Not p.Deleted) & ", health " & p.Health & ", in vehicle " & p.isInVehicle &
                                             ", task " & p.CurrentTask & ", distance " & p.Position.DistanceTo(character.Position).ToString("0.00", Globalization.CultureInfo.InvariantCulture))
                Next
            Case Else
                For Each s As Script In Game.Scripts.ToArray()
                    s.OnConsoleCommand(line)
                Next
        End Select
    End Sub

End Module
