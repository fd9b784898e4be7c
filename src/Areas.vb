Imports Microsoft.DirectX.Direct3D
''' <summary>
''' A named plan outline and its walls. Coordinates are relative to the zone that uses the area
''' (z_InitializeArea shifts them so the bounding box starts at 0,0, and z_InitializeBlockages cuts
''' blockages into them as keyholes). TriangulateVertices turns Coordinates into the floor mesh and
''' the Area; the picture fields place a plan image under the zone in the 3D view.
''' </summary>
<Serializable()> Public Class Areas
    ''' <summary>
    ''' A point of an outline or a wall. A value type, so copies are snapshots.
    ''' </summary>
    <Serializable()> Public Structure Coordinate
        Public X As Single
        Public Y As Single
        Public Sub New(ByVal NewX As Single, ByVal NewY As Single)
            X = NewX
            Y = NewY
        End Sub
    End Structure
    ''' <summary>
    ''' A polygon vertex or an intersection point. A class, so a function can return Nothing for no
    ''' point.
    ''' </summary>
    <Serializable()> Public Class VerticeData
        Public X As Single
        Public Y As Single
        Public Sub New()
        End Sub
        Public Sub New(ByVal NewX As Single, ByVal NewY As Single)
            X = NewX
            Y = NewY
        End Sub
    End Class
    <Serializable()> Public Structure WallAreaCell
        Public Cell As ZoneCell
    End Structure

    Public Name As String
    Public Coordinates As New List(Of Coordinate)
    ''' <summary>
    ''' The outline as read, before blockages are cut into Coordinates.
    ''' </summary>
    Public OriginalCoordinates As New List(Of Coordinate)
    ''' <summary>
    ''' Each wall is an open polyline. Nothing when the area has no walls.
    ''' </summary>
    Public WallCoordinates() As List(Of Coordinate)
    Public Origin As Coordinate
    ''' <summary>
    ''' The shift taken off the read coordinates to bring the bounding box to 0,0.
    ''' </summary>
    Public OffsetOrigin As Coordinate
    ''' <summary>
    ''' The plan image: its bottom-left corner sits at (OffsetX, OffsetY) and each pixel is Scale
    ''' metres.
    ''' </summary>
    Public PicturePath As String
    Public OffsetX As Single
    Public OffsetY As Single
    Public Scale As Single = 1
    ''' <summary>
    ''' The area of Coordinates, the sum of its triangles, set by TriangulateVertices.
    ''' </summary>
    Public Area As Single
    ''' <summary>
    ''' The triangles of the floor, three vertices each (z = 0), followed by a copy of them for the
    ''' top face. Indices runs 0, 1, 2 ... over them.
    ''' </summary>
    <NonSerialized()> Public VerticesNotserilised(-1) As Zones.CustomVertexPositionOnly
    <NonSerialized()> Public Indices(-1) As Short
    <NonSerialized()> Public ImageTexture As Texture
    <NonSerialized()> Public vertexImageBuffer As VertexBuffer

    ''' <summary>
    ''' Even-odd test. A point on an edge, within 1E-6, counts as inside. With keyhole blockages the
    ''' two passes along each cut cancel, so a point in a blockage is outside.
    ''' </summary>
    Public Shared Function IsPointInsidePolygon(ByVal Polygon As List(Of VerticeData), ByVal X As Single, ByVal Y As Single) As Boolean
        Dim Inside As Boolean = False
        Dim j As Integer = Polygon.Count - 1
        For i = 0 To Polygon.Count - 1
            Dim A As VerticeData = Polygon(j)
            Dim B As VerticeData = Polygon(i)
            j = i
            Dim Cross As Double = CDbl(B.X - A.X) * (Y - A.Y) - CDbl(B.Y - A.Y) * (X - A.X)
            Dim Length As Double = ((B.X - A.X) ^ 2 + (B.Y - A.Y) ^ 2) ^ 0.5
            If Math.Abs(Cross) <= 0.000001 * Length AndAlso X >= Math.Min(A.X, B.X) - 0.000001 AndAlso X <= Math.Max(A.X, B.X) + 0.000001 _
            AndAlso Y >= Math.Min(A.Y, B.Y) - 0.000001 AndAlso Y <= Math.Max(A.Y, B.Y) + 0.000001 Then Return True
            ' The edge crosses the horizontal line through the point to its right.
            If (A.Y > Y) <> (B.Y > Y) AndAlso X < A.X + CDbl(Y - A.Y) / (B.Y - A.Y) * (B.X - A.X) Then Inside = Not Inside
        Next
        Return Inside
    End Function

    ''' <summary>
    ''' Ear clipping of Coordinates. A vertex is an ear when it turns the same way as the outline
    ''' and no other vertex lies inside its triangle; vertices in line with their neighbours are
    ''' dropped. Area is the sum of the ears.
    ''' </summary>
    Public Sub TriangulateVertices()
        Dim Pts As New List(Of Coordinate)
        For Each C As Coordinate In Coordinates
            If Pts.Count = 0 OrElse Pts(Pts.Count - 1).X <> C.X OrElse Pts(Pts.Count - 1).Y <> C.Y Then Pts.Add(C)
        Next
        If Pts.Count > 1 AndAlso Pts(0).X = Pts(Pts.Count - 1).X AndAlso Pts(0).Y = Pts(Pts.Count - 1).Y Then Pts.RemoveAt(Pts.Count - 1)
        Dim Winding As Single = 0
        For i = 0 To Pts.Count - 1
            Winding += TriangleArea(0, 0, Pts(i).X, Pts(i).Y, Pts((i + 1) Mod Pts.Count).X, Pts((i + 1) Mod Pts.Count).Y)
        Next
        Dim Triangles As New List(Of Coordinate)
        Area = 0
        While Pts.Count >= 3
            Dim Clipped As Boolean = False
            For i = 0 To Pts.Count - 1
                Dim A As Coordinate = Pts((i + Pts.Count - 1) Mod Pts.Count)
                Dim B As Coordinate = Pts(i)
                Dim C As Coordinate = Pts((i + 1) Mod Pts.Count)
                Dim TA As Single = TriangleArea(A.X, A.Y, B.X, B.Y, C.X, C.Y)
                If Math.Abs(TA) < 0.000001 Then Pts.RemoveAt(i) : Clipped = True : Exit For
                If Math.Sign(TA) <> Math.Sign(Winding) Then Continue For
                Dim Ear As Boolean = True
                For Each P As Coordinate In Pts
                    If P.Equals(A) OrElse P.Equals(B) OrElse P.Equals(C) Then Continue For
                    If Math.Sign(TriangleArea(A.X, A.Y, B.X, B.Y, P.X, P.Y)) = Math.Sign(TA) AndAlso Math.Sign(TriangleArea(B.X, B.Y, C.X, C.Y, P.X, P.Y)) = Math.Sign(TA) _
                    AndAlso Math.Sign(TriangleArea(C.X, C.Y, A.X, A.Y, P.X, P.Y)) = Math.Sign(TA) Then Ear = False : Exit For
                Next
                If Ear Then
                    Triangles.Add(A) : Triangles.Add(B) : Triangles.Add(C)
                    Area += Math.Abs(TA)
                    Pts.RemoveAt(i) : Clipped = True : Exit For
                End If
            Next
            If Not Clipped Then Exit While
        End While
        ReDim VerticesNotserilised(Triangles.Count * 2 - 1)
        ReDim Indices(Triangles.Count * 2 - 1)
        For i = 0 To UBound(VerticesNotserilised)
            VerticesNotserilised(i).x = Triangles(i Mod Triangles.Count).X
            VerticesNotserilised(i).y = Triangles(i Mod Triangles.Count).Y
            Indices(i) = i
        Next
    End Sub

    ''' <summary>
    ''' Loads the plan image at PicturePath into ImageTexture and puts its quad, two triangles from
    ''' (OffsetX, OffsetY) to the image's size × Scale, into vertexImageBuffer. Without a picture file
    ''' both stay Nothing and the view draws no image.
    ''' </summary>
    Public Sub CreateImageVertexBuffer()
        ImageTexture = Nothing
        vertexImageBuffer = Nothing
        If PicturePath = "" OrElse Not IO.File.Exists(PicturePath) Then Exit Sub
        Dim Image As New Bitmap(PicturePath)
        Dim X2 As Single = OffsetX + Image.Width * Scale
        Dim Y2 As Single = OffsetY + Image.Height * Scale
        ' The image's top row (v = 0) lies at the larger y.
        Dim Quad() As CustomVertex.PositionTextured = {New CustomVertex.PositionTextured(OffsetX, OffsetY, 0, 0, 1), _
            New CustomVertex.PositionTextured(OffsetX, Y2, 0, 0, 0), New CustomVertex.PositionTextured(X2, Y2, 0, 1, 0), _
            New CustomVertex.PositionTextured(OffsetX, OffsetY, 0, 0, 1), New CustomVertex.PositionTextured(X2, Y2, 0, 1, 0), _
            New CustomVertex.PositionTextured(X2, OffsetY, 0, 1, 1)}
        vertexImageBuffer = New VertexBuffer(GetType(CustomVertex.PositionTextured), Quad.Length, Nothing, Usage.WriteOnly, CustomVertex.PositionTextured.Format, Pool.Managed)
        vertexImageBuffer.SetData(Quad, 0, LockFlags.None)
        ImageTexture = New Texture(Nothing, Image, Usage.None, Pool.Managed)
    End Sub
End Class
