' Holds a grid of 16-pixel tiles and the code to build, draw, save and load it. CreateBrickShapes
' must run first: it fills BrickShapes, which is indexed by the block value stored in each GameMap
' cell, and it also loads the water, lamp and factory-arm animation frames. RenderMap derives the
' visible pixel window from the display object's eye point, swaps the current animation frames
' into BrickShapes, then draws the wallpaper and the visible tiles. SaveMap and LoadMap move the
' grid, heroes, creatures and boxes through one little-endian byte layout, and LoadMap also
' attaches a same-named wallpaper and music track.
Imports AgateLib
Public Class GameMapClass
    ''' <summary>
    ''' Settings for an optional background image that scrolls behind the tiles. LoadMap fills every
    ''' field when a matching .jpg exists, and RenderMap reads them to choose which part of the
    ''' image to show.
    ''' </summary>
    Public Class WallpaperClass
        Public WallpaperImg As AgateLib.DisplayLib.Surface
        ''' <summary>
        ''' LoadMap sets this to True only after WallpaperImg and both ratios are ready. RenderMap
        ''' draws the wallpaper only while it is True and otherwise draws tiles alone.
        ''' </summary>
        Public UseWallpaper As Boolean = False
        ''' <summary>
        ''' Scroll room: how many pixels the image is wider or taller than the display. LoadMap sets
        ''' these, and replaces them with the full image size when the matching ratio comes out as
        ''' zero.
        ''' </summary>
        Public WallpaperWidth As Integer = 0
        Public WallpaperHeight As Integer = 0
        ''' <summary>
        ''' Factors from map pixel position to wallpaper pixel offset, capped at 1, so the
        ''' background never moves faster than the tiles.
        ''' </summary>
        Public WallpaperXRatio As Double
        Public WallpaperYRatio As Double
    End Class
    '-------------------------------------------------------------------------------
    Public Wallpaper As New WallpaperClass
    '-------------------------------------------------------------------------------
    Public GameMap(,) As MapBlockType
    ''' <summary>
    ''' One image per block value, in the exact order of the block values, so inserting or removing
    ''' an entry shifts every later block's image. A Nothing entry means the tile loop skips that
    ''' block. RenderMap overwrites slots 3, 19, 30–33, 35–42 and 44–51 with animation frames on
    ''' every call.
    ''' </summary>
    Public BrickShapes As New List(Of AgateLib.DisplayLib.Surface)
    ''' <summary>
    ''' Sixteen water frames, indices 0 to 15. The render methods copy one of them into slot 3
    ''' according to elapsed time.
    ''' </summary>
    Public WaterMotion As New List(Of AgateLib.DisplayLib.Surface)
    ''' <summary>
    ''' Each FactoryArms list holds 32 copies of one image, each moved by one more pixel sideways
    ''' (H) or vertically (V). The lists ending in 2 hold the same frames in reverse order, so one
    ''' shared time index animates them in the opposite direction.
    ''' </summary>
    Public FactoryArmsH As New List(Of AgateLib.DisplayLib.Surface)
    Public FactoryArmsH2 As New List(Of AgateLib.DisplayLib.Surface)
    Public FactoryArmsV As New List(Of AgateLib.DisplayLib.Surface)
    Public FactoryArmsV2 As New List(Of AgateLib.DisplayLib.Surface)
    Public FactoryArmsHeadH As New List(Of AgateLib.DisplayLib.Surface)
    Public FactoryArmsHeadH2 As New List(Of AgateLib.DisplayLib.Surface)
    Public FactoryArmsHeadV As New List(Of AgateLib.DisplayLib.Surface)
    Public FactoryArmsHeadV2 As New List(Of AgateLib.DisplayLib.Surface)
    Public FactoryArmsBodyH As New List(Of AgateLib.DisplayLib.Surface)
    Public FactoryArmsBodyH2 As New List(Of AgateLib.DisplayLib.Surface)
    Public FactoryArmsBodyV As New List(Of AgateLib.DisplayLib.Surface)
    Public FactoryArmsBodyV2 As New List(Of AgateLib.DisplayLib.Surface)
    Public FactoryArmsWheelH As New List(Of AgateLib.DisplayLib.Surface)
    Public FactoryArmsWheelH2 As New List(Of AgateLib.DisplayLib.Surface)
    Public FactoryArmsWheelV As New List(Of AgateLib.DisplayLib.Surface)
    Public FactoryArmsWheelV2 As New List(Of AgateLib.DisplayLib.Surface)
    Public FactoryArmsRoboH As New List(Of AgateLib.DisplayLib.Surface)
    Public FactoryArmsRoboH2 As New List(Of AgateLib.DisplayLib.Surface)
    Public FactoryArmsRoboV As New List(Of AgateLib.DisplayLib.Surface)
    Public FactoryArmsRoboV2 As New List(Of AgateLib.DisplayLib.Surface)

    ''' <summary>
    ''' RenderWaterAndStreetLampInMap draws this surface directly; RenderMap also places it in slot
    ''' 19 when RenderAll is True.
    ''' </summary>
    Public StreetLamp As AgateLib.DisplayLib.Surface
    ''' <summary>
    ''' Must run before either render method, because both index these lists without checking them.
    ''' BrickShapes is cleared first so that its indices restart at 0, and each Add then fixes the
    ''' block value whose image it holds. Image paths are built from the application's startup
    ''' folder plus images.
    ''' </summary>
    Sub CreateBrickShapes()
        BrickShapes.Clear()
        ' Nothing entries keep later indices aligned for blocks that have no fixed image;
        ' RenderMap fills several of these slots every frame.
        BrickShapes.Add(Nothing) 'EmptyBlock
        BrickShapes.Add(New AgateLib.DisplayLib.Surface(Application.StartupPath & "\images\brickblock.bmp")) 'BrickBlock
        BrickShapes.Add(New AgateLib.DisplayLib.Surface(Application.StartupPath & "\images\grassblock.bmp")) 'GrassBlock
        BrickShapes.Add(Nothing) 'WaterBlock
        BrickShapes.Add(New AgateLib.DisplayLib.Surface(Application.StartupPath & "\images\rocksblock.bmp")) 'RocksBlock
        BrickShapes.Add(New AgateLib.DisplayLib.Surface(Application.StartupPath & "\images\Grass.png")) 'Grass
        BrickShapes.Add(Nothing) 'BreakableBlock
        BrickShapes.Add(New AgateLib.DisplayLib.Surface(Application.StartupPath & "\images\leaves.png")) 'leaves
        BrickShapes.Add(New AgateLib.DisplayLib.Surface(Application.StartupPath & "\images\treetrank.bmp")) 'trank
        BrickShapes.Add(New AgateLib.DisplayLib.Surface(Application.StartupPath & "\images\treebranches.png")) 'branches
        BrickShapes.Add(Nothing) 'Window
        BrickShapes.Add(New AgateLib.DisplayLib.Surface(Application.StartupPath & "\images\fulltree.png")) 'FullTreeImage
        BrickShapes.Add(New AgateLib.DisplayLib.Surface(Application.StartupPath & "\images\fulltree2.png")) 'FullTreeImage
        BrickShapes.Add(New AgateLib.DisplayLib.Surface(Application.StartupPath & "\images\brokenspaceship.png")) 'BrokenSpaceship

        BrickShapes.Add(New AgateLib.DisplayLib.Surface(Application.StartupPath & "\images\hut.png")) 'Hut
        BrickShapes.Add(New AgateLib.DisplayLib.Surface(Application.StartupPath & "\images\spaceship.png")) 'Spaceship
        BrickShapes.Add(New AgateLib.DisplayLib.Surface(Application.StartupPath & "\images\Window6x6.png")) 'WindowIII
        BrickShapes.Add(New AgateLib.DisplayLib.Surface(Application.StartupPath & "\images\graydoor.png")) 'DoorIII
        BrickShapes.Add(New AgateLib.DisplayLib.Surface(Application.StartupPath & "\images\Brick6x6.png")) 'BrickIII
        BrickShapes.Add(Nothing) 'OpenedDoorI
        BrickShapes.Add(New AgateLib.DisplayLib.Surface(Application.StartupPath & "\images\window6x6 transperent.png")) 'WindowI
        BrickShapes.Add(New AgateLib.DisplayLib.Surface(Application.StartupPath & "\images\graydoor-2.png")) 'gray door
        BrickShapes.Add(New AgateLib.DisplayLib.Surface(Application.StartupPath & "\images\Brick6x6-2.png")) 'gray brick
        BrickShapes.Add(New AgateLib.DisplayLib.Surface(Application.StartupPath & "\images\window6x6-2.png")) 'gray window
        BrickShapes.Add(New AgateLib.DisplayLib.Surface(Application.StartupPath & "\images\Brick6x6-3.png")) 'spaceshipgray brick

        BrickShapes.Add(New AgateLib.DisplayLib.Surface(Application.StartupPath & "\images\SmallBackgroundBrick-1.bmp")) 'SmallBackgroundBrick-1
        BrickShapes.Add(New AgateLib.DisplayLib.Surface(Application.StartupPath & "\images\SmallBackgroundBrick-2.bmp")) 'SmallBackgroundBrick-2
        BrickShapes.Add(New AgateLib.DisplayLib.Surface(Application.StartupPath & "\images\SmallBackgroundBrick-3.bmp")) 'SmallBackgroundBrick-3
        BrickShapes.Add(New AgateLib.DisplayLib.Surface(Application.StartupPath & "\images\breakable-brick.bmp")) 'BrickWallWithVines
        BrickShapes.Add(New AgateLib.DisplayLib.Surface(Application.StartupPath & "\images\wheel16x16.png")) 'Wheel16x16
        BrickShapes.Add(Nothing) 'FactoryBrick16x16
        BrickShapes.Add(Nothing) 'FactoryBrick4x4
        BrickShapes.Add(Nothing) 'FactoryBrickCorner16x16
        BrickShapes.Add(Nothing) 'FactoryBrickCorner4x4
        BrickShapes.Add(New AgateLib.DisplayLib.Surface(Application.StartupPath & "\images\FactoryBrick.bmp")) 'FactoryBrick
        BrickShapes.Add(Nothing) 'FactoryArm32x32H
        BrickShapes.Add(Nothing) 'FactoryArm32x32H2
        BrickShapes.Add(Nothing) 'FactoryArm32x32V
        BrickShapes.Add(Nothing) 'FactoryArm32x32V2
        BrickShapes.Add(Nothing) 'FactoryElbow32x32H
        BrickShapes.Add(Nothing) 'FactoryElbow32x32H2
        BrickShapes.Add(Nothing) 'FactoryElbow32x32V
        BrickShapes.Add(Nothing) 'FactoryElbow32x32V2
        BrickShapes.Add(New AgateLib.DisplayLib.Surface(Application.StartupPath & "\images\fusionmachine.png")) 'FusionMac
        BrickShapes.Add(Nothing) 'FactoryArm32x32 Head H
        BrickShapes.Add(Nothing) 'FactoryArm32x32 Head H2
        BrickShapes.Add(Nothing) 'FactoryArm32x32 Head V
        BrickShapes.Add(Nothing) 'FactoryArm32x32 Head V2
        BrickShapes.Add(Nothing) 'FactoryArm32x32 Body H
        BrickShapes.Add(Nothing) 'FactoryArm32x32 Body H2
        BrickShapes.Add(Nothing) 'FactoryArm32x32 Body V
        BrickShapes.Add(Nothing) 'FactoryArm32x32 Body V2
        BrickShapes.Add(New AgateLib.DisplayLib.Surface(Application.StartupPath & "\images\teleportgate.png")) 'Teleport_Gate
        ' Frames waterblock1 to waterblock16 go to indices 0 to 15, which covers the full 0–15
        ' index range produced by the render methods' clock arithmetic.
        For ImgCounter As Integer = 1 To 16
            WaterMotion.Add(New AgateLib.DisplayLib.Surface(Application.StartupPath & "\images\waterblock" & ImgCounter & ".bmp"))
            ' An Alpha of 0.75 draws each water frame partly transparent, so whatever was drawn
            ' beneath a water tile still shows through.
            WaterMotion(ImgCounter - 1).Alpha = 0.75
        Next
        ' The lamp keeps its own field because RenderMap reassigns slot 19 and clears it when
        ' RenderAll is False.
        StreetLamp = New AgateLib.DisplayLib.Surface(Application.StartupPath & "\images\streetlamp.png")
        ' Each image is loaded twice. Direction 0 gives frames shifted by 0, 1, …, 31 pixels, and
        ' direction 1 gives the same frames reversed, so the index RenderMap shares between the
        ' pair moves the two copies in opposite directions.
        FactoryArmsH = GenerateMultipleShiftedSurfacesH(Application.StartupPath & "\images\arm32x32.png", 32, 0)
        FactoryArmsH2 = GenerateMultipleShiftedSurfacesH(Application.StartupPath & "\images\arm32x32.png", 32, 1)
        FactoryArmsV = GenerateMultipleShiftedSurfacesV(Application.StartupPath & "\images\armv32x32.png", 32, 0)
        FactoryArmsV2 = GenerateMultipleShiftedSurfacesV(Application.StartupPath & "\images\armv32x32.png", 32, 1)

        FactoryArmsHeadH = GenerateMultipleShiftedSurfacesH(Application.StartupPath & "\images\arm32x32 - robohead.png", 32, 0)
        FactoryArmsHeadH2 = GenerateMultipleShiftedSurfacesH(Application.StartupPath & "\images\arm32x32 - robohead.png", 32, 1)
        FactoryArmsHeadV = GenerateMultipleShiftedSurfacesV(Application.StartupPath & "\images\armv32x32 - robohead.png", 32, 0)
        FactoryArmsHeadV2 = GenerateMultipleShiftedSurfacesV(Application.StartupPath & "\images\armv32x32 - robohead.png", 32, 1)

        FactoryArmsBodyH = GenerateMultipleShiftedSurfacesH(Application.StartupPath & "\images\arm32x32 - RoboBody.png", 32, 0)
        FactoryArmsBodyH2 = GenerateMultipleShiftedSurfacesH(Application.StartupPath & "\images\arm32x32 - RoboBody.png", 32, 1)
        FactoryArmsBodyV = GenerateMultipleShiftedSurfacesV(Application.StartupPath & "\images\armv32x32 - robobody.png", 32, 0)
        FactoryArmsBodyV2 = GenerateMultipleShiftedSurfacesV(Application.StartupPath & "\images\armv32x32 - robobody.png", 32, 1)

        FactoryArmsWheelH = GenerateMultipleShiftedSurfacesH(Application.StartupPath & "\images\arm32x32 - Robowheel.png", 32, 0)
        FactoryArmsWheelH2 = GenerateMultipleShiftedSurfacesH(Application.StartupPath & "\images\arm32x32 - Robowheel.png", 32, 1)
        FactoryArmsWheelV = GenerateMultipleShiftedSurfacesV(Application.StartupPath & "\images\armv32x32 - RoboWheel.png", 32, 0)
        FactoryArmsWheelV2 = GenerateMultipleShiftedSurfacesV(Application.StartupPath & "\images\armv32x32 - RoboWheel.png", 32, 1)


        FactoryArmsRoboH = GenerateMultipleShiftedSurfacesH(Application.StartupPath & "\images\arm32x32 - Robo.png", 32, 0)
        FactoryArmsRoboH2 = GenerateMultipleShiftedSurfacesH(Application.StartupPath & "\images\arm32x32 - Robo.png", 32, 1)
        FactoryArmsRoboV = GenerateMultipleShiftedSurfacesV(Application.StartupPath & "\images\armv32x32 - Robo.png", 32, 0)
        FactoryArmsRoboV2 = GenerateMultipleShiftedSurfacesV(Application.StartupPath & "\images\armv32x32 - Robo.png", 32, 1)
    End Sub
    ''' <summary>
    ''' Builds ShiftAmount frames from one image, where frame k has every pixel column moved k
    ''' pixels right with wrap-around. For example, at width 32, column 30 in frame 3 lands at
    ''' (30+3) Mod 32 = 1. Each new bitmap copies the source's size and PixelFormat before it is
    ''' encoded as PNG.
    ''' </summary>
    Function GenerateMultipleShiftedSurfacesH(ImageFileName As String, ShiftAmount As Integer, Direction As Integer) As List(Of AgateLib.DisplayLib.Surface)
        ' The image is decoded from an in-memory copy of the file's bytes, and the memory stream
        ' stays referenced while OriginalBitmap is in use.
        Dim MemStream As New System.IO.MemoryStream(System.IO.File.ReadAllBytes(ImageFileName))
        Dim OriginalBitmap As Bitmap = Image.FromStream(MemStream)
        Dim ReturnList As New List(Of AgateLib.DisplayLib.Surface)
        ' One frame is built per shift from 0 to ShiftAmount-1. When the image width equals
        ' ShiftAmount, the frames cover exactly one full cycle, so looping through them scrolls
        ' the pattern without a jump.
        For forCounter As Integer = 0 To ShiftAmount - 1
            Dim NewBitmap As New Bitmap(OriginalBitmap.Width, OriginalBitmap.Height, OriginalBitmap.PixelFormat)
            For xCounter As Integer = 0 To OriginalBitmap.Width - 1
                For yCounter As Integer = 0 To OriginalBitmap.Height - 1
                    ' Mod sends pixels pushed past the right edge back to the left, so each frame
                    ' contains every source pixel exactly once.
                    NewBitmap.SetPixel((xCounter + forCounter) Mod OriginalBitmap.Width, yCounter, OriginalBitmap.GetPixel(xCounter, yCounter))
                Next
            Next
            ' The frame reaches AgateLib as PNG bytes through a fresh stream over the encoded
            ' buffer; the GDI+ bitmap is disposed once it has been encoded.
            Dim NewMemStream As New System.IO.MemoryStream
            NewBitmap.Save(NewMemStream, System.Drawing.Imaging.ImageFormat.Png)
            NewBitmap.Dispose()
            Dim NewSurface As New AgateLib.DisplayLib.Surface(New IO.MemoryStream(NewMemStream.GetBuffer))
            ' Direction 0 appends, so index k holds shift k. Any other value inserts at the front,
            ' so with 32 frames index 0 holds shift 31 and index 31 holds shift 0.
            If Direction = 0 Then
                ReturnList.Add(NewSurface)
            Else
                ReturnList.Insert(0, NewSurface)
            End If
        Next
        OriginalBitmap.Dispose()
        Return ReturnList
    End Function
    ''' <summary>
    ''' Vertical twin of GenerateMultipleShiftedSurfacesH: frame k moves each pixel row k pixels
    ''' down with wrap-around, and Direction has the same meaning. For example, at height 32, row 31
    ''' in frame 1 ends up at row 0.
    ''' </summary>
    Function GenerateMultipleShiftedSurfacesV(ImageFileName As String, ShiftAmount As Integer, Direction As Integer) As List(Of AgateLib.DisplayLib.Surface)
        Dim MemStream As New System.IO.MemoryStream(System.IO.File.ReadAllBytes(ImageFileName))
        Dim OriginalBitmap As Bitmap = Image.FromStream(MemStream)
        Dim ReturnList As New List(Of AgateLib.DisplayLib.Surface)
        For forCounter As Integer = 0 To ShiftAmount - 1
            Dim NewBitmap As New Bitmap(OriginalBitmap.Width, OriginalBitmap.Height, OriginalBitmap.PixelFormat)
            For xCounter As Integer = 0 To OriginalBitmap.Width - 1
                For yCounter As Integer = 0 To OriginalBitmap.Height - 1
                    NewBitmap.SetPixel(xCounter, (yCounter + forCounter) Mod OriginalBitmap.Height, OriginalBitmap.GetPixel(xCounter, yCounter))
                Next
            Next
            Dim NewMemStream As New System.IO.MemoryStream
            NewBitmap.Save(NewMemStream, System.Drawing.Imaging.ImageFormat.Png)
            NewBitmap.Dispose()
            Dim NewSurface As New AgateLib.DisplayLib.Surface(New IO.MemoryStream(NewMemStream.GetBuffer))
            If Direction = 0 Then
                ReturnList.Add(NewSurface)
            Else
                ReturnList.Insert(0, NewSurface)
            End If
        Next
        OriginalBitmap.Dispose()
        Return ReturnList
    End Function

    ''' <summary>
    ''' The current map's track, set by LoadMap. It is Nothing when no .mp3 sits beside the map
    ''' file, which makes PlayMapMusic do nothing.
    ''' </summary>
    Public MapMusic As Microsoft.DirectX.AudioVideoPlayback.Audio
    ''' <summary>
    ''' The playback position seen on the previous PlayMapMusic call. LoadMap resets it to -1 so the
    ''' first comparison after loading never matches.
    ''' </summary>
    Public MapMusicPosition As Double = -1
    ''' <summary>
    ''' Meant to be called repeatedly. It loops the track by treating a position that has not
    ''' changed since the last call as stopped playback: two calls that both read 183.2 rewind to 0
    ''' and play again, while readings of 10.0 and then 10.5 just store 10.5. Any stretch where the
    ''' position stays the same across two calls triggers the same restart.
    ''' </summary>
    Sub PlayMapMusic()
        If Not MapMusic Is Nothing Then
            If MapMusic.CurrentPosition = MapMusicPosition Then
                MapMusic.SeekCurrentPosition(0, Microsoft.DirectX.AudioVideoPlayback.SeekPositionFlags.AbsolutePositioning)
                MapMusic.Play()
            End If
            MapMusicPosition = MapMusic.CurrentPosition
        End If
    End Sub
    ''' <summary>
    ''' Pixel bounds of the visible map window, plus the offsets that centre a map smaller than the
    ''' display. Both render methods recompute them before drawing, so they describe the most recent
    ''' render call.
    ''' </summary>
    Public ViewX1 As Integer
    Public ViewX2 As Integer
    Public ViewY1 As Integer
    Public ViewY2 As Integer
    Public ViewXShift As Integer
    Public ViewYShift As Integer
    ''' <summary>
    ''' Map size in pixels (tiles × 16) and in tiles, refreshed whenever GameMap is replaced. For
    ''' example, 100 columns give 1600 and 100.
    ''' </summary>
    Public GameMapActualWidth As Long
    Public GameMapActualHeight As Long
    Public GameMapWidthDiv16 As Long
    Public GameMapHeightDiv16 As Long
    ''' <summary>
    ''' Starts from CreateEmptyMap and then edits the same grid in phases: rock build-up, a grass
    ''' cap, water ponds with two spreading sweeps, and trees. The pond start range requires
    ''' MapWidth - 11 to be at least 10. The tree loop only exits once a tree is placed, so when
    ''' MaxAppleTrees is above zero some position must pass its ground test.
    ''' </summary>
    Sub CreateRandomMap(MapWidth As Integer, MapHeight As Integer, MaxRockLayers As Integer, MaxAppleTrees As Integer, MaxWaterPonds As Integer)
        '2 stone layers
        '3 cover the rock layers with grass
        '4 put water ponds and let the water fill the holes beside them
        '6 put some apple trees
        CreateEmptyMap(MapWidth, MapHeight)
        '2
        For RockLayerCounter As Integer = 0 To MaxRockLayers - 1
            ' Each pass makes this column's bottom cell rock and then, on 90 of 100 draws, raises
            ' the column top by one cell if both neighbours already reach that row. In the first
            ' pass the right neighbour's bottom cell is not rock yet, so nothing grows. A column
            ' therefore ends at most MaxRockLayers cells tall, and heights form stepped ramps.
            For CounterX As Integer = 1 To MapWidth - 2
                GameMap(CounterX, MapHeight - 1) = MapBlockType.RocksBlock
                If GeneralOperations.GameRandomNumberObject.Next(0, 100) < 90 Then
                    For CounterY As Integer = MapHeight - 1 To 1 Step -1
                        ' Scanning upward from the bottom, the first rock cell with a non-rock
                        ' cell above it is the column top. Exit For limits each column to at most
                        ' one new cell per pass.
                        If GameMap(CounterX, CounterY - 1) <> MapBlockType.RocksBlock And GameMap(CounterX, CounterY) = MapBlockType.RocksBlock Then
                            If GameMap(CounterX - 1, CounterY) = MapBlockType.RocksBlock And GameMap(CounterX + 1, CounterY) = MapBlockType.RocksBlock Then
                                GameMap(CounterX, CounterY - 1) = MapBlockType.RocksBlock
                            End If
                            Exit For
                        End If
                    Next
                End If
            Next
        Next
        '3
        For CounterX As Integer = 0 To MapWidth - 1
            ' The cell just above each column's topmost rock becomes Grass. Columns with no rock,
            ' such as the two outermost, keep their cells unchanged.
            For CounterY As Integer = MapHeight - 1 To 1 Step -1
                If GameMap(CounterX, CounterY - 1) <> MapBlockType.RocksBlock And GameMap(CounterX, CounterY) = MapBlockType.RocksBlock Then
                    GameMap(CounterX, CounterY - 1) = MapBlockType.Grass
                    Exit For
                End If
            Next
        Next
        '4
        For WaterCounter As Integer = 0 To MaxWaterPonds - 1
            Dim WaterWidth As Integer
            Dim WaterStartX As Integer
            ' Pond width comes from Next(3, 10). The start column comes from Next(10, MapWidth -
            ' 11), which keeps ponds away from the border columns.
            WaterWidth = GeneralOperations.GameRandomNumberObject.Next(3, 10)
            WaterStartX = GeneralOperations.GameRandomNumberObject.Next(10, MapWidth - 1 - 10)
            Dim NiceHole As Boolean
            Dim HoleY As Integer
            ' Digs downward through the pond span. Every row visited is cleared to Empty, and the
            ' dig stops at the first row where the whole span was rock before clearing. HoleY ends
            ' at that row, which is also cleared, or at the bottom row if no row qualifies.
            For CounterY = 0 To MapHeight - 1
                NiceHole = True
                HoleY = CounterY
                For CounterX As Integer = 0 To WaterWidth - 1
                    If GameMap(WaterStartX + CounterX, CounterY) <> MapBlockType.RocksBlock Then
                        NiceHole = False
                    End If
                    GameMap(WaterStartX + CounterX, CounterY) = MapBlockType.EmptyBlock
                Next
                If NiceHole = True Then
                    Exit For
                End If
            Next
            ' Fills the dug row, and then narrower rows beneath it, with water, overwriting
            ' whatever is there. Each step moves the start right by a random SubAmount and then
            ' draws a new width from Next(0, remaining width). For example, width 6 at x=20 with
            ' SubAmount 2 becomes x=22 with width 4, and a draw of 3 fills x 22–24 on the next
            ' row.
            Do
                ' Checked before filling, so the bottom row is never turned into water.
                If HoleY = MapHeight - 1 Then Exit Do
                For CounterX As Integer = 0 To WaterWidth - 1
                    GameMap(WaterStartX + CounterX, HoleY) = MapBlockType.WaterBlock
                Next
                HoleY += 1
                Dim SubAmount As Integer
                SubAmount = GeneralOperations.GameRandomNumberObject.Next(0, WaterWidth)
                WaterStartX += SubAmount
                WaterWidth -= SubAmount
                WaterWidth = GeneralOperations.GameRandomNumberObject.Next(0, WaterWidth)
                ' A width below 2 ends this pond; the tapering usually ends the loop within a few
                ' rows.
                If WaterWidth < 2 Then Exit Do
            Loop
        Next
        ' Here DoneFilling means that something changed during the sweep. Each loop repeats until
        ' a full sweep changes nothing.
        Dim DoneFilling As Boolean
        Dim FallY As Integer
        Do
            DoneFilling = False
            ' Leftward spread over columns 3 to MapWidth-4. FallY is the column's lowest water
            ' cell, searched no higher than row 3. When the column to the left is rock at both
            ' FallY and FallY-1, the left column's cells from FallY-1 up to row 0 are replaced by
            ' this column's water/empty pattern, and the sweep restarts from the left edge. These
            ' ranges keep CounterX-1 and FallY-1 inside the grid.
            For CounterX As Integer = 3 To MapWidth - 4
                FallY = -1
                For CounterY = MapHeight - 1 To 3 Step -1
                    If GameMap(CounterX, CounterY) = MapBlockType.WaterBlock Then
                        FallY = CounterY
                        Exit For
                    End If
                Next
                If Not FallY = -1 Then
                    If GameMap(CounterX - 1, FallY) = MapBlockType.RocksBlock And GameMap(CounterX - 1, FallY - 1) = MapBlockType.RocksBlock Then
                        DoneFilling = True
                        For CounterY = FallY - 1 To 0 Step -1
                            If GameMap(CounterX, CounterY) = MapBlockType.WaterBlock Then
                                GameMap(CounterX - 1, CounterY) = MapBlockType.WaterBlock
                            Else
                                GameMap(CounterX - 1, CounterY) = MapBlockType.EmptyBlock
                            End If
                        Next
                        Exit For
                    End If
                End If
            Next
        Loop Until DoneFilling = False
        Do
            DoneFilling = False
            ' Mirror of the leftward sweep. It scans from right to left and copies a column's
            ' water/empty pattern into a rock column on its right, restarting after each change.
            For CounterX As Integer = MapWidth - 4 To 3 Step -1
                FallY = -1
                For CounterY = MapHeight - 1 To 3 Step -1
                    If GameMap(CounterX, CounterY) = MapBlockType.WaterBlock Then
                        FallY = CounterY
                        Exit For
                    End If
                Next
                If Not FallY = -1 Then
                    If GameMap(CounterX + 1, FallY) = MapBlockType.RocksBlock And GameMap(CounterX + 1, FallY - 1) = MapBlockType.RocksBlock Then
                        DoneFilling = True
                        For CounterY = FallY - 1 To 0 Step -1
                            If GameMap(CounterX, CounterY) = MapBlockType.WaterBlock Then
                                GameMap(CounterX + 1, CounterY) = MapBlockType.WaterBlock
                            Else
                                GameMap(CounterX + 1, CounterY) = MapBlockType.EmptyBlock
                            End If
                        Next
                        Exit For
                    End If
                End If
            Next
        Loop Until DoneFilling = False
        '6
        For AppleTreeCounter As Integer = 0 To MaxAppleTrees - 1
            Dim TreeX As Integer
            Dim TreeType As Integer
            ' Picks a random anchor column below MapWidth-20 and one of two tree images, then
            ' places the tree at the first row from the top whose ground test passes. A column
            ' that never passes is retried with new draws, so with no rock at all (MaxRockLayers
            ' 0) this loop never ends.
            Do
                TreeX = GeneralOperations.GameRandomNumberObject.Next(0, MapWidth - 20)
                ' An even/odd draw on 0–99 gives TreeType 0 or 1 with equal chance.
                TreeType = GeneralOperations.GameRandomNumberObject.Next(0, 100) Mod 2
                If TreeType = 0 Then
                    ' FullTree is anchored 10 rows above rock at both TreeX+3 and TreeX+4. Rows
                    ' stop at MapHeight-11 so that CounterY+10 stays inside the grid.
                    For CounterY As Integer = 0 To MapHeight - 11
                        If GameMap(TreeX + 3, CounterY + 10) = MapBlockType.RocksBlock And GameMap(TreeX + 4, CounterY + 10) = MapBlockType.RocksBlock Then
                            GameMap(TreeX, CounterY) = MapBlockType.FullTree
                            Exit Do
                        End If
                    Next
                Else
                    ' FullTree2 uses the same test further out, with rock at TreeX+16 and TreeX+17
                    ' nineteen rows below the anchor. The anchor range keeps TreeX+17 inside the
                    ' grid.
                    For CounterY As Integer = 0 To MapHeight - 20
                        If GameMap(TreeX + 16, CounterY + 19) = MapBlockType.RocksBlock And GameMap(TreeX + 17, CounterY + 19) = MapBlockType.RocksBlock Then
                            GameMap(TreeX, CounterY) = MapBlockType.FullTree2
                            Exit Do
                        End If
                    Next
                End If
            Loop
        Next
    End Sub
    ''' <summary>
    ''' Draws one frame of the map around the display object's eye point. It swaps the time-based
    ''' animation frames into BrickShapes, computes the pixel window and centring offsets, then
    ''' draws the wallpaper if one is set and every visible tile whose image is not Nothing. With
    ''' RenderAll False, the water and lamp slots are emptied so the tile loop skips those blocks.
    ''' </summary>
    Sub RenderMap(RenderAll As Boolean)
        ' Turns the clock into a water frame: TickCount is masked to a non-negative value, reduced
        ' to 0–999 ms and scaled to 0–15. The Double index is rounded when converted, so 500 ms
        ' gives 7.5 → 8 and 990 ms gives 14.85 → 15, which makes all 16 frames reachable within
        ' each second.
        Dim WaterMotionPosition As Double = ((System.Environment.TickCount And Integer.MaxValue) Mod 1000) / 1000 * 15
        BrickShapes(3) = WaterMotion(WaterMotionPosition)
        BrickShapes(19) = StreetLamp
        ' Emptied slots stay Nothing in BrickShapes until a later render call assigns them again.
        If RenderAll = False Then
            BrickShapes(3) = Nothing
            BrickShapes(19) = Nothing
        End If
        ' Wheel rotation completes one full turn every 250 ms. For example, 125 ms into the cycle
        ' gives 180 degrees, which becomes π radians. Slot 29 is one shared Surface, so every
        ' wheel tile shows the same angle.
        WaterMotionPosition = (System.Environment.TickCount Mod 250) / 250 * 360
        BrickShapes(29).RotationAngle = (WaterMotionPosition) / 180 * Math.PI
        ' Arm frame index: 0–499 ms is scaled to 0–31, so 250 ms gives 15.5 → 16. The 32-frame
        ' lists cover every rounded index, and each arm image scrolls once every half second.
        WaterMotionPosition = ((System.Environment.TickCount And Integer.MaxValue) Mod 500) / 500 * 31
        BrickShapes(30) = FactoryArmsH(WaterMotionPosition)
        BrickShapes(31) = FactoryArmsH2(WaterMotionPosition)

        BrickShapes(32) = FactoryArmsV(WaterMotionPosition)
        BrickShapes(33) = FactoryArmsV2(WaterMotionPosition)

        ' Head, body, wheel and robot frames fill slots 35–42 from the forward lists and slots
        ' 44–51 from the reversed lists. All use the same index, so the pieces stay in step.
        BrickShapes(35) = FactoryArmsHeadH(WaterMotionPosition)
        BrickShapes(44) = FactoryArmsHeadH2(WaterMotionPosition)
        BrickShapes(36) = FactoryArmsHeadV(WaterMotionPosition)
        BrickShapes(45) = FactoryArmsHeadV2(WaterMotionPosition)

        BrickShapes(37) = FactoryArmsBodyH(WaterMotionPosition)
        BrickShapes(46) = FactoryArmsBodyH2(WaterMotionPosition)
        BrickShapes(38) = FactoryArmsBodyV(WaterMotionPosition)
        BrickShapes(47) = FactoryArmsBodyV2(WaterMotionPosition)

        BrickShapes(39) = FactoryArmsWheelH(WaterMotionPosition)
        BrickShapes(48) = FactoryArmsWheelH2(WaterMotionPosition)
        BrickShapes(40) = FactoryArmsWheelV(WaterMotionPosition)
        BrickShapes(49) = FactoryArmsWheelV2(WaterMotionPosition)

        BrickShapes(41) = FactoryArmsRoboH(WaterMotionPosition)
        BrickShapes(50) = FactoryArmsRoboH2(WaterMotionPosition)
        BrickShapes(42) = FactoryArmsRoboV(WaterMotionPosition)
        BrickShapes(51) = FactoryArmsRoboV2(WaterMotionPosition)

        ' The window reaches one tile (16 px) beyond half the display on each side of the eye
        ' point, so tiles that are only partly visible at the edges are still included.
        ViewX1 = GeneralOperations.GameDisplayObject.EyeX - GeneralOperations.GameDisplayObject.MidDisplayX - 16
        ViewX2 = GeneralOperations.GameDisplayObject.EyeX + GeneralOperations.GameDisplayObject.MidDisplayX + 16
        ' Three cases. A window inside the map is kept as is. A window past the left edge is
        ' pinned to x=0 and spans one display width. A window past the right edge is pinned to end
        ' at the map width.
        If ViewX1 >= 0 And ViewX2 <= GameMapActualWidth Then
            ViewXShift = 0
        ElseIf ViewX1 < 0 Then
            ViewX1 = 0
            ViewX2 = GeneralOperations.GameDisplayObject.MyDisplayWidth
            If ViewX2 > GameMapActualWidth Then
                ViewX2 = GameMapActualWidth
                ' A map narrower than the display is shown whole and centred; for example, display
                ' 800 and map 640 give (800-640)/2 = 80.
                ViewXShift = (GeneralOperations.GameDisplayObject.MyDisplayWidth - GameMapActualWidth) / 2
            Else
                ViewXShift = 0
            End If
        ElseIf ViewX2 > GameMapActualWidth Then
            ViewX2 = GameMapActualWidth
            ' Backs the window off from the right edge by one display width. If that goes below 0,
            ' the map is narrower than the display and gets centred as well.
            ViewX1 = GameMapActualWidth - GeneralOperations.GameDisplayObject.MyDisplayWidth
            If ViewX1 < 0 Then
                ViewX1 = 0
                ViewXShift = (GeneralOperations.GameDisplayObject.MyDisplayWidth - GameMapActualWidth) / 2
            Else
                ViewXShift = 0
            End If
        End If
        ' The same clamping applied vertically with EyeY, MidDisplayY and the display height,
        ' giving ViewY1, ViewY2 and ViewYShift.
        ViewY1 = GeneralOperations.GameDisplayObject.EyeY - GeneralOperations.GameDisplayObject.MidDisplayY - 16
        ViewY2 = GeneralOperations.GameDisplayObject.EyeY + GeneralOperations.GameDisplayObject.MidDisplayY + 16
        If ViewY1 >= 0 And ViewY2 <= GameMapActualHeight Then
            ViewYShift = 0
        ElseIf ViewY1 < 0 Then
            ViewY1 = 0
            ViewY2 = GeneralOperations.GameDisplayObject.MyDisplayHeight
            If ViewY2 > GameMapActualHeight Then
                ViewY2 = GameMapActualHeight
                ViewYShift = (GeneralOperations.GameDisplayObject.MyDisplayHeight - GameMapActualHeight) / 2
            Else
                ViewYShift = 0
            End If
        ElseIf ViewY2 > GameMapActualHeight Then
            ViewY2 = GameMapActualHeight
            ViewY1 = GameMapActualHeight - GeneralOperations.GameDisplayObject.MyDisplayHeight
            If ViewY1 < 0 Then
                ViewY1 = 0
                ViewYShift = (GeneralOperations.GameDisplayObject.MyDisplayHeight - GameMapActualHeight) / 2
            Else
                ViewYShift = 0
            End If
        End If
        ' Converts the pixel window to tile indices, while XShift and YShift hold the offset
        ' within a tile. Together in the draw calls, tile CounterX lands at screen x = CounterX*16
        ' - ViewX1 + ViewXShift. For example, ViewX1 = 100 gives OldX1 = 6 and XShift = 12, so
        ' tile 6 is drawn at 12 - 16 = -4, just past the left edge.
        Dim OldX1 As Integer = ViewX1 \ 16
        Dim OldX2 As Integer = (ViewX2 \ 16) - 1
        Dim OldY1 As Integer = ViewY1 \ 16
        Dim OldY2 As Integer = (ViewY2 \ 16) - 1
        Dim XShift As Integer = 16 - (ViewX1 Mod 16)
        Dim YShift As Integer = 16 - (ViewY1 Mod 16)
        ' Only the last index is clamped to the grid; negative indices from the lead-in below are
        ' filtered inside the loops.
        If OldX2 >= GameMap.GetLength(0) Then OldX2 = GameMap.GetLength(0) - 1
        If OldY2 >= GameMap.GetLength(1) Then OldY2 = GameMap.GetLength(1) - 1
        If Wallpaper.UseWallpaper = True Then
            ' The wallpaper offset is the window's top-left scaled by the ratios; for example,
            ' ViewX1 = 800 with ratio 0.25 reads the image from x = 200.
            Dim WpX1 As Integer = ViewX1 * Wallpaper.WallpaperXRatio
            Dim WpY1 As Integer = ViewY1 * Wallpaper.WallpaperYRatio
            Dim MyRect As New AgateLib.Geometry.Rectangle(WpX1, WpY1, GeneralOperations.GameDisplayObject.MyDisplayWidth, GeneralOperations.GameDisplayObject.MyDisplayHeight)
            ' The wallpaper region, one display in size, is drawn at the screen origin before any
            ' tile, so the tiles cover it.
            Wallpaper.WallpaperImg.Draw(0, 0, MyRect, 0, 0)
            With BrickShapes
                ' Iteration starts 8 columns and 10 rows before the first visible tile. This way
                ' images larger than a tile, drawn from their top-left cell, still appear when
                ' that cell has scrolled off the left or top.
                For CounterX As Integer = OldX1 - 8 To OldX2
                    For CounterY As Integer = OldY1 - 10 To OldY2
                        Try
                            ' AndAlso short-circuits, so GameMap is never indexed with a negative
                            ' column or row, and tiles whose image is Nothing are skipped.
                            If CounterX >= 0 AndAlso CounterY >= 0 AndAlso Not .Item(GameMap(CounterX, CounterY)) Is Nothing Then
                                .Item(GameMap(CounterX, CounterY)).Draw(XShift + ViewXShift + ((CounterX - OldX1) * 16) - 16, YShift + ViewYShift + ((CounterY - OldY1) * 16) - 16)
                            End If
                        Catch ex As Exception
                            ' A drawing error shows a message box, and the loop then carries on
                            ' with the next tile.
                            MsgBox(ex.Message)
                        End Try
                    Next
                Next
            End With
        Else
            With BrickShapes
                For CounterX As Integer = OldX1 - 8 To OldX2
                    For CounterY As Integer = OldY1 - 10 To OldY2
                        Dim OKToDraw As Integer
                        ' The same bounds and Nothing test as the wallpaper branch, with the same
                        ' screen position but no exception handler.
                        If CounterX >= 0 AndAlso CounterY >= 0 AndAlso Not .Item(GameMap(CounterX, CounterY)) Is Nothing Then
                            OKToDraw = 1
                        Else
                            OKToDraw = 0
                        End If
                        If OKToDraw = 1 Then
                            .Item(GameMap(CounterX, CounterY)).Draw(XShift + ViewXShift + ((CounterX - OldX1) * 16) - 16, YShift + ViewYShift + ((CounterY - OldY1) * 16) - 16)
                        End If
                    Next
                Next
            End With
        End If
    End Sub
    ''' <summary>
    ''' A second drawing pass that paints only water tiles, using the current water frame placed in
    ''' slot 3, and street lamp tiles. It uses the same window and offset calculation as RenderMap.
    ''' Called after RenderMap(False), it draws these blocks over anything the caller drew in
    ''' between.
    ''' </summary>
    Sub RenderWaterAndStreetLampInMap()
        Dim WaterMotionPosition As Double = ((System.Environment.TickCount And Integer.MaxValue) Mod 1000) / 1000 * 15
        ' Slot 3 is set here even when RenderMap emptied it, so the water branch below always
        ' finds a frame.
        BrickShapes(3) = WaterMotion(WaterMotionPosition)
        ViewX1 = GeneralOperations.GameDisplayObject.EyeX - GeneralOperations.GameDisplayObject.MidDisplayX - 16
        ViewX2 = GeneralOperations.GameDisplayObject.EyeX + GeneralOperations.GameDisplayObject.MidDisplayX + 16
        ' Same horizontal and vertical clamping and centring as RenderMap; see the worked numbers
        ' there.
        If ViewX1 >= 0 And ViewX2 <= GeneralOperations.GameMapObject.GameMapActualWidth Then
            ViewXShift = 0
        ElseIf ViewX1 < 0 Then
            ViewX1 = 0
            ViewX2 = GeneralOperations.GameDisplayObject.MyDisplayWidth
            If ViewX2 > GameMapActualWidth Then
                ViewX2 = GameMapActualWidth
                ViewXShift = (GeneralOperations.GameDisplayObject.MyDisplayWidth - GameMapActualWidth) / 2
            Else
                ViewXShift = 0
            End If
        ElseIf ViewX2 > GameMapActualWidth Then
            ViewX2 = GameMapActualWidth
            ViewX1 = GameMapActualWidth - GeneralOperations.GameDisplayObject.MyDisplayWidth
            If ViewX1 < 0 Then
                ViewX1 = 0
                ViewXShift = (GeneralOperations.GameDisplayObject.MyDisplayWidth - GameMapActualWidth) / 2
            Else
                ViewXShift = 0
            End If
        End If
        ViewY1 = GeneralOperations.GameDisplayObject.EyeY - GeneralOperations.GameDisplayObject.MidDisplayY - 16
        ViewY2 = GeneralOperations.GameDisplayObject.EyeY + GeneralOperations.GameDisplayObject.MidDisplayY + 16
        If ViewY1 >= 0 And ViewY2 <= GameMapActualHeight Then
            ViewYShift = 0
        ElseIf ViewY1 < 0 Then
            ViewY1 = 0
            ViewY2 = GeneralOperations.GameDisplayObject.MyDisplayHeight
            If ViewY2 > GameMapActualHeight Then
                ViewY2 = GameMapActualHeight
                ViewYShift = (GeneralOperations.GameDisplayObject.MyDisplayHeight - GameMapActualHeight) / 2
            Else
                ViewYShift = 0
            End If
        ElseIf ViewY2 > GameMapActualHeight Then
            ViewY2 = GameMapActualHeight
            ViewY1 = GameMapActualHeight - GeneralOperations.GameDisplayObject.MyDisplayHeight
            If ViewY1 < 0 Then
                ViewY1 = 0
                ViewYShift = (GeneralOperations.GameDisplayObject.MyDisplayHeight - GeneralOperations.GameMapObject.GameMapActualHeight) / 2
            Else
                ViewYShift = 0
            End If
        End If
        ' Same tile conversion and grid clamp as RenderMap, so water and lamps line up exactly
        ' with the tiles drawn earlier.
        Dim OldX1 As Integer = ViewX1 \ 16
        Dim OldX2 As Integer = (ViewX2 \ 16) - 1
        Dim OldY1 As Integer = ViewY1 \ 16
        Dim OldY2 As Integer = (ViewY2 \ 16) - 1
        Dim XShift As Integer = 16 - (ViewX1 Mod 16)
        Dim YShift As Integer = 16 - (ViewY1 Mod 16)
        If OldX2 >= GameMap.GetLength(0) Then OldX2 = GameMap.GetLength(0) - 1
        If OldY2 >= GameMap.GetLength(1) Then OldY2 = GameMap.GetLength(1) - 1
        With BrickShapes
            ' The same 8-column and 10-row lead-in as RenderMap, so a lamp anchored above or to
            ' the left of the view still appears.
            For CounterX As Integer = OldX1 - 8 To OldX2
                For CounterY As Integer = OldY1 - 10 To OldY2
                    Dim OKToDraw As Integer
                    If CounterX >= 0 AndAlso CounterY >= 0 Then
                        OKToDraw = 1
                    Else
                        OKToDraw = 0
                    End If
                    If OKToDraw = 1 Then
                        ' Only these two block values are drawn; every other block value is left
                        ' to RenderMap.
                        If GameMap(CounterX, CounterY) = MapBlockType.StreetLamp Then
                            StreetLamp.Draw(XShift + ViewXShift + ((CounterX - OldX1) * 16) - 16, YShift + ViewYShift + ((CounterY - OldY1) * 16) - 16)
                        ElseIf GameMap(CounterX, CounterY) = MapBlockType.WaterBlock Then
                            .Item(GameMap(CounterX, CounterY)).Draw(XShift + ViewXShift + ((CounterX - OldX1) * 16) - 16, YShift + ViewYShift + ((CounterY - OldY1) * 16) - 16)
                        End If
                    End If
                Next
            Next
        End With
    End Sub
    ''' <summary>
    ''' Replaces GameMap with a MapWidth × MapHeight grid of EmptyBlock crossed by brick: full rows
    ''' 3 and MapHeight-4 and full columns 3 and MapWidth-4. Both dimensions must be at least 4 for
    ''' those indices to exist. For example, 40 × 30 gives brick rows 3 and 26, brick columns 3 and
    ''' 36, and a pixel size of 640 × 480.
    ''' </summary>
    Sub CreateEmptyMap(MapWidth As Integer, MapHeight As Integer)
        ReDim GameMap(MapWidth - 1, MapHeight - 1)

        ' The size fields are derived from the new array here, so later render calls clamp against
        ' the new bounds.
        GameMapActualWidth = GameMap.GetLength(0) * 16
        GameMapActualHeight = GameMap.GetLength(1) * 16
        GameMapWidthDiv16 = GameMap.GetLength(0)
        GameMapHeightDiv16 = GameMap.GetLength(1)
        'Place the Empty Blocks in the Map
        For CounterX As Integer = 0 To MapWidth - 1
            For CounterY As Integer = 0 To MapHeight - 1
                GameMap(CounterX, CounterY) = MapBlockType.EmptyBlock
            Next
        Next
        'Place Upper and Lower Brick Blocks 
        For CounterX As Integer = 0 To MapWidth - 1
            GameMap(CounterX, 3) = MapBlockType.BrickBlock
            GameMap(CounterX, MapHeight - 4) = MapBlockType.BrickBlock
        Next
        'Place Middle Left and Middle Right Brick Blocks
        For CounterY As Integer = 0 To MapHeight - 1
            GameMap(3, CounterY) = MapBlockType.BrickBlock
            GameMap(MapWidth - 4, CounterY) = MapBlockType.BrickBlock
        Next
    End Sub
    ''' <summary>
    ''' Writes the byte layout that LoadMap reads back in the same order: width and height, all
    ''' tiles row by row, a record per hero, a 16-bit creature count with a type code, optional
    ''' strings and position for each creature, then a one-byte box count and the boxes. Each 16-bit
    ''' number is written as value Mod 256 then value \ 256, so it must lie in 0–65535. A negative
    ''' or larger value fails the Byte conversion, the message box reports it, and the file is left
    ''' partly written.
    ''' </summary>
    Sub SaveMap(FileName As String, HeroChar1 As BaseCreature, HeroChar2 As BaseCreature, EnemyList As List(Of BaseCreature), BoxList As List(Of Box))
        Dim MyFileStream As System.IO.FileStream = Nothing
        Try
            MyFileStream = System.IO.File.Create(FileName)
            ' For example, a width of 300 is written as 44 and then 1, since 300 Mod 256 = 44 and
            ' 300 \ 256 = 1.
            MyFileStream.WriteByte(GameMap.GetLength(0) Mod 256) 'write mapwidth lsb
            MyFileStream.WriteByte(GameMap.GetLength(0) \ 256) 'write mapwidth msb
            MyFileStream.WriteByte(GameMap.GetLength(1) Mod 256) 'write mapheight lsb
            MyFileStream.WriteByte(GameMap.GetLength(1) \ 256)  'write mapheight msb
            ' Tiles are written row-major, every x for y=0 and then y=1 and so on, one byte each,
            ' so block values must fit in 0–255.
            For yCounter As Integer = 0 To GameMap.GetLength(1) - 1
                For xCounter As Integer = 0 To GameMap.GetLength(0) - 1
                    MyFileStream.WriteByte(GameMap(xCounter, yCounter)) 'write the brick at that position
                Next
            Next
            ' A hero record is 0xFF plus four coordinate bytes, written only when the hero exists
            ' and IsRendered is True. Otherwise a lone 0x00 is written, and LoadMap treats that as
            ' no hero.
            If Not HeroChar1 Is Nothing AndAlso HeroChar1.IsRendered = True Then
                MyFileStream.WriteByte(&HFF) 'save an indication of Hero 1 Existence
                MyFileStream.WriteByte(HeroChar1.MapX Mod 256) 'Save Hero 1 X lsb
                MyFileStream.WriteByte(HeroChar1.MapX \ 256) 'Save Hero 1 X msb
                MyFileStream.WriteByte(HeroChar1.MapY Mod 256) 'Save Hero 1 Y lsb
                MyFileStream.WriteByte(HeroChar1.MapY \ 256) 'Save Hero 1 Y msb
            Else
                MyFileStream.WriteByte(&H0)
            End If
            If Not HeroChar2 Is Nothing AndAlso HeroChar2.IsRendered = True Then
                MyFileStream.WriteByte(&HFF) 'save an indication of Hero 2 Existence
                MyFileStream.WriteByte(HeroChar2.MapX Mod 256) 'Save Hero 2 X lsb
                MyFileStream.WriteByte(HeroChar2.MapX \ 256) 'Save Hero 2 X msb
                MyFileStream.WriteByte(HeroChar2.MapY Mod 256) 'Save Hero 2 Y lsb
                MyFileStream.WriteByte(HeroChar2.MapY \ 256) 'Save Hero 2 Y msb
            Else
                MyFileStream.WriteByte(&H0)
            End If
            ' The count includes every creature in EnemyList. A creature whose type has no code
            ' below gets its coordinates written without a type byte, which shifts everything
            ' LoadMap reads after it.
            MyFileStream.WriteByte(EnemyList.Count Mod 256) 'Save Number of Enemies lsb
            MyFileStream.WriteByte(EnemyList.Count \ 256) 'Save Number of Enemies msb
            For Each Tmp In EnemyList
                ' Type codes 0x00–0x1D here must match LoadMap's branches 0–29. Types that carry a
                ' message, name or target follow the code with a 16-bit byte length and the text
                ' encoded with the windows-1256 code page.
                If Tmp.CreatureType = CretureTypeEnum.CreatureType_StupidEnemy Then MyFileStream.WriteByte(&H0)
                If Tmp.CreatureType = CretureTypeEnum.CreatureType_PresistantEnemy Then MyFileStream.WriteByte(&H1)
                If Tmp.CreatureType = CretureTypeEnum.CreatureType_Monkey Then MyFileStream.WriteByte(&H2)
                If Tmp.CreatureType = CretureTypeEnum.CreatureType_Smoke Then MyFileStream.WriteByte(&H3)
                If Tmp.CreatureType = CretureTypeEnum.CreatureType_Info Then
                    MyFileStream.WriteByte(&H4) 'Save Object Type
                    Dim TmpCreature As Info = Tmp
                    ' The length written is the encoded byte count, so LoadMap can size its buffer
                    ' from it directly.
                    Dim TmpBuffer As Byte() = System.Text.Encoding.GetEncoding("windows-1256").GetBytes(TmpCreature.Message)
                    MyFileStream.WriteByte(TmpBuffer.Length Mod 256) 'Save Length lsb
                    MyFileStream.WriteByte(TmpBuffer.Length \ 256) 'Save Length msb
                    MyFileStream.Write(TmpBuffer, 0, TmpBuffer.Length)
                End If
                If Tmp.CreatureType = CretureTypeEnum.CreatureType_SpiderEnemy Then MyFileStream.WriteByte(&H5)
                If Tmp.CreatureType = CretureTypeEnum.CreatureType_OnOffButton Then
                    MyFileStream.WriteByte(&H6) 'Save Object Type
                    Dim TmpCreature As OnOffButton = Tmp
                    Dim TmpBuffer As Byte() = System.Text.Encoding.GetEncoding("windows-1256").GetBytes(TmpCreature.ObjectToAffact)
                    MyFileStream.WriteByte(TmpBuffer.Length Mod 256) 'Save Length lsb
                    MyFileStream.WriteByte(TmpBuffer.Length \ 256) 'Save Length msb
                    MyFileStream.Write(TmpBuffer, 0, TmpBuffer.Length)
                End If
                If Tmp.CreatureType = CretureTypeEnum.CreatureType_Gate Then
                    MyFileStream.WriteByte(&H7) 'Save Object Type
                    Dim TmpCreature As Gate = Tmp
                    Dim TmpBuffer As Byte() = System.Text.Encoding.GetEncoding("windows-1256").GetBytes(TmpCreature.ObjectName)
                    MyFileStream.WriteByte(TmpBuffer.Length Mod 256) 'Save Length lsb
                    MyFileStream.WriteByte(TmpBuffer.Length \ 256) 'Save Length msb
                    MyFileStream.Write(TmpBuffer, 0, TmpBuffer.Length)
                End If
                If Tmp.CreatureType = CretureTypeEnum.CreatureType_Action Then
                    MyFileStream.WriteByte(&H8) 'Save Object Type
                    Dim TmpCreature As Action = Tmp
                    Dim TmpBuffer As Byte() = System.Text.Encoding.GetEncoding("windows-1256").GetBytes(TmpCreature.ActionType)
                    MyFileStream.WriteByte(TmpBuffer.Length Mod 256) 'Save Length lsb
                    MyFileStream.WriteByte(TmpBuffer.Length \ 256) 'Save Length msb
                    MyFileStream.Write(TmpBuffer, 0, TmpBuffer.Length)
                End If
                If Tmp.CreatureType = CretureTypeEnum.CreatureType_WolfmanEnemy Then MyFileStream.WriteByte(&H9)
                If Tmp.CreatureType = CretureTypeEnum.CreatureType_Teleport Then
                    ' Teleport carries two strings, ObjectName and then TeleportTo, each with its
                    ' own length prefix.
                    MyFileStream.WriteByte(&HA)
                    Dim TmpCreature As Teleport = Tmp
                    Dim TmpBuffer As Byte() = System.Text.Encoding.GetEncoding("windows-1256").GetBytes(TmpCreature.ObjectName)
                    MyFileStream.WriteByte(TmpBuffer.Length Mod 256) 'Save Length lsb
                    MyFileStream.WriteByte(TmpBuffer.Length \ 256) 'Save Length msb
                    MyFileStream.Write(TmpBuffer, 0, TmpBuffer.Length)
                    Dim TmpBuffer2 As Byte() = System.Text.Encoding.GetEncoding("windows-1256").GetBytes(TmpCreature.TeleportTo)
                    MyFileStream.WriteByte(TmpBuffer2.Length Mod 256) 'Save Length lsb
                    MyFileStream.WriteByte(TmpBuffer2.Length \ 256) 'Save Length msb
                    MyFileStream.Write(TmpBuffer2, 0, TmpBuffer2.Length)
                End If
                If Tmp.CreatureType = CretureTypeEnum.CreatureType_BatEnemy Then MyFileStream.WriteByte(&HB)
                If Tmp.CreatureType = CretureTypeEnum.CreatureType_PushButton Then
                    MyFileStream.WriteByte(&HC)
                    Dim TmpCreature As PushButton = Tmp
                    Dim TmpBuffer As Byte() = System.Text.Encoding.GetEncoding("windows-1256").GetBytes(TmpCreature.ObjectToAffact)
                    MyFileStream.WriteByte(TmpBuffer.Length Mod 256) 'Save Length lsb
                    MyFileStream.WriteByte(TmpBuffer.Length \ 256) 'Save Length msb
                    MyFileStream.Write(TmpBuffer, 0, TmpBuffer.Length)
                End If
                If Tmp.CreatureType = CretureTypeEnum.CreatureType_Gate2 Then
                    MyFileStream.WriteByte(&HD)
                    Dim TmpCreature As Gate2 = Tmp
                    Dim TmpBuffer As Byte() = System.Text.Encoding.GetEncoding("windows-1256").GetBytes(TmpCreature.ObjectName)
                    MyFileStream.WriteByte(TmpBuffer.Length Mod 256) 'Save Length lsb
                    MyFileStream.WriteByte(TmpBuffer.Length \ 256) 'Save Length msb
                    MyFileStream.Write(TmpBuffer, 0, TmpBuffer.Length)
                End If
                If Tmp.CreatureType = CretureTypeEnum.CreatureType_ArrowButton Then
                    MyFileStream.WriteByte(&HE)
                    Dim TmpCreature As ArrowButton = Tmp
                    Dim TmpBuffer As Byte() = System.Text.Encoding.GetEncoding("windows-1256").GetBytes(TmpCreature.ObjectToAffact)
                    MyFileStream.WriteByte(TmpBuffer.Length Mod 256) 'Save Length lsb
                    MyFileStream.WriteByte(TmpBuffer.Length \ 256) 'Save Length msb
                    MyFileStream.Write(TmpBuffer, 0, TmpBuffer.Length)
                End If
                If Tmp.CreatureType = CretureTypeEnum.CreatureType_ArrowSource Then
                    MyFileStream.WriteByte(&HF)
                    Dim TmpCreature As ArrowSource = Tmp
                    ' ArrowSource writes its direction byte before its name. LoadMap reads the
                    ' direction first because it passes it to the ArrowSource constructor; the
                    ' value must fit in one byte.
                    MyFileStream.WriteByte(TmpCreature.ArrowSourceDirection)
                    Dim TmpBuffer As Byte() = System.Text.Encoding.GetEncoding("windows-1256").GetBytes(TmpCreature.ObjectName)
                    MyFileStream.WriteByte(TmpBuffer.Length Mod 256) 'Save Length lsb
                    MyFileStream.WriteByte(TmpBuffer.Length \ 256) 'Save Length msb
                    MyFileStream.Write(TmpBuffer, 0, TmpBuffer.Length)
                End If
                If Tmp.CreatureType = CretureTypeEnum.CreatureType_HoverCraft Then MyFileStream.WriteByte(&H10)
                If Tmp.CreatureType = CretureTypeEnum.CreatureType_RobotEnemy Then MyFileStream.WriteByte(&H11)
                If Tmp.CreatureType = CretureTypeEnum.CreatureType_RobotGenerator Then
                    ' RobotGenerator carries ObjectName and then RobotName, each with its own
                    ' length prefix.
                    MyFileStream.WriteByte(&H12)
                    Dim TmpCreature As RobotGenerator = Tmp
                    Dim TmpBuffer As Byte() = System.Text.Encoding.GetEncoding("windows-1256").GetBytes(TmpCreature.ObjectName)
                    MyFileStream.WriteByte(TmpBuffer.Length Mod 256) 'Save Length lsb
                    MyFileStream.WriteByte(TmpBuffer.Length \ 256) 'Save Length msb
                    MyFileStream.Write(TmpBuffer, 0, TmpBuffer.Length)
                    Dim TmpBuffer2 As Byte() = System.Text.Encoding.GetEncoding("windows-1256").GetBytes(TmpCreature.RobotName)
                    MyFileStream.WriteByte(TmpBuffer2.Length Mod 256) 'Save Length lsb
                    MyFileStream.WriteByte(TmpBuffer2.Length \ 256) 'Save Length msb
                    MyFileStream.Write(TmpBuffer2, 0, TmpBuffer2.Length)
                End If
                If Tmp.CreatureType = CretureTypeEnum.CreatureType_AlarmTrigger Then
                    MyFileStream.WriteByte(&H13)
                    Dim TmpCreature As AlarmTrigger = Tmp
                    Dim TmpBuffer As Byte() = System.Text.Encoding.GetEncoding("windows-1256").GetBytes(TmpCreature.ObjectToAffact)
                    MyFileStream.WriteByte(TmpBuffer.Length Mod 256) 'Save Length lsb
                    MyFileStream.WriteByte(TmpBuffer.Length \ 256) 'Save Length msb
                    MyFileStream.Write(TmpBuffer, 0, TmpBuffer.Length)
                End If
                If Tmp.CreatureType = CretureTypeEnum.CreatureType_FlyingRobot Then MyFileStream.WriteByte(&H14)
                If Tmp.CreatureType = CretureTypeEnum.CreatureType_Robot2Enemy Then MyFileStream.WriteByte(&H15)
                If Tmp.CreatureType = CretureTypeEnum.CreatureType_Robot3Enemy Then MyFileStream.WriteByte(&H16)
                If Tmp.CreatureType = CretureTypeEnum.CreatureType_OnOffButton2 Then
                    MyFileStream.WriteByte(&H17)
                    Dim TmpCreature As OnOffButton2 = Tmp
                    Dim TmpBuffer As Byte() = System.Text.Encoding.GetEncoding("windows-1256").GetBytes(TmpCreature.ObjectToAffact)
                    MyFileStream.WriteByte(TmpBuffer.Length Mod 256) 'Save Length lsb
                    MyFileStream.WriteByte(TmpBuffer.Length \ 256) 'Save Length msb
                    MyFileStream.Write(TmpBuffer, 0, TmpBuffer.Length)
                End If
                If Tmp.CreatureType = CretureTypeEnum.CreatureType_Gate3 Then
                    MyFileStream.WriteByte(&H18)
                    Dim TmpCreature As Gate3 = Tmp
                    Dim TmpBuffer As Byte() = System.Text.Encoding.GetEncoding("windows-1256").GetBytes(TmpCreature.ObjectName)
                    MyFileStream.WriteByte(TmpBuffer.Length Mod 256) 'Save Length lsb
                    MyFileStream.WriteByte(TmpBuffer.Length \ 256) 'Save Length msb
                    MyFileStream.Write(TmpBuffer, 0, TmpBuffer.Length)
                End If
                If Tmp.CreatureType = CretureTypeEnum.CreatureType_Electricity Then MyFileStream.WriteByte(&H19)
                If Tmp.CreatureType = CretureTypeEnum.CreatureType_FlyingRobot2 Then MyFileStream.WriteByte(&H1A)

                If Tmp.CreatureType = CretureTypeEnum.CreatureType_PushButton2 Then
                    MyFileStream.WriteByte(&H1B)
                    Dim TmpCreature As PushButton2 = Tmp
                    Dim TmpBuffer As Byte() = System.Text.Encoding.GetEncoding("windows-1256").GetBytes(TmpCreature.ObjectToAffact)
                    MyFileStream.WriteByte(TmpBuffer.Length Mod 256) 'Save Length lsb
                    MyFileStream.WriteByte(TmpBuffer.Length \ 256) 'Save Length msb
                    MyFileStream.Write(TmpBuffer, 0, TmpBuffer.Length)
                End If
                If Tmp.CreatureType = CretureTypeEnum.CreatureType_Gate4 Then
                    MyFileStream.WriteByte(&H1C)
                    Dim TmpCreature As Gate4 = Tmp
                    Dim TmpBuffer As Byte() = System.Text.Encoding.GetEncoding("windows-1256").GetBytes(TmpCreature.ObjectName)
                    MyFileStream.WriteByte(TmpBuffer.Length Mod 256) 'Save Length lsb
                    MyFileStream.WriteByte(TmpBuffer.Length \ 256) 'Save Length msb
                    MyFileStream.Write(TmpBuffer, 0, TmpBuffer.Length)
                End If
                If Tmp.CreatureType = CretureTypeEnum.CreatureType_FlyingRobot3 Then MyFileStream.WriteByte(&H1D)


                ' Every creature record ends with its position, after any strings, as two 16-bit
                ' little-endian values.
                MyFileStream.WriteByte(Tmp.MapX Mod 256) 'Save Enemy X lsb
                MyFileStream.WriteByte(Tmp.MapX \ 256) 'Save Enemy X msb
                MyFileStream.WriteByte(Tmp.MapY Mod 256) 'Save Enemy Y lsb
                MyFileStream.WriteByte(Tmp.MapY \ 256) 'Save Enemy Y msb
            Next
            ' The box count is a single byte, so at most 255 boxes can be saved; LoadMap also
            ' reads it as one byte.
            MyFileStream.WriteByte(BoxList.Count) 'Save Box Count
            For Each TmpBox In BoxList
                ' Each box is five bytes: its item type, then X and Y as 16-bit values.
                MyFileStream.WriteByte(TmpBox.ItemType) 'Save Box Type
                MyFileStream.WriteByte(TmpBox.MapX Mod 256) 'Save Box X lsb
                MyFileStream.WriteByte(TmpBox.MapX \ 256) 'Save Box X msb
                MyFileStream.WriteByte(TmpBox.MapY Mod 256) 'Save Box Y lsb
                MyFileStream.WriteByte(TmpBox.MapY \ 256) 'Save Box Y msb
            Next
            MyFileStream.Close()
        Catch ex As Exception
            ' Failures, including values out of byte range, appear only in a message box; the
            ' caller is not told.
            MsgBox(ex.Message)
        Finally
            ' Finally closes the stream even after a failure; calling Close again after the
            ' earlier Close has no further effect on a FileStream.
            If MyFileStream IsNot Nothing Then MyFileStream.Close()
        End Try
    End Sub
    ''' <summary>
    ''' Reads a file written by SaveMap and rebuilds the grid, heroes, creatures and boxes in the
    ''' shared GeneralOperations.GameCreaturesObject. It then looks for a .jpg wallpaper and .mp3
    ''' track with the same base name in the same folder. Creatures are cleared first, but GameMap
    ''' and the size fields are swapped only after every record is read, so a failure partway keeps
    ''' the old grid while the creatures are already gone. RenderProgress draws a numbered status
    ''' frame between stages.
    ''' </summary>
    Sub LoadMap(FileName As String, RenderProgress As Boolean)
        Dim MyFileStream As System.IO.FileStream = Nothing
        Try
            GeneralOperations.GameCreaturesObject.ClearAll()
            Dim NewGameMap As MapBlockType(,)
            MyFileStream = System.IO.File.Open(FileName, IO.FileMode.Open)
            'load mapwidth,height
            Dim MapWidth As Integer = MyFileStream.ReadByte + (MyFileStream.ReadByte * 256)
            Dim MapHeight As Integer = MyFileStream.ReadByte + (MyFileStream.ReadByte * 256)
            ' The tiles go into a separate array, not GameMap, so rendering keeps the old grid
            ' until the load completes.
            ReDim NewGameMap(MapWidth - 1, MapHeight - 1)
            Dim CounterY As Integer
            Dim CounterX As Integer
            ' Each stage is a complete BeginFrame/EndFrame pair, so its message shows before the
            ' next stage of reading starts.
            If RenderProgress = True Then
                AgateLib.DisplayLib.Display.BeginFrame()
                AgateLib.DisplayLib.Display.Clear(0, 0, 0, 0)
                GeneralOperations.GameTextSufaceObject.DrawText(0, 0, "1 : loading map")
                AgateLib.DisplayLib.Display.EndFrame()
            End If
            'load map data
            For CounterY = 0 To NewGameMap.GetLength(1) - 1
                For CounterX = 0 To NewGameMap.GetLength(0) - 1
                    NewGameMap(CounterX, CounterY) = MyFileStream.ReadByte
                Next
            Next
            If RenderProgress = True Then
                AgateLib.DisplayLib.Display.BeginFrame()
                AgateLib.DisplayLib.Display.Clear(0, 0, 0, 0)
                GeneralOperations.GameTextSufaceObject.DrawText(0, 0, "2 : loading hero")
                AgateLib.DisplayLib.Display.EndFrame()
            End If
            'load character 1 data
            If MyFileStream.ReadByte = &HFF Then
                GeneralOperations.GameCreaturesObject.UserCharacter1 = New Hero
                GeneralOperations.GameCreaturesObject.UserCharacter1.IsRendered = True
                GeneralOperations.GameCreaturesObject.UserCharacter1.MapX = MyFileStream.ReadByte + (MyFileStream.ReadByte * 256)
                GeneralOperations.GameCreaturesObject.UserCharacter1.MapY = MyFileStream.ReadByte + (MyFileStream.ReadByte * 256)
            End If
            If RenderProgress = True Then
                AgateLib.DisplayLib.Display.BeginFrame()
                AgateLib.DisplayLib.Display.Clear(0, 0, 0, 0)
                GeneralOperations.GameTextSufaceObject.DrawText(0, 0, "3 : loading heroine")
                AgateLib.DisplayLib.Display.EndFrame()
            End If
            'load character 2 data
            If MyFileStream.ReadByte = &HFF Then
                GeneralOperations.GameCreaturesObject.UserCharacter2 = New Heroine
                GeneralOperations.GameCreaturesObject.UserCharacter2.IsRendered = True
                GeneralOperations.GameCreaturesObject.UserCharacter2.MapX = MyFileStream.ReadByte + (MyFileStream.ReadByte * 256)
                GeneralOperations.GameCreaturesObject.UserCharacter2.MapY = MyFileStream.ReadByte + (MyFileStream.ReadByte * 256)
            End If
            'load Enemy List
            Dim NumberOfEnemies As Integer = MyFileStream.ReadByte + (MyFileStream.ReadByte * 256)
            ' CounterY is reused as the creature counter. The status text shows a two-digit
            ' percentage of creatures already read: the fourth of 12 prints no:4 and 3/12 = 25%,
            ' and the bar fills the same fraction of the display width.
            For CounterY = 0 To NumberOfEnemies - 1
                If RenderProgress = True Then
                    AgateLib.DisplayLib.Display.BeginFrame()
                    AgateLib.DisplayLib.Display.Clear(0, 0, 0, 0)
                    GeneralOperations.GameTextSufaceObject.DrawText(0, 0, "4 : loading creature no:" & CounterY + 1 & " , " & Format(CounterY / NumberOfEnemies * 100, "00") & "%")
                    AgateLib.DisplayLib.Display.FillRect(0, GeneralOperations.GameDisplayObject.MyDisplayHeight / 2, (CounterY / NumberOfEnemies) * GeneralOperations.GameDisplayObject.MyDisplayWidth, 20, New AgateLib.Geometry.Gradient(AgateLib.Geometry.Color.Maroon, AgateLib.Geometry.Color.Red, AgateLib.Geometry.Color.Orange, AgateLib.Geometry.Color.Yellow))
                    AgateLib.DisplayLib.Display.EndFrame()
                End If
                ' Lets the window handle pending messages during a long creature list.
                Application.DoEvents()
                ' Codes 0–29 mirror SaveMap's list. A code outside that range leaves NewEnemy as
                ' Nothing, so setting MapX below throws and the load ends in the message box.
                Dim LoadEnemyType As Integer = MyFileStream.ReadByte
                Dim NewEnemy As BaseCreature = Nothing
                If LoadEnemyType = 0 Then
                    NewEnemy = New StupidEnemy
                ElseIf LoadEnemyType = 1 Then
                    NewEnemy = New PresistantEnemy
                ElseIf LoadEnemyType = 2 Then
                    NewEnemy = New MonkeyEnemy
                ElseIf LoadEnemyType = 3 Then
                    NewEnemy = New Smoke
                ElseIf LoadEnemyType = 4 Then
                    NewEnemy = New Info
                    Dim TmpCreature As Info = NewEnemy
                    ' Each text field is a 16-bit byte length followed by that many windows-1256
                    ' bytes decoded back into a string. A length of 0 gives TmpBuffer(-1), an
                    ' empty array, and so an empty string.
                    Dim BufferLength As Long = MyFileStream.ReadByte + (MyFileStream.ReadByte * 256)
                    Dim TmpBuffer(BufferLength - 1) As Byte
                    MyFileStream.Read(TmpBuffer, 0, TmpBuffer.Length)
                    TmpCreature.Message = System.Text.Encoding.GetEncoding("windows-1256").GetString(TmpBuffer)
                ElseIf LoadEnemyType = 5 Then
                    NewEnemy = New SpiderEnemy
                ElseIf LoadEnemyType = 6 Then
                    NewEnemy = New OnOffButton
                    Dim TmpCreature As OnOffButton = NewEnemy
                    Dim BufferLength As Long = MyFileStream.ReadByte + (MyFileStream.ReadByte * 256)
                    Dim TmpBuffer(BufferLength - 1) As Byte
                    MyFileStream.Read(TmpBuffer, 0, TmpBuffer.Length)
                    TmpCreature.ObjectToAffact = System.Text.Encoding.GetEncoding("windows-1256").GetString(TmpBuffer)
                ElseIf LoadEnemyType = 7 Then
                    NewEnemy = New Gate
                    Dim TmpCreature As Gate = NewEnemy
                    Dim BufferLength As Long = MyFileStream.ReadByte + (MyFileStream.ReadByte * 256)
                    Dim TmpBuffer(BufferLength - 1) As Byte
                    MyFileStream.Read(TmpBuffer, 0, TmpBuffer.Length)
                    TmpCreature.ObjectName = System.Text.Encoding.GetEncoding("windows-1256").GetString(TmpBuffer)
                ElseIf LoadEnemyType = 8 Then
                    NewEnemy = New Action
                    Dim TmpCreature As Action = NewEnemy
                    Dim BufferLength As Long = MyFileStream.ReadByte + (MyFileStream.ReadByte * 256)
                    Dim TmpBuffer(BufferLength - 1) As Byte
                    MyFileStream.Read(TmpBuffer, 0, TmpBuffer.Length)
                    TmpCreature.ActionType = System.Text.Encoding.GetEncoding("windows-1256").GetString(TmpBuffer)
                ElseIf LoadEnemyType = 9 Then
                    NewEnemy = New WolfmanEnemy
                ElseIf LoadEnemyType = 10 Then
                    NewEnemy = New Teleport
                    Dim TmpCreature As Teleport = NewEnemy
                    Dim BufferLength As Long = MyFileStream.ReadByte + (MyFileStream.ReadByte * 256)
                    Dim TmpBuffer(BufferLength - 1) As Byte
                    MyFileStream.Read(TmpBuffer, 0, TmpBuffer.Length)
                    TmpCreature.ObjectName = System.Text.Encoding.GetEncoding("windows-1256").GetString(TmpBuffer)
                    ' The second string, TeleportTo, follows the first, in the same order SaveMap
                    ' wrote them.
                    Dim BufferLength2 As Long = MyFileStream.ReadByte + (MyFileStream.ReadByte * 256)
                    Dim TmpBuffer2(BufferLength2 - 1) As Byte
                    MyFileStream.Read(TmpBuffer2, 0, TmpBuffer2.Length)
                    TmpCreature.TeleportTo = System.Text.Encoding.GetEncoding("windows-1256").GetString(TmpBuffer2)
                ElseIf LoadEnemyType = 11 Then
                    NewEnemy = New BatEnemy
                ElseIf LoadEnemyType = 12 Then
                    NewEnemy = New PushButton
                    Dim TmpCreature As PushButton = NewEnemy
                    Dim BufferLength As Long = MyFileStream.ReadByte + (MyFileStream.ReadByte * 256)
                    Dim TmpBuffer(BufferLength - 1) As Byte
                    MyFileStream.Read(TmpBuffer, 0, TmpBuffer.Length)
                    TmpCreature.ObjectToAffact = System.Text.Encoding.GetEncoding("windows-1256").GetString(TmpBuffer)
                ElseIf LoadEnemyType = 13 Then
                    NewEnemy = New Gate2
                    Dim TmpCreature As Gate2 = NewEnemy
                    Dim BufferLength As Long = MyFileStream.ReadByte + (MyFileStream.ReadByte * 256)
                    Dim TmpBuffer(BufferLength - 1) As Byte
                    MyFileStream.Read(TmpBuffer, 0, TmpBuffer.Length)
                    TmpCreature.ObjectName = System.Text.Encoding.GetEncoding("windows-1256").GetString(TmpBuffer)
                ElseIf LoadEnemyType = 14 Then
                    NewEnemy = New ArrowButton
                    Dim TmpCreature As ArrowButton = NewEnemy
                    Dim BufferLength As Long = MyFileStream.ReadByte + (MyFileStream.ReadByte * 256)
                    Dim TmpBuffer(BufferLength - 1) As Byte
                    MyFileStream.Read(TmpBuffer, 0, TmpBuffer.Length)
                    TmpCreature.ObjectToAffact = System.Text.Encoding.GetEncoding("windows-1256").GetString(TmpBuffer)
                ElseIf LoadEnemyType = 15 Then
                    ' The direction byte comes before construction because ArrowSource takes it as
                    ' a constructor argument.
                    Dim ArrowSourceDirection As Integer = MyFileStream.ReadByte
                    NewEnemy = New ArrowSource(ArrowSourceDirection)
                    Dim TmpCreature As ArrowSource = NewEnemy
                    Dim BufferLength As Long = MyFileStream.ReadByte + (MyFileStream.ReadByte * 256)
                    Dim TmpBuffer(BufferLength - 1) As Byte
                    MyFileStream.Read(TmpBuffer, 0, TmpBuffer.Length)
                    TmpCreature.ObjectName = System.Text.Encoding.GetEncoding("windows-1256").GetString(TmpBuffer)
                ElseIf LoadEnemyType = 16 Then
                    NewEnemy = New HoverCraft
                ElseIf LoadEnemyType = 17 Then
                    NewEnemy = New RobotEnemy
                ElseIf LoadEnemyType = 18 Then
                    NewEnemy = New RobotGenerator
                    Dim TmpCreature As RobotGenerator = NewEnemy
                    Dim BufferLength As Long = MyFileStream.ReadByte + (MyFileStream.ReadByte * 256)
                    Dim TmpBuffer(BufferLength - 1) As Byte
                    MyFileStream.Read(TmpBuffer, 0, TmpBuffer.Length)
                    TmpCreature.ObjectName = System.Text.Encoding.GetEncoding("windows-1256").GetString(TmpBuffer)
                    ' RobotName follows ObjectName, and each has its own length prefix.
                    BufferLength = MyFileStream.ReadByte + (MyFileStream.ReadByte * 256)
                    Dim TmpBuffer2(BufferLength - 1) As Byte
                    MyFileStream.Read(TmpBuffer2, 0, TmpBuffer2.Length)
                    TmpCreature.RobotName = System.Text.Encoding.GetEncoding("windows-1256").GetString(TmpBuffer2)
                ElseIf LoadEnemyType = 19 Then
                    NewEnemy = New AlarmTrigger
                    Dim TmpCreature As AlarmTrigger = NewEnemy
                    Dim BufferLength As Long = MyFileStream.ReadByte + (MyFileStream.ReadByte * 256)
                    Dim TmpBuffer(BufferLength - 1) As Byte
                    MyFileStream.Read(TmpBuffer, 0, TmpBuffer.Length)
                    TmpCreature.ObjectToAffact = System.Text.Encoding.GetEncoding("windows-1256").GetString(TmpBuffer)
                ElseIf LoadEnemyType = 20 Then
                    NewEnemy = New FlyingRobotEnemy
                ElseIf LoadEnemyType = 21 Then
                    NewEnemy = New Robot2Enemy
                ElseIf LoadEnemyType = 22 Then
                    NewEnemy = New Robot3Enemy
                ElseIf LoadEnemyType = 23 Then
                    NewEnemy = New OnOffButton2
                    Dim TmpCreature As OnOffButton2 = NewEnemy
                    Dim BufferLength As Long = MyFileStream.ReadByte + (MyFileStream.ReadByte * 256)
                    Dim TmpBuffer(BufferLength - 1) As Byte
                    MyFileStream.Read(TmpBuffer, 0, TmpBuffer.Length)
                    TmpCreature.ObjectToAffact = System.Text.Encoding.GetEncoding("windows-1256").GetString(TmpBuffer)
                ElseIf LoadEnemyType = 24 Then
                    NewEnemy = New Gate3
                    Dim TmpCreature As Gate3 = NewEnemy
                    Dim BufferLength As Long = MyFileStream.ReadByte + (MyFileStream.ReadByte * 256)
                    Dim TmpBuffer(BufferLength - 1) As Byte
                    MyFileStream.Read(TmpBuffer, 0, TmpBuffer.Length)
                    TmpCreature.ObjectName = System.Text.Encoding.GetEncoding("windows-1256").GetString(TmpBuffer)
                ElseIf LoadEnemyType = 25 Then
                    NewEnemy = New ElectricityEnemy
                ElseIf LoadEnemyType = 26 Then
                    NewEnemy = New FlyingRobot2Enemy
                ElseIf LoadEnemyType = 27 Then
                    NewEnemy = New PushButton2
                    Dim TmpCreature As PushButton2 = NewEnemy
                    Dim BufferLength As Long = MyFileStream.ReadByte + (MyFileStream.ReadByte * 256)
                    Dim TmpBuffer(BufferLength - 1) As Byte
                    MyFileStream.Read(TmpBuffer, 0, TmpBuffer.Length)
                    TmpCreature.ObjectToAffact = System.Text.Encoding.GetEncoding("windows-1256").GetString(TmpBuffer)
                ElseIf LoadEnemyType = 28 Then
                    NewEnemy = New Gate4
                    Dim TmpCreature As Gate4 = NewEnemy
                    Dim BufferLength As Long = MyFileStream.ReadByte + (MyFileStream.ReadByte * 256)
                    Dim TmpBuffer(BufferLength - 1) As Byte
                    MyFileStream.Read(TmpBuffer, 0, TmpBuffer.Length)
                    TmpCreature.ObjectName = System.Text.Encoding.GetEncoding("windows-1256").GetString(TmpBuffer)
                ElseIf LoadEnemyType = 29 Then
                    NewEnemy = New FlyingRobot3Enemy
                End If
                ' Every record ends with the position. Creatures are added to AllCreatureList in
                ' file order.
                NewEnemy.MapX = (MyFileStream.ReadByte + MyFileStream.ReadByte * 256)
                NewEnemy.MapY = (MyFileStream.ReadByte + MyFileStream.ReadByte * 256)
                GeneralOperations.GameCreaturesObject.AllCreatureList.Add(NewEnemy)
            Next
            'Load Box List
            Dim NumberOfBoxes As Integer = MyFileStream.ReadByte
            For CounterY = 0 To NumberOfBoxes - 1
                If RenderProgress = True Then
                    AgateLib.DisplayLib.Display.BeginFrame()
                    AgateLib.DisplayLib.Display.Clear(0, 0, 0, 0)
                    GeneralOperations.GameTextSufaceObject.DrawText(0, 0, "5 : loading box no:" & CounterY + 1 & " , " & Format(CounterY / NumberOfBoxes * 100, "00") & "%")
                    AgateLib.DisplayLib.Display.FillRect(0, GeneralOperations.GameDisplayObject.MyDisplayHeight / 2, (CounterY / NumberOfBoxes) * GeneralOperations.GameDisplayObject.MyDisplayWidth, 20, New AgateLib.Geometry.Gradient(AgateLib.Geometry.Color.Maroon, AgateLib.Geometry.Color.Red, AgateLib.Geometry.Color.Orange, AgateLib.Geometry.Color.Yellow))
                    AgateLib.DisplayLib.Display.EndFrame()
                End If
                Dim BoxType As Integer = MyFileStream.ReadByte
                Dim BoxX As Integer = MyFileStream.ReadByte + MyFileStream.ReadByte * 256
                Dim BoxY As Integer = MyFileStream.ReadByte + MyFileStream.ReadByte * 256
                ' Box receives its type and coordinates through its constructor and is added to
                ' the shared BoxList.
                Dim NewBox As New Box(BoxType, BoxX, BoxY)
                GeneralOperations.GameCreaturesObject.BoxList.Add(NewBox)
            Next
            MyFileStream.Close()
            ' The new grid replaces GameMap only now, and the pixel and tile sizes are refreshed
            ' from it.
            GameMap = NewGameMap
            GameMapActualWidth = GameMap.GetLength(0) * 16
            GameMapActualHeight = GameMap.GetLength(1) * 16
            GameMapWidthDiv16 = GameMap.GetLength(0)
            GameMapHeightDiv16 = GameMap.GetLength(1)
            ' The wallpaper is the same folder and base name with .jpg; for example, one.map pairs
            ' with one.jpg beside it.
            If System.IO.File.Exists(System.IO.Path.GetDirectoryName(FileName) & "\" & System.IO.Path.GetFileNameWithoutExtension(FileName) & ".jpg") Then
                Wallpaper.WallpaperImg = New AgateLib.DisplayLib.Surface(System.IO.Path.GetDirectoryName(FileName) & "\" & System.IO.Path.GetFileNameWithoutExtension(FileName) & ".jpg")
                ' A wallpaper narrower or shorter than the display is stretched to the full display
                ' size in both directions.
                If Wallpaper.WallpaperImg.DisplayWidth < GeneralOperations.GameDisplayObject.MyDisplayWidth Or Wallpaper.WallpaperImg.DisplayHeight < GeneralOperations.GameDisplayObject.MyDisplayHeight Then
                    Wallpaper.WallpaperImg.DisplaySize = New AgateLib.Geometry.Size(GeneralOperations.GameDisplayObject.MyDisplayWidth, GeneralOperations.GameDisplayObject.MyDisplayHeight)
                End If
                ' Scroll room beyond one screen; an image that was stretched to the display size
                ' gets 0 here.
                Wallpaper.WallpaperWidth = Wallpaper.WallpaperImg.DisplayWidth - GeneralOperations.GameDisplayObject.MyDisplayWidth
                Wallpaper.WallpaperHeight = Wallpaper.WallpaperImg.DisplayHeight - GeneralOperations.GameDisplayObject.MyDisplayHeight
                Wallpaper.UseWallpaper = True
                Dim MapMaxWidth As Double = NewGameMap.GetLength(0) * 16
                Dim MapMaxHeight As Double = NewGameMap.GetLength(1) * 16
                ' The ratios scale a window position to a wallpaper offset. For example, an image
                ' 1200 wide, a display 800 wide and a 100-tile (1600 px) map give room 400 and
                ' ratio 0.25. Ratios above 1 are capped at 1.
                Wallpaper.WallpaperXRatio = (Wallpaper.WallpaperWidth / MapMaxWidth)
                Wallpaper.WallpaperYRatio = (Wallpaper.WallpaperHeight / MapMaxHeight)
                If Wallpaper.WallpaperXRatio > 1 Then Wallpaper.WallpaperXRatio = 1
                If Wallpaper.WallpaperYRatio > 1 Then Wallpaper.WallpaperYRatio = 1
                ' A zero ratio means the image has no room to scroll, so WallpaperWidth and
                ' WallpaperHeight hold the full image size instead of the room.
                If Wallpaper.WallpaperXRatio = 0 Then Wallpaper.WallpaperWidth = Wallpaper.WallpaperImg.DisplayWidth
                If Wallpaper.WallpaperYRatio = 0 Then Wallpaper.WallpaperHeight = Wallpaper.WallpaperImg.DisplayHeight
            Else
                ' Without a .jpg, RenderMap skips the wallpaper entirely and draws tiles alone.
                Wallpaper.UseWallpaper = False
            End If


            ' The music is the same folder and base name with .mp3. When it is missing, MapMusic
            ' becomes Nothing, so PlayMapMusic does nothing.
            Dim MusicFile As String = System.IO.Path.GetDirectoryName(FileName) & "\" & System.IO.Path.GetFileNameWithoutExtension(FileName) & ".mp3"
            If System.IO.File.Exists(MusicFile) Then
                If RenderProgress = True Then
                    AgateLib.DisplayLib.Display.BeginFrame()
                    AgateLib.DisplayLib.Display.Clear(0, 0, 0, 0)
                    GeneralOperations.GameTextSufaceObject.DrawText(0, 0, "6 : laoding music")
                    AgateLib.DisplayLib.Display.EndFrame()
                End If
                ' A new Audio object replaces any previous one and starts playing straight away.
                MapMusic = New Microsoft.DirectX.AudioVideoPlayback.Audio(MusicFile)
                MapMusic.Volume = 0
                MapMusic.Play()
                ' Reset to -1 so PlayMapMusic's first comparison cannot match and restart the
                ' newly started track.
                MapMusicPosition = -1
            Else
                MapMusic = Nothing
            End If
            ' Runs only after a successful load, once AllCreatureList and BoxList are fully
            ' filled.
            GeneralOperations.GameCreaturesObject.FillListsWithCorrectTypeOfCreature()

        Catch ex As Exception
            ' Any failure, from a missing file to an unknown creature code, is shown in a message
            ' box and not passed to the caller.
            MsgBox(ex.Message)
        Finally
            If MyFileStream IsNot Nothing Then MyFileStream.Close()
        End Try
    End Sub
End Class
