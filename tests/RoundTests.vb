''' <summary>
''' Exercises a round from outside the script. Each test starts a fresh game through Play, sends
''' keys, ticks and health values through Host.Run, then reads the shared Game lists and the
''' captured output. Enemy counts, weapons and pay are random, so the tests assert ranges and
''' relations rather than fixed values.
''' </summary>
Public Class RoundTests

    ''' <summary>
    ''' Game.Peds never drops a ped, so this still includes deleted enemies; skipping index 0 leaves
    ''' out only the player's character.
    ''' </summary>
    Private Shared Function Enemies() As List(Of Ped)
        Return Game.Peds.Skip(1).ToList()
    End Function

    ''' <summary>
    ''' With three enemies this gives health 1 5, health 2 5, health 3 5 and tick, wounding all
    ''' before one tick.
    ''' </summary>
    Private Shared Function WoundEveryEnemyAndTick() As String()
        Return Enumerable.Range(1, Enemies().Count).Select(Function(i) "health " & i & " 5").Concat({"tick"}).ToArray()
    End Function

    <Fact>
    Public Sub KeyStartsARoundOfArmedEnemiesEachWithItsVehicle()
        Start()
        ' F6 is not the default start key, so nothing spawns.
        Run("key F6")
        Assert.Empty(Enemies())
        Dim shown As String = Run("key F5", "tick")
        Assert.InRange(Enemies().Count, 1, 8)
        Assert.Equal(Enemies().Count, Game.Vehicles.Count)
        Assert.All(Enemies(), Sub(enemy) Assert.InRange(enemy.Weapon, 9, 15))
        Assert.All(Enemies(), Sub(enemy) Assert.Equal(200, enemy.Ammo))
        Assert.Contains("[screen] Eliminate the enemy targets. He/she are armed and dangerous! (Orange)", shown)
        Dim count As Integer = Game.Peds.Count
        Run("key F5")
        Assert.Equal(count, Game.Peds.Count)
    End Sub

    <Fact>
    Public Sub StartKeyComesFromTheSettingsElseF5()
        Start(settings:="[Button]" & vbLf & "SpawnEnemies=F7")
        Run("key F5")
        Assert.Empty(Enemies())
        Run("key F7")
        Assert.NotEmpty(Enemies())
        ' A name that is no Keys member fails GetValueKey's IsDefined check, so the default F5
        ' applies.
        Start(settings:="[Button]" & vbLf & "SpawnEnemies=NoSuchKey")
        Run("key F5")
        Assert.NotEmpty(Enemies())
    End Sub

    <Fact>
    Public Sub EnemyGetsInDrivesToThePlayerGetsOutAndShoots()
        Start()
        Run("key F5")
        Dim enemy As Ped = Game.Peds(1)
        Run("tick")
        Assert.Equal("EnterVehicle", enemy.CurrentTask)
        Assert.True(enemy.isInVehicle)
        Run("tick")
        Assert.Equal("LeaveVehicle", enemy.CurrentTask)
        Assert.False(enemy.isInVehicle)
        ' The stub's DriveTo moves the vehicle straight onto its target, so a ped driven to the
        ' player and let out stands at distance 0.
        Assert.InRange(enemy.Position.DistanceTo(Game.Player.Character.Position), 0, 30)
        Run("tick")
        Assert.Equal("ShootAt", enemy.CurrentTask)
    End Sub

    <Fact>
    Public Sub NearAndFarFollowEachEnemysThresholds()
        ' The enemy count is random, so fresh rounds are tried until one has three.
        For attempt As Integer = 1 To 100
            Start()
            Run("key F5")
            If Enemies().Count >= 3 Then Exit For
        Next
        ' The player stands at the origin, so these are 40, 20 and 40 units away; peds 1 and 3
        ' share a distance yet act differently.
        Game.Peds(1).Position = New Vector3(40, 0, 0)
        Game.Peds(2).Position = New Vector3(20, 0, 0)
        Game.Peds(3).Position = New Vector3(40, 0, 0)
        Run("tick")
        Assert.Equal("EnterVehicle", Game.Peds(1).CurrentTask)
        Assert.Equal("ShootAt", Game.Peds(2).CurrentTask)
        Assert.Equal("ShootAt", Game.Peds(3).CurrentTask)
    End Sub

    <Fact>
    Public Sub WoundedEnemyGetsOneSlowMotionShotAndIsRemoved()
        Start()
        Run("key F5")
        Dim enemy As Ped = Game.Peds(1)
        Dim shown As String = Run("health 1 5", "tick")
        ' Expected camera spot is two units along the enemy's facing and 1.4 up; Game.Wait prints
        ' a view only when it changes, so both lines must be adjacent.
        Dim camera As Vector3 = enemy.Position + enemy.Direction * 2 + Vector3.WorldUp * 1.4
        Assert.Contains("[camera] at " & camera.ToString() & " looking at " & enemy.Position.ToString() & ", time scale 0.03" &
                        Environment.NewLine & "[camera] game camera, time scale 1", shown)
        Assert.True(enemy.Deleted)
    End Sub

    <Fact>
    Public Sub ClearingEveryEnemyPaysTheRoundsCash()
        Start()
        Run("key F5", "tick")
        Dim count As Integer = Enemies().Count
        Dim shown As String = Run(WoundEveryEnemyAndTick())
        Dim cash As Integer = Game.Player.Money
        ' Pay should be 3000 plus one amount per enemy: with two enemies and 13000 cash, (13000 -
        ' 3000) \ 2 gives 5000 each.
        Assert.Equal(0, (cash - 3000) Mod count)
        Assert.InRange((cash - 3000) \ count, 1000, 14999)
        Assert.Contains("[message] $" & cash & " Awarded!" & Environment.NewLine &
                        "[screen] Enemy targets have been destroyed! (LawnGreen)", shown)
        Run("key F5")
        Assert.True(Enemies().Count > count)
        ' Without the sounds, the round still pays, whichever sound it picks.
        For attempt As Integer = 1 To 10
            ' Play.Start makes the empty folder the current directory, so the script finds no
            ' sound files.
            Start(NoSounds)
            Run("key F5")
            Run(WoundEveryEnemyAndTick())
            Assert.NotEqual(0, Game.Player.Money)
        Next
    End Sub

    <Fact>
    Public Sub PlayerDeathEndsTheRoundWithoutPay()
        Start()
        Run("key F5")
        Dim count As Integer = Enemies().Count
        Dim shown As String = Run("health 0 0", "tick")
        Assert.Contains("[screen] You were killed! Game Over. (Red)", shown)
        Assert.All(Enemies(), Sub(enemy) Assert.True(enemy.Deleted))
        Assert.Equal(0, Game.Player.Money)
        Run("key F5")
        Assert.True(Enemies().Count > count)
        ' Without the sounds, the round still ends.
        Start(NoSounds)
        Run("key F5", "health 0 0", "tick")
        Assert.All(Enemies(), Sub(enemy) Assert.True(enemy.Deleted))
    End Sub

End Class
