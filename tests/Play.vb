' The tests share the one game, so they run one at a time.
<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' Drives the script through the host, as the host program does, and returns what it printed.
''' </summary>
Friend Module Play

    Friend ReadOnly HelpLines As String = String.Join(Environment.NewLine,
        "[console] ------------------------------",
        "[console] Mini-Survival v1.1 Beta by RikT",
        "[console] ms_commands: Show mod console options.",
        "[console] ms_police: Switch police mode.",
        "[console] ------------------------------")

    Friend ReadOnly SettingsPath As String = IO.Path.ChangeExtension(GetType(MiniSurvival).Assembly.Location, ".ini")

    ''' <summary>
    ''' A folder without the sounds.
    ''' </summary>
    Friend ReadOnly NoSounds As String = IO.Directory.CreateDirectory(IO.Path.Combine(IO.Path.GetTempPath(), "no-sounds")).FullName

    ''' <summary>
    ''' Starts a fresh game with the script and these settings, in the given folder (by default the
    ''' one with the sounds).
    ''' </summary>
    Friend Function Start(Optional ByVal folder As String = Nothing, Optional ByVal settings As String = "") As String
        IO.File.WriteAllText(SettingsPath, settings)
        Environment.CurrentDirectory = If(folder, AppDomain.CurrentDomain.BaseDirectory)
        Return Printed(Sub() Host.Start(GetType(MiniSurvival).Assembly.Location))
    End Function

    Friend Function Run(ByVal ParamArray commands() As String) As String
        Return Printed(Sub()
                           For Each command As String In commands
                               Host.Run(command)
                           Next
                       End Sub)
    End Function

    Private Function Printed(ByVal body As Action) As String
        Dim before As IO.TextWriter = Console.Out
        Dim output As New IO.StringWriter()
        Console.SetOut(output)
        Try
            body()
        Finally
            Console.SetOut(before)
        End Try
        Return output.ToString()
    End Function

End Module
