' Provides console game pieces. An Obj draws one character with colours onto a Map cell, remembers
' what it covered, and puts that back when it moves. EasyMove turns a direction and step count
' into a target cell for Obj.Move, or into "X,Y" text that Coordinates reads back. Functions adds
' a keyboard-driven console menu, a string-to-characters splitter and a random draw that can avoid
' repeats. Timer wraps a threading timer that raises Tick at a fixed period once started. Obj.Move
' raises Collision synchronously, so a handler can set ContinueMove before Move decides whether to
' go on.
Imports System.Threading
Public Enum Directions
    Up
    Left
    Down
    Right
    UpLeft
    UpRight
    DownLeft
    DownRight
End Enum
Public Enum LightIntensity
    [Not]
    Low
    Med
End Enum
Public Class Obj
    Public X As Integer
    Public Y As Integer
    Public C As Char
    Public M As Map
    Public Color As System.ConsoleColor
    Public BColor As System.ConsoleColor
    ''' <summary>
    ''' LastC, LastCc and LastCb hold the character and colours of the cell the object now covers.
    ''' LastC keeps its default until the first Move, and Move uses that to skip the restore step.
    ''' </summary>
    Private LastC As Char
    Private LastCc As System.ConsoleColor
    Private LastCb As System.ConsoleColor
    Private ContinueMoving As Boolean
    Private V As Boolean
    Public Event Collision(ByVal X As Integer, ByVal Y As Integer, ByVal CollisionChar As Char, ByVal This As Obj)
    Public Property Visible() As Boolean
        Get
            Return V
        End Get
        Set(ByVal value As Boolean)
            V = value
            ' The flag is written to the Map only at the current cell; Move does not carry it to
            ' the new cell.
            M.XYVisible(X, Y) = V
        End Set
    End Property
    Public Property ContinueMove() As Boolean
        Get
            Return ContinueMoving
        End Get
        Set(ByVal value As Boolean)
            ContinueMoving = value
        End Set
    End Property
    Public ReadOnly Property IsOnBck() As Boolean
        Get
            ' Reports what lies under the object, because LastC is the character the object
            ' covered.
            If LastC = M.BckChar Then Return True Else Return False
        End Get
    End Property
    ''' <summary>
    ''' As the default property, Me(X, Y) is what Move calls. It gives the cell's character whenever
    ''' that differs from the map's background character.
    ''' </summary>
    Default Public ReadOnly Property IsCollision(ByVal X As Integer, ByVal Y As Integer) As Char
        Get
            Try
                If M(X, Y) <> M.BckChar Then
                    Return M(X, Y)
                End If
            Catch ex As Exception
                Return M(X, Y)
            End Try
            Return ""
        End Get
    End Property
    ''' <summary>
    ''' Moves the object to (X, Y). A target cell holding anything but the background raises
    ''' Collision, and the object goes on only if ContinueMove is True. The cell it leaves gets
    ''' back what stood there before; the first Move only places the object.
    ''' </summary>
    Public Sub Move(ByVal X As Integer, ByVal Y As Integer)
        Dim CollisionChar As Char = Me(X, Y)
        ' Handlers run before anything changes. With ContinueMove False, an object at (2,3) moving
        ' onto '#' stays at (2,3) and the map is untouched.
        If CollisionChar <> Nothing Then
            RaiseEvent Collision(X, Y, CollisionChar, Me)
            If ContinueMove = False Then Exit Sub
        End If
        ' Puts back the covered cell at the old position, which is still in Me.X and Me.Y.
        If LastC <> Nothing Then
            M(Me.X, Me.Y) = LastC
            M.XYColor(Me.X, Me.Y) = LastCc
            M.XYBColor(Me.X, Me.Y) = LastCb
        End If
        ' Saves the target cell's contents before overwriting them, so the next Move can restore
        ' them.
        LastC = M(X, Y)
        LastCc = M.XYColor(X, Y)
        LastCb = M.XYBColor(X, Y)
        M(X, Y) = C
        M.XYColor(X, Y) = Color
        M.XYBColor(X, Y) = BColor
        ' The position is updated last because the restore above needs the old coordinates.
        Me.X = X
        Me.Y = Y
    End Sub
End Class
Public Class EasyMove
    Dim O As Obj
    ''' <summary>
    ''' Holds "X,Y" text written by PrintMove. Nothing on the map moves.
    ''' </summary>
    Dim NewCoords As String
    Public Sub New(ByVal Obj As Obj)
        O = Obj
    End Sub
    Public ReadOnly Property Coordinates() As Integer()
        Get
            ' If a part fails to convert or is missing, that entry is skipped and stays 0.
            On Error Resume Next
            Dim A(0 To 1) As Integer
            A(0) = Split(NewCoords, ",")(0)
            A(1) = Split(NewCoords, ",")(1)
            Return A
        End Get
    End Property
    ''' <summary>
    ''' Diagonals apply Steps to both axes, and Y grows downward. From (5,5), UpRight 2 targets
    ''' (7,3).
    ''' </summary>
    Public Sub Move(ByVal Direction As Directions, ByVal Steps As Integer)
        Select Case Direction
            Case Directions.Down
                O.Move(O.X, O.Y + Steps)
            Case Directions.DownLeft
                O.Move(O.X - Steps, O.Y + Steps)
            Case Directions.DownRight
                O.Move(O.X + Steps, O.Y + Steps)
            Case Directions.Left
                O.Move(O.X - Steps, O.Y)
            Case Directions.Right
                O.Move(O.X + Steps, O.Y)
            Case Directions.Up
                O.Move(O.X, O.Y - Steps)
            Case Directions.UpLeft
                O.Move(O.X - Steps, O.Y - Steps)
            Case Directions.UpRight
                O.Move(O.X + Steps, O.Y - Steps)
        End Select
    End Sub
    Public Sub PrintMove(ByVal Direction As Directions, ByVal Steps As Integer)
        On Error Resume Next
        Select Case Direction
            Case Directions.Down
                ' Addition binds tighter than &, so sums are computed before the text is joined.
                ' At (4,6), Down 1 gives "4,7".
                NewCoords = O.X & "," & O.Y + Steps
            Case Directions.DownLeft
                NewCoords = O.X - Steps & "," & O.Y + Steps
            Case Directions.DownRight
                NewCoords = O.X + Steps & "," & O.Y + Steps
            Case Directions.Left
                NewCoords = O.X - Steps & "," & O.Y
            Case Directions.Right
                NewCoords = O.X + Steps & "," & O.Y
            Case Directions.Up
                NewCoords = O.X & "," & O.Y - Steps
            Case Directions.UpLeft
                NewCoords = O.X - Steps & "," & O.Y - Steps
            Case Directions.UpRight
                NewCoords = O.X + Steps & "," & O.Y - Steps
        End Select
    End Sub
End Class
Public Class Functions
    Dim NextN As Integer
    Dim LastN As Integer
    Public Function SplitString(ByVal S As String) As Char()
        ' When S is empty, the bounds are 0 To -1, so the array is empty and the loop does not
        ' run.
        Dim A(0 To Len(S) - 1) As Char
        For I As Integer = 0 To UBound(A)
            A(I) = Mid(S, I + 1, 1)
        Next
        Return A
    End Function
    Public Function CreateMenu(ByVal Splitter As String, ByVal SelChar1 As Char, ByVal SelChar2 As Char, ByVal Title As String, ByVal Options As String, ByVal TitleFColor As System.ConsoleColor, ByVal TitleBColor As System.ConsoleColor, ByVal OptionsSelFColor As System.ConsoleColor, ByVal OptionsSelBColor As System.ConsoleColor, ByVal OptionsUnselFColor As System.ConsoleColor, ByVal OptionsUnselBColor As System.ConsoleColor) As Integer

        ' Options are trimmed and padded with two spaces on each side. The selected option is
        ' instead wrapped as SelChar1, space, text, space, SelChar2, and it is found by starting
        ' with SelChar1 plus a space.
        Dim Opts() As String = Split(Options, Splitter)
        For I As Integer = 0 To UBound(Opts)
            Opts(I) = "  " & LTrim(RTrim(Opts(I))) & "  "
        Next
        Opts(0) = SelChar1 & " " & LTrim(RTrim(Opts(0))) & " " & SelChar2
        Do
            Console.ResetColor()
            Console.Clear()
            Console.ForegroundColor = TitleFColor
            Console.BackgroundColor = TitleBColor
            Console.WriteLine(Title)
            For I As Integer = 0 To UBound(Opts)
                If InStr(Opts(I), SelChar1 & " ") = 1 Then
                    Console.BackgroundColor = OptionsSelBColor
                    Console.ForegroundColor = OptionsSelFColor
                Else
                    Console.BackgroundColor = OptionsUnselBColor
                    Console.ForegroundColor = OptionsUnselFColor
                End If
                Console.WriteLine(Opts(I))
            Next
            ' The key is read without echo. Up on the first option, Down on the last, and any
            ' other key except Enter just redraw the menu.
            Dim SelKey As ConsoleKey = Console.ReadKey(True).Key
            Select Case SelKey
                Case ConsoleKey.UpArrow
                    For I As Integer = 0 To UBound(Opts)
                        If InStr(Opts(I), SelChar1 & " ") = 1 Then
                            ' Clears the marks from the current option and marks its neighbour.
                            ' Continue Do then redraws at once; without it, the Down loop would
                            ' find the newly marked option and keep moving to the end.
                            If I <> 0 Then
                                Opts(I) = Replace(Opts(I), SelChar1 & " ", "  ")
                                Opts(I) = Replace(Opts(I), " " & SelChar2, "  ")
                                Opts(I - 1) = SelChar1 & " " & RTrim(LTrim(Opts(I - 1))) & " " & SelChar2
                                Continue Do
                            End If
                        End If
                    Next
                Case ConsoleKey.DownArrow
                    For I As Integer = 0 To UBound(Opts)
                        If InStr(Opts(I), SelChar1 & " ") = 1 Then
                            If I <> UBound(Opts) Then
                                Opts(I) = Replace(Opts(I), SelChar1 & " ", "  ")
                                Opts(I) = Replace(Opts(I), " " & SelChar2, "  ")
                                Opts(I + 1) = SelChar1 & " " & LTrim(RTrim(Opts(I + 1))) & " " & SelChar2
                                Continue Do
                            End If
                        End If
                    Next
                Case ConsoleKey.Enter
                    For I As Integer = 0 To UBound(Opts)
                        If InStr(Opts(I), SelChar1 & " ") = 1 Then
                            Console.ResetColor()
                            ' Returns the zero-based index of the selected option, so the third
                            ' option gives 2.
                            Return I
                        End If
                    Next
            End Select
        Loop
    End Function
    Public Function Random(ByVal Min As Integer, ByVal Max As Integer, Optional ByVal Check As Boolean = False) As Integer
        ' A new generator is made on each call. The upper bound of Next is exclusive, so Random(1,
        ' 4) returns 1, 2 or 3. LastN starts at 0.
        Dim R As New System.Random()
        NextN = R.Next(Min, Max)
        ' With Check set, the draw repeats until it differs from the value this instance returned
        ' last time, unless the range holds a single value.
        If Check Then
            While NextN = LastN AndAlso Max - Min > 1
                NextN = R.Next(Min, Max)
            End While
        End If
        LastN = NextN
        Return NextN
    End Function
End Class
Public Class Timer
    Private Th As Threading.Timer
    Private Tcb As New Threading.TimerCallback(AddressOf T)
    Private mils As Long
    Public Event Tick()
    Public Sub New(ByVal Miliseconds As Long)
        mils = Miliseconds
        ' An infinite due time keeps the timer from firing until Start is called.
        Th = New Threading.Timer(Tcb, Nothing, Timeout.Infinite, Miliseconds)
    End Sub
    Public Sub Start()
        ' Uses the stored period as both due time and interval, so the first Tick comes one period
        ' after Start.
        Th.Change(mils, mils)
    End Sub
    Public Sub Pause()
        Th.Change(Timeout.Infinite, Timeout.Infinite)
    End Sub
    Public Sub Change(ByVal M As Integer)
        ' Takes effect at once, even when paused: this restarts the timer with M as both due time
        ' and period.
        Th.Change(M, M)
        mils = M
    End Sub
    ''' <summary>
    ''' Threading.Timer calls back on a thread-pool thread, so Tick handlers run alongside the main
    ''' thread.
    ''' </summary>
    Private Sub T()
        RaiseEvent Tick()
    End Sub
End Class
