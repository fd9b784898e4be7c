''' <summary>
''' Members of the analysis run shared by the model's classes.
''' </summary>
Public Module mod_TTAMRun
    ''' <summary>
    ''' The waypoint grids of earlier runs, kept while ReuseWaypointsFromOldRuns is on. The options
    ''' dialog makes a fresh list when that option is switched on.
    ''' </summary>
    Public OldWaypoints As List(Of Exits.Waypoints)
    ''' <summary>
    ''' The result of the last analysis run, which the 3D view draws; Nothing before any run.
    ''' </summary>
    Public TTAMdata_Result As TTAMAnalysis
    ''' <summary>
    ''' The case (iteration) of the run whose result is shown; Nothing while there is none.
    ''' </summary>
    Public SelectedCase As Integer?
    ''' <summary>
    ''' Everyone in the result. Above Options.Egress.txtMaxPopulation the view draws each as a box.
    ''' </summary>
    Public TotalPeopleToDraw As Integer

    ''' <summary>
    ''' The signed area of the triangle: positive when the points turn anticlockwise (x right, y
    ''' up), 0 when they are in line.
    ''' </summary>
    Public Function TriangleArea(ByVal X1 As Single, ByVal Y1 As Single, ByVal X2 As Single, ByVal Y2 As Single, ByVal X3 As Single, ByVal Y3 As Single) As Single
        Return ((X2 - X1) * (Y3 - Y1) - (X3 - X1) * (Y2 - Y1)) / 2
    End Function

    ''' <summary>
    ''' Sets the person's CurrentExitCell in the grid of the exit they head for: the cell under
    ''' them, or, when they stand on none, the nearest open cell. The person moves from the People
    ''' of their former zone cell to that of the new one, each cell's Density being its head count
    ''' (cells are 1 m²), and their TD is brought up to date. Run it for each person every egress
    ''' step.
    ''' </summary>
    Public Sub e_CalcGetClosetWaypoint(ByVal aPerson As Person, ByVal t As Integer)
        With aPerson.Egress
            If .ExitTowards Is Nothing OrElse .CurrentZone Is Nothing Then Exit Sub
            Dim aWaypoint As Exits.Waypoints = .ExitTowards.Waypoint
            If aWaypoint.AllCells.Count = 0 Then Exit Sub
            Dim X As Single = .Position.X - .CurrentZone.Position.X
            Dim Y As Single = .Position.Y - .CurrentZone.Position.Y
            Dim NewCell As ExitCell = Nothing
            If X >= 0 And Y >= 0 AndAlso Int(X) <= UBound(aWaypoint.Cells, 1) And Int(Y) <= UBound(aWaypoint.Cells, 2) Then NewCell = aWaypoint.Cells(Int(X), Int(Y))
            If NewCell Is Nothing Then
                Dim Nearest As Single = Single.MaxValue
                For Each aCell In aWaypoint.AllCells
                    Dim D As Single = ((aCell.X - X) ^ 2 + (aCell.Y - Y) ^ 2) ^ 0.5
                    If Not aCell.Blocked And D < Nearest Then
                        Nearest = D
                        NewCell = aCell
                    End If
                Next
                If NewCell Is Nothing Then Exit Sub
            End If
            If .CurrentExitCell IsNot Nothing AndAlso .CurrentExitCell.myZoneCell IsNot NewCell.myZoneCell Then
                .CurrentExitCell.myZoneCell.People.Remove(aPerson)
                .CurrentExitCell.myZoneCell.Density = .CurrentExitCell.myZoneCell.People.Count
            End If
            .CurrentExitCell = NewCell
            If Not NewCell.myZoneCell.People.Contains(aPerson) Then NewCell.myZoneCell.People.Add(aPerson)
            NewCell.myZoneCell.Density = NewCell.myZoneCell.People.Count
            ' TD is straight to the person's point along the exit, the point they aim at when near;
            ' round the walls, from a cell that cannot see the exit, it is the cell's TD.
            With .ExitTowards
                aPerson.Egress.TD = ((.Position.x + Math.Sin(.Orintation) * .Width * aPerson.Egress.ExitPosition - aPerson.Egress.Position.X) ^ 2 _
                + (.Position.y + Math.Cos(.Orintation) * .Width * aPerson.Egress.ExitPosition - aPerson.Egress.Position.Y) ^ 2) ^ 0.5
            End With
            If Not NewCell.DirectionSet Then .TD = NewCell.TD
        End With
    End Sub
End Module
