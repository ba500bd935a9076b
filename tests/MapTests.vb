Imports Xunit

Public Class MapTests
    ''' <summary>
    ''' Sizes are the highest indices, so this map is 9 columns by 5 rows of "." with "?" for hidden
    ''' cells.
    ''' </summary>
    Friend Shared Function NewMap() As Map
        Return New Map(8, 4, "."c, ConsoleColor.Gray, ConsoleColor.Black, "?"c)
    End Function

    Friend Shared Function Rows(ByVal M As Map) As String()
        ' DrawStrng ends every row with CRLF, so splitting leaves an empty last piece; taking
        ' MaxY+1 rows drops it.
        Return M.DrawStrng().Split(vbCrLf).Take(M.MaxY + 1).ToArray()
    End Function

    ''' <summary>Writes each drawn glyph with the console colours it was drawn in.</summary>
    Private Class ColourWriter
        Inherits IO.StringWriter
        Public Cells As New List(Of String)
        ''' <summary>
        ''' Each glyph is logged with the console colours set when it was written, which is how the
        ''' tests see the colours Draw used.
        ''' </summary>
        Public Overrides Sub Write(ByVal value As Char)
            Cells.Add(value & " " & Console.ForegroundColor.ToString() & "/" & Console.BackgroundColor.ToString())
        End Sub
    End Class

    Private Shared Function Drawn(ByVal Draw As Action) As List(Of String)
        Dim W As New ColourWriter()
        Dim Before As IO.TextWriter = Console.Out
        Console.SetOut(W)
        Try
            Draw()
        Finally
            Console.SetOut(Before)
        End Try
        Return W.Cells
    End Function

    <Fact>
    Public Sub CellsKeepWhatIsStoredAndRaiseEventsBeforeTheStore()
        Dim M = NewMap()
        Dim Log As New List(Of String)
        ' This(X,Y) is read inside the handler, so the log shows whether the store has already
        ' happened.
        AddHandler M.XYChange, Sub(X, Y, Before, After, This) Log.Add(X & "," & Y & Before & After & This(X, Y))
        AddHandler M.BCharChange, Sub(Before, After, This) Log.Add(Before & After & This.BckChar)
        M(1, 2) = "a"c
        M.XYColor(1, 2) = ConsoleColor.Red
        M.XYBColor(1, 2) = ConsoleColor.Blue
        M.XYVisible(1, 2) = False
        M.XYLight(1, 2) = LightIntensity.Low
        M.BckChar = ","c
        Assert.Equal({"a"c, ConsoleColor.Red, ConsoleColor.Blue, False, LightIntensity.Low, ","c},
                     New Object() {M(1, 2), M.XYColor(1, 2), M.XYBColor(1, 2), M.XYVisible(1, 2), M.XYLight(1, 2), M.BckChar})
        ' Only the char store and the BckChar change raise events; colour, visibility and light
        ' stores raise none, and both handlers still see the old value.
        Assert.Equal({"1,2.a.", ".,."}, Log)
    End Sub

    <Fact>
    Public Sub VetoHoldsUntilResetAndOffMapCellsChangeNothing()
        Dim M = NewMap()
        Dim Events As Integer
        AddHandler M.XYChange, Sub(X, Y, Before, After, This)
                                   Events += 1
                                   ' Clearing ContinueChange refuses this store, and the flag
                                   ' stays false, so the colour store after it is dropped too
                                   ' until it is set again.
                                   If After = "x"c Then This.ContinueChange = False
                               End Sub
        M(0, 0) = "x"c
        M.XYColor(0, 0) = ConsoleColor.Red
        Assert.Equal("."c, M(0, 0))
        Assert.Equal(ConsoleColor.Gray, M.XYColor(0, 0))
        M.ContinueChange = True
        M(0, 0) = "y"c
        Assert.Equal("y"c, M(0, 0))

        ' Coordinates off the map raise no event, store nothing and read back as the default Char.
        M(9, 0) = "z"c
        M.XYColor(-1, 0) = ConsoleColor.Red
        Assert.Equal(2, Events)
        Assert.Equal(Nothing, M(9, 0))
        ' ContinueChange is a Boolean, so a string that doesn't read as one fails to convert.
        Assert.Throws(Of InvalidCastException)(Sub() M.ContinueChange = "maybe")
    End Sub

    <Fact>
    Public Sub RestoreBringsBackTheLastBackup()
        Dim M = NewMap()
        Assert.ThrowsAny(Of ArgumentOutOfRangeException)(Sub() M.Restore())
        M(0, 0) = "a"c
        M.MapBackup()
        M(0, 0) = "b"c
        M.MapBackup()
        M(0, 0) = "c"c
        M.XYColor(0, 0) = ConsoleColor.Red
        M.XYVisible(1, 0) = False
        M.BckChar = "_"c
        M.InvisibleChar = "!"c
        ' Restore brings back the latest backup, chars, colours, visibility, BckChar and
        ' InvisibleChar alike, and keeps it, so a second Restore below gives b again.
        M.Restore()
        Assert.Equal("b.......", Rows(M)(0).Substring(0, 8))
        Assert.Equal(ConsoleColor.Gray, M.XYColor(0, 0))
        Assert.Equal({"."c, "?"c}, {M.BckChar, M.InvisibleChar})
        M(0, 0) = "d"c
        M.Restore()
        Assert.Equal("b"c, M(0, 0))
    End Sub

    <Fact>
    Public Sub DrawStrngGivesRowByRowWithHiddenCellsAsInvisibleChar()
        Dim M As New Map(4, 2, "."c, ConsoleColor.Gray, ConsoleColor.Black, "?"c)
        M.Text("Hi", 0, 0, ConsoleColor.Red, ConsoleColor.Black)
        M.XYVisible(4, 2) = False
        ' A Map(4, 2) is 5 by 3; the hidden cell at (4, 2) prints as ?, and the last row also ends
        ' with CRLF.
        Assert.Equal("Hi..." & vbCrLf & "....." & vbCrLf & "....?" & vbCrLf, M.DrawStrng())
    End Sub

    <Fact>
    Public Sub DrawShowsEachCellByItsLightAndVisibility()
        Dim M As New Map(4, 0, "."c, ConsoleColor.Gray, ConsoleColor.Black, "?"c)
        M.Point(0, 0, "a"c, ConsoleColor.Red, ConsoleColor.Blue, True)
        M.Point(1, 0, "b"c, ConsoleColor.Gray, ConsoleColor.Blue, True, LightIntensity.Low)
        M.Point(2, 0, "D"c, ConsoleColor.DarkGray, ConsoleColor.Blue, True, LightIntensity.Low)
        M.Point(3, 0, "h"c, ConsoleColor.Red, ConsoleColor.Blue, False)
        M.Point(4, 0, "n"c, ConsoleColor.Red, ConsoleColor.Blue, True, LightIntensity.Not)
        ' Low light draws the glyph in DarkGray whatever its colour, a hidden cell shows ? in the
        ' map's Gray on Black, and LightIntensity.Not shows ? Black on Black.
        Assert.Equal({"a Red/Blue", "b DarkGray/Blue", "D DarkGray/Blue", "? Gray/Black", "? Black/Black"}, Drawn(Sub() M.Draw()))
    End Sub

    <Fact>
    Public Sub DrawCoversOnlyTheGivenRange()
        Dim M As New Map(2, 1, "."c, ConsoleColor.Gray, ConsoleColor.Black, "?"c)
        M.Text("abc", 0, 0, ConsoleColor.Gray, ConsoleColor.Black)
        M.Text("def", 0, 1, ConsoleColor.Gray, ConsoleColor.Black)
        ' Drawing from (1, 1) writes only the rest of row 1, e and f.
        Assert.Equal({"e Gray/Black", "f Gray/Black"}, Drawn(Sub() M.Draw(1, 1)))
    End Sub

    <Fact>
    Public Sub PointSetsOneCellAndJTurnOnlyTurnsVisibilityAndLight()
        Dim M = NewMap()
        M.Point(1, 1, "p"c, ConsoleColor.Red, ConsoleColor.Blue, False, LightIntensity.Low)
        Assert.Equal(New Object() {"p"c, ConsoleColor.Red, ConsoleColor.Blue, False, LightIntensity.Low},
                     New Object() {M(1, 1), M.XYColor(1, 1), M.XYBColor(1, 1), M.XYVisible(1, 1), M.XYLight(1, 1)})
        ' With the last argument True only visibility and light change; the char and both colours
        ' stay.
        M.Point(1, 1, "z"c, ConsoleColor.Green, ConsoleColor.Green, True, LightIntensity.Not, True)
        Assert.Equal(New Object() {"p"c, ConsoleColor.Red, ConsoleColor.Blue, True, LightIntensity.Not},
                     New Object() {M(1, 1), M.XYColor(1, 1), M.XYBColor(1, 1), M.XYVisible(1, 1), M.XYLight(1, 1)})
        ' A point off the map is ignored without an error.
        M.Point(20, 20, "z"c, ConsoleColor.Green, ConsoleColor.Green, True)
    End Sub

    <Fact>
    Public Sub LineRunsFromItsStartInItsDirection()
        Dim M = NewMap()
        ' A line of length 3 from (1, 4) going UpRight covers (1, 4), (2, 3) and (3, 2).
        M.Line(1, 4, "l"c, 3, Directions.UpRight, ConsoleColor.Red, ConsoleColor.Black, True)
        Assert.Equal({".........", ".........", "...l.....", "..l......", ".l......."}, Rows(M))
        Assert.Equal(ConsoleColor.Red, M.XYColor(2, 3))
    End Sub

    <Fact>
    Public Sub TrianglesDrawTheOutlineAndFillOnlyTheInside()
        Dim M = NewMap()
        ' The apex sits at (4, 0) and the triangle opens the given way for 3 rows, ending in a 5
        ' wide base; the inside is left as it was.
        M.Triangle(4, 0, "#"c, Directions.Down, 3, ConsoleColor.Red, ConsoleColor.Black, True)
        Assert.Equal({"....#....", "...#.#...", "..#####..", ".........", "........."}, Rows(M))
        Dim Filled = Function(X As Integer, Y As Integer, Direction As Directions)
                         Dim F = NewMap()
                         ' The fill char goes only on cells inside the outline, here the one cell
                         ' next to the apex.
                         F.TriangleFilled(X, Y, "#"c, Direction, 3, ConsoleColor.Red, ConsoleColor.Black, True, "o"c)
                         Return Rows(F)
                     End Function
        Assert.Equal({"....#....", "...#o#...", "..#####..", ".........", "........."}, Filled(4, 0, Directions.Down))
        Assert.Equal({".........", "..#####..", "...#o#...", "....#....", "........."}, Filled(4, 3, Directions.Up))
        ' Left and Right lay the triangle on its side, its base a column two cells from the apex.
        Assert.Equal({"..#......", "..##.....", "..#o#....", "..##.....", "..#......"}, Filled(4, 2, Directions.Left))
        Assert.Equal({"......#..", ".....##..", "....#o#..", ".....##..", "......#.."}, Filled(4, 2, Directions.Right))
    End Sub

    <Fact>
    Public Sub RectanglesDrawTheOutlineAndFillTheInside()
        Dim M = NewMap()
        ' Width and height count cells, so 4 by 3 from (5, 0) spans columns 5 to 8 and rows 0 to
        ' 2.
        M.Rectangle(5, 0, 4, 3, "r"c, ConsoleColor.Red, ConsoleColor.Black, True)
        M.RectangleFilled(0, 0, 4, 4, "#"c, ConsoleColor.Red, ConsoleColor.Black, True, "o"c)
        Assert.Equal({"####.rrrr", "#oo#.r..r", "#oo#.rrrr", "####.....", "........."}, Rows(M))
        ' The inside cell comes out in Red, the outline colour.
        Assert.Equal(ConsoleColor.Red, M.XYColor(1, 1))
    End Sub

    <Fact>
    Public Sub TextAndFileWriteTheirLinesOntoTheMap()
        Dim M = NewMap()
        M.Text("Hello", 2, 0, ConsoleColor.Yellow, ConsoleColor.Black)
        Dim Path = IO.Path.GetTempFileName()
        IO.File.WriteAllLines(Path, {"ab", "cd"})
        ' Each file line goes onto its own row from (1, 1); the second call, after the file is
        ' deleted, leaves the map unchanged.
        M.File(Path, 1, 1, ConsoleColor.Red, ConsoleColor.Black)
        IO.File.Delete(Path)
        M.File(Path, 1, 3, ConsoleColor.Red, ConsoleColor.Black)
        Assert.Equal({"..Hello..", ".ab......", ".cd......", ".........", "........."}, Rows(M))
        Assert.Equal(ConsoleColor.Yellow, M.XYColor(2, 0))
    End Sub
End Class
