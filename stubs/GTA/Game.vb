' Stand-in for the game: one game at a time, with its clock, its player, the peds and vehicles made
' since, its camera and its screen. It draws nothing: what a player would see goes to standard
' output, and the host's status command prints the rest.

Public NotInheritable Class Game

    Friend Shared ReadOnly Scripts As New List(Of Script)
    ''' <summary>
    ''' Every ped in the order made: the player's is index 0.
    ''' </summary>
    Friend Shared ReadOnly Peds As New List(Of Ped)
    Friend Shared ReadOnly Vehicles As New List(Of Vehicle)
    Friend Shared Player As Player
    Friend Shared Clock As Integer
    Friend Shared ActiveCamera As Camera
    Private Shared lastScreen As String
    Private Shared lastView As String

    Public Shared ReadOnly Property Console As New GameConsole
    Public Shared Property TimeScale As Single = 1

    Public Shared ReadOnly Property Resolution As Size
        Get
            Return New Size(1920, 1080)
        End Get
    End Property

    ''' <summary>
    ''' Starts a fresh game, with no script loaded yet.
    ''' </summary>
    Friend Shared Sub Reset()
        Scripts.Clear()
        Peds.Clear()
        Vehicles.Clear()
        Clock = 0
        TimeScale = 1
        ActiveCamera = Nothing
        lastScreen = ""
        lastView = View()
        Player = New Player()
    End Sub

    ''' <summary>
    ''' The game runs on for ms and draws one frame on every loaded script. It prints the frame's
    ''' texts and the active camera where they differ from the last frame's.
    ''' </summary>
    Friend Shared Sub Wait(ByVal ms As Integer)
        Clock += ms
        Dim g As New Graphics()
        For Each s As Script In Scripts.ToArray()
            s.OnPerFrameDrawing(g)
        Next
        Dim screen As String = String.Join(vbLf, g.Texts)
        If screen <> lastScreen Then
            If g.Texts.Count = 0 Then System.Console.WriteLine("[screen] (no text)")
            For Each text As String In g.Texts
                System.Console.WriteLine("[screen] " & text)
            Next
            lastScreen = screen
        End If
        Dim view As String = Game.View()
        If view <> lastView Then
            System.Console.WriteLine("[camera] " & view)
            lastView = view
        End If
    End Sub

    Private Shared Function View() As String
        Dim scale As String = "time scale " & TimeScale.ToString(Globalization.CultureInfo.InvariantCulture)
        If ActiveCamera Is Nothing Then Return "game camera, " & scale
        Return "at " & ActiveCamera.Position.ToString() & " looking at " & ActiveCamera.Target.ToString() & ", " & scale
    End Function

End Class

Public Class GameConsole
    Public Sub Print(ByVal text As String)
        System.Console.WriteLine("[console] " & text)
    End Sub
End Class

Public Class Player

    Public ReadOnly Property Character As New Ped(New Vector3(0, 0, 0))
    Public Property Money As Integer
    Friend Wanted As Integer
    ''' <summary>
    ''' The level that ALTER_WANTED_LEVEL sets and APPLY_WANTED_LEVEL_CHANGE_NOW applies.
    ''' </summary>
    Friend NextWanted As Integer

    Public ReadOnly Property WantedLevel As Integer
        Get
            Return Wanted
        End Get
    End Property

End Class

Public Class Ped

    Public Property Health As Integer = 100
    Public ReadOnly Property Task As PedTasks
    Friend Deleted As Boolean
    Friend Vehicle As Vehicle
    Friend Facing As New Vector3(0, 1, 0)
    Friend Weapon As Integer
    Friend Ammo As Integer
    Friend CurrentTask As String = "none"
    Private standing As Vector3

    Friend Sub New(ByVal position As Vector3)
        standing = position
        Task = New PedTasks(Me)
        Game.Peds.Add(Me)
    End Sub

    ''' <summary>
    ''' In a vehicle, the ped is where the vehicle is.
    ''' </summary>
    Public Property Position As Vector3
        Get
            If Vehicle IsNot Nothing Then Return Vehicle.Position
            Return standing
        End Get
        Friend Set(ByVal value As Vector3)
            standing = value
        End Set
    End Property

    Public ReadOnly Property Direction As Vector3
        Get
            Return Facing
        End Get
    End Property

    Public ReadOnly Property isInVehicle As Boolean
        Get
            Return Vehicle IsNot Nothing
        End Get
    End Property

    Public Sub Delete()
        Deleted = True
    End Sub

End Class

''' <summary>
''' Each task acts at once and becomes the ped's current task.
''' </summary>
Public Class PedTasks

    Private ReadOnly ped As Ped

    Friend Sub New(ByVal owner As Ped)
        ped = owner
    End Sub

    Public Sub EnterVehicle(ByVal vehicle As Vehicle, ByVal seat As VehicleSeat)
        ped.Vehicle = vehicle
        ped.CurrentTask = "EnterVehicle"
    End Sub

    Public Sub DriveTo(ByVal vehicle As Vehicle, ByVal target As Ped, ByVal speed As Single, ByVal b1 As Boolean, ByVal b2 As Boolean)
        Dim distance As Single = vehicle.Position.DistanceTo(target.Position)
        If distance > 0 Then ped.Facing = (target.Position + vehicle.Position * -1) * (1 / distance)
        vehicle.Position = target.Position
        ped.CurrentTask = "DriveTo"
    End Sub

    Public Sub LeaveVehicle(ByVal vehicle As Vehicle, ByVal b As Boolean)
        ped.Position = vehicle.Position
        ped.Vehicle = Nothing
        ped.CurrentTask = "LeaveVehicle"
    End Sub

    Public Sub ShootAt(ByVal target As Ped, ByVal mode As ShootMode, ByVal ms As Integer)
        ped.CurrentTask = "ShootAt"
    End Sub

    Public Sub ClearAllImmediately()
        ped.CurrentTask = "none"
    End Sub

End Class

Public Enum VehicleSeat
    Driver
End Enum

Public Enum ShootMode
    Continuous
End Enum

Public Class Vehicle

    Friend Position As Vector3

    Friend Sub New(ByVal where As Vector3)
        Position = where
        Game.Vehicles.Add(Me)
    End Sub

End Class

Public NotInheritable Class World

    ''' <summary>
    ''' The ped joins the game's list, so ped 1 is the first one made after the player's.
    ''' </summary>
    Public Shared Function CreatePed(ByVal position As Vector3) As Ped
        Return New Ped(position)
    End Function

    Public Shared Function CreateVehicle(ByVal position As Vector3) As Vehicle
        Return New Vehicle(position)
    End Function

End Class

Public Class Camera

    Public Property DrunkEffectIntensity As Single
    Public Property Position As Vector3
    Friend Target As Vector3

    Public Sub LookAt(ByVal point As Vector3)
        Target = point
    End Sub

    Public Sub Activate()
        Game.ActiveCamera = Me
    End Sub

    Public Sub Deactivate()
        If Game.ActiveCamera Is Me Then Game.ActiveCamera = Nothing
    End Sub

End Class

Public Structure Vector3

    Public X As Single
    Public Y As Single
    Public Z As Single

    Public Sub New(ByVal x As Single, ByVal y As Single, ByVal z As Single)
        Me.X = x
        Me.Y = y
        Me.Z = z
    End Sub

    Public Shared ReadOnly Property WorldUp As Vector3
        Get
            Return New Vector3(0, 0, 1)
        End Get
    End Property

    Private Shared ReadOnly directions As New Random()

    ''' <summary>
    ''' A point at that distance on the ground around this one, in a random direction.
    ''' </summary>
    Public Function Around(ByVal distance As Single) As Vector3
        Dim angle As Double = directions.NextDouble() * 2 * Math.PI
        Return New Vector3(X + distance * CSng(Math.Cos(angle)), Y + distance * CSng(Math.Sin(angle)), Z)
    End Function

    Public Function DistanceTo(ByVal other As Vector3) As Single
        Return CSng(Math.Sqrt((X - other.X) ^ 2 + (Y - other.Y) ^ 2 + (Z - other.Z) ^ 2))
    End Function

    Public Shared Operator +(ByVal a As Vector3, ByVal b As Vector3) As Vector3
        Return New Vector3(a.X + b.X, a.Y + b.Y, a.Z + b.Z)
    End Operator

    Public Shared Operator *(ByVal a As Vector3, ByVal n As Single) As Vector3
        Return New Vector3(a.X * n, a.Y * n, a.Z * n)
    End Operator

    Public Overrides Function ToString() As String
        Return String.Format(Globalization.CultureInfo.InvariantCulture, "({0:0.00}, {1:0.00}, {2:0.00})", X, Y, Z)
    End Function

End Structure
