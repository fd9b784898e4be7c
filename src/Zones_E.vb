' Moves people through a zone each time step, picks and re-picks their exits, runs lift cars, and
' updates the zone's hot smoke layer and the harm it does to occupants. e_MovePeople is the
' per-step entry point. In Floor and Ramp zones each person gets a density-reduced speed and a
' target point from e_Destination, and then every exit runs e_MovePeopleThroughExit;
' e_RemovePerson and e_AddPerson move people between zones. s_LayerCalc balances smoke mass and
' energy from plume inflow against vent outflow to get temperature, layer height and visibility,
' and t_AddDose reads that layer to mark people incapacitated or dead. Shared state lives in
' fields of the partial class: smk_t is the current layer, Options holds the settings, and
' zLiftHeight and TargetX/TargetY give the sort and filter callbacks their reference height or
' point.
Imports System.Drawing
Imports System.Math
Imports TTAMdataCls_00
Imports System.Linq

Partial Public Class Zones

    Private PersonWidth As Single
    Private NearPoints As New List(Of cls_NearPeopleParameters)
    ''' <summary>
    ''' Describes a nearby point in polar form relative to a person. D is the straight distance, and
    ''' A0 is the bearing in degrees measured from +Y toward +X (Atan2(x, y)), which matches the
    ''' Sin-for-X, Cos-for-Y convention used for movement. Aperson is the angle a body of
    ''' PersonWidth subtends at that distance; for example, width 0.5 at D 2 gives about 14 degrees.
    ''' The constructor leaves dA, Amin and Amax at zero.
    ''' </summary>
    <Serializable()> Private Class cls_NearPeopleParameters
        Public D As Single
        Public Aperson As Single
        Public A0 As Single
        Public dA As Single
        Public Amin As Single
        Public Amax As Single
        Public Sub New(ByVal x As Single, ByVal y As Single, ByVal PersonWidth As Single)
            D = (x ^ 2 + y ^ 2) ^ 0.5
            A0 = Math.Atan2(x, y) * (180 / PI)
            Aperson = Math.Atan2(PersonWidth, D) * (180 / PI)
        End Sub
    End Class
    ''' <summary>
    ''' Only Going (0) is ever tested. e_MoveLift keeps its State in a Single, compares it with
    ''' Going to decide when to plan a new trip, and moves it off zero by adding the time step.
    ''' </summary>
    <Serializable()> Private Enum LiftSpeedState
        Going
        Slowing
        SteadState

    End Enum
#Region ".....................E VENTS - MOVEMENT"
    ''' <summary>
    ''' Smoke, egress, tenability and time-step settings used by every method in the class. The
    ''' constructor sets this field and turns a zero TimeStepSmk into 1.
    ''' </summary>
    Private Options As cls_Options

#End Region

#Region "--------------------Egress---(e_)"


#Region "-----------------Move People"
    ''' <summary>
    ''' Per-step movement entry for the zone, and the OUTSIDE zone moves no one. Floor and Ramp
    ''' people are stepped one by one. Stair and Lift people are not walked here; they only get a
    ''' zero direction, their zone type and their exit-type code recorded at step t. After that,
    ''' every exit of the zone runs e_MovePeopleThroughExit with this zone as the source, so leaving
    ''' always comes after the in-zone step.
    ''' </summary>
    Public Sub e_MovePeople(ByVal t As Integer, ByVal TTAMdata As TTAMAnalysis)

        If Me.isOutside Then Exit Sub

        Select Case Me.Type

            Case ZoneType.Floor, ZoneType.Ramp
                Me.e_MovePeopleInZone(t, TTAMdata)

            Case ZoneType.Stair, ZoneType.Lift
                For Each aPerson In Me.Population
                    aPerson.t(t).Direction = 0
                    aPerson.t(t).ZoneType = aPerson.Egress.CurrentZone.Type
                    With aPerson
                        ' A blank, "0" or "NOT USED" exit type is recorded as 0, and anything else
                        ' as the numeric ExitTypeInt. e_MovePeopleInZone applies the same rule.
                        If .Egress.ExitType = "" Or .Egress.ExitType = "0" Or .Egress.ExitType = "NOT USED" Then
                            aPerson.t(t).ExitTowardsType = 0
                        Else
                            aPerson.t(t).ExitTowardsType = .Egress.ExitTypeInt

                        End If
                    End With
                Next
        End Select


        For Each aExit In Me.MyExits
            aExit.e_MovePeopleThroughExit(Me, t, TTAMdata)
            ' Once the zone is empty, the exit's NearPeopleToward list is cleared so that nobody
            ' from this zone stays listed on it.
            If Me.Population.Count = 0 Then aExit.NearPeopleToward.Clear()
        Next
        ' People in a lift car can also leave through any exit of the car's shaft, not only
        ' through the car's own exits.
        If Me.Type = ZoneType.Lift Then
            For Each aExit In Me.Lift.myLiftShaft.MyExits
                aExit.e_MovePeopleThroughExit(Me, t, TTAMdata)
            Next
        End If

    End Sub

    ''' <summary>
    ''' Steps each person in a Floor or Ramp zone by one egress step. A person moves only when their
    ''' pre-movement time t_pre has passed, the zone is in its pre-movement phase, they are not yet
    ''' marked Moved and they are not incapacitated. The chain is: local density, speed from
    ''' density, lift, smoke and radiation adjustments, a target from e_Destination, then checks for
    ''' jiggling, crowded cells, overlap and leaving the walkable cells. Only after all of these is
    ''' the position written to aPerson.t(t).
    ''' </summary>
    Private Sub e_MovePeopleInZone(ByVal t As Integer, ByVal TTAMdata As TTAMAnalysis)
        Dim DragCoefficient As Single
        ' DragCoefficient is 0.8 divided by the maximum density, for example 0.2 for a MaxDensity
        ' of 4. Without a positive maximum, a tiny value keeps the PD7974 formula close to free
        ' walking.
        If Options.Egress.MaxDensity > 0 Then
            DragCoefficient = 1 / Options.Egress.MaxDensity * 0.8
        Else
            DragCoefficient = 0.0001
        End If


        Dim TimeStep As Single = Options.Analysis.TimeStepSmk
        For Each aPerson In Me.Population
            aPerson.t(t).ZoneType = Me.Type
            ' Direction carries over from the previous step, so anyone who does not move this step
            ' keeps facing the same way.
            aPerson.t(t).Direction = aPerson.t(t - 1).Direction
            With aPerson
                If .Egress.ExitTowards Is Nothing = False Then
                    ' t * TimeStep turns the step index into seconds for the comparison with
                    ' t_pre; for example, step 40 at 0.5 s is 20 s. The Not Moved test stops
                    ' anyone being stepped twice in one step, such as a person e_AddPerson has
                    ' just brought in through an exit.
                    If t * TimeStep >= .Egress.t_pre And Me.isPremovementPhase And Not (.Egress.Moved) And .Egress.ExitTowards Is Nothing = False And aPerson.Tenability.Incapacitated = False Then
                        ' Setting t_pre to zero means this person passes the time test at once on
                        ' every later step.
                        .Egress.t_pre = 0
                        .Egress.Moved = True
                        ' Feeder zones have no walking. The person is put straight onto their
                        ' point on the exit and skips everything else in this branch.
                        If Me.FeederZone Then
                            Me.e_MoveStaightToExit(aPerson, t)
                        Else

                            ' Ramps skip the density count, so their people start from free
                            ' walking speed before e_Destination imposes the ramp speed.
                            If aPerson.Egress.CurrentZone.Type <> Zones.ZoneType.Ramp Then

                                ' e_GetLocalDensity also fills NearPeople, which e_Destination
                                ' later uses to follow a neighbour heading for the same exit type.
                                .Egress.LocalDensity = Me.e_GetLocalDensity(aPerson, t, TTAMdata)
                            Else
                                .Egress.LocalDensity = 0
                            End If
                            Dim FreeWalkSpeed As Single
                            FreeWalkSpeed = .Egress.WalkingSpeed


                            ' Below a local density of 0.54 people keep their free walking speed;
                            ' above it, one of the two slowing laws applies.
                            If .Egress.LocalDensity > 0.54 Then
                                ' The PD7974 branch slows speed by a sine of density. For example,
                                ' free speed 1.2, density 2 and DragCoefficient 0.2 give sin(0.64)
                                ' ≈ 0.60, so 1.2 - 0.72 = 0.48. The other branch is a power law
                                ' that reaches zero at MaxDensity; density 2 out of 4 with power 1
                                ' halves the speed.
                                If Options.Egress.UsePD7974 Then
                                    .Egress.TravelSpeed = FreeWalkSpeed - Math.Sin(DragCoefficient * FreeWalkSpeed * .Egress.LocalDensity * 4 / 3) * FreeWalkSpeed
                                Else
                                    .Egress.TravelSpeed = FreeWalkSpeed - FreeWalkSpeed * (.Egress.LocalDensity / Options.Egress.MaxDensity) ^ (Options.Egress.WalkingSpeedPower)
                                End If

                            Else

                                .Egress.TravelSpeed = .Egress.WalkingSpeed


                            End If
                            ' Negative speeds from either law are clamped to 0, and at or above
                            ' the maximum density nobody moves at all.
                            If .Egress.TravelSpeed < 0 Then .Egress.TravelSpeed = 0
                            If .Egress.LocalDensity >= Options.Egress.MaxDensity Then .Egress.TravelSpeed = 0


                            ' A person heading for a lift stops within 3 of its door once the
                            ' local density passes 1. The exception is a lift docked with this
                            ' zone as its destination: the empty Then branch lets them keep
                            ' walking.
                            If .Egress.ExitTowards.ExitTo.Type = Zones.ZoneType.Lift Then
                                If (.Egress.ExitTowards.ExitTo.Lift.myDestinationZone Is Me) And .Egress.ExitTowards.ExitTo.Lift.Docked Then
                                ElseIf .Egress.TD < 3 And .Egress.LocalDensity > 1 Then
                                    .Egress.TravelSpeed = 0
                                End If
                            End If


                            ' If the smoke layer is below head height (outside ramps), the speed
                            ' is replaced by e_LowVisibilitySmokeSpeed, which is negative for
                            ' someone retreating. Failing that, radiation above 0.5 at the
                            ' previous step makes a person who may retreat walk backwards at a
                            ' negative speed of size at least 0.25. For example, speed 0.8 gives
                            ' -0.8 and speed 0.1 gives -0.25.
                            If Me.smk_t.m < aPerson.General.Height And aPerson.Egress.CurrentZone.Type <> ZoneType.Ramp Then
                                .Egress.TravelSpeed = Me.e_LowVisibilitySmokeSpeed(aPerson, t)

                            ElseIf aPerson.t(t - 1).Hazard.Rad > 0.5 And aPerson.Tenability.CanWalkBackwards Then
                                aPerson.Tenability.WalkingBackwards = True
                                .Egress.TravelSpeed = Min(-.Egress.TravelSpeed, -0.25)
                            End If
                            ' From here on, speed is per egress step. It is multiplied by
                            ' TimeStepEgressInteger, and e_Destination then multiplies by
                            ' TimeStepSmk to get the distance covered.
                            .Egress.TravelSpeed *= Options.Analysis.TimeStepEgressInteger

                            ' When DistanceBetweenPoints is over 7, the person's chosen point
                            ' along the exit is refreshed, and PositionLastSet records where that
                            ' happened.
                            If aPerson.DistanceBetweenPoints > 7 Then
                                aPerson.SetExitPosition()
                                aPerson.Egress.PositionLastSet = aPerson.Egress.Position
                            End If
                            Dim aDestination As New struc_Destination
                            ' Within 1 of the exit, speed is scaled by TD itself; at TD 0.4 the
                            ' person covers 40% of a normal step.
                            If .Egress.TD < 1 And .Egress.TD > 0 Then
                                .Egress.TravelSpeed = .Egress.TravelSpeed * .Egress.TD
                            End If
                            ' A person flagged Stop_ keeps their position this step but still goes
                            ' through the crowd, overlap and outside checks below.
                            If .Egress.Stop_ = False Then
                                ' Further than 1.25 exit widths away (2.5 for a 2-wide exit),
                                ' people follow the cell direction field. Closer in, or anywhere
                                ' on a ramp, they head straight for their own point on the exit:
                                ' the exit position plus the Sin and Cos of its orientation, times
                                ' its width, times ExitPosition.
                                Dim DistanceToMoveTo As Single = aPerson.Egress.ExitTowards.Width * 1.25
                                If .Egress.TD > DistanceToMoveTo And aPerson.Egress.CurrentZone.Type <> ZoneType.Ramp Then
                                    aDestination = Me.e_Destination(aPerson, t, TTAMdata)
                                Else
                                    aPerson.SetExitPosition()
                                    aDestination = Me.e_Destination(aPerson, t, TTAMdata, .Egress.ExitTowards.Position.x + Sin(.Egress.ExitTowards.Orintation) * .Egress.ExitTowards.Width * .Egress.ExitPosition, .Egress.ExitTowards.Position.y + Cos(.Egress.ExitTowards.Orintation) * .Egress.ExitTowards.Width * .Egress.ExitPosition)

                                End If

                                .Egress.Position.X = aDestination.X_to
                                .Egress.Position.Y = aDestination.Y_to
                                .Egress.Position.Z = aDestination.Z_to
                            End If

                            ' People who are nearly stopped (speed 0.05 or less) are nudged at
                            ' random by e_JigglePeople, whose nudge grows with the Jiggles count.
                            ' Resetting the count once it passes 100 keeps that nudge bounded.
                            If .Egress.TravelSpeed <= 0.05 Then
                                Me.e_JigglePeople(aPerson, 0.05, TTAMdata)
                            End If
                            If .Egress.Jiggles > 100 Then
                                .Egress.Jiggles = 0
                            End If


                            ' With exit reallocation on, a person gets a 10% chance per step of
                            ' switching to the least busy compatible exit through
                            ' e_AllocateNewExit with SetLeastBusy. This applies only when their
                            ' exit cell's zone cell density is above 1 and below their own local
                            ' density.
                            If .Egress.CurrentExitCell Is Nothing = False Then
                                If Options.Egress.ChkAllocateNewExit Then
                                    If TTAMdata.TTAM_rnd.NextDouble < 0.1 And .Egress.CurrentExitCell.myZoneCell.Density < .Egress.LocalDensity And .Egress.CurrentExitCell.myZoneCell.Density > 1 Then
                                        Me.e_AllocateNewExit(aPerson, t, TTAMdata, aPerson.Egress.ExitTowards, True)
                                    End If
                                End If
                            End If

                            If .Egress.ExitType = "" Or .Egress.ExitType = "0" Or .Egress.ExitType = "NOT USED" Then
                                aPerson.t(t).ExitTowardsType = 0
                            Else
                                aPerson.t(t).ExitTowardsType = .Egress.ExitTypeInt

                            End If

                            ' A move into a different cell that already holds MaxDensity people is
                            ' undone by going back to the previous step's position.
                            ' e_ChkHighDensity first clamps the position into the zone's bounding
                            ' box.
                            If aPerson.Egress.CurrentZone.Type <> ZoneType.Ramp Then
                                If aPerson.Egress.isOutside = False Then
                                    If Me.e_ChkHighDensity(aPerson, t) Then
                                        .Egress.Position = aPerson.t(t - 1).Position
                                    End If

                                End If

                            End If

                            If .Egress.CurrentZone.Type <> ZoneType.Ramp Then
                                If aPerson.Egress.isOutside = False Then
                                    ' Overlap handling runs after the crowding undo and before the
                                    ' outside check, so the outside check sees the position it
                                    ' produces.
                                    aPerson.PersonOverLap(t, Options.Egress.MaxDensity, Options)
                                End If
                            End If
                            ' Landing where there is no ZoneCell (wall, blockage or off the grid)
                            ' sends the person back in time. A new waypoint is chosen,
                            ' MoveBackCounter drops by two egress steps each time this happens,
                            ' and the position is taken from that earlier step, never before step
                            ' 0. While the person stays on valid cells the counter just follows t,
                            ' so the first bad step goes back 2 × TimeStepEgressInteger steps from
                            ' the last good one.
                            If aPerson.Egress.CurrentZone.Type <> ZoneType.Ramp Then
                                If Me.e_ChkOutside(aPerson) Then
                                    aPerson.Tenability.CanWalkBackwards = False
                                    .Egress.MoveBackCounter -= 2 * Options.Analysis.TimeStepEgressInteger
                                    mod_TTAMRun.e_CalcGetClosetWaypoint(aPerson, t)
                                    .Egress.Position = aPerson.t(Math.Max(.Egress.MoveBackCounter, 0)).Position
                                Else
                                    .Egress.MoveBackCounter = t
                                End If
                            End If



                            ' A NaN coordinate from any of the steps above falls back to the
                            ' previous step's position, so the recorded track stays finite.
                            If Single.IsNaN(.Egress.Position.X) Or Single.IsNaN(.Egress.Position.Y) Then
                                .Egress.Position = aPerson.t(t - 1).Position
                            End If

                            aPerson.t(t).Position = .Egress.Position

                            ' The track stores direction in radians, while Egress keeps it in
                            ' degrees.
                            aPerson.t(t).Direction = .Egress.Direction_deg * PI / 180
                            ' The queue counter compares the speed after the time-step scaling
                            ' above with QueingSpeed, and counts people per step.
                            If .Egress.TravelSpeed < Options.General.QueingSpeed Then Me.DeltaQueuing(t) += 1

                        End If
                    ' This ElseIf belongs to the readiness test. People still in pre-movement,
                    ' incapacitated, or waiting for the phase stay where they were, and Moved is
                    ' set so they are dealt with only once this step.
                    ElseIf .Egress.Moved = False Then
                        aPerson.t(t).Position = aPerson.t(t - 1).Position
                        .Egress.Position = aPerson.t(t).Position
                        aPerson.t(t).Direction = aPerson.t(t - 1).Direction
                        .Egress.Moved = True
                    End If
                End If
            End With

        Next
    End Sub

    ''' <summary>
    ''' Used for feeder zones. TD becomes 0, the person is added once to the exit's NearPeopleToward
    ''' list, and their X and Y jump to their point along the exit while Z stays the same. The
    ''' position is written straight into aPerson.t(t).
    ''' </summary>
    Private Sub e_MoveStaightToExit(ByVal aPerson As Person, ByVal t As Integer)

        Dim aDestination As New struc_Destination
        With aPerson

            .Egress.TD = 0
            If .Egress.ExitTowards.NearPeopleToward.Contains(aPerson) = False Then
                .Egress.ExitTowards.NearPeopleToward.Add(aPerson)
            End If

        End With

        aDestination.X_to = aPerson.Egress.ExitTowards.Position.x + Sin(aPerson.Egress.ExitTowards.Orintation) * aPerson.Egress.ExitTowards.Width * aPerson.Egress.ExitPosition
        aDestination.Y_to = aPerson.Egress.ExitTowards.Position.y + Cos(aPerson.Egress.ExitTowards.Orintation) * aPerson.Egress.ExitTowards.Width * aPerson.Egress.ExitPosition
        aPerson.Egress.Position.X = aDestination.X_to
        aPerson.Egress.Position.Y = aDestination.Y_to
        aPerson.Egress.Position.Z = aPerson.Egress.Position.Z


        aPerson.t(t).Position = aPerson.Egress.Position


    End Sub

    ''' <summary>
    ''' Tells whether a person stands on a point with no ZoneCell and stores the answer in
    ''' Egress.isOutside. The cell index is the floor of the position minus the zone origin, clamped
    ''' into the grid, so a point beyond an edge tests the edge cell; for example, X 12.7 in a zone
    ''' at X 10 tests column 2. Any exception, including an empty grid where clamping leaves index
    ''' -1, falls through and returns the Boolean default, False.
    ''' </summary>
    Public Function e_ChkOutside(ByVal P As Person) As Boolean
        Try
            Dim ICell_x As Integer = Int(P.Egress.Position.X - P.Egress.CurrentZone.Position.X)
            Dim ICell_y As Integer = Int(P.Egress.Position.Y - P.Egress.CurrentZone.Position.Y)

            If ICell_x < 0 Then ICell_x = 0
            If ICell_y < 0 Then ICell_y = 0

            If ICell_x > UBound(Cells, 1) Then ICell_x = UBound(Cells, 1)
            If ICell_y > UBound(Cells, 2) Then ICell_y = UBound(Cells, 2)

            If Cells(ICell_x, ICell_y) Is Nothing Then
                P.Egress.isOutside = True
                Return True
            Else
                P.Egress.isOutside = False
                Return False
            End If
        Catch ex As Exception

        End Try

    End Function
    ''' <summary>
    ''' The same test for a point already given relative to the zone origin, which callers get by
    ''' subtracting Position. It sets no flag on anyone.
    ''' </summary>
    Public Function e_ChkOutside(ByVal x As Single, ByVal y As Single) As Boolean
        Try

            x = Int(x)
            y = Int(y)

            If x < 0 Then x = 0
            If y < 0 Then y = 0

            If x > UBound(Cells, 1) Then x = UBound(Cells, 1)
            If y > UBound(Cells, 2) Then y = UBound(Cells, 2)

            If Cells(x, y) Is Nothing Then
                Return True
            Else
                Return False
            End If
        Catch ex As Exception

        End Try

    End Function

    ''' <summary>
    ''' First clamps the new position into the zone's bounding rectangle, from Position to Position
    ''' plus Length and Width, turning walking backwards off whenever a clamp is needed. It then
    ''' returns True only when the old and new positions fall in two different, existing cells and
    ''' the new cell's People count has reached MaxDensity; e_MovePeopleInZone then puts the person
    ''' back. Staying in the same cell never counts as crowding, and any exception answers False.
    ''' </summary>
    Private Function e_ChkHighDensity(ByVal aPerson As Person, ByVal t As Integer) As Boolean
        Try
            Dim X_Int_Current As Integer
            Dim X_Int_Original As Integer
            Dim y_Int_Current As Integer
            Dim Y_Int_Original As Integer
            If aPerson.Egress.Position.X - aPerson.Egress.CurrentZone.Position.X > aPerson.Egress.CurrentZone.Length Then
                aPerson.Egress.Position.X = aPerson.Egress.CurrentZone.Position.X + aPerson.Egress.CurrentZone.Length
                aPerson.Tenability.CanWalkBackwards = False
            End If
            If aPerson.Egress.Position.Y - aPerson.Egress.CurrentZone.Position.Y > aPerson.Egress.CurrentZone.Width Then
                aPerson.Egress.Position.Y = aPerson.Egress.CurrentZone.Position.Y + aPerson.Egress.CurrentZone.Width
                aPerson.Tenability.CanWalkBackwards = False
            End If

            If aPerson.Egress.Position.X - aPerson.Egress.CurrentZone.Position.X < 0 Then
                aPerson.Egress.Position.X = aPerson.Egress.CurrentZone.Position.X
                aPerson.Tenability.CanWalkBackwards = False
            End If

            If aPerson.Egress.Position.Y - aPerson.Egress.CurrentZone.Position.Y < 0 Then
                aPerson.Egress.Position.Y = aPerson.Egress.CurrentZone.Position.Y
                aPerson.Tenability.CanWalkBackwards = False
            End If

            ' The old and new cells use the same floor-and-clamp indexing as e_ChkOutside, so both
            ' always map into the grid.
            X_Int_Original = Int(aPerson.t(t - 1).Position.X - aPerson.Egress.CurrentZone.Position.X)

            Y_Int_Original = Int(aPerson.t(t - 1).Position.Y - aPerson.Egress.CurrentZone.Position.Y)
            X_Int_Current = Int(aPerson.Egress.Position.X - aPerson.Egress.CurrentZone.Position.X)

            y_Int_Current = Int(aPerson.Egress.Position.Y - aPerson.Egress.CurrentZone.Position.Y)

            If X_Int_Original < 0 Then X_Int_Original = 0
            If Y_Int_Original < 0 Then Y_Int_Original = 0
            If X_Int_Current < 0 Then X_Int_Current = 0
            If y_Int_Current < 0 Then y_Int_Current = 0
            If X_Int_Original > UBound(Cells, 1) Then X_Int_Original = UBound(Cells, 1)
            If Y_Int_Original > UBound(Cells, 2) Then Y_Int_Original = UBound(Cells, 2)
            If X_Int_Current > UBound(Cells, 1) Then X_Int_Current = UBound(Cells, 1)
            If y_Int_Current > UBound(Cells, 2) Then y_Int_Current = UBound(Cells, 2)
            If Cells(X_Int_Original, Y_Int_Original) Is Nothing = False AndAlso Cells(X_Int_Current, y_Int_Current) Is Nothing = False Then
                If Not (Cells(X_Int_Original, Y_Int_Original) Is Cells(X_Int_Current, y_Int_Current)) Then
                    If Cells(X_Int_Current, y_Int_Current).People.Count >= Options.Egress.MaxDensity Then
                        Return True
                    End If
                End If
            End If

            Return False

        Catch ex As Exception
            Return False
        End Try

    End Function


    ''' <summary>
    ''' Random nudge of up to Size × RndMovement × Jiggles / 25 on each axis, scaled by the full
    ''' egress time step, with a random sign on X and another on Y. For example, Size 0.05,
    ''' RndMovement 1, Jiggles 50 and a 1 s step allow up to 0.1 each way. The nudge uses the count
    ''' before it is increased, so a person with Jiggles 0 does not move on the first call.
    ''' </summary>
    Public Sub e_JigglePeople(ByVal aPerson As Person, ByVal Size As Single, ByVal TTAMdata As TTAMAnalysis)
        Dim TimeStep As Single = Options.Analysis.TimeStepSmk * Options.Analysis.TimeStepEgressInteger
        Dim RndMovement As Single = Size * Options.Egress.RndMovement * aPerson.Egress.Jiggles / 25
        With aPerson
            If TTAMdata.TTAM_rnd.NextDouble <= 0.5 Then
                .Egress.Position.X = .Egress.Position.X + RndMovement * TTAMdata.TTAM_rnd.NextDouble * TimeStep
            Else
                .Egress.Position.X = .Egress.Position.X - RndMovement * TTAMdata.TTAM_rnd.NextDouble * TimeStep
            End If
            If TTAMdata.TTAM_rnd.NextDouble <= 0.5 Then
                .Egress.Position.Y = .Egress.Position.Y + RndMovement * TTAMdata.TTAM_rnd.NextDouble * TimeStep
            Else
                .Egress.Position.Y = .Egress.Position.Y - RndMovement * TTAMdata.TTAM_rnd.NextDouble * TimeStep
            End If
            .Egress.Jiggles += 1
        End With

    End Sub

    ''' <summary>
    ''' Target point for one step, filled by e_Destination and copied into Egress.Position by the
    ''' caller.
    ''' </summary>
    <Serializable()> Private Structure struc_Destination
        Dim X_to As Single
        Dim Y_to As Single
        Dim Z_to As Single
    End Structure
    ''' <summary>
    ''' Works out where a person ends this step and sets their heading. The heading comes from the
    ''' exit cell's DirectionChosen, a detour, a neighbour to follow, or the given target, and is
    ''' then smoothed with recent headings. It is applied as a straight step on floors and straight
    ''' ramps, or as a move around the spiral on ramps with Loops. DestinationX and DestinationY
    ''' both zero mean no target, so a real target at (0, 0) is treated as none. The result goes
    ''' into the zone's shared aDest field and is returned.
    ''' </summary>
    Private Function e_Destination(ByVal aPerson As Person, ByVal t As Integer, ByVal TTAMdata As TTAMAnalysis, Optional ByVal DestinationX As Single = 0, Optional ByVal DestinationY As Single = 0) As struc_Destination
        Try
            With aPerson

                ' Speed changes by 5% of (ExitPosition - 0.5), so ExitPosition 0.9 adds 2% and 0.1
                ' removes 2%.
                .Egress.TravelSpeed += aPerson.Egress.TravelSpeed * (0.05) * (-0.5 + aPerson.Egress.ExitPosition)


                ' On ramps the speed is fixed at RampSpeed per egress step, replacing the density
                ' and smoke speeds the caller worked out. Ramp walkers also have their near-people
                ' list cleared.
                If Me.Type = ZoneType.Ramp Then aPerson.Egress.TravelSpeed = Me.RampSpeed * Options.Analysis.TimeStepEgressInteger


                If aPerson.Egress.CurrentZone.Type = ZoneType.Ramp Then aPerson.Egress.NearPeople.Clear()

                Dim angle As Single
                Dim aNearPerson As Person
                ' With no target, the heading comes from the exit cell's DirectionChosen, so a
                ' CurrentExitCell is needed. A person already off the walkable cells gets a detour
                ' from e_getNewDirection instead.
                If DestinationX = 0 And DestinationY = 0 Then
                    angle = aPerson.Egress.CurrentExitCell.DirectionChosen
                    If aPerson.Egress.isOutside Then
                        angle = e_getNewDirection(aPerson, angle)
                    End If
                    ' In a crowd denser than 2.5, a person with a numbered exit type looks at the
                    ' nearest counted neighbour (sorted by TD) with the same exit type. They
                    ' follow that neighbour only if the neighbour is closer to the exit than they
                    ' are; otherwise the search stops and the field heading stands.
                    If aPerson.Egress.ExitTypeInt > 0 Then
                        If .Egress.LocalDensity > 2.5 Then
                            .Egress.NearPeople.Sort(AddressOf SortTD)


                            For Each aNearPerson In .Egress.NearPeople
                                If aPerson.Egress.ExitTypeInt = aNearPerson.Egress.ExitTypeInt Then
                                    If aNearPerson.Egress.TD >= aPerson.Egress.TD Then Exit For
                                    angle = Math.Atan2(aNearPerson.Egress.Position.X - aPerson.Egress.Position.X, aNearPerson.Egress.Position.Y - aPerson.Egress.Position.Y)
                                    Exit For
                                End If


                            Next
                        End If
                    End If
                Else
                    ' x_target and y_target are zone fields, so the last target offsets stay set
                    ' after the call. Atan2(dx, dy) measures from +Y toward +X, so a target
                    ' straight along +X gives π/2.
                    x_target = DestinationX - aPerson.Egress.Position.X
                    y_target = DestinationY - aPerson.Egress.Position.Y
                    angle = Math.Atan2(x_target, y_target)

                End If

                ' On every 20th step, a 10% chance wipes the direction history so an old heading
                ' stops weighing on the mean.
                If Int(t / 20) = t / 20 And TTAMdata.TTAM_rnd.NextDouble < 0.1 Then
                    aPerson.Direction.Clear()
                End If

                ' The history mixes raw and smoothed headings. After this step's raw angle is
                ' added, the two oldest entries are dropped once there are more than 3, and then
                ' the new mean is appended, so in steady use the list holds 4 entries.
                aPerson.Direction.Add(angle)
                If aPerson.Direction.Count > 3 Then
                    aPerson.Direction.RemoveAt(0)
                    aPerson.Direction.RemoveAt(0)
                End If


                ' Headings are averaged as unit vectors rather than as plain numbers, so 350° and
                ' 10° average to 0° instead of 180°.
                Dim DirSum(1) As Single
                DirSum(0) = 0
                DirSum(1) = 0

                For Each aDirection In aPerson.Direction
                    DirSum(0) = DirSum(0) + Sin(aDirection)
                    DirSum(1) = DirSum(1) + Cos(aDirection)
                Next
                Dim NewDirection As Single
                NewDirection = Atan2(DirSum(0), DirSum(1))
                aPerson.Direction.Add(NewDirection)


                Dim SpinHorzRtd As Single
                Dim SpinVertRtd As Single
                Dim ArchL As Single
                Dim y As Single

                Dim DistMag As Single
                ' Spiral ramp: the horizontal run Length × cos(slope) is wound into Loops turns of
                ' radius r0 around a centre r0 below the zone Position in Y. Each step turns the
                ' person by dTheta = 2π × Loops × distance / Length; for example, Length 20, Loops
                ' 2 and a 0.5 step give about 0.31 rad. RadsComplete adds up the size of those
                ' turns.
                If aPerson.Egress.CurrentZone.Type = Zones.ZoneType.Ramp Then

                    SpinHorzRtd = 2 * PI * (SpinHorz / 360)
                    SpinVertRtd = 2 * PI * (SpinVert / 360)

                    If Abs(Me.Loops) > 0 Then
                        ArchL = 2 * PI * (SpinVert / 360)
                        Dim v0L As Single = Length

                        ' For example, Length 20 on a flat spiral with Loops 2 gives w0 = 20 and
                        ' r0 = 20 / 2 / π / 2 ≈ 1.59.
                        Dim w0 As Single = v0L * Cos(ArchL)
                        Dim r0 As Single = w0 / Loops / PI / 2


                        Dim X0 As Single = Position.X
                        Dim Y0 As Single = Position.Y - r0

                        Dim LRads As Single = Math.Atan2(aPerson.Egress.Position.X - X0, aPerson.Egress.Position.Y - Y0)

                        DistMag = aPerson.Egress.TravelSpeed * Options.Analysis.TimeStepSmk

                        Dim dTheta As Single
                        dTheta = 2 * PI * Loops * DistMag / Length
                        aPerson.Egress.RadsComplete += Abs(dTheta)
                        Dim w1 As Single
                        Dim u1 As Single
                        ' The sign of Loops sets the direction of turning. With negative Loops the
                        ' radius is |r0| minus Width × ExitPosition and the heading is -π/2 from
                        ' the radius; with positive Loops the radius is |r0| plus that amount and
                        ' the heading is +π/2.
                        If Loops < 0 Then
                            w1 = Sin(LRads + dTheta) * (Abs(r0) - Width * aPerson.Egress.ExitPosition)
                            u1 = Cos(LRads + dTheta) * (Abs(r0) - Width * aPerson.Egress.ExitPosition)
                            NewDirection = LRads + dTheta - PI / 2
                        Else
                            w1 = Sin(LRads + dTheta) * (Abs(r0) + Width * aPerson.Egress.ExitPosition)
                            u1 = Cos(LRads + dTheta) * (Abs(r0) + Width * aPerson.Egress.ExitPosition)
                            NewDirection = LRads + dTheta + PI / 2

                        End If
                        ' Height rises by sin(slope) times the distance walked this step.
                        y = Sin(SpinVertRtd) * aPerson.Egress.TravelSpeed * Options.Analysis.TimeStepSmk
                        aDest.X_to = X0 + w1
                        aDest.Y_to = Y0 + u1
                        aDest.Z_to = aPerson.Egress.Position.Z + y


                        ' Once the turns completed before this step already exceed all the ramp's
                        ' turns, the person stays at their current point.
                        If Math.Abs(aPerson.Egress.RadsComplete - Math.Abs(dTheta)) > Math.Abs(2 * PI * Loops) Then
                            aDest.X_to = aPerson.Egress.Position.X
                            aDest.Y_to = aPerson.Egress.Position.Y
                            aDest.Z_to = aPerson.Egress.Position.Z
                        End If

                        ' TD is the path length still ahead, worked out from the share of turns
                        ' done; for example, Length 20, Loops 2 and RadsComplete 2π leave 10.
                        aPerson.Egress.TD = Length - Abs(aPerson.Egress.RadsComplete * Length / (2 * PI * Loops))


                    Else
                        'Ramp Loops =0

                        aPerson.Egress.Direction_deg = NewDirection / (PI / 180)

                        aDest.X_to = aPerson.Egress.Position.X + aPerson.Egress.TravelSpeed * Options.Analysis.TimeStepSmk * Sin(NewDirection)
                        aDest.Y_to = aPerson.Egress.Position.Y + aPerson.Egress.TravelSpeed * Options.Analysis.TimeStepSmk * Cos(NewDirection)
                        ' Height on a straight ramp is interpolated from the remaining 3D distance
                        ' D1 to the target. With TravelDistance 10 and D1 4, the person stands 60%
                        ' of the way from the zone floor up to the exit's height.
                        Dim D1 As Single = Distance(aPerson.Egress.Position.X, DestinationX, aPerson.Egress.Position.Y, DestinationY, aPerson.Egress.Position.Z, aPerson.Egress.ExitTowards.ExitTo.Position.Z)

                        aDest.Z_to = aPerson.Egress.CurrentZone.Position.Z + (aPerson.Egress.ExitTowards.Position.z - aPerson.Egress.CurrentZone.Position.Z) * ((Me.TravelDistance - D1) / TravelDistance)
                    End If


                Else
                    'zone type is not ramp
                    aPerson.Egress.RadsComplete = 0
                    ' Off the ramp, spiral progress resets, the step runs straight along the
                    ' smoothed heading, and height is pinned to the zone floor.
                    aDest.X_to = .Egress.Position.X + aPerson.Egress.TravelSpeed * Options.Analysis.TimeStepSmk * Sin(NewDirection)
                    aDest.Y_to = .Egress.Position.Y + aPerson.Egress.TravelSpeed * Options.Analysis.TimeStepSmk * Cos(NewDirection)
                    aDest.Z_to = aPerson.Egress.CurrentZone.Position.Z
                End If

                ' Direction_deg is set from NewDirection on every path. On a spiral, NewDirection
                ' is the tangent to the spiral, not the smoothed heading.
                aPerson.Egress.Direction_deg = NewDirection / (PI / 180)

                Return aDest
            End With

        Catch ex As Exception
            ' On any exception the step keeps X and Y unchanged, while Z_to keeps whatever the
            ' shared aDest held from the previous call.
            With aPerson.Egress
                aDest.X_to = .Position.X
                aDest.Y_to = .Position.Y
                Return aDest
            End With
        End Try

    End Function

    ''' <summary>
    ''' Finds a detour for someone off the walkable cells by probing a point √2 ahead: first at the
    ''' original heading, then at ±45°, ±90° and so on, trying the + side first at each angle, for
    ''' at most nine angles. The answer is turned a further 45° the same way as the probe that found
    ''' free ground; for example, heading 0 with 0 blocked and +45° free gives +90°. If nothing is
    ''' free, the result ends up 45° to the − side of the original. Walking backwards is always
    ''' switched off.
    ''' </summary>
    Private Function e_getNewDirection(ByVal aPerson As Person, ByVal DirectionOrginal As Single) As Single
        Dim Angle As Integer = 45

        Dim dirchk As Boolean
        Dim theta As Single = Angle * PI / 180
        Dim i As Single
        Dim sdeg As Integer
        Dim newdir As Single

        Do Until sdeg > 360 / Angle
            newdir = (DirectionOrginal) + i
            If Not e_ChkOutside(aPerson.Egress.Position.X + CSng(Math.Sin(newdir) * Math.Sqrt(2)) - Position.X, aPerson.Egress.Position.Y + CSng(Math.Cos(newdir) * Math.Sqrt(2)) - Position.Y) Then
                dirchk = True
                Exit Do
            Else
                newdir = (DirectionOrginal) - i

                If Not e_ChkOutside(aPerson.Egress.Position.X + CSng(Math.Sin(newdir) * Math.Sqrt(2)) - Position.X, aPerson.Egress.Position.Y + CSng(Math.Cos(newdir) * Math.Sqrt(2)) - Position.Y) Then
                    dirchk = False
                    Exit Do
                Else
                    i += theta
                End If
            End If
            sdeg += 1
        Loop

        aPerson.Tenability.CanWalkBackwards = False
        If dirchk Then
            Return newdir + theta
        Else
            Return newdir - theta
        End If

    End Function

    ''' <summary>
    ''' Orders near points by the size of dA, smallest first; equal sizes compare as 0.
    ''' </summary>
    Private Function SortNearPoints(ByVal A As cls_NearPeopleParameters, ByVal B As cls_NearPeopleParameters) As Integer
        If Math.Abs(A.dA) > Math.Abs(B.dA) Then
            Return 1
            Exit Function
        End If
        If Math.Abs(A.dA) < Math.Abs(B.dA) Then
            Return -1
            Exit Function
        End If
        If Math.Abs(A.dA) = Math.Abs(B.dA) Then Return 0
    End Function
#End Region

#Region "-----------------Lift"
    ''' <summary>
    ''' Moves one lift car by one time step. The Static locals keep the trip plan between calls, and
    ''' because this is an instance method they belong to this zone. A trip is planned only while
    ''' State equals Going (0). After planning, State has the time step added, so later calls skip
    ''' planning until the dwell resets it. The doors stay open for TimeDoorsOpen + 2 seconds of
    ''' PeriodMovement before the car moves.
    ''' </summary>
    Public Sub e_MoveLift(ByVal t As Integer)
        Dim zLiftMin As Single = 1000
        ' zLiftMin and zLiftMax start at 1000 and -1000 so that the first call's height replaces
        ' both.
        Dim zLiftMax As Single
        zLiftMax = -1000

        Static WaitingFlag As Boolean
        Static PeriodMovement As Single
        Static State As Single
        Static LiftPosition_Current As Single
        Static LiftPosition_To As Single
        Static TravelDirection As Single
        Static DistanceToTravel As Single
        Static Acceleration As Single
        Static DistanceTraveled As Single
        Static DistanceBeforeSlowing As Single
        Static DistanceToTravelLocal As Single
        Static DwellTime As Single
        Static CarSpeed As Single
        Static SlowingOn As Boolean

        PeriodMovement += Options.Analysis.TimeStepSmk

        ' While the doors are open the car's height is copied forward, so Lift.Z has a value for
        ' every step.
        If PeriodMovement < Lift.TimeDoorsOpen + 2 Then
            Lift.Z(t) = Lift.Z(t - 1)
            Exit Sub
        End If
        ' The car counts as undocked from here on; it docks again only when no call is left or
        ' after the dwell.
        Lift.Docked = False
        If State = LiftSpeedState.Going Then
            Dim Liftcalls As List(Of Zones) = Me.e_AddLiftCallChoices
            ' zLiftHeight is the car's height at the previous step, and the RemoveAll and Sort
            ' callbacks below compare each called zone against it.
            zLiftHeight = Lift.Z(t - 1)
            ' After this loop zLiftMax holds the highest called Z and zLiftMin the lowest.
            ' Reaching either one reverses the direction of travel.
            For Each aZone In Liftcalls
                If aZone.Position.Z > zLiftMax Then zLiftMax = aZone.Position.Z
                If aZone.Position.Z < zLiftMin Then zLiftMin = aZone.Position.Z

            Next

            If zLiftHeight = zLiftMax Then TravelDirection = -TravelDirection
            If zLiftHeight = zLiftMin Then TravelDirection = -TravelDirection


            ' Before filtering, the destination is the first call in the list. If no call survives
            ' the filters, it stays set to that first call while the car docks.
            If Liftcalls.Count > 0 Then Lift.myDestinationZone = Liftcalls(0)

            ' Calls at exactly the car's height are dropped, so a floor the car is already level
            ' with is not served again.
            Liftcalls.RemoveAll(AddressOf RemoveCurrentPostionZones)
            ' Direction: no calls below means up; otherwise no calls above means down. An empty
            ' list counts as having none below.
            Dim NoneBelow As Boolean = True
            Dim NoneAbove As Boolean = True

            For Each aZone In Liftcalls
                If aZone.Position.Z < zLiftHeight Then
                    NoneBelow = False
                    Exit For
                End If
            Next
            If NoneBelow Then
                TravelDirection = 1
            Else
                For Each aZone In Liftcalls
                    If aZone.Position.Z > zLiftHeight Then
                        NoneAbove = False
                        Exit For
                    End If
                Next
                If NoneAbove Then
                    TravelDirection = -1
                End If
            End If

            ' A single call sets direction 0, so neither side is filtered out and that call is
            ' kept wherever it is.
            If Liftcalls.Count = 1 Then
                TravelDirection = 0
            End If

            ' Going up drops calls below the car, and going down drops calls above it, so the car
            ' serves its own direction first. The rest are sorted nearest first by SortHeight, and
            ' the nearest becomes the destination.
            If TravelDirection > 0 Then
                Liftcalls.RemoveAll(AddressOf RemoveUnwantedCallsBelow)
            ElseIf TravelDirection < 0 Then
                Liftcalls.RemoveAll(AddressOf RemoveUnwantedCallsAbove)
            End If


            Liftcalls.Sort(AddressOf SortHeight)


            ' With nothing left to serve, the car docks, holds its height and returns with State
            ' still at Going, so the next call plans again.
            If Liftcalls.Count = 0 Then
                Lift.Docked = True
                Lift.Z(t) = Lift.Z(t - 1)
                Exit Sub
            Else
                Lift.myDestinationZone = Liftcalls.Item(0)
            End If

            LiftPosition_Current = Lift.Z(t - 1)
            LiftPosition_To = Lift.myDestinationZone.Position.Z


            ' Direction is worked out again from the destination. Calls at the car's height were
            ' removed above, so the two heights differ here.
            If LiftPosition_Current < LiftPosition_To Then
                TravelDirection = 1
            Else
                TravelDirection = -1
            End If


            ' Acceleration a is Speed / TimeToMaxSpeed. DistanceBeforeSlowing
            ' is ½aT², the distance needed to reach full speed. For example, Speed 2 and time 2
            ' give a = 1 and 2 m. On a short trip this is capped at half the trip, so a 3 m trip
            ' speeds up for 1.5 m and slows for 1.5 m.
            DistanceToTravel = Abs(LiftPosition_Current - LiftPosition_To)
            DistanceTraveled = 0
            CarSpeed = 0
            Acceleration = Lift.Speed / Lift.TimeToMaxSpeed
            DistanceBeforeSlowing = 0.5 * Acceleration * Lift.TimeToMaxSpeed ^ 2

            If (Abs(LiftPosition_To - LiftPosition_Current) / 2) < DistanceBeforeSlowing Then DistanceBeforeSlowing = Abs(LiftPosition_To - LiftPosition_Current) / 2

        End If


        State += Options.Analysis.TimeStepSmk


        ' DistanceToTravelLocal is what remains to the destination and decides when slowing
        ' starts. DistanceTraveled, measured from the trip start, decides when acceleration ends.
        DistanceToTravelLocal = Abs(Lift.Z(t - 1) - Lift.myDestinationZone.Position.Z)

        ' CarSpeed is the car's current speed. It rises by a·dt while accelerating,
        ' falls near the target but never below a·dt so the car cannot stall, and otherwise
        ' cruises at Speed. It is then clamped to ±Speed.
        If DistanceTraveled < DistanceBeforeSlowing Then
            CarSpeed += Acceleration * Options.Analysis.TimeStepSmk
        ElseIf DistanceToTravelLocal < DistanceBeforeSlowing Then
            CarSpeed -= Acceleration * Options.Analysis.TimeStepSmk
            If CarSpeed < (Acceleration * Options.Analysis.TimeStepSmk) Then CarSpeed = Acceleration * Options.Analysis.TimeStepSmk
        Else
            CarSpeed = Lift.Speed

        End If

        If Abs(CarSpeed) > Lift.Speed Then

            If CarSpeed > 0 Then
                CarSpeed = Lift.Speed
            Else
                CarSpeed = -Lift.Speed

            End If

        End If
        If DwellTime = 0 Then
            Lift.Z(t) = Lift.Z(t - 1) + CarSpeed * Options.Analysis.TimeStepSmk * TravelDirection
        Else
            Lift.Z(t) = Lift.Z(t - 1)
        End If
        ' DistanceTraveled is measured from the height at planning time, the same starting point
        ' DistanceToTravel was measured from.
        DistanceTraveled = Abs(Lift.Z(t) - LiftPosition_Current)

        ' Within one acceleration step of the target, the car snaps to the floor Z. It then
        ' dwells: DwellTime grows by one time step per call and blocks movement. After more than 3
        ' s it docks, resets the state so the next call plans a new trip, and clears the call
        ' list.
        If DistanceTraveled >= DistanceToTravel - Acceleration * Options.Analysis.TimeStepSmk Then
            Lift.Z(t) = Lift.myDestinationZone.Position.Z
            CarSpeed = 0

            If DwellTime > 3 Then
                Lift.Docked = True
                DwellTime = 0
                PeriodMovement = 0
                State = LiftSpeedState.Going
                SlowingOn = True
                WaitingFlag = False
                Lift.myLiftCalls.Clear()
            Else
                DwellTime += Options.Analysis.TimeStepSmk
            End If
        End If

    End Sub
    ''' <summary>
    ''' Builds the list of floors the car could serve. Stored hall calls count only while the car
    ''' has room, meaning fewer people than MaxDensity × Area_Nett (4 × 2 allows up to 7). Each
    ''' passenger's target exit zone is added once.
    ''' </summary>
    Private Function e_AddLiftCallChoices() As List(Of Zones)
        Dim Liftcalls As New List(Of Zones)
        Dim CallsAddded As Boolean = False

        If Me.Population.Count < Options.Egress.MaxDensity * Me.Area_Nett Then

            Liftcalls.AddRange(Lift.myLiftCalls)

        End If

        For Each aPerson In Me.Population
            If aPerson.Egress.ExitTowards Is Nothing = False Then
                If Liftcalls.Contains(aPerson.Egress.ExitTowards.ExitTo) = False Then
                    CallsAddded = True
                    Liftcalls.Add(aPerson.Egress.ExitTowards.ExitTo)
                End If
            End If
        Next

        ' If no passenger added a new zone but someone is on board, every zone the shaft's exits
        ' lead to is offered instead.
        If CallsAddded = False And Me.Population.Count > 0 Then
            For Each ShaftExit In Me.Lift.myLiftShaft.MyExits
                If Liftcalls.Contains(ShaftExit.ExitTo) = False Then

                    Liftcalls.Add(ShaftExit.ExitTo)
                End If
            Next
        End If

        Return Liftcalls

    End Function
    ''' <summary>
    ''' True for zones exactly at zLiftHeight. Other zones fall through to the Boolean default,
    ''' False.
    ''' </summary>
    Private Function RemoveCurrentPostionZones(ByVal aZone As Zones) As Boolean
        If aZone.Position.Z = zLiftHeight Then
            Return True
        End If
    End Function


    ''' <summary>
    ''' True for zones below the car. Others fall through to False.
    ''' </summary>
    Private Function RemoveUnwantedCallsBelow(ByVal aZone As Zones) As Boolean
        If aZone.Position.Z < zLiftHeight Then
            Return True
        End If
    End Function
    ''' <summary>
    ''' True for zones above the car. Others fall through to False.
    ''' </summary>
    Private Function RemoveUnwantedCallsAbove(ByVal aZone As Zones) As Boolean
        If aZone.Position.Z > zLiftHeight Then
            Return True
        End If
    End Function
    ''' <summary>
    ''' Nearest to the car's height first, by absolute difference in Z.
    ''' </summary>
    Private Function SortHeight(ByVal A As Zones, ByVal B As Zones) As Integer
        Dim AbsDistA As Single = Math.Abs(A.Position.Z - zLiftHeight)
        Dim AbsDistB As Single = Math.Abs(B.Position.Z - zLiftHeight)


        If AbsDistA = AbsDistB Then
            Return 0
            Exit Function
        End If
        If AbsDistA > AbsDistB Then
            Return 1
            Exit Function
        End If

        If AbsDistA < AbsDistB Then
            Return -1
            Exit Function
        End If
    End Function

#End Region

#Region "-----------------Exit Function"

    ''' <summary>
    ''' Chooses the exit a person heads for and sets TD, their distance to it. The exit name comes
    ''' from the person's ExitType or, when that is blank, "0" or "NOT USED", from the zone's
    ''' AllocatedExit, and it is stored back on the person. DEFAULT, RANDOM, a distribution name or
    ''' a numeric allocation type then picks the exit, and SetLeastBusy overrides all of these.
    ''' Whenever a non-lift zone is still left without an exit, a random one is used.
    ''' </summary>
    Public Sub e_AllocateNewExit(ByVal P As Person, ByVal t As Integer, ByVal TTAMdata As TTAMAnalysis, Optional ByVal CurrentExit As Exits = Nothing, Optional ByVal SetLeastBusy As Boolean = False)

        Dim orginalTD As Single = P.Egress.TD
        ' TD starts at a large value, so e_AllocateClosetExit can lower it to the nearest exit it
        ' finds.
        P.Egress.TD = 100000

        ' Each exit gets a fresh random key and the list is sorted by it. This shuffles MyExits,
        ' so every later "first match" loop picks at random among equal candidates.
        For Each anExit In Me.MyExits
            anExit.Rnd = TTAMdata.TTAM_rnd.NextDouble
        Next
        Me.MyExits.Sort(AddressOf SortRnd)

        Dim ExitName As String
        If P.Egress.ExitType = "" Or P.Egress.ExitType = "0" Or P.Egress.ExitType = "NOT USED" Then
            ExitName = Me.AllocatedExit
        Else
            ExitName = P.Egress.ExitType
        End If
        P.Egress.ExitType = ExitName

        ' Blank or NOT USED after the zone fallback is treated as DEFAULT, while the person keeps
        ' the text as it was before this replacement.
        If ExitName = "NOT USED" Or ExitName = "" Then ExitName = "DEFAULT"

        If SetLeastBusy Then
            ' The least-busy choice reads the previous step, t - 1.
            Me.e_AllocateLeastBusyExit(P, CurrentExit, t - 1)
        Else
            Select Case ExitName
                Case "DEFAULT"
                    e_AllocateDefaultExit(P, CurrentExit, t, TTAMdata)
                Case "RANDOM"
                    e_AllocateRandomExit(P, CurrentExit, t, TTAMdata)
                Case Else
                    ' A name matching one of the Options distributions (case-insensitive) draws an
                    ' integer allocation type from it at a random iteration index. The first exit
                    ' with that type wins, but it must be available unless it is the zone's only
                    ' exit. Lift cars look among their shaft's exits and, if none match, move on
                    ' to the next distribution.
                    Dim aDist As cls_Data.cls_Distribution_
                    Dim ExitAllocationType As Integer
                    If Me.Options.Egress.Distributions Is Nothing = False Then
                        For Each aDist In Me.Options.Egress.Distributions
                            If UCase(aDist.Name) = UCase(ExitName) Then
                                ExitAllocationType = Int(aDist.GetValue(TTAMdata.TTAM_rnd.Next(0, Options.Analysis.Iterations)))
                                If Me.Type = ZoneType.Lift Then
                                    For Each aExit In Me.Lift.myLiftShaft.MyExits
                                        If aExit.AllocationType = ExitAllocationType Then
                                            P.Egress.ExitTowards = aExit
                                            P.Egress.ExitTypeInt = ExitAllocationType
                                            P.t(t).ExitTowardsType = aExit.AllocationType
                                            GoTo GoToHere
                                        End If
                                    Next
                                    Continue For

                                End If

                                ' With distance weighting, exits are sorted nearest to the person
                                ' first, through TargetX/TargetY and SortTD, so the nearest exit
                                ' of the drawn type wins instead of the shuffled order.
                                If Options.Egress.WeightDistance Then
                                    TargetX = P.Egress.Position.X
                                    TargetY = P.Egress.Position.Y
                                    Me.MyExits.Sort(AddressOf SortTD)
                                End If
                                For Each aExit In Me.MyExits
                                    If (aExit.Available = True Or Me.MyExits.Count = 1) AndAlso aExit.AllocationType = ExitAllocationType Then
                                        P.Egress.ExitTowards = aExit
                                        P.Egress.ExitTypeInt = ExitAllocationType
                                        P.t(t).ExitTowardsType = aExit.AllocationType
                                        GoTo GoToHere
                                    End If
                                Next
                            End If
                        Next
                        ' When no distribution gave an exit, a numeric name is read as an
                        ' allocation type directly; for example, ExitType "2" takes the first exit
                        ' with AllocationType 2. This fallback runs only when a distribution list
                        ' exists.
                        If Me.Type = ZoneType.Lift Then
                            For Each aExit In Me.Lift.myLiftShaft.MyExits
                                If IsNumeric(ExitName) Then
                                    If aExit.AllocationType = ExitName Then
                                        P.Egress.ExitTowards = aExit
                                        P.Egress.ExitTypeInt = ExitName
                                        P.t(t).ExitTowardsType = aExit.AllocationType
                                        GoTo GoToHere
                                    End If
                                End If
                            Next
                        Else
                            For Each aExit In Me.MyExits
                                If IsNumeric(ExitName) Then
                                    If (aExit.Available = True Or Me.MyExits.Count = 1) AndAlso aExit.AllocationType = ExitName Then
                                        P.Egress.ExitTowards = aExit
                                        P.Egress.ExitTypeInt = ExitName
                                        P.t(t).ExitTowardsType = aExit.AllocationType
                                        GoTo GoToHere
                                    End If
                                End If
                            Next


                        End If
                        ' If there is still no exit, the default rule decides.
                        If P.Egress.ExitTowards Is Nothing Then e_AllocateDefaultExit(P, CurrentExit, t, TTAMdata)
                    End If
            End Select
        End If
GoToHere:

        ' Lift cars skip the TD update. Other zones fall back to a random exit and then measure TD
        ' straight to the person's point on the exit, offset along Y for vertical exits and along
        ' X otherwise. If the person's exit cell has not set its direction yet, that cell's own TD
        ' is used instead.
        If Me.Type <> ZoneType.Lift Then
            If P.Egress.ExitTowards Is Nothing = True And Me.MyExits.Count > 0 Then

                Me.e_AllocateRandomExit(P, CurrentExit, t, TTAMdata)

            End If

            If P.Egress.ExitTowards Is Nothing = False Then
                If P.Egress.ExitTowards.Vertical = True Then
                    P.Egress.TD = (Abs(P.Egress.ExitTowards.Position.x - P.Egress.Position.X) ^ 2 + Abs(P.Egress.ExitTowards.Position.y + (P.Egress.ExitTowards.Width * P.Egress.ExitPosition) - P.Egress.Position.Y) ^ 2) ^ 0.5
                Else
                    P.Egress.TD = (Abs(P.Egress.ExitTowards.Position.x + (P.Egress.ExitTowards.Width * P.Egress.ExitPosition) - P.Egress.Position.X) ^ 2 + Abs(P.Egress.ExitTowards.Position.y - P.Egress.Position.Y) ^ 2) ^ 0.5
                End If
                If P.Egress.CurrentExitCell Is Nothing = False Then
                    If P.Egress.CurrentExitCell.DirectionSet = False Then
                        P.Egress.TD = P.Egress.CurrentExitCell.TD
                    End If
                End If

            End If
        End If


    End Sub

    ''' <summary>
    ''' With distance weighting on, each usable exit other than CurrentExit gets a probability. It
    ''' falls with the cube of the exit's share of the total distance and rises with the square root
    ''' of its share of the total width, and one random draw over the running total picks the exit.
    ''' Without weighting, the nearest compatible exit is taken. In a lift car, either choice is
    ''' then replaced by the lowest shaft exit.
    ''' </summary>
    Private Sub e_AllocateDefaultExit(ByVal P As Person, ByVal CurrentExit As Exits, ByVal t As Integer, ByVal TTAMdata As TTAMAnalysis)

        If Options.Egress.WeightDistance Then

            Dim TotalTD As Single = 0
            Dim TotalWidth As Single = 0
            Dim TD As Single
            Dim i As Integer = 0
            Dim PossibleExits As New List(Of PossibleExit)
            For Each anExit In Me.MyExits
                If anExit.Available = True Or Me.MyExits.Count = 1 Then

                    If CurrentExit Is Nothing Or anExit Is CurrentExit = False Then
                        Dim anPossibleExit As New PossibleExit
                        If anExit.Vertical = True Then
                            ' TD is 3D: from the person's position at step t to their point along
                            ' the exit, with the height taken from the zone the exit leads to.
                            ' Distance takes its arguments in X0, X1, Y0, Y1, Z0, Z1 order.
                            TD = Me.Distance(anExit.Position.x, P.t(t).Position.X, anExit.Position.y + (anExit.Width * P.Egress.ExitPosition), P.t(t).Position.Y, anExit.ExitTo.Position.Z, P.t(t).Position.Z)

                        Else
                            TD = Me.Distance(anExit.Position.x + (anExit.Width * P.Egress.ExitPosition), P.t(t).Position.X, anExit.Position.y, P.t(t).Position.Y, anExit.ExitTo.Position.Z, P.t(t).Position.Z)
                        End If
                        anPossibleExit.ExitRef = anExit
                        anPossibleExit.TD = TD
                        anPossibleExit.Width = anExit.Width
                        PossibleExits.Add(anPossibleExit)
                        TotalTD += TD
                        TotalWidth += anExit.Width
                    End If
                End If


            Next


            ' Worked case: two exits 1 wide at distances 10 and 20 give TotalTD 30, so TD_F is 27
            ' and 3.375. Both width factors normalise to 0.5, giving weights 13.5 and 1.69 and
            ' probabilities of about 0.89 and 0.11.
            Dim Total_Width_F As Single = 0
            For Each anExit In PossibleExits
                'ranked higher the closer the door is
                anExit.TD_F = (1 / (anExit.TD / TotalTD)) ^ 3


                anExit.Width_F = (anExit.Width / TotalWidth) ^ 0.5
                Total_Width_F += anExit.Width_F
            Next

            Dim Total_WidthFF As Single = 0
            For Each anExit In PossibleExits
                anExit.Width_F = anExit.Width_F / Total_Width_F * anExit.TD_F
                Total_WidthFF += anExit.Width_F
            Next
            For Each anExit In PossibleExits
                anExit.P = anExit.Width_F / Total_WidthFF
            Next

            ' Exits are sorted by probability, largest first (e_SortExitbyDistance compares P),
            ' then turned into a running total. In the case above the bounds are 0.89 and 1.0, so
            ' a draw of 0.95 picks the farther exit.
            PossibleExits.Sort(AddressOf e_SortExitbyDistance)

            Dim Prob As Single = 0
            For Each anExit In PossibleExits
                anExit.P += Prob
                Prob = anExit.P

            Next
            Dim Rnd As Single = TTAMdata.TTAM_rnd.NextDouble
            For Each anExit In PossibleExits
                If anExit.P >= Rnd Then
                    P.Egress.ExitTowards = anExit.ExitRef
                    Exit For
                End If
            Next

        Else
            Me.e_AllocateClosetExit(P, CurrentExit, t)
        End If

        ' Lift cars go to the shaft exit with the lowest Z. With no shaft exits, the earlier
        ' choice stands.
        If Me.Type = ZoneType.Lift Then
            If Lift.myLiftShaft.MyExits.Count = 0 Then Exit Sub
            Lift.myLiftShaft.MyExits.Sort(AddressOf SortHeight)
            P.Egress.ExitTowards = Lift.myLiftShaft.MyExits.Item(0)
        End If

    End Sub
    ''' <summary>
    ''' Orders exits by Z, lowest first. It shares its name with the Zones comparer above; the
    ''' parameter type decides which one AddressOf binds to.
    ''' </summary>
    Private Function SortHeight(ByVal A As Exits, ByVal B As Exits) As Integer
        If A.Position.z > B.Position.z Then
            Return 1
        ElseIf A.Position.z < B.Position.z Then
            Return -1
        Else
            Return 0
        End If
    End Function
    ''' <summary>
    ''' Picks a random index in MyExits. With a CurrentExit, that pick is kept only if it is a
    ''' different, available exit of the same allocation type, or if the current type is 0.
    ''' Otherwise the scan takes the first other exit that is available (or the only exit), without
    ''' checking type. With no CurrentExit the scan can only take MyExits(0), which
    ''' e_AllocateNewExit has just shuffled; if that exit is unavailable and others exist, nothing
    ''' is set.
    ''' </summary>
    Private Sub e_AllocateRandomExit(ByVal P As Person, ByVal CurrentExit As Exits, ByVal t As Integer, ByVal TTAMdata As TTAMAnalysis)
        If Me.MyExits.Count = 0 Then Exit Sub
        Dim RndExit As Integer = TTAMdata.TTAM_rnd.Next(1, Me.MyExits.Count + 1) - 1
        If CurrentExit Is Nothing = False Then
            If Me.MyExits(RndExit) Is CurrentExit = False Then
                If Me.MyExits(RndExit).Available = True Then
                    If (CurrentExit.AllocationType = 0 Or Me.MyExits(RndExit).AllocationType = CurrentExit.AllocationType) Then
                        P.Egress.ExitTowards = Me.MyExits(RndExit)
                        Exit Sub
                    End If
                End If
            End If
        End If

        For i = 0 To Me.MyExits.Count - 1
            If CurrentExit Is Nothing Then
                If Me.MyExits(0).Available Or Me.MyExits.Count = 1 Then
                    P.Egress.ExitTowards = Me.MyExits(0)
                    Exit Sub
                End If
            ElseIf Me.MyExits(i) Is CurrentExit = False Then
                If Me.MyExits(i).Available = True Or Me.MyExits.Count = 1 Then
                    P.Egress.ExitTowards = Me.MyExits(i)
                    Exit Sub
                End If
            End If
        Next

    End Sub

    ''' <summary>
    ''' Orders people by TD ascending, nearest to their exit first.
    ''' </summary>
    Private Function SortTD(ByVal A As Person, ByVal B As Person) As Integer
        If A.Egress.TD = B.Egress.TD Then
            Return 0
            Exit Function
        End If
        If A.Egress.TD > B.Egress.TD Then
            Return 1
            Exit Function
        End If
        If A.Egress.TD < B.Egress.TD Then
            Return -1
            Exit Function
        End If
    End Function
    ''' <summary>
    ''' Orders exits by straight distance from TargetX, TargetY to each exit's midpoint (half the
    ''' width along Y for vertical exits, along X otherwise), nearest first. Callers set TargetX and
    ''' TargetY just before sorting.
    ''' </summary>
    Private Function SortTD(ByVal A As Exits, ByVal B As Exits) As Integer
        Dim TD As Single
        If A.Vertical = True Then
            TD = ((A.Position.x - TargetX) ^ 2 + (A.Position.y + (A.Width / 2) - TargetY) ^ 2) ^ 0.5
        Else
            TD = ((A.Position.x + (A.Width / 2) - TargetX) ^ 2 + (A.Position.y - TargetY) ^ 2) ^ 0.5
        End If

        Dim TD2 As Single
        If B.Vertical = True Then
            TD2 = ((B.Position.x - TargetX) ^ 2 + (B.Position.y + (B.Width / 2) - TargetY) ^ 2) ^ 0.5
        Else
            TD2 = ((B.Position.x + (B.Width / 2) - TargetX) ^ 2 + (B.Position.y - TargetY) ^ 2) ^ 0.5
        End If

        If TD = TD2 Then
            Return 0
            Exit Function
        End If
        If TD > TD2 Then
            Return 1
            Exit Function
        End If
        If TD < TD2 Then
            Return -1
            Exit Function
        End If
    End Function

    ''' <summary>
    ''' Takes the nearest usable exit, measured to the person's point on it, and stores that
    ''' distance in TD. An exit qualifies if it is available (or the only exit) and, when there is a
    ''' CurrentExit, it is a different exit of compatible type; a current type of 0 accepts any
    ''' type. If none qualify, ExitTowards is left as it was and TD stays 10000.
    ''' </summary>
    Private Sub e_AllocateClosetExit(ByVal P As Person, ByVal CurrentExit As Exits, ByVal t As Integer)
        Dim DistToExit As Single
        P.Egress.TD = 10000
        For Each anExit In Me.MyExits
            If anExit.Available Or Me.MyExits.Count = 1 Then
                If CurrentExit Is Nothing Or (CurrentExit IsNot Nothing AndAlso anExit IsNot CurrentExit AndAlso (CurrentExit.AllocationType = 0 Or anExit.AllocationType = CurrentExit.AllocationType)) Then

                    If anExit.Vertical = True Then

                        DistToExit = (Abs((anExit.Position.x - P.Egress.Position.X) ^ 2) + Abs(anExit.Position.y + (anExit.Width * P.Egress.ExitPosition) - P.Egress.Position.Y) ^ 2) ^ 0.5

                    Else
                        DistToExit = (Abs((anExit.Position.x + (P.Egress.ExitPosition * anExit.Width) - P.Egress.Position.X) ^ 2) + Abs(anExit.Position.y - P.Egress.Position.Y) ^ 2) ^ 0.5

                    End If

                    If DistToExit < P.Egress.TD Then
                        P.Egress.TD = DistToExit
                        P.Egress.ExitTowards = anExit

                    End If
                End If
            End If
        Next

    End Sub
    ''' <summary>
    ''' Switches only to an exit whose ExitTowardDensity is below half that of CurrentExit, and
    ''' among those picks the least dense. For example, a current density of 4 sets a bar of 2, and
    ''' exits at 1.5 and 1 lead to the one at 1. Without a CurrentExit the bar is 0, so no ordinary
    ''' density can win. The person keeps their exit when nothing beats the bar.
    ''' </summary>
    Private Sub e_AllocateLeastBusyExit(ByVal P As Person, ByVal CurrentExit As Exits, ByVal t As Integer)
        Dim CurrentExitDensity As Single
        Dim MinExitDensity As Single
        If Not (CurrentExit Is Nothing) Then MinExitDensity = CurrentExit.ExitTowardDensity * 0.5
        Dim CurrentExitType As Integer

        If CurrentExit Is Nothing Then
            CurrentExitType = 0
        Else
            CurrentExitType = CurrentExit.AllocationType
        End If

        For Each anExit In Me.MyExits
            If anExit.Available = True Or (Me.MyExits.Count = 1) Then
                If CurrentExitType = 0 Or anExit.AllocationType = CurrentExitType Then
                    CurrentExitDensity = anExit.ExitTowardDensity
                    If CurrentExitDensity < MinExitDensity Then
                        MinExitDensity = CurrentExitDensity
                        P.Egress.ExitTowards = anExit
                    End If
                End If

            End If
        Next

    End Sub
    ''' <summary>
    ''' Walking length through the zone. For stairs it is twice the long side plus half the short
    ''' side; a 6 by 3 stair gives (6 + 1.5) × 2 = 15. Ramps use their Length, other zone types keep
    ''' the TravelDistance they already have, and negative values become 0.
    ''' </summary>
    Private Sub e_AverageTravelDistance()


        If Me.Type = ZoneType.Stair Then
            Me.TravelDistance = (Math.Max(Me.Width, Me.Length) + Math.Min(Me.Width, Me.Length) / 2) * 2
        End If
        If Me.Type = ZoneType.Ramp Then
            Me.TravelDistance = Me.Length
        End If
        If Me.TravelDistance < 0 Then Me.TravelDistance = 0
    End Sub
    ''' <summary>
    ''' Ascending random key; used to shuffle the exits.
    ''' </summary>
    Private Function SortRnd(ByVal X As Exits, ByVal Y As Exits) As Integer
        If X.Rnd < Y.Rnd Then
            Return -1
            Exit Function
        End If
        If X.Rnd > Y.Rnd Then
            Return 1
            Exit Function
        End If
        If X.Rnd = Y.Rnd Then
            Return 0
            Exit Function
        End If
    End Function

#End Region

#Region "-----------------Smoke Affected"
    ''' <summary>
    ''' Speed in smoke, based on the reflective-sign visibility Vis_Ref. Below 10, walking speed is
    ''' scaled by max(1.36 - 1.9 / Vis_Ref, 0.25): visibility 5 gives 0.98, 2 gives 0.41, and 1 hits
    ''' the 0.25 floor. The result is raised to at least 0.2 and then capped at the current
    ''' TravelSpeed. In very thick smoke (under 3), with more than 5 still to go, a person allowed
    ''' to retreat turns back and the value is negated.
    ''' </summary>
    Public Function e_LowVisibilitySmokeSpeed(ByVal P As Person, ByVal t As Integer) As Single
        Dim TravelSpeed, OrginalTravel As Single
        If smk_t.Vis_Ref < 10 Then
            TravelSpeed = Math.Max(1.36 - 1.9 * (1 / smk_t.Vis_Ref), 0.25)
            OrginalTravel = TravelSpeed / 1.17
            TravelSpeed = TravelSpeed * P.Egress.WalkingSpeed
        Else
            TravelSpeed = P.Egress.WalkingSpeed
        End If
        If smk_t.Vis_Ref < Options.Tenability.MinimumVisibityInjury Then
            P.Tenability.WalkedThroughLowVisSmk = True
        End If

        TravelSpeed = Math.Max(TravelSpeed, 0.2)
        If P.Tenability.CanWalkBackwards And smk_t.Vis_Ref < 3 And P.Egress.TD > 5 Then
            P.Tenability.WalkingBackwards = True
            TravelSpeed = Math.Min(TravelSpeed, P.Egress.TravelSpeed)
            Return -TravelSpeed
        Else
            P.Tenability.WalkingBackwards = False
            Return Math.Min(TravelSpeed, P.Egress.TravelSpeed)
        End If


    End Function

#End Region

#Region "----------Local Density"

    ''' <summary>
    ''' Counts the person plus those neighbours, from the near cells of the person's exit-cell
    ''' position, who are within PersonPoolRadius and lie ahead within 90° of the person's heading.
    ''' Where that cell is above 80% of MaxDensity, a neighbour must also face roughly the same way,
    ''' within 90° plus a random 0 to 45°. Counted neighbours go into NearPeople for e_Destination.
    ''' An exception returns 0.
    ''' </summary>
    Private Function e_GetLocalDensity(ByVal aPerson As Person, ByVal t As Integer, ByVal TTAMdata As TTAMAnalysis) As Single
        Try
            Dim NumPeople As Integer = 1
            Dim PeopleWithHisCell As New List(Of Person)
            aPerson.Egress.NearPeople.Clear()
            If Me.AllCells.Count > 0 Then
                For Each aCell In Me.Cells(aPerson.Egress.CurrentExitCell.X_Int, aPerson.Egress.CurrentExitCell.Y_Int).NearCells

                    PeopleWithHisCell.AddRange(aCell.People)
                Next
            End If


            For Each NearPerson In PeopleWithHisCell
                If Not (NearPerson Is aPerson) Then
                    If Me.Distance(aPerson.Egress.Position.X, NearPerson.Egress.Position.X, aPerson.Egress.Position.Y, NearPerson.Egress.Position.Y, 0, 0) < Options.Egress.PersonPoolRadius Then
                        Dim P1 As Single = aPerson.Egress.Direction_deg * PI / 180
                        Dim P2 As Single = Atan2(NearPerson.Egress.Position.X - aPerson.Egress.Position.X, NearPerson.Egress.Position.Y - aPerson.Egress.Position.Y)
                        If e_SameDirection(P1, P2, 90) Then
                            If aPerson.Egress.CurrentExitCell.myZoneCell.Density > Options.Egress.MaxDensity * 0.8 Then
                                If e_SameDirection(P1, (NearPerson.Egress.Direction_deg * PI / 180), 90 + (45 * TTAMdata.TTAM_rnd.NextDouble)) Then
                                    NumPeople = NumPeople + 1
                                    aPerson.Egress.NearPeople.Add(NearPerson)
                                End If
                            Else
                                NumPeople = NumPeople + 1
                                aPerson.Egress.NearPeople.Add(NearPerson)
                            End If

                        End If
                    End If
                End If
            Next
            ' The person counts themselves, so three counted neighbours give 4 /
            ' TTAMAnalysis.PersonAreaDensity.
            Return (NumPeople) / TTAMAnalysis.PersonAreaDensity
        Catch ex As Exception
        End Try


    End Function

    ''' <summary>
    ''' True when two headings in radians differ by less than Angle degrees. The difference is
    ''' wrapped through Atan2 of its sine and cosine, so 350° and 10° differ by 20°, not 340°.
    ''' </summary>
    Private Function e_SameDirection(ByVal Angle0 As Single, ByVal Angle1 As Single, ByVal Angle As Single) As Boolean
        Dim SinAngle As Single = Math.Sin(Angle0 - Angle1)

        Dim CosAngle As Single = Math.Cos(Angle0 - Angle1)


        Dim AngleFinal As Single = Math.Abs(Atan2(SinAngle, CosAngle)) / (PI / 180)

        If AngleFinal < Angle Then
            Return True
        Else
            Return False
        End If

    End Function
    ''' <summary>
    ''' 3D Euclidean distance. The arguments pair each axis: X0, X1, Y0, Y1, Z0, Z1.
    ''' </summary>
    Private Function Distance(ByVal X0 As Single, ByVal X1 As Single, ByVal Y0 As Single, ByVal Y1 As Single, ByVal Z0 As Single, ByVal z1 As Single) As Single

        Return ((X0 - X1) ^ 2 + (Y0 - Y1) ^ 2 + (Z0 - z1) ^ 2) ^ 0.5

    End Function

#End Region

#Region "------------Add Remove People"


    ''' <summary>
    ''' Releases at most one person from the zone once they have spent long enough in it. It starts
    ''' with the first person and, if they are not ready (pre-movement not over, incapacitated, or
    ''' already moved), takes the first ready person instead; if no one is ready it returns Nothing.
    ''' Population must not be empty, because item 0 is read before any count test.
    ''' </summary>
    Public Function e_RemovePerson(ByVal t As Integer, ByRef NumPeopleCount As Integer) As Person
        Dim DistToMove As Single
        Dim NearestPerson As Integer = 0
        Dim RemovedPerson As Person
        Dim TimeStep As Single = Options.Analysis.TimeStepSmk
        If t * TimeStep <= Me.Population(NearestPerson).Egress.t_pre Or Me.Population(NearestPerson).Tenability.Incapacitated Or Me.Population(NearestPerson).Egress.Moved Then
            For i = NearestPerson To Me.Population.Count - 1

                If t * TimeStep >= Me.Population(i).Egress.t_pre And Me.Population(i).Tenability.Incapacitated = False And Me.Population(i).Egress.Moved = False Then
                    NearestPerson = i
                    Exit For
                End If
            Next

        End If
        If t * TimeStep <= Me.Population(NearestPerson).Egress.t_pre Or Me.Population(NearestPerson).Tenability.Incapacitated Or Me.Population(NearestPerson).Egress.Moved Then Return Nothing
        ' The distance to cover is TravelDistance going down and TravelDistance / StairUpFactor
        ' going up; someone who came from a floor needs only 2. They leave once TimeInZone × 1.4
        ' reaches that distance, so TravelDistance 15 going down needs a TimeInZone of about 10.7.
        If Me.DirectionDown = True Then
            DistToMove = Me.TravelDistance
        Else
            DistToMove = Me.TravelDistance * (1 / Options.Egress.StairUpFactor)
        End If

        If Me.Population(NearestPerson).Egress.FromFloor Then DistToMove = 2
        If Me.Population.Count > 0 Then
            If Me.Population(NearestPerson).Egress.TimeInZone * 1.4 >= DistToMove Then
                ' FromFloor is cleared as the person leaves. The head count, density and empty
                ' time are updated here because the caller only receives the person.
                Me.Population(NearestPerson).Egress.FromFloor = False

                RemovedPerson = Me.Population(NearestPerson)
                Me.Population.RemoveAt(NearestPerson)
                NumPeopleCount = NumPeopleCount + 1
                Me.NumPeople = Me.NumPeople - 1
                Me.Density = Me.NumPeople / Me.Area_Nett
            Else
                Return Nothing
            End If
            If Me.NumPeople = 0 Then Me.EmptyTime = t * Options.Analysis.TimeStepSmk
        Else

            Return Nothing
        End If

        Return RemovedPerson
    End Function
    ''' <summary>
    ''' Takes one person from NearPeople. Going down the list, the first person with an exit is
    ''' chosen if they are past pre-movement and within 1 of their exit, or in a lift car, or if
    ''' AlwaysTake is set; on a ramp they must also be within 0.5. That person leaves both
    ''' NearPeople (passed ByRef) and Population, and the counters are updated. Nothing is returned
    ''' when no one qualifies.
    ''' </summary>
    Public Function e_RemovePerson(ByVal t As Integer, ByRef NearPeople As List(Of Person), ByVal AlwaysTake As Boolean, ByRef NumPeopleCount As Integer) As Person

        'Note if alwaystake =true means sometimes this will take other people who are not ready to move
        Dim NearestPerson As Integer = 0
        Dim ThisPersonTakenMove As Boolean = False
        Dim RemovedPerson As Person
        If NearPeople Is Nothing Then Return Nothing

        For Each aPerson In NearPeople
            If Not (aPerson.Egress.ExitTowards Is Nothing) Then
                ' And binds tighter than Or here: ready-and-close is one alternative, and being in
                ' a lift and AlwaysTake are the others. NearestPerson follows the loop index, so
                ' NearPeople(NearestPerson) is the same person as aPerson.
                If t * Options.Analysis.TimeStepSmk >= aPerson.Egress.t_pre And NearPeople(NearestPerson).Egress.TD < 1 Or aPerson.Egress.CurrentZone.Type = ZoneType.Lift Or AlwaysTake Then
                    If NearPeople(NearestPerson).Egress.CurrentZone.Type = ZoneType.Ramp Then
                        If NearPeople(NearestPerson).Egress.TD < 0.5 Then
                            ThisPersonTakenMove = True
                            Exit For
                        End If
                    Else
                        ThisPersonTakenMove = True
                        Exit For
                    End If
                End If
            End If
            NearestPerson += 1
        Next

        ' If no one qualified, the index has run past the end and is pulled back, but
        ' ThisPersonTakenMove stays False and nobody is removed.
        If NearestPerson > NearPeople.Count - 1 Then NearestPerson = NearPeople.Count - 1

        If Me.Population.Count > 0 And ThisPersonTakenMove = True Then

            If NearPeople.Count > 0 Then
                NumPeopleCount = NumPeopleCount + 1
                RemovedPerson = NearPeople(NearestPerson)
                NearPeople.RemoveAt(NearestPerson)
                Me.Population.Remove(RemovedPerson)
                Me.NumPeople = Me.NumPeople - 1
                Me.Density = Me.NumPeople / Me.Area_Nett

                If Me.NumPeople = 0 Then Me.EmptyTime = t * Options.Analysis.TimeStepSmk
            Else
                Return Nothing
            End If
        Else

            Return Nothing
        End If
        Return RemovedPerson

    End Function

    ''' <summary>
    ''' Takes in a person arriving in this zone, at set-up (no exit, FromZone is this zone) or
    ''' through ThroughExit from FromZone. Nothing, when e_RemovePerson let no one go, adds no one.
    ''' Population, NumPeople and Density are updated together; OUTSIDE has no floor, so its
    ''' Density stays 0. Through an exit, the person leaves their cell, stands at their point along
    ''' the exit pushed OffsetDistance into this zone, takes one of this zone's exits, and counts as
    ''' moved for this step.
    ''' </summary>
    Public Sub e_AddPerson(ByVal aPerson As Person, ByVal t As Integer, ByVal FromZone As Zones, ByVal ThroughExit As Exits, ByVal TTAMdata As TTAMAnalysis)
        If aPerson Is Nothing Then Exit Sub
        Me.Population.Add(aPerson)
        Me.NumPeople = Me.NumPeople + 1
        If Not Me.isOutside Then Me.Density = Me.NumPeople / Me.Area_Nett
        With aPerson.Egress
            .CurrentZone = Me
            .TimeInZone = 0
            ' FromFloor is True only when arriving from another Floor zone, and e_RemovePerson
            ' then cuts that person's required distance to 2. FromZone must not be Nothing,
            ' because its Type is read before the exit test.
            .FromFloor = FromZone.Type = ZoneType.Floor And Not (FromZone Is Me)
            If ThroughExit Is Nothing Then Exit Sub
            ' The person is taken off their old exit cell's People list, so crowd counts there no
            ' longer include them.
            If .CurrentExitCell IsNot Nothing Then .CurrentExitCell.myZoneCell.People.Remove(aPerson)
            .CurrentExitCell = Nothing
            .ExitTowards = Nothing
            .Moved = True
            .MoveBackCounter = t
            .Position.X = ThroughExit.Position.x + Sin(ThroughExit.Orintation) * ThroughExit.Width * .ExitPosition
            .Position.Y = ThroughExit.Position.y + Cos(ThroughExit.Orintation) * ThroughExit.Width * .ExitPosition
            ' OffsetDistance moves the person along X for vertical exits and along Y otherwise.
            If ThroughExit.Vertical Then .Position.X += ThroughExit.OffsetDistance Else .Position.Y += ThroughExit.OffsetDistance
            ' In a lift car, height follows the car's height at step t.
            .Position.Z = If(Me.Type = ZoneType.Lift, Me.Lift.Z(t), Me.Position.Z)
        End With
        aPerson.t(t).Position = aPerson.Egress.Position
        aPerson.t(t).ZoneType = Me.Type
        Me.e_AllocateNewExit(aPerson, t, TTAMdata)
    End Sub
    ''' <summary>
    ''' Orders possible exits by probability P, largest first.
    ''' </summary>
    Private Function e_SortExitbyDistance(ByVal x As PossibleExit, ByVal y As PossibleExit) As Integer
        If x.P < y.P Then
            Return 1
            Exit Function
        End If
        If x.P > y.P Then
            Return -1
            Exit Function
        End If
        If x.P = y.P Then
            Return 0
            Exit Function
        End If
    End Function
    ''' <summary>
    ''' Lays people out on a square grid inside the zone's blocked outline instead of walking them.
    ''' The spacing is the square root of the area per person: Area_Nett / count in roomy zones
    ''' (nett area more than twice the perimeter, and not lifts), otherwise one over the recorded
    ''' density or over MaxDensity. For example, area 100 with 25 people gives spacing 2, with
    ''' points at 1, 3, 5 and so on. People who do not fit get random points, and at step 0 the
    ''' layout is copied to every time step.
    ''' </summary>
    Public Sub e_SetPersonLocation(ByVal t As Integer, ByVal TTAMdata As TTAMAnalysis)
        If Me.isOutside Then Exit Sub

        Dim P_Space As Single
        Dim AForX, AforY As Integer
        Dim p_a As Single

        If Me.Population.Count > 0 And Me.Type <> ZoneType.Lift And Me.Area_Nett > Me.Perimeter * 2 Then
            p_a = Me.Area_Nett / Me.Population.Count
        Else
            If Me.DeltaD(t) > 0 Then
                p_a = 1 / Me.DeltaD(t)
            Else
                p_a = 1 / Options.Egress.MaxDensity
            End If
        End If

        P_Space = Math.Sqrt(p_a)

        If P_Space = 0 Then Exit Sub
        If Me.MyArea Is Nothing Then Exit Sub
        If Me.Population.Count <= 0 Then Exit Sub
        ' AforY and AForX count whole spacings across the zone. The loops run one extra row and
        ' column, and any point beyond the outline fails the polygon test.
        AforY = Int(Me.Width / P_Space)
        AForX = Int(Me.Length / P_Space)
        Dim px, py As Single
        Dim ThisPerson As Integer
        For ix = 1 To AForX + 1
            For iy = 1 To AforY + 1

                px = ix * P_Space - P_Space / 2
                py = iy * P_Space - P_Space / 2

                ' Grid points are tested against AreaPolygonWithBlockages in zone-relative
                ' coordinates and then shifted by the zone Position. People take points in
                ' Population order.
                If Areas.IsPointInsidePolygon(Me.AreaPolygonWithBlockages, px, py) = True Then



                    Me.Population(ThisPerson).t(t).Position.X = Me.Position.X + px
                    Me.Population(ThisPerson).t(t).Position.Y = Me.Position.Y + py

                    If Me.Population(ThisPerson).t(t).ZoneType = ZoneType.Lift Then
                        Me.Population(ThisPerson).t(t).Position.Z = Lift.Z(t)
                    Else
                        Me.Population(ThisPerson).t(t).Position.Z = Me.Position.Z
                    End If

                    Me.Population(ThisPerson).Egress.Position = Me.Population(ThisPerson).t(t).Position

                    ThisPerson = ThisPerson + 1
                    If ThisPerson > Me.Population.Count - 1 Then
                        GoTo AllPlaced
                    End If
                End If
            Next
        Next

        'Make up rest of population by random allocation
        If ThisPerson <= Me.Population.Count - 1 Then

            For n = ThisPerson To Me.Population.Count - 1
                ' Each remaining person gets up to 21 tries using their stored random fractions of
                ' Length and Width, and fresh fractions are drawn after each miss. A person who
                ' never lands keeps their old position. An empty polygon ends the method without
                ' the step-0 copy.
                For i = 0 To 20
                    Dim x As Single = Me.Population(n).Egress.x_rnd
                    Dim y As Single = Me.Population(n).Egress.y_rnd
                    If Me.AreaPolygonWithBlockages.Count > 0 Then

                        If Areas.IsPointInsidePolygon(Me.AreaPolygonWithBlockages, (Me.Length * x), (Me.Width * y)) Then
                            Population(n).t(t).Position.X = Me.Position.X + Me.Length * x
                            Population(n).t(t).Position.Y = Me.Position.Y + Me.Width * y
                            If Me.Population(n).t(t).ZoneType = ZoneType.Lift Then
                                Population(n).t(t).Position.Z = Lift.Z(t)
                            Else
                                Population(n).t(t).Position.Z = Me.Position.Z

                            End If
                            Me.Population(n).Egress.Position = Me.Population(n).t(t).Position
                            Exit For
                        End If
                        Me.Population(n).Egress.x_rnd = TTAMdata.TTAM_rnd.NextDouble()
                        Me.Population(n).Egress.y_rnd = TTAMdata.TTAM_rnd.NextDouble
                    Else
                        Exit Sub
                    End If
                Next

            Next
        End If

AllPlaced:
        ' At step 0, each person's start is copied into every entry of their track, with Z
        ' following the lift height where an entry is marked as a lift. The loop reuses the ByVal
        ' t as its counter, which the caller does not see.
        If t = 0 Then
            For Each aPerson In Me.Population
                For t = 0 To UBound(aPerson.t)
                    aPerson.t(t).Position.X = aPerson.t(0).Position.X
                    aPerson.t(t).Position.Y = aPerson.t(0).Position.Y
                    If aPerson.t(t).ZoneType = ZoneType.Lift Then
                        aPerson.t(t).Position.Z = Me.Lift.Z(t)
                    Else
                        aPerson.t(t).Position.Z = Me.Position.Z

                    End If
                    aPerson.t(t).ZoneType = Me.Type
                    aPerson.Egress.Position = aPerson.t(t).Position
                Next

            Next
        End If

    End Sub
    ''' <summary>
    ''' Stores the zone's head count, density and a snapshot of Population for step t. Stairs, lifts
    ''' and zones with no exits have their people placed on the grid again.
    ''' </summary>
    Public Sub e_RecordPersonLocation(ByVal t As Integer, ByVal TTAMdata As TTAMAnalysis)
        Me.DeltaP(t) = Me.NumPeople
        ' e_SetPersonLocation reads DeltaD(t) back as the density that sets spacing in lifts and
        ' small zones.
        Me.DeltaD(t) = Me.NumPeople / Me.Area_Nett
        Me.Pop_t(t).AddRange(Me.Population)
        If (Me.Type = ZoneType.Stair Or Me.Type = ZoneType.Lift Or Me.MyExits.Count = 0) And Me.Population.Count > 0 Then
            Me.e_SetPersonLocation(t, TTAMdata)
        End If
    End Sub


#End Region

#End Region

#Region "------------------------Smoke----(s_)"

#Region "Layer Calc"
    ''' <summary>
    ''' Advances the zone's hot smoke layer by one time step. Mass in from the plume and out through
    ''' vents, plus energy from the fire minus losses, update smk_t; that gives the temperature, the
    ''' ideal-gas volume and so the layer height, and a layer deeper than the room spills its extra
    ''' mass. Visibility, vent neutral planes and the pre-movement trigger follow, and smk_t is
    ''' saved as smk(t). The flow terms use the layer as it stood at the start of the step, and
    ''' s_MassOut runs before s_QsLost so the enthalpy loss uses this step's vented mass.
    ''' </summary>
    Public Sub s_LayerCalc(ByVal t As Integer)
        With Me
            .s_AddParticulateAndCO(t)
            .smk_t.kg_smoke = .smk_t.kg_smoke + (.s_MassIn(t) - .s_MassOut(t))
            If .smk_t.kg_smoke < 0 Then .smk_t.kg_smoke = 0
            .smk_t.kJ = .smk_t.kJ + (.s_HRR(t) - .s_QsLost(t))


            If .smk_t.kJ < 0 Then .smk_t.kJ = 0
            If .smk_t.kg_smoke > 0 Then
                ' Temperature is the stored energy spread over the smoke mass, added to ambient.
                ' For example, 1000 kJ over 10 kg with Cp 1 and 20 °C ambient gives 100 + 293 =
                ' 393 K. With no smoke mass the layer is at ambient.
                .smk_t.K = (.smk_t.kJ / (Options.Smoke.Cp_smk * .smk_t.kg_smoke)) + Options.Smoke.T_amb + 273
            Else
                .smk_t.K = Options.Smoke.T_amb + 273
            End If
            If .smk_t.K > 2000 Then .smk_t.K = 2000
            If Not (Me.MyHRR Is Nothing) Then
                If Me.MyHRR.FlashedOver = False Then
                    ' Flashover is checked only until the fire has flashed over.
                    Me.MyHRR.CalcFlashOver(t, Me)
                End If
            End If
            ' Sprinkler limits are applied after the temperature is set and before the volume, so
            ' the capped temperature feeds the volume and the layer height.
            .s_ChkTemp(t)
            .smk_t.N_smoke = (.smk_t.kg_smoke / Options.Smoke.MW_smk)
            ' Volume is n × Rg × K divided by P/1000, so hotter smoke of the same mass fills more
            ' of the room and lowers the layer.
            .smk_t.m3 = (.smk_t.N_smoke * Options.Smoke.Rg * .smk_t.K) / (Options.Smoke.P / 1000)
            .smk_t.m = .s_Layerheight(t)
            ' A negative layer height means more smoke than the room can hold. s_MassOverflow
            ' turns the excess into MassOverFlow, which the next s_MassOut passes on.
            If .smk_t.m < 0 Then
                Me.s_MassOverflow(t)
            Else
                .MassOverFlow = 0
            End If


            ' LowestLayerDepth keeps the lowest interface height seen so far, starting from the
            ' zone height set in z_InitializeHRR.
            If .smk_t.m < Me.LowestLayerDepth Then
                Me.LowestLayerDepth = .smk_t.m
            End If

            .s_PlumeTemps(t)
            .s_Visibility(t)

            .s_NeutralPressurePlain(t)
            .s_LayerHeightPremovementAssessment(t)
            Me.smk(t) = .smk_t

        End With
    End Sub
    ''' <summary>
    ''' Converts the volume below the floor, |m| × Area_Nett, back into mass at the layer
    ''' temperature and pins the layer at 0. For example, m of -0.2 over an area of 50 is a volume
    ''' of 10.
    ''' </summary>
    Private Sub s_MassOverflow(ByVal t As Integer)
        Dim Ms As Single
        Dim V_o As Single
        With Me
            V_o = Math.Abs(.smk_t.m) * Me.Area_Nett
            ' Moles are V × (P/1000) / (Rg × K), the inverse of the volume rule in s_LayerCalc,
            ' and multiplying by MW_smk gives mass.
            Ms = (V_o * (Options.Smoke.P / 1000)) / (Options.Smoke.Rg * .smk_t.K)
            .MassOverFlow = Ms * Options.Smoke.MW_smk
            .smk_t.m = 0
        End With
    End Sub
    ''' <summary>
    ''' Fires once. When the layer drops below (100 - PercentSmokeFullBeforeEgress)% of the room
    ''' height, everyone's t_pre is set to zero and the zone enters its pre-movement phase, so
    ''' e_MovePeopleInZone lets them go at once. Height 3 with 20% gives a trigger at 2.4.
    ''' </summary>
    Private Sub s_LayerHeightPremovementAssessment(ByVal t As Integer)
        If smk_t.m < Me.Height * ((100 - Options.Tenability.PercentSmokeFullBeforeEgress) / 100) And Me.isEvacuatingFromLowVisibility = False Then
            For Each aPerson In Me.Population
                aPerson.Egress.t_pre = 0
            Next
            Me.isEvacuatingFromLowVisibility = True
            Me.isPremovementPhase = True
        End If
    End Sub

    ''' <summary>
    ''' Sets the neutral plane height NPP(t) for each available natural vent; s_msLostNatWindow_NPP
    ''' uses it on the next step. Between two inside zones it averages both sides' estimates, each
    ''' being the vent height less half of how far the soffit sits above that side's layer. For
    ''' example, m_Height 2, soffit 2.5 and layer 1.5 give 1.5, and with 1.7 on the other side NPP
    ''' is 1.6. To the outside it is the full vent height. The result is clamped between a fifth of
    ''' the vent height and the full height.
    ''' </summary>
    Private Sub s_NeutralPressurePlain(ByVal t As Integer)

        Dim SideADepth As Single
        Dim SideBDepth As Single
        Dim NPPAbs As Single
        NPPAbs = Me.Position.Z + Me.smk_t.m

        For Each aVent In Me.MyVents


            With aVent
                If .Nat.IsAvailable Then

                    If aVent.VentTo.isOutside = False Then
                        If aVent.MyReciprocalVent Is Nothing = False Then
                            SideADepth = aVent.Nat.m_Height - (aVent.Nat.m_Soffit - Me.smk_t.m) / 2
                            SideBDepth = aVent.MyReciprocalVent.Nat.m_Height - (aVent.MyReciprocalVent.Nat.m_Soffit - aVent.VentTo.smk_t.m) / 2
                            .Nat.NPP(t) = (SideADepth + SideBDepth) / 2
                        End If
                    Else
                        .Nat.NPP(t) = .Nat.m_Height

                    End If

                    If .Nat.NPP(t) > .Nat.m_Height Then
                        .Nat.NPP(t) = .Nat.m_Height
                    End If
                    If .Nat.NPP(t) < aVent.Nat.m_Height / 5 Then .Nat.NPP(t) = aVent.Nat.m_Height / 5

                End If
            End With
        Next
    End Sub
    ''' <summary>
    ''' Mean plume temperature is the convective heat divided by (plume mass flow from s_MassIn ×
    ''' Cp), plus ambient, capped at 1800. For example, Qp 1000, Plu_mass 10, Cp 1 and 20 ambient
    ''' give 120, and the axial value is then 2 × 100 + 20 = 220.
    ''' </summary>
    Private Sub s_PlumeTemps(ByVal t As Integer)
        If Not (Me.MyHRR Is Nothing) Then

            Me.smk_t.Plu_Temp_Av = Math.Min(Me.MyHRR.Fire(t).Qp / (Me.smk_t.Plu_mass * Options.Smoke.Cp_smk) + Options.Smoke.T_amb, 1800)
            'Two is a representative factor for smoke in the centre of the plume
            Me.smk_t.Plu_Axial_Av = (Me.smk_t.Plu_Temp_Av + 273 - (273 + Options.Smoke.T_amb)) * 2 + Options.Smoke.T_amb 'two times centre line temp
        End If
    End Sub
    ''' <summary>
    ''' With a working, activated sprinkler set to limit smoke temperature, the layer is held at no
    ''' more than the sprinkler smoke temperature after activation, and never above the ceiling-jet
    ''' activation temperature. Energy is then recomputed from the capped temperature, so the
    ''' layer's kJ and K stay consistent.
    ''' </summary>
    Private Sub s_ChkTemp(ByVal t As Integer)
        If Not (Me.MyHRR Is Nothing) Then
            If Me.MyHRR.Spk.Availible And Me.MyHRR.Spk.Activated And Me.MyHRR.Spk.LimitSmkTemp Then
                If t * Options.Analysis.TimeStepSmk >= Me.MyHRR.Spk.SpkActivationTime And Me.MyHRR.Spk.C_smk + 273 < Me.smk_t.K Then
                    Me.smk_t.K = Me.MyHRR.Spk.C_smk + 273
                End If

                Me.smk_t.K = Math.Min(Me.smk_t.K, Me.MyHRR.Spk.CeilingJetTempActivationK)
                Me.smk_t.kJ = (Me.smk_t.K - (Options.Smoke.T_amb + 273)) * (Options.Smoke.Cp_smk * Me.smk_t.kg_smoke)

            End If
        End If
    End Sub

    ''' <summary>
    ''' Soot and CO from the fire at this step are added to the layer; s_MassOut removes them in
    ''' proportion to the volume vented.
    ''' </summary>
    Private Sub s_AddParticulateAndCO(ByVal t As Integer)
        If Not (Me.MyHRR Is Nothing) Then

            Me.smk_t.kg_part = Me.smk_t.kg_part + Me.MyHRR.Fire(t).m_smk_Part
            Me.smk_t.kg_CO = Me.smk_t.kg_CO + Me.MyHRR.Fire(t).m_smk_CO
        End If
    End Sub

    ''' <summary>
    ''' Visibility falls as soot per unit volume rises. Reflective signs are seen at 3 / (7600 ×
    ''' kg_part / m3) and light-emitting ones at 8 over the same, both capped at 100. For example,
    ''' 0.05 kg in 100 gives 3.8, so visibilities of 0.79 and 2.1. With no layer or no soot, both
    ''' are 100.
    ''' </summary>
    Private Sub s_Visibility(ByVal t As Integer)
        With Me
            If .smk_t.m3 <= 0 Or .smk_t.kg_part <= 0 Then
                .smk_t.Vis_Ref = 100
                .smk_t.Vis_Emit = 100
            Else
                .smk_t.Vis_Ref = 3 * (.smk_t.m3 / (7600 * .smk_t.kg_part))
                .smk_t.Vis_Emit = 8 * (.smk_t.m3 / (7600 * .smk_t.kg_part))
                If .smk_t.Vis_Ref > 100 Then .smk_t.Vis_Ref = 100
                If .smk_t.Vis_Emit > 100 Then .smk_t.Vis_Emit = 100


            End If
        End With

    End Sub

#End Region

#Region "Qs"

    ''' <summary>
    ''' Fire energy released this step is Qp × TimeStepSmk, and the same amount is subtracted from
    ''' the energy of TTAMAnalysis.Outside.
    ''' </summary>
    Private Function s_HRR(ByVal t As Integer) As Single
        If Not (Me.MyHRR Is Nothing) Then

            With TTAMAnalysis.Outside
                .smk_t.kJ = .smk_t.kJ - Me.MyHRR.Fire(t).Qp * Options.Analysis.TimeStepSmk
            End With
            Return Me.MyHRR.Fire(t).Qp * Options.Analysis.TimeStepSmk
        Else
            Return 0
        End If
    End Function

    ''' <summary>
    ''' Smoke mass entrained into the layer this step. A fire plume adds a rate based on the clear
    ''' height below the layer: a point-source law with a virtual origin when the layer is above the
    ''' flame and more than five diameters up, otherwise a law in perimeter and clear height^1.5. A
    ''' sprinkler layer drop adds a one-off amount, and horizontal diffusion adds an optional term.
    ''' The rate is saved as Plu_mass, taken from the Outside zone's smoke mass, and returned
    ''' multiplied by the time step.
    ''' </summary>
    Private Function s_MassIn(ByVal t As Integer) As Single
        Dim V_fire As Single

        ' Clear height is the layer height, never below 0, so an overfull room entrains nothing.
        Dim ClearHeight As Single = Math.Max(Me.smk_t.m, 0)

        If Not (Me.MyHRR Is Nothing) Then
            With Me.MyHRR
                Dim QStar As Single
                If .Fire(t).Q > 0 Then
                    ' Q* = Q / (1110 D^2.5). The virtual origin ZL is capped at 0, so it never
                    ' sits above the fire base.
                    QStar = .Fire(t).Q / (1110 * .Fire(t).Dia ^ 2.5)
                    Dim ZL As Single = Math.Min((-1.02 * .Fire(t).Dia) + (1.38 * QStar ^ (2 / 5) * .Fire(t).Dia), 0)

                    'modified virtual origin which allows for the lower flame height when the plume is not touching the ground


                    If ClearHeight > .Fire(t).m_height Then
                        'Steady State Plume
                        If ClearHeight > 5 * .Fire(t).Dia Then
                            ' For example, Qp 1000 with clear height 3 and ZL 0 gives 0.071 × 10 ×
                            ' 3^(5/3) ≈ 4.4.
                            V_fire = 0.071 * .Fire(t).Qp ^ (1 / 3) * (ClearHeight - ZL) ^ (5 / 3)
                        Else
                            ' For example, diameter 2 and clear height 2 give 0.19 × 2π × 2^1.5 ≈
                            ' 3.4.
                            V_fire = 0.19 * .Fire(t).Dia * PI * ClearHeight ^ (3 / 2)
                        End If

                    Else
                        'Flame Ejection
                        V_fire = 0.19 * .Fire(t).Dia * PI * ClearHeight ^ (3 / 2)

                    End If
                    With .Spk
                        ' The sprinkler layer drop happens once, after activation: 80% of the
                        ' clear-height volume times 1.18 is added, and LayerHasDroped stops it
                        ' repeating.
                        If .Availible And .Activated And .DropLayer And .LayerHasDroped = False And .SpkActivationTime < (t * Options.Analysis.TimeStepSmk) Then
                            Dim aLayerDepth As Single

                            aLayerDepth = ClearHeight * 0.8

                            V_fire = V_fire + aLayerDepth * Me.Area_Nett * 1.18
                            Me.MyHRR.Spk.LayerHasDroped = True
                        End If

                    End With
                End If
            End With

        End If
        ' Optional diffusion term. Smoke is lighter than ambient air here, so delT = rho_s - rho_e
        ' is negative and -k × delT adds mass, shrinking exponentially with the layer depth Z.
        If Options.Smoke.HorizontalDiffusion Then
            Dim k As Single ' is thermal conductivity
            Dim delT As Single
            Dim rho_e, rho_s As Single

            k = (Me.smk_t.K ^ 1.5) / Options.Smoke.P
            rho_e = (1 * (Options.Smoke.P / 1000)) / (Options.Smoke.Rg * (273 + Options.Smoke.T_amb)) * Options.Smoke.MW_smk  'Ambient density
            rho_s = (1 * (Options.Smoke.P / 1000)) / (Options.Smoke.Rg * Me.smk_t.K) * Options.Smoke.MW_smk      'Smoke density
            delT = rho_s - rho_e

            Dim Z As Single = Me.Height - ClearHeight
            If Math.Exp(Z) > 0 Then
                V_fire = V_fire + (-k * delT / Math.Exp(Z)) * Me.Area_Nett
            Else
                V_fire = V_fire + 0
            End If
        End If

        Me.smk_t.Plu_mass = V_fire

        TTAMAnalysis.Outside.smk_t.kg_smoke -= V_fire * Options.Analysis.TimeStepSmk
        Return V_fire * Options.Analysis.TimeStepSmk

    End Function
    Private Function s_MassOut(ByVal t As Integer) As Single
        Dim NewMsSmk As Single
        Dim mi_vent As Single
        Dim TotalSmkVentAvailible As Single
        Dim LayerDepthVenting As Single
        Dim TotalLayerDepthVenting As Single
        Dim NumOfExhaustPoints As Integer
        Dim MaxMFExhaust As Double

        With Me
            For Each aVent In .MyVents
                If aVent.Mech.IsAvailable Then
                    If aVent.Mech.m_Height >= Me.smk_t.m Then
                        If aVent.IsVenting Or Me.aVentActivated(t, aVent) Then
                            aVent.IsVenting = True
                            aVent.VentOnOff_Log(t) = True

                            mi_vent = aVent.Mech.m3s_vent / (Options.Smoke.Rg * Me.smk_t.K / (Options.Smoke.P / 1000))
                        Else
                            mi_vent = 0
                        End If
                        TotalSmkVentAvailible += mi_vent * Options.Smoke.MW_smk

                        NumOfExhaustPoints += aVent.Mech.NumperOfExtractPoints
                        TotalLayerDepthVenting += aVent.Mech.NumperOfExtractPoints * aVent.Mech.m_Height
                        Dim a As Single = 2.8
                        Dim g As Single = 9.81
                        LayerDepthVenting = TotalLayerDepthVenting / NumOfExhaustPoints

                        If (a * (g * (LayerDepthVenting - Me.smk_t.m) ^ 5 * (Me.smk_t.K - (273 + Options.Smoke.T_amb)) * (273 + Options.Smoke.T_amb))) >= 0 Then
                            MaxMFExhaust = (a * (g * (LayerDepthVenting - Me.smk_t.m) ^ 5 * (Me.smk_t.K - (273 + Options.Smoke.T_amb)) * (273 + Options.Smoke.T_amb)) ^ 0.5) / (273 + Options.Smoke.T_amb)
                            If MaxMFExhaust > 0 Then

                                MaxMFExhaust = Int((TotalSmkVentAvailible / 1) / MaxMFExhaust) + 1


                                'This estimates the number of extract points
                                If MaxMFExhaust > 100 Then MaxMFExhaust = 100

                                Me.smk_t.NumExtractPoints = CInt(MaxMFExhaust)
                            Else

                                TotalSmkVentAvailible = 0

                            End If
                        Else
                            TotalSmkVentAvailible = 0
                        End If

                        If NumOfExhaustPoints <= MaxMFExhaust And MaxMFExhaust > 0 Then
                            TotalSmkVentAvailible = TotalSmkVentAvailible * (NumOfExhaustPoints / MaxMFExhaust)
                        End If
                        s_AddMassEnergyParticulateCO(t, aVent, TotalSmkVentAvailible, 0)
                        GoTo EnoguhNoVenting2
                    End If
                End If
            Next
EnoguhNoVenting2:

            For Each aVent In .MyVents


                With aVent
                    .MassVented = 0
                    If .Nat.IsAvailable Then
                        If .Nat.m_Soffit >= Me.smk_t.m Then
                            If aVent.IsVenting OrElse Me.aVentActivated(t, aVent) Then
                                aVent.IsVenting = True
                                aVent.VentOnOff_Log(t) = True

                                If Not (aVent.MyReciprocalVent Is Nothing) Then
                                    aVent.MyReciprocalVent.IsVenting = True
                                    aVent.MyReciprocalVent.VentOnOff_Log(t) = True
                                End If

                                If aVent.Nat.Window Then
                                    aVent.MassVented = Me.s_msLostNatWindow(t, aVent)
                                Else
                                    aVent.MassVented = Me.s_msLostNatRooFVent(t, aVent)
                                End If
                                NewMsSmk = NewMsSmk + aVent.MassVented
                            End If
                        End If
                    End If
                End With


            Next
            .MassOverFlow = .MassOverFlow / Options.Analysis.TimeStepSmk
            If .MassOverFlow > 0 And .MyVents.Count > 0 And NewMsSmk > 0 And Me.ZoneBelow Is Nothing Then

                For Each aVent In .MyVents
                    Me.s_AddMassEnergyParticulateCO(t, aVent, .MassOverFlow * (aVent.MassVented / NewMsSmk), 0)
                Next

            ElseIf .MassOverFlow > 0 And .Type = ZoneType.Stair AndAlso Me.ZoneBelow IsNot Nothing Then
                'Add to below zone
                Me.s_AddMassEnergyParticulateCOToZone(t, Me.ZoneBelow, Me.MassOverFlow)

            Else
                .MassOverFlow = 0
            End If

            TotalSmkVentAvailible += NewMsSmk + .MassOverFlow
        End With
        Me.smk_t.SmkVented = TotalSmkVentAvailible
        TotalSmkVentAvailible = TotalSmkVentAvailible * Options.Analysis.TimeStepSmk
        Dim N_smoke As Single = TotalSmkVentAvailible / Options.Smoke.MW_smk

        Dim V_smoke As Single = N_smoke * Options.Smoke.Rg * Me.smk_t.K / (Options.Smoke.P / 1000)

        If Me.smk_t.m3 > 0 Then
            Me.smk_t.kg_part -= (Me.smk_t.kg_part / Me.smk_t.m3) * V_smoke
            Me.smk_t.kg_CO -= (Me.smk_t.kg_CO / Me.smk_t.m3) * V_smoke
        End If
        Return TotalSmkVentAvailible
    End Function

    Private Sub s_AddMassEnergyParticulateCOToZone(ByVal t As Integer, ByVal aZone As Zones, ByVal Ms_SmkIn As Single)

        Ms_SmkIn = Ms_SmkIn * Options.Analysis.TimeStepSmk

        Dim Hr As Single = (Me.smk_t.K - (273 + Options.Smoke.T_amb)) * (Options.Smoke.Cp_smk * Ms_SmkIn)
        With aZone

            .smk_t.kg_smoke += Ms_SmkIn

            .smk_t.kJ += Hr
        End With
        Dim N_smkIn As Single = Ms_SmkIn / Options.Smoke.MW_smk
        Dim V_smoke As Single = N_smkIn * Options.Smoke.Rg * Me.smk_t.K / (Options.Smoke.P / 1000)
        If Me.smk_t.m3 > 0 Then
            aZone.smk_t.kg_part += (Me.smk_t.kg_part / Me.smk_t.m3) * V_smoke
            aZone.smk_t.kg_CO += (Me.smk_t.kg_CO / Me.smk_t.m3) * V_smoke
        End If


    End Sub

    Private Sub s_AddMassEnergyParticulateCO(ByVal t As Integer, ByVal aVent As Vents, ByVal Ms_SmkIn As Single, ByVal Ms_EntrainmentIn As Single)
        Ms_SmkIn = Ms_SmkIn * Options.Analysis.TimeStepSmk
        Ms_EntrainmentIn = Ms_EntrainmentIn * Options.Analysis.TimeStepSmk
        With TTAMAnalysis.Outside

            .smk_t.kg_smoke -= Ms_EntrainmentIn
        End With
        Dim Hr As Single = (Me.smk_t.K - (273 + Options.Smoke.T_amb)) * (Options.Smoke.Cp_smk * Ms_SmkIn)
        With aVent.VentTo

            .smk_t.kg_smoke += (Ms_SmkIn + Ms_EntrainmentIn)

            .smk_t.kJ += Hr

            Dim N_smkIn As Single = Ms_SmkIn / Options.Smoke.MW_smk
            Dim V_smoke As Single = N_smkIn * Options.Smoke.Rg * Me.smk_t.K / (Options.Smoke.P / 1000)

            If Me.smk_t.m3 > 0 Then
                .smk_t.kg_part += (Me.smk_t.kg_part / Me.smk_t.m3) * V_smoke
                .smk_t.kg_CO += (Me.smk_t.kg_CO / Me.smk_t.m3) * V_smoke
            End If
        End With

    End Sub

    Private Function aVentActivated(ByVal t As Integer, ByVal AVent As Vents) As Boolean
        If AVent.Mech.IsAvailable Then
            Select Case AVent.Mech.ActivationType
                Case Vents.When_.Temperature
                    If Me.smk_t.K >= (AVent.Mech.ActivationValue + 273) Then
                        Return True
                    End If
                Case Vents.When_.Visibility
                    If Me.smk_t.Vis_Ref <= AVent.Mech.ActivationValue Then Return True
                Case Vents.When_.Time
                    If t * Options.Analysis.TimeStepSmk >= AVent.Mech.ActivationValue Then Return True
                Case Vents.When_.Sprinkers
                    If Not (Me.MyHRR Is Nothing) Then

                        If t * Options.Analysis.TimeStepSmk >= Me.MyHRR.Spk.SpkActivationTime Then
                            Return True
                        End If

                    End If

            End Select

        Else
            Select Case AVent.Nat.ActivationType
                Case Vents.When_.Temperature
                    If Me.smk_t.K >= (AVent.Nat.ActivationValue + 273) Then
                        Return True
                    End If
                Case Vents.When_.Visibility
                    If Me.smk_t.Vis_Ref <= AVent.Nat.ActivationValue Then Return True
                Case Vents.When_.Time
                    If t * Options.Analysis.TimeStepSmk >= AVent.Nat.ActivationValue Then Return True
                Case Vents.When_.Sprinkers
                    If Not (Me.MyHRR Is Nothing) Then

                        If t * Options.Analysis.TimeStepSmk >= Me.MyHRR.Spk.SpkActivationTime Then
                            Return True
                        End If

                    End If

            End Select
        End If

    End Function

    Private Function s_msLostNatWindow(ByVal t As Integer, ByVal AVent As Vents) As Single

        If AVent.VentTo.isOutside Then
            Return Me.s_msLostNatWindow_Outside(t, AVent)

        Else
            If Me.smk_t.m + Me.Position.Z > (AVent.Position.Z + AVent.Nat.m_Height) Then
                Return 0
            End If
            Dim Z As Single = Me.Position.Z + Me.smk_t.m
            Dim Zto_Abs As Single = AVent.VentTo.Position.Z + AVent.VentTo.smk_t.m
            If Zto_Abs > AVent.Position.Z + AVent.Nat.m_Height Or Zto_Abs > Me.Position.Z + Me.Height Then
                Return Me.s_msLostNatWindow_SpillOnly(t, AVent, Zto_Abs)
            Else
                Return Me.s_msLostNatWindow_NPP(t, AVent)

            End If


        End If


    End Function
    Private Function s_msLostNatWindow_SpillOnly(ByVal t As Integer, ByVal AVent As Vents, ByVal Z_smkTo_Absolute As Single) As Single
        With AVent
            Dim c_vent As Single = .Nat.Coefficient

            Dim ZDepth As Single = Math.Min(.Position.Z + .Nat.m_Height, Me.Position.Z + Me.Height) - (Me.Position.Z + Me.smk_t.m)
            If ZDepth > .Nat.m_Height Then ZDepth = .Nat.m_Height

            Dim XFactor As Single
            Dim Xsqr As Single = .Nat.m2_vent / .Nat.m_Height
            If Xsqr > ZDepth Then
                XFactor = 1.5
            Else
                XFactor = 1
            End If

            Dim CalcF_Chain As Single
            Dim g As Single = 9.81
            Dim Tp As Single = Me.smk_t.K - (273 + Options.Smoke.T_amb)   'Change in temperature, K where ambient T_inf
            Dim T_inf As Single = Options.Smoke.T_amb + 273  'Ambient temperature
            Dim rho_e As Single = (1 * (Options.Smoke.P / 1000)) / (Options.Smoke.Rg * (Options.Smoke.T_amb + 273)) * Options.Smoke.MW_smk  'Ambient density
            Dim Tavg As Single = Me.smk_t.K    'Mean temperature of smoke and cold air in K
            Dim Spill As Single
            If Tp < 300 Then
                Spill = 1.3
            Else
                Spill = 1
            End If
            CalcF_Chain = ((2 / 3) * c_vent ^ XFactor _
                        * (2 * g * Tp * T_inf) ^ 0.5 _
                        * (Xsqr * rho_e / Tavg) * ZDepth ^ (3 / 2)) * Spill
            If .Nat.IsLimited = True Then
                CalcF_Chain = Math.Min(CalcF_Chain, (.Nat.m3_s_vent / (Options.Smoke.Rg * Tavg / (Options.Smoke.P / 1000))) * Options.Smoke.MW_smk)
            End If


            Dim hi_cloud As Single = (Me.smk_t.K - (273 + Options.Smoke.T_amb)) * (Options.Smoke.Cp_smk * CalcF_Chain)

            Dim CalcF_Entrained As Single
            Dim X As Single = Z_smkTo_Absolute - Math.Min((.Position.Z + .Nat.m_Height), (Me.Position.Z + Me.Height))
            Select Case .Nat.PlumeType
                Case -1, 0 'plume and flame, adhering spill

                    CalcF_Entrained = (1 / 5) * hi_cloud ^ (1 / 3) * Xsqr ^ (2 / 3) * X + (17 / 10000) * hi_cloud
                    If .Nat.Adherred = True Then CalcF_Entrained = CalcF_Entrained * (2 / 3)
                    CalcF_Entrained = CalcF_Entrained + (3 / 2) * CalcF_Chain

                Case 1 'vertical channel equations
                    CalcF_Entrained = (4 / 25) * (hi_cloud ^ (1 / 3) * Xsqr ^ (2 / 3) * (X + ZDepth))
                    If .Nat.Adherred = True Then CalcF_Entrained = CalcF_Entrained * (2 / 3)
                Case 2
                    CalcF_Entrained = (9 / 25) * hi_cloud ^ (1 / 3) * Xsqr ^ (2 / 3) * (X + (1 / 4) * .Nat.m_Height)
                    If .Nat.Adherred = True Then CalcF_Entrained = CalcF_Entrained * (2 / 3)
                Case 3
                    CalcF_Entrained = (23 / 100) * hi_cloud ^ (1 / 3) * Xsqr ^ (2 / 3) * (X + .Nat.m_Height)
                    If .Nat.Adherred = True Then CalcF_Entrained = CalcF_Entrained * (2 / 3)
                Case 4 ' Use for channelling screen
                    CalcF_Entrained = (9 / 25) * hi_cloud ^ (1 / 3) * .Nat.ChannellingScreenWidth ^ (2 / 3) * (X + (1 / 4) * .Nat.BalHeight)
                    If .Nat.Adherred = True Then CalcF_Entrained = CalcF_Entrained * (2 / 3)
                Case 5 ' Use for vertical balconied window
                    CalcF_Entrained = (9 / 25) * hi_cloud ^ (1 / 3) * ((Xsqr + .Nat.BalDepth) ^ (2 / 3)) * (X + (1 / 4) * .Nat.BalHeight)
                    If .Nat.Adherred = True Then CalcF_Entrained = CalcF_Entrained * (2 / 3)
            End Select

            Dim Bottom As Single
            Bottom = .Nat.m_Height - Me.smk_t.m
            If Bottom > 0 Then

                If Options.Smoke.HorizontalEntrainment Then
                    CalcF_Entrained += (9 / 25) * hi_cloud ^ (1 / 3) * Xsqr ^ (2 / 3) * Bottom
                End If
            End If
            Me.s_AddMassEnergyParticulateCO(t, AVent, CalcF_Chain, CalcF_Entrained)

            Return CalcF_Chain
        End With

    End Function
    Private Function s_msLostNatWindow_Outside(ByVal t As Integer, ByVal AVent As Vents) As Single
        With AVent
            Dim c_vent As Single = .Nat.Coefficient

            Dim ZDepth As Single = (.Nat.m_Soffit) - Me.smk_t.m
            If ZDepth > .Nat.m_Height Then ZDepth = .Nat.m_Height

            Dim XFactor As Single
            Dim Xsqr As Single = .Nat.m2_vent / .Nat.m_Height
            If Xsqr > ZDepth Then
                XFactor = 1.5
            Else
                XFactor = 1
            End If
            Dim CalcF_Chain As Single
            Dim g As Single = 9.81
            Dim Tp As Single = Me.smk_t.K - (273 + Options.Smoke.T_amb)   'Change in temperature, K where ambient T_inf
            Dim T_inf As Single = Options.Smoke.T_amb + 273  'Ambient temperature
            Dim rho_e As Single = (1 * (Options.Smoke.P / 1000)) / (Options.Smoke.Rg * (Options.Smoke.T_amb + 273)) * Options.Smoke.MW_smk  'Ambient density
            Dim Tavg As Single = Me.smk_t.K    'Mean temperature of smoke and cold air in K
            Dim Spill As Single
            If Tp < 300 Then
                Spill = 1.3
            Else
                Spill = 1
            End If
            CalcF_Chain = ((2 / 3) * c_vent ^ XFactor _
                        * (2 * g * Tp * T_inf) ^ 0.5 _
                        * (Xsqr * rho_e / Tavg) * ZDepth ^ (3 / 2)) * Spill

            If .Nat.IsLimited = True Then
                CalcF_Chain = Math.Min(CalcF_Chain, (.Nat.m3_s_vent / (Options.Smoke.Rg * Tavg / (Options.Smoke.P / 1000))) * Options.Smoke.MW_smk)
            End If
            Me.s_AddMassEnergyParticulateCO(t, AVent, CalcF_Chain, 0)
            Return CalcF_Chain
        End With
    End Function
    Private Function s_msLostNatWindow_NPP(ByVal t As Integer, ByVal AVent As Vents) As Single
        Dim Cd As Single
        Dim CalcF_Chain As Single

        'Height Above and below

        Dim Zw, Zt As Single  'The top and bottom at the floor layer
        Dim Z_wT As Single ' the opening on the top above the opening
        Dim b0 As Single  'Roof bottom
        Dim bw As Single  'Bottom of opening
        Dim deltaT_Cl As Single
        Dim T_inf As Single
        Dim Tavg As Single
        Dim TempLowerIsHigher As Boolean
        Zw = Me.Position.Z + Me.smk_t.m
        Zt = AVent.VentTo.Position.Z + AVent.VentTo.smk_t.m
        Z_wT = Me.Position.Z + (AVent.Nat.m_Soffit - AVent.Nat.m_Height)
        b0 = Me.Position.Z + AVent.Nat.m_Soffit
        TempLowerIsHigher = (Me.smk_t.K >= AVent.VentTo.smk_t.K)


        Cd = AVent.Nat.Coefficient

        Dim xSqr As Single = AVent.Nat.m2_vent / AVent.Nat.m_Height

        If Zw < Zt Then

            deltaT_Cl = Me.smk_t.K - (273 + Options.Smoke.T_amb) 'Change in temperature, K where ambient T_inf
            Tavg = Me.smk_t.K   'Mean temperature of smoke and cold air in K
            T_inf = Options.Smoke.T_amb + 273

            bw = Math.Min((Zt - Zw), (Zt - Z_wT))  'height on the inside of the opening at a given time
            If bw > 0 Then
                CalcF_Chain += MassFlowThroughOpening(AVent, t, Math.Max(Zw - AVent.Position.Z, 0), 0, Cd, T_inf, deltaT_Cl, Tavg, xSqr, bw)
            End If

        End If
        If TempLowerIsHigher = True Then
            deltaT_Cl = Math.Abs(Me.smk_t.K - AVent.VentTo.smk_t.K)
            Tavg = Me.smk_t.K
            T_inf = AVent.VentTo.smk_t.K
            bw = Math.Min(AVent.Nat.m_Height - AVent.Nat.NPP(t - 1), b0 - Zw)
            If bw > 0 Then
                CalcF_Chain += MassFlowThroughOpening(AVent, t, AVent.Nat.NPP(t - 1), 1, Cd, T_inf, deltaT_Cl, Tavg, xSqr, bw)
            End If
        Else

            deltaT_Cl = Math.Abs(Me.smk_t.K - AVent.VentTo.smk_t.K)
            Tavg = AVent.VentTo.smk_t.K
            T_inf = Me.smk_t.K
            bw = Math.Min(AVent.Nat.m_Soffit - AVent.Nat.m_Height + AVent.Nat.NPP(t - 1) - Me.smk_t.m, AVent.Nat.NPP(t - 1))
            If bw > 0 Then
                CalcF_Chain += MassFlowThroughOpening(AVent, t, AVent.Nat.NPP(t - 1) - bw, 2, Cd, T_inf, deltaT_Cl, Tavg, xSqr, bw)
            End If
        End If

        If AVent.Nat.IsLimited = True Then
            CalcF_Chain = Math.Min(CalcF_Chain, (AVent.Nat.m3_s_vent / (Options.Smoke.Rg * Me.smk_t.K / (Options.Smoke.P / 1000))) * Options.Smoke.MW_smk)
        End If
        Me.s_AddMassEnergyParticulateCO(t, AVent, CalcF_Chain, 0)
        Return CalcF_Chain
    End Function
    Private Function MassFlowThroughOpening(ByVal AVent As Vents, ByVal t As Integer, ByVal Bottom As Single, ByVal Position As Integer, ByVal Cd As Single, ByVal T0 As Single, ByVal ph As Single, ByVal Th As Single, ByVal w As Single, ByVal d As Single)

        Dim g As Single = 9.81
        Dim rho_0 As Single


        Dim mfEntrained As Single
        Dim SpillAdjust As Single
        Dim NPPAdjust As Single
        rho_0 = (1 * (Options.Smoke.P / 1000)) / (Options.Smoke.Rg * T0) * Options.Smoke.MW_smk
        SpillAdjust = 1
        If w > d Then
            NPPAdjust = 1.5
        Else
            NPPAdjust = 1
        End If
        mfEntrained = (2 / 3) * Cd ^ NPPAdjust _
                                   * (2 * g * ph * T0) ^ 0.5 _
                                   * (w * rho_0 / Th) * d ^ (3 / 2) * SpillAdjust


        AVent.Nat.VentFlow(Position, t).Length = mfEntrained / w / 5
        AVent.Nat.VentFlow(Position, t).Depth = d
        AVent.Nat.VentFlow(Position, t).Bottom = Bottom

        Return mfEntrained

    End Function
    ''' <summary>
    ''' Roof vent flow with an inlet. h is the smoke depth below the soffit. A negative value under
    ''' the root gives NaN, which becomes 0, and only positive flow is passed on. T_inf holds the
    ''' ambient temperature in K.
    ''' </summary>
    Private Function s_msLostNatRooFVent(ByVal t As Integer, ByVal AVent As Vents) As Single
        Dim a_vent As Single
        Dim cd_vent As Single

        a_vent = AVent.Nat.m2_vent
        cd_vent = AVent.Nat.Coefficient

        Dim a_inlet As Single
        Dim cd_inlet As Single
        a_inlet = AVent.Nat.m2_Inlet
        cd_inlet = AVent.Nat.Coefficient
        Dim Rho_inf As Single
        Rho_inf = (1 * (Options.Smoke.P / 1000)) / (Options.Smoke.Rg * (Options.Smoke.T_amb + 273)) * Options.Smoke.MW_smk


        Dim Tp As Single
        Dim h As Single
        Dim Tvent As Single
        Dim T_inf As Single
        Dim g As Single = 9.81
        h = AVent.Nat.m_Soffit - Me.smk_t.m  'this is the height between NPP and vent

        Tp = Me.smk_t.K - (273 + Options.Smoke.T_amb)
        Tvent = Me.smk_t.K
        T_inf = Options.Smoke.T_amb + 273 'its assumed that there is no temperature rise across vent

        Dim MsRoofVent As Single = a_vent * cd_vent * Rho_inf * ((2 * g * h * Tp * T_inf) / (Tvent ^ 2 + (a_vent * cd_vent / (a_inlet * cd_inlet)) ^ 2 * T_inf * Tvent)) ^ 0.5
        If Single.IsNaN(MsRoofVent) Then MsRoofVent = 0
        If MsRoofVent > 0 Then Me.s_AddMassEnergyParticulateCO(t, AVent, MsRoofVent, 0)
        Return MsRoofVent
    End Function
    Private Function s_Layerheight(ByVal t As Integer) As Single
        Return Me.Height - (Me.smk_t.m3 / Me.Area_Nett)
    End Function

    Private Function s_QsLost(ByVal t As Integer) As Single
        Return s_QsCond(t) + s_QsRad(t) + s_QsMass(t)
    End Function

    Private Function s_QsCond(ByVal t As Integer) As Single
        Return 0
    End Function

    Private Function s_QsRad(ByVal t As Integer) As Single
        Dim Emissivity As Single
        Dim kW_m2 As Single
        Dim StefanBoltzmann As Double = 0.0000000000567
        If Options.Smoke.RadLoss Then
            If Me.smk_t.m3 > 0 Then
                Emissivity = 1 - Math.Exp(-(0.33 + 470 * (Me.smk_t.kg_part / Me.smk_t.m3)) * (Me.Height - Me.smk_t.m))
                kW_m2 = Emissivity * StefanBoltzmann * (Me.smk_t.K ^ 4 - (Options.Smoke.T_amb + 273) ^ 4)
                Me.smk_t.kW_m2_Rad = kW_m2
                Return kW_m2 * Me.Area_Nett * Options.Analysis.TimeStepSmk
            End If
            Me.smk_t.kW_m2_Rad = 0
            Return 0
        End If
        Me.smk_t.kW_m2_Rad = 0
        Return 0
    End Function

    Private Function s_QsMass(ByVal t As Integer) As Single
        Return (Me.smk_t.K - (Options.Smoke.T_amb + 273)) * (Options.Smoke.Cp_smk * Me.smk_t.SmkVented * Options.Analysis.TimeStepSmk)
    End Function

#End Region

#End Region


#Region "-----------------Effects of smoke ranging from the incapacitation----(t_)"

    Private Function t_CalcRadiationFlux(ByVal P As Person, ByVal t As Integer) As Single
        Dim ViewFactor As Single
        Dim A, B, X1, X1Max As Single

        Dim Emissivity As Single
        If Me.smk_t.K < 373 Then P.t(t).Hazard.Rad = 0 : Return 0

        Dim dx As Single
        If Me.smk_t.m > P.General.Height Then
            dx = Me.smk_t.m - P.General.Height

            For i = 1 To 4
                Select Case i
                    Case 1
                        X1 = P.t(t).Position.X - Me.Position.X
                        X1Max = Me.Position.Y + Me.Width - P.t(t).Position.Y
                    Case 2
                        X1 = Me.Position.X + Me.Length - P.t(t).Position.X
                        X1Max = Me.Position.Y + Me.Width - P.t(t).Position.Y
                    Case 3
                        X1 = Me.Position.X + Me.Length - P.t(t).Position.X
                        X1Max = P.t(t).Position.Y - Me.Position.Y
                    Case 4
                        X1 = P.t(t).Position.X - Me.Position.X
                        X1Max = P.t(t).Position.Y - Me.Position.Y
                End Select
                A = X1 / dx
                B = X1Max / dx

                ViewFactor += (1 / (2 * PI)) _
                            * (A / (1 + A ^ 2) ^ 0.5 * Math.Atan(B / (1 + A ^ 2) ^ 0.5) _
                            + B / (1 + B ^ 2) ^ 0.5 * Math.Atan(A / (1 + B ^ 2) ^ 0.5))
            Next

        Else
            ViewFactor = 1
        End If

        Emissivity = (1 - (Math.Exp(-(0.33 + 470 * (Me.smk_t.kg_part / Me.smk_t.m3)) * (P.Egress.CurrentZone.Height - Me.smk_t.m))))
        If Emissivity > 1 Then Emissivity = 1
        If Emissivity < 0 Then Emissivity = 0
        P.t(t).Hazard.Rad = Emissivity * ViewFactor * 0.0000000000567 * (Me.smk_t.K ^ 4 - (Options.Smoke.T_amb + 273) ^ 4)
        Return P.t(t).Hazard.Rad

    End Function
    Public Sub t_AddDose(ByVal t As Integer)
        If UCase(Me.Name) = "OUTSIDE" Then Exit Sub
        Dim time_CO As Single
        Dim PresMeasured As Single
        Dim dPres As Single

        For Each aPerson In Me.Population
            With aPerson
                If Me.t_CalcRadiationFlux(aPerson, t) >= Options.Tenability.MaxRadiationFlux Then
                    aPerson.Tenability.Incapacitated = True
                End If
                If Me.smk_t.m < aPerson.General.Height Then
                    If Me.smk_t.Vis_Ref < Options.Tenability.MinimumVisibityInjury Then
                        aPerson.Tenability.WalkedThroughLowVisSmk = True
                    End If
                    If Me.smk_t.kg_CO < 0 Then Me.smk_t.kg_CO = 0
                    dPres = Me.smk_t.kg_CO / Me.smk_t.m3 / 28
                    PresMeasured = 1000000 * (dPres * Options.Smoke.Rg * Me.smk_t.K) / (Options.Smoke.P / 1000)
                    If Single.IsNaN(PresMeasured) Then PresMeasured = 0
                    time_CO = Options.Analysis.TimeStepSmk * Options.Analysis.TimeStepEgressInteger / 60

                    'FED for CO is accumulated while the person is in the smoke layer
                    aPerson.t(t).Hazard.CO_FED =
                        aPerson.t(t - 1).Hazard.CO_FED + (Options.Tenability.K_Incap * (PresMeasured ^ 1.036) * (time_CO / 30))

                    If aPerson.t(t).Hazard.CO_FED >= aPerson.Tenability.FED_max Then
                        aPerson.Tenability.Incapacitated = True
                    End If
                    If aPerson.t(t).Hazard.CO_FED >= aPerson.Tenability.FED_max * Options.Tenability.FED_Lethal Then
                        aPerson.Tenability.Fatal = True
                    End If

                    If Me.smk_t.K > Options.Tenability.MaxSmkTemp + 273 Then
                        aPerson.Tenability.Incapacitated = True
                    End If
                    If Me.smk_t.K > 433 Then
                        aPerson.Tenability.Fatal = True
                    End If
                Else
                    aPerson.t(t).Hazard.CO_FED = aPerson.t(t - 1).Hazard.CO_FED
                End If
                If aPerson.Tenability.Incapacitated = True Then
                    aPerson.t(t).Position = aPerson.t(t - 1).Position
                    aPerson.t(t).Incapcitated = True
                End If

            End With
        Next

    End Sub

#End Region

End Class
