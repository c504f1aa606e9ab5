' Stand-in for the game's native functions: the ones that the script calls, acting on the game.

Namespace Native

    Public NotInheritable Class [Function]

        Public Shared Sub [Call](ByVal name As String, ByVal ParamArray args() As Object)
            Select Case name
                Case "GIVE_WEAPON_TO_CHAR"
                    Dim ped As Ped = CType(args(0), Ped)
                    ped.Weapon = CInt(args(1))
                    ped.Ammo = CInt(args(2))
                Case "ALTER_WANTED_LEVEL"
                    CType(args(0), Player).NextWanted = CInt(args(1))
                Case "APPLY_WANTED_LEVEL_CHANGE_NOW"
                    Dim player As Player = CType(args(0), Player)
                    player.Wanted = player.NextWanted
                Case "PRINT_STRING_WITH_LITERAL_STRING_NOW"
                    System.Console.WriteLine("[message] " & CStr(args(1)))
                ' Other names throw here; the script hook passes any native name to the game.
                Case Else
                    Throw New ArgumentException("The stand-in has no native " & name & ".")
            End Select
        End Sub

    End Class

End Namespace
