' Runs a survival round in the game: a key press spawns one to eight armed enemies around the
' player, each with a vehicle, and the Tick handler steers them, plays a slow-motion camera on
' each one brought low, and pays cash once every enemy is counted. The handlers share class
' fields. keyDown and SpawnEnemy fill the ped, vehicle and flag slots and set the round totals,
' and general_tick reads and clears them. GraphicsEventHandler only reads enemyStatus and showInfo
' to draw banners. Several branches of the tick call Wait, which holds the handler mid-pass, so
' the order of its sections decides what the player sees and when. The console command handler
' toggles hardcoreMode, which decides whether the tick wipes the wanted level.
Imports GTA
Imports GTA.Native
Imports System.Drawing
Imports System.Windows.Forms


''' <summary>
''' Interval is set to 10 ms in New, so general_tick runs about every 10 ms, except while one of its
''' own Waits holds it.
''' </summary>
Public Class MiniSurvival
    Inherits Script

    ''' <summary>
    ''' Loaded from the Scripts\Survival folder in New. The four complete sounds are picked at
    ''' random on success, and failed1 plays on death. Any of them may be Nothing or unloaded if
    ''' loading stopped early, so every Play call sits inside a Try.
    ''' </summary>
    Dim complete1_sound As System.Media.SoundPlayer
    Dim complete2_sound As System.Media.SoundPlayer
    Dim complete3_sound As System.Media.SoundPlayer
    Dim complete4_sound As System.Media.SoundPlayer
    Dim failed1_sound As System.Media.SoundPlayer

    ''' <summary>
    ''' True from the key press that spawns a round until the death branch or the completion branch
    ''' clears it. It gates enemy control, kill cams, the death check and new spawns.
    ''' </summary>
    Dim missionActive As Boolean = False

    ''' <summary>
    ''' First of eight enemy slots: each ped drives its matching vehicle (ped with veh, ped2 with
    ''' veh2, and so on). SpawnEnemy fills them by reference.
    ''' </summary>
    Dim ped As Ped
    Dim veh As Vehicle
    Dim showInfo As Boolean = True
    ''' <summary>
    ''' Banner selector read by GraphicsEventHandler: 0 shows nothing, 1 a round running, 2 a round
    ''' won, 3 the player killed.
    ''' </summary>
    Dim enemyStatus As Integer = 0
    ''' <summary>
    ''' Scratch positions written by SpawnEnemy: the vehicle spot, then the enemy spot near it.
    ''' </summary>
    Dim tempPos As Vector3
    Dim tempPos2 As Vector3
    ''' <summary>
    ''' One camera is shared by all eight kill cams, so they can only play one at a time.
    ''' </summary>
    Dim c As Camera
    Dim ped2 As Ped
    Dim ped3 As Ped
    Dim veh2 As Vehicle
    Dim veh3 As Vehicle
    Dim ped4 As Ped
    Dim veh4 As Vehicle
    Dim ped5 As Ped
    Dim veh5 As Vehicle
    Dim ped6 As Ped
    Dim veh6 As Vehicle
    Dim ped7 As Ped
    Dim veh7 As Vehicle
    Dim ped8 As Ped
    Dim veh8 As Vehicle

    Dim currentObjective As String = ""
    ''' <summary>
    ''' Enemy count for the round, from 1 to 8, drawn in keyDown. SpawnEnemy skips every slot
    ''' numbered above it.
    ''' </summary>
    Dim missionRandom As Integer
    Dim weaponRandom As Integer
    ''' <summary>
    ''' missionTotalCount holds the enemy total for the round, and missionKillCount the kills
    ''' counted so far.
    ''' </summary>
    Dim missionTotalCount As Integer
    Dim missionKillCount As Integer

    ''' <summary>
    ''' When False, the tick clears the player's wanted level on every pass. It starts True and is
    ''' flipped by the ms_police command.
    ''' </summary>
    Dim hardcoreMode As Boolean = True

    ''' <summary>
    ''' Per-slot guards. SpawnEnemy sets them True and the kill cam sets them False, so a ped whose
    ''' health stays under 10 is counted only once.
    ''' </summary>
    Dim ped1_ok As Boolean = True
    Dim ped2_ok As Boolean = True
    Dim ped3_ok As Boolean = True
    Dim ped4_ok As Boolean = True
    Dim ped5_ok As Boolean = True
    Dim ped6_ok As Boolean = True
    Dim ped7_ok As Boolean = True
    Dim ped8_ok As Boolean = True

    ''' <summary>
    ''' Builds a new Random on each call. Next excludes Max, so GetRandom(1, 9) returns 1 to 8 and
    ''' GetRandom(1, 5) returns 1 to 4.
    ''' </summary>
    Function GetRandom(ByVal Min As Integer, ByVal Max As Integer) As Integer
        Return New System.Random().Next(Min, Max)
    End Function

    ''' <summary>
    ''' Key that starts a round, read from the script settings in New.
    ''' </summary>
    Dim modeKey As Keys

    ''' <summary>
    ''' When the entry reads as empty, stores def under cat and opt so the option exists, then reads
    ''' it back as a Keys value with def as the fallback.
    ''' </summary>
    Private Function ReadIniKey(cat As String, opt As String, def As Keys) As Keys
        If Settings.GetValueString(cat, opt, "") = "" Then
            Settings.SetValue(cat, opt, def)
        End If
        Return Settings.GetValueKey(cat, opt, def)
    End Function

    Public Sub New()

        ' Ten milliseconds between ticks.
        MyBase.Interval = 10

        ' MUSIC SOUND SETUP
        Try
            ' All five loads share one Try, so the first failure jumps to the Catch and leaves
            ' every later player unloaded or Nothing. For example, a missing c2.wav leaves
            ' complete3, complete4 and failed1 as Nothing.
            complete1_sound = New System.Media.SoundPlayer()
            complete1_sound.SoundLocation = ".\Scripts\Survival\c1.wav"
            complete1_sound.Load()

            complete2_sound = New System.Media.SoundPlayer()
            complete2_sound.SoundLocation = ".\Scripts\Survival\c2.wav"
            complete2_sound.Load()

            complete3_sound = New System.Media.SoundPlayer()
            complete3_sound.SoundLocation = ".\Scripts\Survival\c3.wav"
            complete3_sound.Load()

            complete4_sound = New System.Media.SoundPlayer()
            complete4_sound.SoundLocation = ".\Scripts\Survival\c4.wav"
            complete4_sound.Load()

            failed1_sound = New System.Media.SoundPlayer()
            failed1_sound.SoundLocation = ".\Scripts\Survival\f1.wav"
            failed1_sound.Load()
        Catch
            msg("ERROR 00090-M: MISSING SOUND FILES!", 5000)
        End Try

        ' Pauses a second before arming the player. The native call has its own empty Catch, so a
        ' failure there does not stop construction.
        Wait(1000)
        Try
            Native.Function.Call("GIVE_WEAPON_TO_CHAR", Player.Character, 9, 200, 1)
        Catch
        End Try

        ' Created once here and reused by every kill cam in the tick.
        c = New Camera()
        c.DrunkEffectIntensity = 0.25

        ' Reads section Button, entry SpawnEnemies, and uses F5 when the entry is unset.
        modeKey = ReadIniKey("Button", "SpawnEnemies", Keys.F5)

        Game.Console.Print("------------------------------")
        Game.Console.Print("Mini-Survival v1.1 Beta by RikT")
        Game.Console.Print("ms_commands: Show mod console options.")
        Game.Console.Print("ms_police: Switch police mode.")
        Game.Console.Print("------------------------------")

    End Sub

    ''' <summary>
    ''' Works in a fixed order each pass: steer enemies, clear the wanted level if police mode is
    ''' off, play kill cams, check for player death, check for completion, then hide the credit line
    ''' once. Each Wait holds the whole handler. With eight enemies alive and all far away, one pass
    ''' takes about 8 × 500 ms = 4 s.
    ''' </summary>
    Private Sub general_tick(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Tick

        ' START AREA
        If missionActive = True Then

            ' Re-set on every pass while the round runs. Banners 2 and 3 still show because the
            ' completion and death branches Wait inside their own pass before this line can run
            ' again.
            enemyStatus = 1

            If Exists(ped) Then
                ' Far branch: beyond 30 units, a living enemy first boards its own vehicle as
                ' driver, then on later passes drives toward the player at speed 40. A failed task
                ' call clears the ped's tasks, so the next pass starts fresh.
                If ped.Position.DistanceTo(Player.Character.Position) > 30 AndAlso ped.Health > 1 Then
                    If Not ped.isInVehicle Then
                        Try
                            ped.Task.EnterVehicle(veh, VehicleSeat.Driver)
                        Catch
                            ped.Task.ClearAllImmediately()
                        End Try
                    Else
                        Try
                            ped.Task.DriveTo(veh, Player.Character, 40, False, False)
                        Catch
                            ped.Task.ClearAllImmediately()
                        End Try
                    End If
                    Wait(500)
                End If
                ' Near branch: within 31 units, an enemy on foot shoots at the player continuously
                ' for 5000 ms, and one still in its vehicle is told to leave it. A distance such
                ' as 30.5 passes both tests, so both branches run in that pass and it takes two
                ' 500 ms Waits.
                If ped.Position.DistanceTo(Player.Character.Position) < 31 AndAlso ped.Health > 1 Then
                    If Not ped.isInVehicle Then
                        Try
                            ped.Task.ShootAt(Player.Character, ShootMode.Continuous, 5000)
                        Catch
                            ped.Task.ClearAllImmediately()
                        End Try
                    Else
                        Try
                            ped.Task.LeaveVehicle(veh, False)
                        Catch
                            ped.Task.ClearAllImmediately()
                        End Try
                    End If
                    Wait(500)
                End If
            End If

            If Exists(ped2) Then
                If ped2.Position.DistanceTo(Player.Character.Position) > 30 AndAlso ped2.Health > 1 Then
                    If Not ped2.isInVehicle Then
                        Try
                            ped2.Task.EnterVehicle(veh2, VehicleSeat.Driver)
                        Catch
                            ped2.Task.ClearAllImmediately()
                        End Try
                    Else
                        Try
                            ped2.Task.DriveTo(veh2, Player.Character, 40, False, False)
                        Catch
                            ped2.Task.ClearAllImmediately()
                        End Try
                    End If
                    Wait(500)
                End If
                If ped2.Position.DistanceTo(Player.Character.Position) < 31 AndAlso ped2.Health > 1 Then
                    If Not ped2.isInVehicle Then
                        Try
                            ped2.Task.ShootAt(Player.Character, ShootMode.Continuous, 5000)
                        Catch
                            ped2.Task.ClearAllImmediately()
                        End Try
                    Else
                        Try
                            ped2.Task.LeaveVehicle(veh2, False)
                        Catch
                            ped2.Task.ClearAllImmediately()
                        End Try
                    End If
                    Wait(500)
                End If
            End If

            ' Slots 3, 5 and 6 use 50 and 51 instead of 30 and 31, so those enemies leave their
            ' vehicles and open fire from farther away.
            If Exists(ped3) Then
                If ped3.Position.DistanceTo(Player.Character.Position) > 50 AndAlso ped3.Health > 1 Then
                    If Not ped3.isInVehicle Then
                        Try
                            ped3.Task.EnterVehicle(veh3, VehicleSeat.Driver)
                        Catch
                            ped3.Task.ClearAllImmediately()
                        End Try
                    Else
                        Try
                            ped3.Task.DriveTo(veh3, Player.Character, 40, False, False)
                        Catch
                            ped3.Task.ClearAllImmediately()
                        End Try
                    End If
                    Wait(500)
                End If
                If ped3.Position.DistanceTo(Player.Character.Position) < 51 AndAlso ped3.Health > 1 Then
                    If Not ped3.isInVehicle Then
                        Try
                            ped3.Task.ShootAt(Player.Character, ShootMode.Continuous, 5000)
                        Catch
                            ped3.Task.ClearAllImmediately()
                        End Try
                    Else
                        Try
                            ped3.Task.LeaveVehicle(veh3, False)
                        Catch
                            ped3.Task.ClearAllImmediately()
                        End Try
                    End If
                    Wait(500)
                End If
            End If

            If Exists(ped4) Then
                If ped4.Position.DistanceTo(Player.Character.Position) > 30 AndAlso ped4.Health > 1 Then
                    If Not ped4.isInVehicle Then
                        Try
                            ped4.Task.EnterVehicle(veh4, VehicleSeat.Driver)
                        Catch
                            ped4.Task.ClearAllImmediately()
                        End Try
                    Else
                        Try
                            ped4.Task.DriveTo(veh4, Player.Character, 40, False, False)
                        Catch
                            ped4.Task.ClearAllImmediately()
                        End Try
                    End If
                    Wait(500)
                End If
                If ped4.Position.DistanceTo(Player.Character.Position) < 31 AndAlso ped4.Health > 1 Then
                    If Not ped4.isInVehicle Then
                        Try
                            ped4.Task.ShootAt(Player.Character, ShootMode.Continuous, 5000)
                        Catch
                            ped4.Task.ClearAllImmediately()
                        End Try
                    Else
                        Try
                            ped4.Task.LeaveVehicle(veh4, False)
                        Catch
                            ped4.Task.ClearAllImmediately()
                        End Try
                    End If
                    Wait(500)
                End If
            End If

            If Exists(ped5) Then
                If ped5.Position.DistanceTo(Player.Character.Position) > 50 AndAlso ped5.Health > 1 Then
                    If Not ped5.isInVehicle Then
                        Try
                            ped5.Task.EnterVehicle(veh5, VehicleSeat.Driver)
                        Catch
                            ped5.Task.ClearAllImmediately()
                        End Try
                    Else
                        Try
                            ped5.Task.DriveTo(veh5, Player.Character, 40, False, False)
                        Catch
                            ped5.Task.ClearAllImmediately()
                        End Try
                    End If
                    Wait(500)
                End If
                If ped5.Position.DistanceTo(Player.Character.Position) < 51 AndAlso ped5.Health > 1 Then
                    If Not ped5.isInVehicle Then
                        Try
                            ped5.Task.ShootAt(Player.Character, ShootMode.Continuous, 5000)
                        Catch
                            ped5.Task.ClearAllImmediately()
                        End Try
                    Else
                        Try
                            ped5.Task.LeaveVehicle(veh5, False)
                        Catch
                            ped5.Task.ClearAllImmediately()
                        End Try
                    End If
                    Wait(500)
                End If
            End If

            If Exists(ped6) Then
                If ped6.Position.DistanceTo(Player.Character.Position) > 50 AndAlso ped6.Health > 1 Then
                    If Not ped6.isInVehicle Then
                        Try
                            ped6.Task.EnterVehicle(veh6, VehicleSeat.Driver)
                        Catch
                            ped6.Task.ClearAllImmediately()
                        End Try
                    Else
                        Try
                            ped6.Task.DriveTo(veh6, Player.Character, 40, False, False)
                        Catch
                            ped6.Task.ClearAllImmediately()
                        End Try
                    End If
                    Wait(500)
                End If
                If ped6.Position.DistanceTo(Player.Character.Position) < 51 AndAlso ped6.Health > 1 Then
                    If Not ped6.isInVehicle Then
                        Try
                            ped6.Task.ShootAt(Player.Character, ShootMode.Continuous, 5000)
                        Catch
                            ped6.Task.ClearAllImmediately()
                        End Try
                    Else
                        Try
                            ped6.Task.LeaveVehicle(veh6, False)
                        Catch
                            ped6.Task.ClearAllImmediately()
                        End Try
                    End If
                    Wait(500)
                End If
            End If

            If Exists(ped7) Then
                If ped7.Position.DistanceTo(Player.Character.Position) > 30 AndAlso ped7.Health > 1 Then
                    If Not ped7.isInVehicle Then
                        Try
                            ped7.Task.EnterVehicle(veh7, VehicleSeat.Driver)
                        Catch
                            ped7.Task.ClearAllImmediately()
                        End Try
                    Else
                        Try
                            ped7.Task.DriveTo(veh7, Player.Character, 40, False, False)
                        Catch
                            ped7.Task.ClearAllImmediately()
                        End Try
                    End If
                    Wait(500)
                End If
                If ped7.Position.DistanceTo(Player.Character.Position) < 31 AndAlso ped7.Health > 1 Then
                    If Not ped7.isInVehicle Then
                        Try
                            ped7.Task.ShootAt(Player.Character, ShootMode.Continuous, 5000)
                        Catch
                            ped7.Task.ClearAllImmediately()
                        End Try
                    Else
                        Try
                            ped7.Task.LeaveVehicle(veh7, False)
                        Catch
                            ped7.Task.ClearAllImmediately()
                        End Try
                    End If
                    Wait(500)
                End If
            End If

            If Exists(ped8) Then
                If ped8.Position.DistanceTo(Player.Character.Position) > 30 AndAlso ped8.Health > 1 Then
                    If Not ped8.isInVehicle Then
                        Try
                            ped8.Task.EnterVehicle(veh8, VehicleSeat.Driver)
                        Catch
                            ped8.Task.ClearAllImmediately()
                        End Try
                    Else
                        Try
                            ped8.Task.DriveTo(veh8, Player.Character, 40, False, False)
                        Catch
                            ped8.Task.ClearAllImmediately()
                        End Try
                    End If
                    Wait(500)
                End If
                If ped8.Position.DistanceTo(Player.Character.Position) < 31 AndAlso ped8.Health > 1 Then
                    If Not ped8.isInVehicle Then
                        Try
                            ped8.Task.ShootAt(Player.Character, ShootMode.Continuous, 5000)
                        Catch
                            ped8.Task.ClearAllImmediately()
                        End Try
                    Else
                        Try
                            ped8.Task.LeaveVehicle(veh8, False)
                        Catch
                            ped8.Task.ClearAllImmediately()
                        End Try
                    End If
                    Wait(500)
                End If
            End If

        End If

        ' With police mode off, any wanted level is dropped to 0 and applied at once on every
        ' pass. Errors from the natives are ignored.
        If Player.WantedLevel > 0 AndAlso hardcoreMode = False Then
            Try
                Native.Function.Call("ALTER_WANTED_LEVEL", Player, 0)
                Native.Function.Call("APPLY_WANTED_LEVEL_CHANGE_NOW", Player)
            Catch
            End Try
        End If

        ' Kill cam fires once health drops under 10 while the slot's flag is still True. The
        ' camera sits 2 units along the ped's facing direction and 1.4 up, looking back at it,
        ' while time runs at 3% speed during a 1500 ms Wait. Health then drops by 9 more (8
        ' becomes -1), the flag clears, the kill is counted, and the ped is deleted after 3 s.
        If Exists(ped) AndAlso missionActive = True AndAlso ped.Health < 10 AndAlso ped1_ok = True Then
            Try
                c.Position = ped.Position + ped.Direction * 2 + Vector3.WorldUp * 1.4
                c.LookAt(ped.Position)
                c.Activate()
                Game.TimeScale = 0.03
                Wait(1500)
                Game.TimeScale = 1
                ped.Health -= 9
                c.Deactivate()
                ped1_ok = False
                ' Each counted kill moves missionKillCount toward missionTotalCount. The
                ' completion check below compares the two.
                missionKillCount += 1
                Wait(3000)
                ped.Delete()
            Catch
            End Try
        End If
        ' Same sequence as slot 1. Since each kill cam Waits inside the pass, enemies downed
        ' together get their kill cams one after another in slot order.
        If Exists(ped2) AndAlso missionActive = True AndAlso ped2.Health < 10 AndAlso ped2_ok = True Then
            Try
                c.Position = ped2.Position + ped2.Direction * 2 + Vector3.WorldUp * 1.4
                c.LookAt(ped2.Position)
                c.Activate()
                Game.TimeScale = 0.03
                Wait(1500)
                Game.TimeScale = 1
                ped2.Health -= 9
                c.Deactivate()
                ped2_ok = False
                missionKillCount += 1
                Wait(3000)
                ped2.Delete()
            Catch
            End Try
        End If
        If Exists(ped3) AndAlso missionActive = True AndAlso ped3.Health < 10 AndAlso ped3_ok = True Then
            Try
                c.Position = ped3.Position + ped3.Direction * 2 + Vector3.WorldUp * 1.4
                c.LookAt(ped3.Position)
                c.Activate()
                Game.TimeScale = 0.03
                Wait(1500)
                Game.TimeScale = 1
                ped3.Health -= 9
                c.Deactivate()
                ped3_ok = False
                missionKillCount += 1
                Wait(3000)
                ped3.Delete()
            Catch
            End Try
        End If
        If Exists(ped4) AndAlso missionActive = True AndAlso ped4.Health < 10 AndAlso ped4_ok = True Then
            Try
                c.Position = ped4.Position + ped4.Direction * 2 + Vector3.WorldUp * 1.4
                c.LookAt(ped4.Position)
                c.Activate()
                Game.TimeScale = 0.03
                Wait(1500)
                Game.TimeScale = 1
                ped4.Health -= 9
                c.Deactivate()
                ped4_ok = False
                missionKillCount += 1
                Wait(3000)
                ped4.Delete()
            Catch
            End Try
        End If
        If Exists(ped5) AndAlso missionActive = True AndAlso ped5.Health < 10 AndAlso ped5_ok = True Then
            Try
                c.Position = ped5.Position + ped5.Direction * 2 + Vector3.WorldUp * 1.4
                c.LookAt(ped5.Position)
                c.Activate()
                Game.TimeScale = 0.03
                Wait(1500)
                Game.TimeScale = 1
                ped5.Health -= 9
                c.Deactivate()
                ped5_ok = False
                missionKillCount += 1
                Wait(3000)
                ped5.Delete()
            Catch
            End Try
        End If
        If Exists(ped6) AndAlso missionActive = True AndAlso ped6.Health < 10 AndAlso ped6_ok = True Then
            Try
                c.Position = ped6.Position + ped6.Direction * 2 + Vector3.WorldUp * 1.4
                c.LookAt(ped6.Position)
                c.Activate()
                Game.TimeScale = 0.03
                Wait(1500)
                Game.TimeScale = 1
                ped6.Health -= 9
                c.Deactivate()
                ped6_ok = False
                missionKillCount += 1
                Wait(3000)
                ped6.Delete()
            Catch
            End Try
        End If
        If Exists(ped7) AndAlso missionActive = True AndAlso ped7.Health < 10 AndAlso ped7_ok = True Then
            Try
                c.Position = ped7.Position + ped7.Direction * 2 + Vector3.WorldUp * 1.4
                c.LookAt(ped7.Position)
                c.Activate()
                Game.TimeScale = 0.03
                Wait(1500)
                Game.TimeScale = 1
                ped7.Health -= 9
                c.Deactivate()
                ped7_ok = False
                missionKillCount += 1
                Wait(3000)
                ped7.Delete()
            Catch
            End Try
        End If
        If Exists(ped8) AndAlso missionActive = True AndAlso ped8.Health < 10 AndAlso ped8_ok = True Then
            Try
                c.Position = ped8.Position + ped8.Direction * 2 + Vector3.WorldUp * 1.4
                c.LookAt(ped8.Position)
                c.Activate()
                Game.TimeScale = 0.03
                Wait(1500)
                Game.TimeScale = 1
                ped8.Health -= 9
                c.Deactivate()
                ped8_ok = False
                missionKillCount += 1
                Wait(3000)
                ped8.Delete()
            Catch
            End Try
        End If


        ' Death check. missionActive is cleared first, so enemy control and kill cams stop on the
        ' following ticks.
        If Player.Character.Health < 5 AndAlso missionActive = True Then
            ' Runs once, because missionActive is cleared at its start. The inner Try keeps a
            ' missing failed1 sound from skipping the cleanup. The 10-second Wait keeps the
            ' game-over banner up. Then counts and status return to 0, and every enemy ped that
            ' still exists is deleted.
            Try
                missionActive = False
                enemyStatus = 3
                Try
                    failed1_sound.Play()
                Catch
                End Try
                Wait(10000)
                missionTotalCount = 0
                missionKillCount = 0
                enemyStatus = 0
                If Exists(ped) Then
                    ped.Delete()
                End If
                If Exists(ped2) Then
                    ped2.Delete()
                End If
                If Exists(ped3) Then
                    ped3.Delete()
                End If
                If Exists(ped4) Then
                    ped4.Delete()
                End If
                If Exists(ped5) Then
                    ped5.Delete()
                End If
                If Exists(ped6) Then
                    ped6.Delete()
                End If
                If Exists(ped7) Then
                    ped7.Delete()
                End If
                If Exists(ped8) Then
                    ped8.Delete()
                End If
            Catch
            End Try
        End If

        ' All three tests must hold, so the 0 = 0 state between rounds never pays out.
        If missionKillCount = missionTotalCount AndAlso missionTotalCount <> 0 AndAlso missionKillCount <> 0 Then
            Dim cash As Integer
            ' One value from 1 to 4 for each of the four completion sounds.
            Dim sound As Integer = GetRandom(1, 5)
            Try
                If sound = 1 Then
                    complete1_sound.Play()
                End If
                If sound = 2 Then
                    complete2_sound.Play()
                End If
                If sound = 3 Then
                    complete3_sound.Play()
                End If
                If sound = 4 Then
                    complete4_sound.Play()
                End If
            Catch
            End Try
            ' Reward is 3000 plus one draw from 1000 to 14999, multiplied by the enemy count. For
            ' example, 3 enemies and a draw of 5000 give 3000 + 15000 = 18000, and a single enemy
            ' pays 4000 to 17999.
            cash = 3000 + GetRandom(1000, 15000) * missionTotalCount
            Player.Money += cash
            msg("$" & cash.ToString & " Awarded!", 3400)
            ' With both counts back at 0, the completion test fails on later passes until keyDown
            ' sets up a new round.
            missionTotalCount = 0
            missionKillCount = 0
            ' Shows the success banner for 5 seconds. missionActive stays true until after the wait.
            enemyStatus = 2
            Wait(5000)
            missionActive = False
            enemyStatus = 0
        End If

        ' Runs on the first pass only: holds the tick for 6 s with the credit line showing, then
        ' hides it for good.
        If showInfo = True Then
            Wait(6000)
            showInfo = False
        End If

    End Sub
    ''' <summary>
    ''' Each frame draws up to two banners at the same spot, 38 pixels above the bottom edge: the
    ''' credit line while showInfo is True, and the status line for enemyStatus 1 to 3. Each x is
    ''' half the screen width less a fixed offset chosen per message.
    ''' </summary>
    Private Sub GraphicsEventHandler(ByVal sender As Object, ByVal e As GTA.GraphicsEventArgs) Handles Me.PerFrameDrawing
        If showInfo = True Then drawTextWithEffect(e, "Mini-Survival v1.1 Beta by Rick Tanner", Game.Resolution.Width / 2 - 190, Game.Resolution.Height - 38, Color.White)
        If enemyStatus = 1 Then drawTextWithEffect(e, "Eliminate the enemy targets. He/she are armed and dangerous!", Game.Resolution.Width / 2 - 275, Game.Resolution.Height - 38, Color.Orange)
        If enemyStatus = 2 Then drawTextWithEffect(e, "Enemy targets have been destroyed!", Game.Resolution.Width / 2 - 160, Game.Resolution.Height - 38, Color.LawnGreen)
        If enemyStatus = 3 Then drawTextWithEffect(e, "You were killed! Game Over.", Game.Resolution.Width / 2 - 170, Game.Resolution.Height - 38, Color.Red)
    End Sub

    ''' <summary>
    ''' ms_police flips hardcoreMode and reports the new state on screen. ms_commands prints again
    ''' the help lines shown by New. Any other command is ignored.
    ''' </summary>
    Private Sub console_CMD(ByVal sender As Object, ByVal e As GTA.ConsoleEventArgs) Handles MyBase.ConsoleCommand
        If e.Command = "ms_police" Then
            If hardcoreMode = True Then
                hardcoreMode = False
                msg("Police Mode Off. Cops will generally ignore you.", 2000)
            Else
                hardcoreMode = True
                msg("Police Mode On. Cops will not ignore you!", 2000)
            End If
        End If
        If e.Command = "ms_commands" Then
            Game.Console.Print("------------------------------")
            Game.Console.Print("Mini-Survival v1.1 Beta by RikT")
            Game.Console.Print("ms_commands: Show mod console options.")
            Game.Console.Print("ms_police: Switch police mode.")
            Game.Console.Print("------------------------------")
        End If
    End Sub

    ''' <summary>
    ''' First draws a black bar at alpha 100, 29 pixels tall, starting at x 840 and 11 pixels below
    ''' y, whatever the screen size. The text is drawn twice: a dark gray copy offset 2 pixels right
    ''' and down as a shadow, then the colored copy on top.
    ''' </summary>
    Private Sub drawTextWithEffect(e As GTA.GraphicsEventArgs, ByVal text As String, ByVal x As Double, ByVal y As Double, ByVal col As Color)
        e.Graphics.DrawRectangle(840, y + 11, 2000, 29, Color.FromArgb(100, 0, 0, 0))
        e.Graphics.DrawText(text, x + 2, y + 2, Color.DarkGray)
        e.Graphics.DrawText(text, x, y, col)
    End Sub

    ''' <summary>
    ''' Shows sMsg as on-screen game text for time milliseconds through the native print call.
    ''' </summary>
    Private Sub msg(ByVal sMsg As String, ByVal time As Integer)
        Native.Function.Call("PRINT_STRING_WITH_LITERAL_STRING_NOW", "STRING", sMsg, time, 1)
    End Sub

    ''' <summary>
    ''' Starts a round only when none is active. The count, the kill counter and missionActive are
    ''' set only after all eight SpawnEnemy calls return. The Try swallows any exception, and an
    ''' exception skips those assignments.
    ''' </summary>
    Private Sub keyDown(ByVal sender As Object, ByVal e As GTA.KeyEventArgs) Handles MyBase.KeyDown
        Try
            If e.KeyCode = modeKey AndAlso missionActive = False Then
                ' One to eight enemies: the upper bound is exclusive.
                missionRandom = GetRandom(1, 9)
                ' Slots are passed by reference so SpawnEnemy writes into the class fields. Slots
                ' above missionRandom keep their earlier contents.
                SpawnEnemy(1, ped, veh, ped1_ok)
                SpawnEnemy(2, ped2, veh2, ped2_ok)
                SpawnEnemy(3, ped3, veh3, ped3_ok)
                SpawnEnemy(4, ped4, veh4, ped4_ok)
                SpawnEnemy(5, ped5, veh5, ped5_ok)
                SpawnEnemy(6, ped6, veh6, ped6_ok)
                SpawnEnemy(7, ped7, veh7, ped7_ok)
                SpawnEnemy(8, ped8, veh8, ped8_ok)
                missionTotalCount = missionRandom
                missionKillCount = 0
                missionActive = True
            End If

        Catch
        End Try

    End Sub

    ''' <summary>
    ''' Makes enemy number n when the round has that many: its vehicle at tempPos, 80 units from the
    ''' player so that it starts in the far branch of the tick, and the enemy at tempPos2 beside it,
    ''' armed with a firearm id from 9 to 15 and the player's ammo.
    ''' </summary>
    Private Sub SpawnEnemy(ByVal n As Integer, ByRef enemy As Ped, ByRef enemyVeh As Vehicle, ByRef enemyOk As Boolean)
        ' For example, with missionRandom 3, calls for slots 4 to 8 return here without spawning.
        If n > missionRandom Then Exit Sub
        ' The point lies 80 units from the player, beyond both the 30 and 50 thresholds, so each
        ' new enemy starts by heading for its vehicle.
        tempPos = Player.Character.Position.Around(80)
        enemyVeh = World.CreateVehicle(tempPos)
        tempPos2 = tempPos.Around(3)
        enemy = World.CreatePed(tempPos2)
        weaponRandom = GetRandom(9, 16)
        Native.Function.Call("GIVE_WEAPON_TO_CHAR", enemy, weaponRandom, 200, 1)
        ' Re-arms the kill-cam guard for this slot, which a kill cam in an earlier round may have
        ' cleared.
        enemyOk = True
    End Sub

End Class
