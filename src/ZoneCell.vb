''' <summary>
''' One 1 m square of a zone's grid (Zones.Cells), made by z_InitializeCells. X and Y are the
''' centre and X_Int and Y_Int the grid indices, all relative to the zone. People and Density hold
''' who stands on the cell at the current step.
''' </summary>
<Serializable()> Public Class ZoneCell
    Public X As Single
    Public Y As Single
    Public X_Int As Integer
    Public Y_Int As Integer
    Public ParentZone As Zones
    Public IsWall As Boolean
    Public IsNearExit As Boolean
    Public People As New List(Of Person)
    ''' <summary>
    ''' Persons per m², which for a 1 m² cell is its head count.
    ''' </summary>
    Public Density As Single
    ''' <summary>
    ''' The up to 8 cells around this one that exist.
    ''' </summary>
    Public NeighbouringCells As New List(Of ZoneCell)
    ''' <summary>
    ''' This cell, its neighbours and theirs, which e_GetLocalDensity searches for near people.
    ''' </summary>
    Public NearCells As New List(Of ZoneCell)
    Public rndValue As Single
    ''' <summary>
    ''' The point that SortNearest measures from, in zone coordinates.
    ''' </summary>
    Public Shared NearX As Single
    Public Shared NearY As Single

    Public Sub New(ByVal X_ As Single, ByVal Y_ As Single, ByVal X_Int_ As Integer, ByVal Y_Int_ As Integer, ByVal IsInside As Boolean, _
    ByVal aZone As Zones, ByVal Options As TTAMdataCls_00.cls_Options, ByVal TTAMdata As TTAMAnalysis)
        X = X_ : Y = Y_
        X_Int = X_Int_ : Y_Int = Y_Int_
        ParentZone = aZone
        rndValue = TTAMdata.TTAM_rnd.NextDouble
    End Sub

    ''' <summary>
    ''' The bearing from this cell to aCell in degrees, clockwise from +Y: Atan2(dx, dy), so that
    ''' Sin gives the x step and Cos the y step.
    ''' </summary>
    Public Function chkAngle(ByVal aCell As ZoneCell) As Single
        Return Math.Atan2(aCell.X - X, aCell.Y - Y) * 180 / Math.PI
    End Function

    ''' <summary>
    ''' Gives each cell the existing cells among its 8 around it. Cells with fewer than 8, the
    ''' cells along the outline and blockages, go into FewNeighbourCells.
    ''' </summary>
    Public Shared Sub AddCellNeighbours(ByVal Cells(,) As ZoneCell, ByVal FewNeighbourCells As List(Of ZoneCell))
        For i = 0 To UBound(Cells, 1)
            For j = 0 To UBound(Cells, 2)
                If Cells(i, j) Is Nothing Then Continue For
                For di = -1 To 1
                    For dj = -1 To 1
                        If (di <> 0 Or dj <> 0) AndAlso i + di >= 0 AndAlso j + dj >= 0 AndAlso i + di <= UBound(Cells, 1) AndAlso j + dj <= UBound(Cells, 2) _
                        AndAlso Cells(i + di, j + dj) IsNot Nothing Then Cells(i, j).NeighbouringCells.Add(Cells(i + di, j + dj))
                    Next
                Next
                If Cells(i, j).NeighbouringCells.Count < 8 Then FewNeighbourCells.Add(Cells(i, j))
            Next
        Next
    End Sub

    ''' <summary>
    ''' Adds this cell's neighbours that NearCells does not hold yet.
    ''' </summary>
    Public Sub AddNearNeighbours(ByVal NearCells As List(Of ZoneCell))
        For Each aCell In NeighbouringCells
            If Not NearCells.Contains(aCell) Then NearCells.Add(aCell)
        Next
    End Sub

    ''' <summary>
    ''' Nearest to (NearX, NearY) first.
    ''' </summary>
    Public Shared Function SortNearest(ByVal A As ZoneCell, ByVal B As ZoneCell) As Integer
        Return (((A.X - NearX) ^ 2 + (A.Y - NearY) ^ 2) ^ 0.5).CompareTo(((B.X - NearX) ^ 2 + (B.Y - NearY) ^ 2) ^ 0.5)
    End Function
End Class
