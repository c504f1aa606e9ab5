''' <summary>
''' Checks what the script does as it loads and on its console commands, from the captured output of
''' Play.Start and Host.Run, the status line and the settings file.
''' </summary>
Public Class StartTests

    <Fact>
    Public Sub StartPrintsHelpArmsPlayerAndWritesTheDefaultKey()
        Dim shown As String = Start() & Run("status")
        Assert.Contains(HelpLines, shown)
        Assert.Contains("weapon 9 with 200 ammo", shown)
        Assert.DoesNotContain("MISSING SOUND FILES", shown)
        ' Play.Start leaves the settings file empty, so SetValue must add both the section header
        ' and the default entry.
        Assert.Equal({"[Button]", "SpawnEnemies=F5"}, IO.File.ReadAllLines(SettingsPath))
    End Sub

    <Fact>
    Public Sub StartWhereTheSoundsAreNotShowsTheError()
        Assert.Contains("[message] ERROR 00090-M: MISSING SOUND FILES!", Start(NoSounds))
    End Sub

    <Fact>
    Public Sub CommandsPrintsTheHelpLines()
        Start()
        Assert.Contains(HelpLines, Run("ms_commands"))
    End Sub

    <Fact>
    Public Sub PoliceModeTogglesAndClearsTheWantedLevelOnlyWhileOff()
        Start()
        Assert.Contains("wanted 2", Run("wanted 2", "tick", "status"))
        Dim off As String = Run("ms_police", "tick", "status")
        Assert.Contains("[message] Police Mode Off. Cops will generally ignore you.", off)
        Assert.Contains("wanted 0", off)
        Dim back As String = Run("ms_police", "wanted 2", "tick", "status")
        Assert.Contains("[message] Police Mode On. Cops will not ignore you!", back)
        Assert.Contains("wanted 2", back)
    End Sub

    <Fact>
    Public Sub CreditLineIsDrawnUntilTheFirstTickEnds()
        ' The script joins Game.Scripts in its base constructor, so text it draws while starting
        ' is printed; once that text is gone, the changed screen prints as no text.
        Assert.Contains("[screen] Mini-Survival v1.1 Beta by Rick Tanner (White)", Start())
        Assert.Contains("[screen] (no text)", Run("tick"))
    End Sub

End Class
