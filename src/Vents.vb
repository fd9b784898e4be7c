''' <summary>
''' A vent from the zone that holds it to VentTo: natural (a window or a roof vent, Nat) or
''' mechanical extract (Mech). The per-step arrays have one entry per smoke step. Heights are
''' above the floor of the zone that holds the vent.
''' </summary>
<Serializable()> Public Class Vents
    Private Options As TTAMdataCls_00.cls_Options
    Public Name As String
    Public VentTo As Zones
    ''' <summary>
    ''' The mirror of an internal window, held by the zone on the other side.
    ''' </summary>
    Public Reciprocal As Boolean
    Public MyReciprocalVent As Vents
    Public myLandE As VentLocation_Data
    Public Nat As NatData
    Public Mech As MechData
    ''' <summary>
    ''' Absolute position: a window's sill at one end of its width, or a roof vent's middle.
    ''' </summary>
    Public Position As Zones.ZonePosition
    ''' <summary>
    ''' True for a window in a wall along Y (east or west), so its width runs along Y.
    ''' </summary>
    Public Vertical As Boolean
    Public Width As Single
    Public Orintation As Single
    ''' <summary>
    ''' True for a window in a west or south wall, whose outflow the view draws the other way.
    ''' </summary>
    Public Flip As Boolean
    ''' <summary>
    ''' Once a vent opens it stays open. VentOnOff_Log records each step.
    ''' </summary>
    Public IsVenting As Boolean
    Public VentOnOff_Log() As Boolean
    ''' <summary>
    ''' This step's flow out of the natural vent (kg/s).
    ''' </summary>
    Public MassVented As Single

    ''' <summary>
    ''' What opens a vent: the layer temperature (C), visibility (m), a time (s), or the zone's
    ''' sprinklers going off.
    ''' </summary>
    <Serializable()> Public Enum When_
        Temperature
        Visibility
        Time
        Sprinkers
    End Enum

    ''' <summary>
    ''' Where a vent sits. The enum keeps the member order of Exits.OutsideDirection, so the two
    ''' convert by value. myExit is the exit an exit's vent belongs to.
    ''' </summary>
    <Serializable()> Public Structure VentLocation_Data
        Public Enum OutsideDirection
            Automatic
            North
            South
            East
            West
        End Enum
        Public Direction As OutsideDirection
        Public Offset As Single
        Public VentName As String
        Public ZoneToVentName As String
        Public myExit As Exits
    End Structure

    ''' <summary>
    ''' One of the three flow bands through a window at one step, for the view.
    ''' </summary>
    <Serializable()> Public Structure FlowBand
        Public Length As Single
        Public Depth As Single
        Public Bottom As Single
    End Structure

    ''' <summary>
    ''' A natural vent: m2_vent of opening m_Height high with its top at m_Soffit, discharge
    ''' Coefficient, inlet area m2_Inlet for a roof vent, flow limit m3_s_vent when IsLimited, and
    ''' the spill plume's type and balcony or screen sizes. NPP is the neutral plane per step.
    ''' </summary>
    <Serializable()> Public Structure NatData
        Public IsAvailable As Boolean
        Public Window As Boolean
        Public ActivationType As When_
        Public ActivationValue As Single
        Public Coefficient As Single
        Public m2_vent As Single
        Public m2_Inlet As Single
        Public m_Height As Single
        Public m_Soffit As Single
        Public IsLimited As Boolean
        Public m3_s_vent As Single
        Public PlumeType As Integer
        Public Adherred As Boolean
        Public BalHeight As Single
        Public BalDepth As Single
        Public ChannellingScreenWidth As Single
        Public NPP() As Single
        Public VentFlow(,) As FlowBand
    End Structure

    ''' <summary>
    ''' A mechanical extract of m3s_vent (m3/s) through NumperOfExtractPoints points at m_Height.
    ''' </summary>
    <Serializable()> Public Structure MechData
        Public IsAvailable As Boolean
        Public ActivationType As When_
        Public ActivationValue As Single
        Public m3s_vent As Single
        Public m_Height As Single
        Public NumperOfExtractPoints As Integer
    End Structure

    ''' <summary>
    ''' IsExitVent is True for the vent an exit opens (VENT_ + exit name) and False for a case's
    ''' own vents and mirrors; both get the same per-step arrays.
    ''' </summary>
    Public Sub New(ByVal Options_ As TTAMdataCls_00.cls_Options, ByVal IsExitVent As Boolean)
        Options = Options_
        Dim n As Integer = Int(Options.Analysis.AnalysisTime / Options.Analysis.TimeStepSmk)
        ReDim VentOnOff_Log(n)
        ReDim Nat.NPP(n)
        ReDim Nat.VentFlow(2, n)
    End Sub

    ''' <summary>
    ''' Places the vent on aZone's wall toward ToZone, as SetExitLocation places an exit: North and
    ''' South walls take Offset along X, East and West along Y, and Automatic takes the wall facing
    ''' ToZone. An exit's vent sits on its exit. A roof vent sits mid-ceiling.
    ''' </summary>
    Public Sub SetVentLocation(ByVal aZone As Zones, ByVal ToZone As Zones)
        Dim Dir As VentLocation_Data.OutsideDirection = myLandE.Direction
        If Dir = VentLocation_Data.OutsideDirection.Automatic And Not ToZone.isOutside Then
            If ToZone.Position.X >= aZone.Position.X + aZone.Length Then
                Dir = VentLocation_Data.OutsideDirection.East
            ElseIf ToZone.Position.X + ToZone.Length <= aZone.Position.X Then
                Dir = VentLocation_Data.OutsideDirection.West
            ElseIf ToZone.Position.Y >= aZone.Position.Y + aZone.Width Then
                Dir = VentLocation_Data.OutsideDirection.North
            ElseIf ToZone.Position.Y + ToZone.Width <= aZone.Position.Y Then
                Dir = VentLocation_Data.OutsideDirection.South
            End If
        End If
        Vertical = (Dir = VentLocation_Data.OutsideDirection.East Or Dir = VentLocation_Data.OutsideDirection.West)
        Flip = (Dir = VentLocation_Data.OutsideDirection.West Or Dir = VentLocation_Data.OutsideDirection.South)
        If Nat.m_Height > 0 Then Width = Nat.m2_vent / Nat.m_Height
        Select Case Dir
            Case VentLocation_Data.OutsideDirection.North, VentLocation_Data.OutsideDirection.South
                Position.X = aZone.Position.X + myLandE.Offset
                Position.Y = aZone.Position.Y + If(Dir = VentLocation_Data.OutsideDirection.North, aZone.Width, 0)
                Orintation = Math.PI / 2
            Case VentLocation_Data.OutsideDirection.East, VentLocation_Data.OutsideDirection.West
                Position.X = aZone.Position.X + If(Dir = VentLocation_Data.OutsideDirection.East, aZone.Length, 0)
                Position.Y = aZone.Position.Y + myLandE.Offset
                Orintation = 0
            Case Else
                Position.X = aZone.Position.X + aZone.Length / 2
                Position.Y = aZone.Position.Y + aZone.Width / 2
        End Select
        If myLandE.myExit IsNot Nothing Then
            Position.X = myLandE.myExit.Position.x
            Position.Y = myLandE.myExit.Position.y
            Vertical = myLandE.myExit.Vertical
            Orintation = myLandE.myExit.Orintation
            Width = myLandE.myExit.Width
        End If
        If Nat.Window Then
            Position.Z = aZone.Position.Z + Nat.m_Soffit - Nat.m_Height
        Else
            Position.Z = aZone.Position.Z + Nat.m_Soffit
        End If
    End Sub

    ''' <summary>
    ''' A point of a mechanical extract, for the view.
    ''' </summary>
    <Serializable()> Public Structure Point_
        Public X As Single
        Public Y As Single
        Public Z As Single
    End Structure
End Class
