Imports AsciiGameEngine

''' <summary>
''' A small game: walk the @ with the arrow keys, over the water (~) but not through anything
''' else; the clock on the bottom wall counts the seconds. Escape leaves.
''' </summary>
Module Program
    Private WithEvents Player As Obj
    Private WithEvents Clock As Timer
    Private Game As Map
    Private Seconds As Integer

    Sub Main()
        Dim F As New Functions
        If F.CreateMenu(",", ">"c, "<"c, "AsciiGameEngine example", "Play,Quit", ConsoleColor.White, ConsoleColor.Black,
                        ConsoleColor.Black, ConsoleColor.Gray, ConsoleColor.Gray, ConsoleColor.Black) <> 0 Then Return
        Console.Clear()
        Game = New Map(39, 14, " "c, ConsoleColor.Gray, ConsoleColor.Black, " "c)
        Game.Rectangle(0, 0, 40, 15, "#"c, ConsoleColor.DarkYellow, ConsoleColor.Black, True)
        Game.RectangleFilled(24, 3, 8, 5, "#"c, ConsoleColor.DarkYellow, ConsoleColor.Black, True, "+"c, ConsoleColor.Red)
        Game.TriangleFilled(10, 9, "~"c, Directions.Up, 4, ConsoleColor.Blue, ConsoleColor.Black, True)
        Game.Text("Arrows move, Esc leaves", 2, 12, ConsoleColor.Cyan, ConsoleColor.Black)
        Player = New Obj With {.M = Game, .X = 2, .Y = 2, .C = "@"c, .Color = ConsoleColor.Yellow, .BColor = ConsoleColor.Black}
        Player.Move(Player.X, Player.Y)
        Dim Mover As New EasyMove(Player)
        Clock = New Timer(1000)
        Clock.Start()
        Dim Key As ConsoleKey
        Do
            SyncLock Game
                Select Case Key
                    Case ConsoleKey.UpArrow : Mover.Move(Directions.Up, 1)
                    Case ConsoleKey.DownArrow : Mover.Move(Directions.Down, 1)
                    Case ConsoleKey.LeftArrow : Mover.Move(Directions.Left, 1)
                    Case ConsoleKey.RightArrow : Mover.Move(Directions.Right, 1)
                End Select
                Game.Draw()
            End SyncLock
            ' ReadKey waits holding the console's input, which Draw needs to place the cursor:
            ' wait here instead, so the clock can draw meanwhile.
            Do Until Console.KeyAvailable
                Threading.Thread.Sleep(20)
            Loop
            Key = Console.ReadKey(True).Key
        Loop Until Key = ConsoleKey.Escape
        Clock.Pause()
        Console.Clear()
    End Sub

    Private Sub Player_Collision(ByVal X As Integer, ByVal Y As Integer, ByVal CollisionChar As Char, ByVal This As Obj) Handles Player.Collision
        This.ContinueMove = (CollisionChar = "~"c)
    End Sub

    Private Sub Clock_Tick() Handles Clock.Tick
        SyncLock Game
            Seconds += 1
            Game.Text("Time:" & Seconds, 2, 14, ConsoleColor.White, ConsoleColor.Black)
            Game.Draw(2, 14, 12, 14)
        End SyncLock
    End Sub
End Module
