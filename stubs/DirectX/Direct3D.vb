' A stand-in for Managed DirectX (namespace Microsoft.DirectX.Direct3D): no package serves it and
' it cannot run here. It draws nothing; the Device keeps a plain record of what each frame drew.
Namespace Microsoft.DirectX.Direct3D

    ''' <summary>
    ''' A device for a control that needs no display. BeginScene starts a frame's record:
    ''' DrawSubsetCount, DrawPrimitivesCount and TextDrawn count what was drawn since. When the
    ''' control is resized, DeviceResizing is raised and, unless cancelled, DeviceReset.
    ''' </summary>
    Public Class Device
        Public Material As Material
        Public Transform As New Transforms
        Public RenderState As New RenderStateManager
        Public TextureState As New TextureStateManagerCollection
        Public VertexFormat As VertexFormats
        Public Textures(7) As Texture
        Public StreamSource As VertexBuffer
        Public ClearColor As Color
        Public InScene As Boolean
        Public DrawSubsetCount As Integer
        Public DrawPrimitivesCount As Integer
        Public TextDrawn As New List(Of String)
        Public Event DeviceReset As EventHandler
        Public Event DeviceResizing As System.ComponentModel.CancelEventHandler

        ''' <summary>
        ''' Every argument but renderWindow is ignored and no display device is made, whereas the
        ''' real constructor creates a device from the adapter, type, flags and presentation
        ''' parameters and fails when it cannot.
        ''' </summary>
        Public Sub New(ByVal adapter As Integer, ByVal deviceType As DeviceType, ByVal renderWindow As System.Windows.Forms.Control, ByVal behaviorFlags As CreateFlags, ByVal ParamArray presentationParameters() As PresentParameters)
            AddHandler renderWindow.Resize, AddressOf RenderWindow_Resize
        End Sub

        Private Sub RenderWindow_Resize(ByVal sender As Object, ByVal e As EventArgs)
            Dim Resizing As New System.ComponentModel.CancelEventArgs
            RaiseEvent DeviceResizing(Me, Resizing)
            If Not Resizing.Cancel Then RaiseEvent DeviceReset(Me, EventArgs.Empty)
        End Sub

        ''' <summary>
        ''' Only the target colour is kept: the ZBuffer flag, depth and stencil values have no
        ''' effect here, where the real Clear fills those buffers.
        ''' </summary>
        Public Sub Clear(ByVal flags As ClearFlags, ByVal color As Color, ByVal zdepth As Single, ByVal stencil As Integer)
            If (flags And ClearFlags.Target) <> 0 Then ClearColor = color
        End Sub

        ''' <summary>Starts a frame and its record. A scene already begun is an invalid call.</summary>
        Public Sub BeginScene()
            If InScene Then Throw New DirectXException("BeginScene inside a scene.", &H8876086C, "D3DERR_INVALIDCALL")
            InScene = True
            DrawSubsetCount = 0
            DrawPrimitivesCount = 0
            TextDrawn.Clear()
        End Sub

        Public Sub EndScene()
            If Not InScene Then Throw New DirectXException("EndScene without BeginScene.", &H8876086C, "D3DERR_INVALIDCALL")
            InScene = False
        End Sub

        Public Sub Present()
        End Sub

        ''' <summary>
        ''' Only ColorVertex is recorded and any other state is dropped, whereas the real device
        ''' applies every state it is given.
        ''' </summary>
        Public Sub SetRenderState(ByVal state As RenderStates, ByVal value As Boolean)
            If state = RenderStates.ColorVertex Then RenderState.ColorVertex = value
        End Sub

        Public Sub SetTexture(ByVal stage As Integer, ByVal texture As Texture)
            Textures(stage) = texture
        End Sub

        ''' <summary>
        ''' The stream number and byte offset are ignored, so the last buffer set is kept whatever
        ''' stream it was meant for.
        ''' </summary>
        Public Sub SetStreamSource(ByVal streamNumber As Integer, ByVal streamData As VertexBuffer, ByVal offsetInBytes As Integer)
            StreamSource = streamData
        End Sub

        Public Sub DrawPrimitives(ByVal primitiveType As PrimitiveType, ByVal startVertex As Integer, ByVal primitiveCount As Integer)
            DrawPrimitivesCount += 1
        End Sub
    End Class

    Public Structure PresentParameters
        Public Windowed As Boolean
        Public SwapEffect As SwapEffect
        Public EnableAutoDepthStencil As Boolean
        Public AutoDepthStencilFormat As DepthFormat
    End Structure

    Public Class Transforms
        Public World As Matrix = Matrix.Identity
        Public View As Matrix = Matrix.Identity
        Public Projection As Matrix = Matrix.Identity
    End Class

    Public Class RenderStateManager
        Public ZBufferEnable As Boolean
        Public Ambient As Color
        Public CullMode As Cull = Cull.CounterClockwise
        Public FillMode As FillMode = FillMode.Solid
        Public AlphaBlendEnable As Boolean
        Public SourceBlend As Blend = Blend.One
        Public DestinationBlend As Blend = Blend.Zero
        Public Lighting As Boolean = True
        Public ColorVertex As Boolean = True
    End Class

    Public Class TextureStateManager
        Public AlphaArgument0 As TextureArgument
        Public AlphaArgument1 As TextureArgument
        Public AlphaArgument2 As TextureArgument
        Public AlphaOperation As TextureOperation
    End Class

    ''' <summary>One TextureStateManager for each of the device's eight texture stages.</summary>
    Public Class TextureStateManagerCollection
        Private Stages() As TextureStateManager = Enumerable.Range(0, 8).Select(Function(i) New TextureStateManager).ToArray()

        Default Public ReadOnly Property TextureState(ByVal index As Integer) As TextureStateManager
            Get
                Return Stages(index)
            End Get
        End Property
    End Class

    Public Structure Material
        Public Ambient As Color
        Public Diffuse As Color
    End Structure

    Public Structure ExtendedMaterial
        Public Material3D As Material
    End Structure

    Public Structure AttributeRange
        Public AttributeId As Integer
    End Structure

    ''' <summary>
    ''' A mesh of one or more subsets, made with a device. It holds no geometry; DrawSubset adds
    ''' one to its device's DrawSubsetCount.
    ''' </summary>
    Public Class Mesh
        Implements IDisposable
        Public Device As Device
        Public VertexBuffer As New VertexBuffer
        Public IndexBuffer As New IndexBuffer
        Private Subsets As Integer

        Private Sub New(ByVal device_ As Device, ByVal subsets_ As Integer)
            Device = device_
            Subsets = subsets_
        End Sub

        ''' <summary>
        ''' The face and vertex counts, options and format are ignored, so this mesh always has
        ''' exactly one subset.
        ''' </summary>
        Public Sub New(ByVal numFaces As Integer, ByVal numVertices As Integer, ByVal options As MeshFlags, ByVal vertexFormat As VertexFormats, ByVal device_ As Device)
            Me.New(device_, 1)
        End Sub

        Public Shared Function Box(ByVal device As Device, ByVal width As Single, ByVal height As Single, ByVal depth As Single) As Mesh
            Return New Mesh(device, 1)
        End Function

        Public Shared Function Cylinder(ByVal device As Device, ByVal radius1 As Single, ByVal radius2 As Single, ByVal length As Single, ByVal slices As Integer, ByVal stacks As Integer) As Mesh
            Return New Mesh(device, 1)
        End Function

        Public Shared Function TextFromFont(ByVal device As Device, ByVal font As System.Drawing.Font, ByVal text As String, ByVal deviation As Single, ByVal extrusion As Single) As Mesh
            Return New Mesh(device, 1)
        End Function

        ''' <summary>Reads no file: hands back a mesh of one subset, one white material and an empty adjacency.</summary>
        Public Shared Function FromFile(ByVal filename As String, ByVal options As MeshFlags, ByVal device As Device, ByRef adjacency As GraphicsStream, ByRef materials() As ExtendedMaterial) As Mesh
            adjacency = New GraphicsStream
            ReDim materials(0)
            materials(0).Material3D.Diffuse = Color.White
            Return New Mesh(device, 1)
        End Function

        Public Shared Function Clean(ByVal cleanType As CleanType, ByVal mesh As Mesh, ByVal adjacency As GraphicsStream, ByVal adjacencyOut As GraphicsStream) As Mesh
            Return New Mesh(mesh.Device, mesh.Subsets)
        End Function

        ''' <summary>
        ''' Does nothing, unlike the real call, which reorders the mesh's faces and vertices.
        ''' </summary>
        Public Sub OptimizeInPlace(ByVal flags As MeshFlags, ByVal adjacency As GraphicsStream)
        End Sub

        Public Function GetAttributeTable() As AttributeRange()
            Return Enumerable.Range(0, Subsets).Select(Function(i) New AttributeRange With {.AttributeId = i}).ToArray()
        End Function

        Public Sub DrawSubset(ByVal attributeID As Integer)
            Device.DrawSubsetCount += 1
        End Sub

        ''' <summary>
        ''' Releases nothing, whereas the real Dispose frees the mesh's device resources.
        ''' </summary>
        Public Sub Dispose() Implements IDisposable.Dispose
        End Sub
    End Class

    ''' <summary>Holds the vertices last set; SetData copies nothing to a display.</summary>
    Public Class VertexBuffer
        Public Data As Object

        Public Sub New()
        End Sub

        Public Sub New(ByVal typeVertexType As Type, ByVal numVerts As Integer, ByVal device As Device, ByVal usage As Usage, ByVal vertexFormat As VertexFormats, ByVal pool As Pool)
        End Sub

        ''' <summary>
        ''' Keeps a reference to the object and ignores the offset and flags, where the real call
        ''' copies the data into the locked buffer.
        ''' </summary>
        Public Sub SetData(ByVal data_ As Object, ByVal lockAtOffset As Integer, ByVal flags As LockFlags)
            Data = data_
        End Sub
    End Class

    ''' <summary>Holds the indices last set.</summary>
    Public Class IndexBuffer
        Public Data As Object

        Public Sub SetData(ByVal data_ As Object, ByVal lockAtOffset As Integer, ByVal flags As LockFlags)
            Data = data_
        End Sub
    End Class

    ''' <summary>A texture made from an image, which it keeps.</summary>
    Public Class Texture
        Public Image As Bitmap

        Public Sub New(ByVal device As Device, ByVal image_ As Bitmap, ByVal usage As Usage, ByVal pool As Pool)
            Image = image_
        End Sub
    End Class

    ''' <summary>
    ''' A font for 2D text on the device. DrawText adds the text to its device's TextDrawn.
    ''' </summary>
    Public Class Font
        Public Device As Device

        Public Sub New(ByVal device_ As Device, ByVal font As System.Drawing.Font)
            Device = device_
        End Sub

        Public Sub DrawText(ByVal sprite As Object, ByVal text As String, ByVal x As Integer, ByVal y As Integer, ByVal color As Color)
            Device.TextDrawn.Add(text)
        End Sub
    End Class

    Public Class CustomVertex
        Public Structure PositionOnly
            Public X As Single
            Public Y As Single
            Public Z As Single
        End Structure

        Public Structure PositionTextured
            Public Const Format As VertexFormats = VertexFormats.Position Or VertexFormats.Texture1
            Public X As Single
            Public Y As Single
            Public Z As Single
            Public Tu As Single
            Public Tv As Single

            Public Sub New(ByVal xvalue As Single, ByVal yvalue As Single, ByVal zvalue As Single, ByVal u As Single, ByVal v As Single)
                X = xvalue : Y = yvalue : Z = zvalue : Tu = u : Tv = v
            End Sub
        End Structure
    End Class

    Public Enum DeviceType
        Hardware = 1
    End Enum

    <Flags()> Public Enum CreateFlags
        SoftwareVertexProcessing = &H20
    End Enum

    Public Enum SwapEffect
        Discard = 1
    End Enum

    Public Enum DepthFormat
        D16 = 80
    End Enum

    <Flags()> Public Enum ClearFlags
        Target = 1
        ZBuffer = 2
    End Enum

    Public Enum Cull
        None = 1
        CounterClockwise = 3
    End Enum

    Public Enum FillMode
        WireFrame = 2
        Solid = 3
    End Enum

    Public Enum Blend
        Zero = 1
        One = 2
        SourceAlpha = 5
        InvSourceAlpha = 6
    End Enum

    Public Enum RenderStates
        ColorVertex = 141
    End Enum

    Public Enum PrimitiveType
        TriangleList = 4
    End Enum

    <Flags()> Public Enum VertexFormats
        Position = 2
        Texture1 = &H100
    End Enum

    <Flags()> Public Enum MeshFlags
        SystemMemory = &H110
        OptimizeCompact = &H1000000
        OptimizeAttributeSort = &H2000000
        OptimizeVertexCache = &H4000000
    End Enum

    Public Enum CleanType
        BackFacing = 1
    End Enum

    <Flags()> Public Enum LockFlags
        None = 0
    End Enum

    Public Enum TextureArgument
        Diffuse = 0
    End Enum

    Public Enum TextureOperation
        BlendDiffuseAlpha = 12
        BlendTextureAlpha = 13
    End Enum

    <Flags()> Public Enum Usage
        None = 0
        [WriteOnly] = 8
    End Enum

    Public Enum Pool
        [Default] = 0
        Managed = 1
    End Enum

End Namespace
