Imports Xunit

''' <summary>
''' Moving to its own coordinates is what puts the object's glyph on the map; the row checks expect
''' the @ there at once.
''' </summary>
Public Class GameTests
    Private Shared Function Placed(ByVal M As Map, ByVal X As Integer, ByVal Y As Integer) As Obj
        Dim O As New Obj With {.M = M, .X = X, .Y = Y, .C = "@"c, .Color = ConsoleColor.Yellow}
        O.Move(O.X, O.Y)
        Return O
    End Function

    <Fact>
    Public Sub ObjMovesCollidesAndPutsBackWhatItStoodOn()
        Dim M = MapTests.NewMap()
        M.Rectangle(0, 0, 9, 5, "#"c, ConsoleColor.Gray, ConsoleColor.Black, True)
        M(4, 2) = "$"c
        Dim O = Placed(M, 2, 2)
        Dim Hits As New List(Of String)
        ' Each hit records the target cell, the char met there and the object's X, so "4,2$3" is
        ' the move onto (4,2) blocked while the object was still at column 3.
        AddHandler O.Collision, Sub(X, Y, C, This) Hits.Add(X & "," & Y & C & This.X)
        Assert.Equal("#.@.$...#", MapTests.Rows(M)(2))
        Assert.True(O.IsOnBck)

        Dim E As New EasyMove(O)
        E.Move(Directions.Right, 1)
        Assert.Equal("#..@$...#", MapTests.Rows(M)(2))
        E.Move(Directions.Right, 1)
        Assert.Equal({"4,2$3"}, Hits)
        Assert.Equal("#..@$...#", MapTests.Rows(M)(2))

        ' Setting ContinueMove lets the blocked step through; the object then covers the $ in its
        ' own colour and is no longer on the background.
        O.ContinueMove = True
        E.Move(Directions.Right, 1)
        Assert.Equal("#...@...#", MapTests.Rows(M)(2))
        Assert.Equal(ConsoleColor.Yellow, M.XYColor(4, 2))
        Assert.False(O.IsOnBck)
        ' DownLeft then Up 2 goes (4,2), (3,3), (3,1); leaving (4,2) puts the $ back in its
        ' earlier Gray.
        E.Move(Directions.DownLeft, 1)
        E.Move(Directions.Up, 2)
        Assert.Equal({"#########", "#..@....#", "#...$...#", "#.......#"}, MapTests.Rows(M).Take(4))
        Assert.Equal(ConsoleColor.Gray, M.XYColor(4, 2))
        O.Visible = False
        Assert.Equal("#..?....#", MapTests.Rows(M)(1))
    End Sub

    <Fact>
    Public Sub EasyMoveGoesStepsInEachDirection()
        ' Each direction pairs with its unit step; Y grows downward, so Up is -1.
        Dim Steps = {(Directions.Up, 0, -1), (Directions.Down, 0, 1), (Directions.Left, -1, 0), (Directions.Right, 1, 0),
                     (Directions.UpLeft, -1, -1), (Directions.UpRight, 1, -1), (Directions.DownLeft, -1, 1), (Directions.DownRight, 1, 1)}
        For Each S In Steps
            Dim M As New Map(6, 6, "."c, ConsoleColor.Gray, ConsoleColor.Black, "?"c)
            Dim O = Placed(M, 3, 3)
            Call New EasyMove(O).Move(S.Item1, 2)
            Assert.Equal((3 + 2 * S.Item2, 3 + 2 * S.Item3, "@"c, "."c), (O.X, O.Y, M(O.X, O.Y), M(3, 3)))
        Next
    End Sub

    <Fact>
    Public Sub PrintMoveGivesTheTargetWithoutMoving()
        Dim M = MapTests.NewMap()
        Dim O = Placed(M, 5, 3)
        Dim E As New EasyMove(O)
        ' From (5,3), UpLeft 2 gives (3,1) and Down 3 gives (5,6), past this map's last row 4, so
        ' the target isn't held to the map.
        E.PrintMove(Directions.UpLeft, 2)
        Assert.Equal({3, 1}, E.Coordinates)
        E.PrintMove(Directions.Down, 3)
        Assert.Equal({5, 6}, E.Coordinates)
        Assert.Equal((5, 3, "."c), (O.X, O.Y, M(3, 1)))
    End Sub

    <Fact>
    Public Sub RandomStaysBelowMaxAndWithCheckNeverRepeats()
        Dim F As New Functions
        Dim Unchecked As New Functions
        Dim Seen As New HashSet(Of Integer)
        Dim Last As Integer = -1
        Dim Repeats As Integer
        For I As Integer = 1 To 300
            ' The upper bound is exclusive, and True keeps each result different from the one
            ' before; over 300 draws all of 1, 2 and 3 appear.
            Dim R = F.Random(1, 4, True)
            Assert.InRange(R, 1, 3)
            Assert.NotEqual(Last, R)
            Last = R
            Seen.Add(R)
            If Unchecked.Random(0, 2) = Unchecked.Random(0, 2) Then Repeats += 1
        Next
        Assert.Equal(3, Seen.Count)
        Assert.InRange(Repeats, 1, 299)
    End Sub

    <Fact>
    Public Sub SplitStringGivesEachCharacter()
        Dim F As New Functions
        Assert.Equal({"a"c, "b"c, " "c}, F.SplitString("ab "))
        Assert.Empty(F.SplitString(""))
    End Sub

    <Fact>
    Public Sub TimerTicksOnlyWhileStartedAtItsLatestInterval()
        Dim Ticks As Integer
        Dim T As New Timer(20)
        AddHandler T.Tick, Sub() Threading.Interlocked.Increment(Ticks)
        ' The first sleep lets a tick already under way land; the check then wants no new tick in
        ' the next 300 ms.
        Dim Still = Function()
                        Threading.Thread.Sleep(100)
                        Dim N = Ticks
                        Threading.Thread.Sleep(300)
                        Return N = Ticks
                    End Function
        Assert.True(Still())
        T.Start()
        Assert.True(Threading.SpinWait.SpinUntil(Function() Ticks >= 2, 5000))
        T.Change(60000)
        Assert.True(Still())
        T.Pause()
        ' Starting again after Pause keeps the 60 second interval set by Change, not the 20 ms
        ' given at creation.
        T.Start()
        Assert.True(Still())
        T.Change(20)
        Dim Before = Ticks
        Assert.True(Threading.SpinWait.SpinUntil(Function() Ticks >= Before + 2, 5000))
        T.Pause()
        Assert.True(Still())
    End Sub
End Class
