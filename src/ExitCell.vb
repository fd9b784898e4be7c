''' <summary>
''' One cell of an exit's direction grid (Exits.Waypoints.Cells), over the zone cell myZoneCell.
''' SetExitWayPoints fills it: TD is the travel distance to the exit, Direction the bearing to walk
''' in radians, clockwise from +Y (Sin gives the x step, Cos the y step). DirectionSet marks a cell
''' that sees the exit, whose TD and Direction are then straight to it; other cells take TD through
''' Parent, the next cell on their way out.
''' </summary>
<Serializable()> Public Class ExitCell
    Public X As Single
    Public Y As Single
    Public X_Int As Integer
    Public Y_Int As Integer
    Public myZoneCell As ZoneCell
    ''' <summary>
    ''' A wall runs through the cell: no cell lists it as a neighbour, so no path passes it.
    ''' </summary>
    Public Blocked As Boolean
    Public TD As Single
    Public Direction As Single
    Public AverageDirection As Single
    Public DirectionSet As Boolean
    ''' <summary>
    ''' The heading people on the cell take this step (CalcWeightedAngle), and the last three
    ''' choices it is smoothed over.
    ''' </summary>
    Public DirectionChosen As Single
    Public DirectionChosenLst As New List(Of Single)
    Public Parent As ExitCell
    ''' <summary>
    ''' The open cells among the 8 around this one. A diagonal counts only when both cells beside
    ''' it are open, so no path cuts the corner of a wall.
    ''' </summary>
    Public NeighbouringCells As New List(Of ExitCell)
    ''' <summary>
    ''' Nearby cells on the way to the exit, whose crowds this cell steers round (AddNearNeighbours).
    ''' </summary>
    Public ExitTowardsCells As New List(Of ExitCell)
    Public rndValue As Single

    Public Sub New(ByVal X_ As Single, ByVal Y_ As Single, ByVal X_Int_ As Integer, ByVal Y_Int_ As Integer, ByVal aZoneCell As ZoneCell, _
    ByVal Rnd As Random, ByVal Options As TTAMdataCls_00.cls_Options)
        X = X_ : Y = Y_
        X_Int = X_Int_ : Y_Int = Y_Int_
        myZoneCell = aZoneCell
        rndValue = Rnd.NextDouble
    End Sub

    ''' <summary>
    ''' The bearing from this cell to aCell in degrees, clockwise from +Y, as Direction is in
    ''' radians.
    ''' </summary>
    Public Function chkAngle(ByVal aCell As ExitCell) As Single
        Return Math.Atan2(aCell.X - X, aCell.Y - Y) * 180 / Math.PI
    End Function

    ''' <summary>
    ''' Blocked must be set first. Cells with fewer than 8 neighbours go into CellsWithFewNeighbours.
    ''' </summary>
    Public Shared Sub AddCellNeighbours_2(ByVal Cells(,) As ExitCell, ByVal CellsWithFewNeighbours As List(Of ExitCell))
        For i = 0 To UBound(Cells, 1)
            For j = 0 To UBound(Cells, 2)
                If Cells(i, j) Is Nothing Then Continue For
                For di = -1 To 1
                    For dj = -1 To 1
                        If (di <> 0 Or dj <> 0) AndAlso IsOpen(Cells, i + di, j + dj) AndAlso (di = 0 OrElse dj = 0 OrElse (IsOpen(Cells, i + di, j) AndAlso IsOpen(Cells, i, j + dj))) Then
                            Cells(i, j).NeighbouringCells.Add(Cells(i + di, j + dj))
                        End If
                    Next
                Next
                If Cells(i, j).NeighbouringCells.Count < 8 Then CellsWithFewNeighbours.Add(Cells(i, j))
            Next
        Next
    End Sub

    Private Shared Function IsOpen(ByVal Cells(,) As ExitCell, ByVal i As Integer, ByVal j As Integer) As Boolean
        If i < 0 Or j < 0 Or i > UBound(Cells, 1) Or j > UBound(Cells, 2) Then Return False
        Return Cells(i, j) IsNot Nothing AndAlso Not Cells(i, j).Blocked
    End Function

    ''' <summary>
    ''' Adds to List, through neighbours, the cells within Radius of FromCell whose TD is at most
    ''' FromCell.TD + TDMargin, so that are no further from the exit. FromCell itself can be added
    ''' when reached back through a neighbour.
    ''' </summary>
    Public Sub AddNearNeighbours(ByVal List As List(Of ExitCell), ByVal FromCell As ExitCell, ByVal Radius As Single, ByVal TDMargin As Single)
        For Each aCell In NeighbouringCells
            If aCell.TD <= FromCell.TD + TDMargin AndAlso ((aCell.X - FromCell.X) ^ 2 + (aCell.Y - FromCell.Y) ^ 2) ^ 0.5 <= Radius AndAlso Not List.Contains(aCell) Then
                List.Add(aCell)
                aCell.AddNearNeighbours(List, FromCell, Radius, TDMargin)
            End If
        Next
    End Sub

    ''' <summary>
    ''' Smallest TD first.
    ''' </summary>
    Public Function SortNeighboursByTD(ByVal A As ExitCell, ByVal B As ExitCell) As Integer
        Return A.TD.CompareTo(B.TD)
    End Function
End Class
