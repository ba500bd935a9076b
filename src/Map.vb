' Holds a rectangular grid of console cells, each with a glyph, a foreground and background
' colour, a visibility flag and a light level, and renders the grid as plain text or straight to
' the console. Each cell and background setter raises a change event before it stores the value,
' and a handler can set ContinueChange to False to stop the store. The drawing methods build on
' one another: Point sets one cell, Line steps Point along one of eight directions, and triangles,
' rectangles, text and file contents are built from Lines and Points. MapBackup takes a snapshot
' of the state, and Restore returns the map to it later.
Partial Public Class Map
    ''' <summary>
    ''' _XY, _XYColor, _XYBColor, _XYVisible and _XYLight are parallel grids indexed (X, Y). New
    ''' gives them all the bounds 0..MaxX by 0..MaxY, and the shown code never changes those bounds
    ''' afterwards.
    ''' </summary>
    Private _XY(,) As Char
    Private _XYColor(,) As ConsoleColor
    Private _XYBColor(,) As ConsoleColor
    Private _XYVisible(,) As Boolean
    ''' <summary>
    ''' Draw writes the background colours for hidden cells at Low and Med light; changing them does
    ''' not alter cells already stored.
    ''' </summary>
    Private _BckChar As Char
    Private _BckColor As ConsoleColor
    Private _BckBackColor As ConsoleColor
    Private _MaxX As Integer
    Private _MaxY As Integer
    ''' <summary>
    ''' Both DrawStrng and Draw show this glyph in place of a cell whose visibility flag is False.
    ''' </summary>
    Private _InvisibleChar As Char
    ''' <summary>
    ''' An event handler clears this to veto the pending change. Nothing in the class sets it back
    ''' to True, so the veto also skips every later set until a caller restores it.
    ''' </summary>
    Private _ContinueChange As Boolean = True
    ''' <summary>
    ''' MapBackup writes the snapshot here as nine entries in a fixed order, and Restore reads them
    ''' back by position, so the two methods must stay in step.
    ''' </summary>
    Private _MBackUp As New ArrayList
    Private _XYLight(,) As LightIntensity

    ''' <summary>
    ''' This is the default property, so map(X, Y) reads or writes a glyph. Out-of-range coordinates
    ''' raise no error: a read returns the default Char, and a write raises no event and stores
    ''' nothing, because the bad index fails while the event arguments are built.
    ''' </summary>
    Default Public Property XY(ByVal X As Integer, ByVal Y As Integer) As Char
        Get
            On Error Resume Next
            Return _XY(X, Y)
        End Get
        Set(ByVal value As Char)
            On Error Resume Next
            ' The event fires before the store and carries the old and new glyph, so a handler
            ' sees the map unchanged and can cancel by setting ContinueChange to False.
            RaiseEvent XYChange(X, Y, _XY(X, Y), value, Me)
            If ContinueChange = True Then
                _XY(X, Y) = value
            End If
        End Set
    End Property
    ''' <summary>
    ''' Like XY, an off-map read returns the default colour value (Black), and an off-map write
    ''' changes nothing.
    ''' </summary>
    Public Property XYColor(ByVal X As Integer, ByVal Y As Integer) As ConsoleColor
        Get
            On Error Resume Next
            Return _XYColor(X, Y)
        End Get
        Set(ByVal value As ConsoleColor)
            On Error Resume Next
            RaiseEvent XYColorChange(X, Y, _XYColor(X, Y), value, Me)
            If ContinueChange = True Then
                _XYColor(X, Y) = value
            End If
        End Set
    End Property
    Public Property XYBColor(ByVal X As Integer, ByVal Y As Integer) As ConsoleColor
        Get
            On Error Resume Next
            Return _XYBColor(X, Y)
        End Get
        Set(ByVal value As ConsoleColor)
            On Error Resume Next
            RaiseEvent XYBColorChange(X, Y, _XYBColor(X, Y), value, Me)
            If ContinueChange = True Then
                _XYBColor(X, Y) = value
            End If
        End Set
    End Property
    ''' <summary>
    ''' Setting this to False hides the glyph behind InvisibleChar in both renderers; the stored
    ''' glyph and colours are kept for when it is set back.
    ''' </summary>
    Public Property XYVisible(ByVal X As Integer, ByVal Y As Integer) As Boolean
        Get
            On Error Resume Next
            Return _XYVisible(X, Y)
        End Get
        Set(ByVal value As Boolean)
            On Error Resume Next
            RaiseEvent XYVisibleChange(X, Y, _XYVisible(X, Y), value, Me)
            If ContinueChange = True Then
                _XYVisible(X, Y) = value
            End If
        End Set
    End Property
    Public Property BckChar() As Char
        Get
            On Error Resume Next
            Return _BckChar
        End Get
        Set(ByVal value As Char)
            On Error Resume Next
            RaiseEvent BCharChange(_BckChar, value, Me)
            If ContinueChange = True Then
                _BckChar = value
            End If
        End Set
    End Property
    Public Property BckColor() As ConsoleColor
        Get
            On Error Resume Next
            Return _BckColor
        End Get
        Set(ByVal value As ConsoleColor)
            On Error Resume Next
            RaiseEvent BCharColorChange(_BckColor, value, Me)
            If ContinueChange = True Then
                _BckColor = value
            End If
        End Set
    End Property
    Public Property BckBackColor() As ConsoleColor
        Get
            On Error Resume Next
            Return _BckBackColor
        End Get
        Set(ByVal value As ConsoleColor)
            On Error Resume Next
            RaiseEvent BCharBColorChange(_BckBackColor, value, Me)
            If ContinueChange = True Then
                _BckBackColor = value
            End If
        End Set
    End Property
    ''' <summary>
    ''' This is the highest valid X index, so the map is MaxX + 1 cells wide.
    ''' </summary>
    Public ReadOnly Property MaxX() As Integer
        Get
            Return _MaxX
        End Get
    End Property
    Public ReadOnly Property MaxY() As Integer
        Get
            Return _MaxY
        End Get
    End Property
    Public Property InvisibleChar() As Char
        Get
            On Error Resume Next
            Return _InvisibleChar
        End Get
        Set(ByVal value As Char)
            On Error Resume Next
            RaiseEvent InvisibleCharChange(_InvisibleChar, value, Me)
            If ContinueChange = True Then
                _InvisibleChar = value
            End If
        End Set
    End Property
    ''' <summary>
    ''' Only Draw reads the light level; DrawStrng ignores it.
    ''' </summary>
    Public Property XYLight(ByVal X As Integer, ByVal Y As Integer) As LightIntensity
        Get
            On Error Resume Next
            Return _XYLight(X, Y)
        End Get
        Set(ByVal value As LightIntensity)
            On Error Resume Next
            RaiseEvent XYLightChange(X, Y, _XYLight(X, Y), value, Me)
            If ContinueChange = True Then
                _XYLight(X, Y) = value
            End If
        End Set
    End Property
    ''' <summary>
    ''' The value is stored as a Boolean but typed Object. A set goes through CBool, so True, False,
    ''' their strings or a number (non-zero meaning True) are accepted.
    ''' </summary>
    Public Property ContinueChange() As Object
        Get
            Return _ContinueChange
        End Get
        Set(ByVal value As Object)
            _ContinueChange = CBool(value)
        End Set
    End Property

    ''' <summary>
    ''' Each event is raised synchronously from the matching setter, before the value is stored.
    ''' This is the map being changed, so one handler can serve several maps.
    ''' </summary>
    Public Event XYChange(ByVal X As Integer, ByVal Y As Integer, ByVal Before As Char, ByVal After As Char, ByVal This As Map)
    Public Event XYColorChange(ByVal X As Integer, ByVal Y As Integer, ByVal Before As ConsoleColor, ByVal After As ConsoleColor, ByVal This As Map)
    Public Event XYBColorChange(ByVal X As Integer, ByVal Y As Integer, ByVal Before As ConsoleColor, ByVal After As ConsoleColor, ByVal This As Map)
    Public Event XYVisibleChange(ByVal X As Integer, ByVal Y As Integer, ByVal Before As Boolean, ByVal After As Boolean, ByVal This As Map)
    Public Event BCharChange(ByVal Before As Char, ByVal After As Char, ByVal This As Map)
    Public Event BCharColorChange(ByVal Before As ConsoleColor, ByVal After As ConsoleColor, ByVal This As Map)
    Public Event BCharBColorChange(ByVal Before As ConsoleColor, ByVal After As ConsoleColor, ByVal This As Map)
    Public Event InvisibleCharChange(ByVal Before As Char, ByVal After As Char, ByVal This As Map)
    Public Event XYLightChange(ByVal X As Integer, ByVal Y As Integer, ByVal Before As LightIntensity, ByVal After As LightIntensity, ByVal This As Map)

    ''' <summary>
    ''' The arrays are cloned, so later edits to the live grids leave the snapshot unchanged. A
    ''' second call replaces the earlier snapshot rather than adding to it.
    ''' </summary>
    Public Sub MapBackup()
        _MBackUp.Clear()

        _MBackUp.Add(_XY.Clone())
        _MBackUp.Add(_XYColor.Clone())
        _MBackUp.Add(_XYBColor.Clone())
        _MBackUp.Add(_XYVisible.Clone())

        _MBackUp.Add(_BckChar)
        _MBackUp.Add(_BckColor)
        _MBackUp.Add(_BckBackColor)

        _MBackUp.Add(_InvisibleChar)
        _MBackUp.Add(_XYLight.Clone())
    End Sub
    ''' <summary>
    ''' Restore bypasses the setters, so it raises no change events and does not consult
    ''' ContinueChange. If it is called before any MapBackup, the list is empty and the first index
    ''' throws ArgumentOutOfRangeException.
    ''' </summary>
    Public Sub Restore()

        ' Copies are put back, so edits after a Restore leave the backup as it was.
        _XY = CType(_MBackUp(0), Char(,)).Clone()
        _XYColor = CType(_MBackUp(1), ConsoleColor(,)).Clone()
        _XYBColor = CType(_MBackUp(2), ConsoleColor(,)).Clone()
        _XYVisible = CType(_MBackUp(3), Boolean(,)).Clone()

        _BckChar = CType(_MBackUp(4), Char)
        _BckColor = CType(_MBackUp(5), ConsoleColor)
        _BckBackColor = CType(_MBackUp(6), ConsoleColor)

        _InvisibleChar = CType(_MBackUp(7), Char)
        _XYLight = CType(_MBackUp(8), LightIntensity(,)).Clone()
    End Sub
    ''' <summary>
    ''' MxX and MxY are upper bounds, not sizes: New(79, 24, ...) gives 80 by 25 cells. Every cell
    ''' starts with the background glyph and colours, visible and at Med light. The fields are
    ''' written directly, so New raises no events.
    ''' </summary>
    Public Sub New(ByVal MxX As Integer, ByVal MxY As Integer, ByVal BChar As Char, ByVal BCharColor As ConsoleColor, ByVal BCharBColor As ConsoleColor, ByVal IC As Char)
        Dim X As Integer
        Dim Y As Integer

        ReDim _XY(MxX, MxY)
        ReDim _XYColor(MxX, MxY)
        ReDim _XYBColor(MxX, MxY)
        ReDim _XYVisible(MxX, MxY)
        ReDim _XYLight(MxX, MxY)

        For X = 0 To MxX
            For Y = 0 To MxY
                _XY(X, Y) = BChar
                _XYColor(X, Y) = BCharColor
                _XYBColor(X, Y) = BCharBColor
                _XYVisible(X, Y) = True
                _XYLight(X, Y) = LightIntensity.Med
            Next Y
        Next X

        _BckChar = BChar
        _BckColor = BCharColor
        _BckBackColor = BCharBColor

        _MaxX = MxX
        _MaxY = MxY
        _InvisibleChar = IC
    End Sub

    ''' <summary>
    ''' Builds the text row by row, with Y outer and X inner, and ends every row, the last one
    ''' included, with vbCrLf; colours and light are ignored. For MaxX = 2 and MaxY = 1 the result
    ''' is 3 characters, a line break, 3 more characters and another line break.
    ''' </summary>
    Public Function DrawStrng() As String
        Dim X As Integer
        Dim Y As Integer
        Dim Result As String

        For Y = 0 To Me.MaxY
            For X = 0 To Me.MaxX
                If Me.XYVisible(X, Y) = True Then
                    Result += CStr(Me.XY(X, Y))
                Else
                    Result += CStr(Me.InvisibleChar)
                End If
            Next X
            Result += vbCrLf
        Next Y

        Return Result
    End Function
    ''' <summary>
    ''' Writes the cells column by column, with console coordinates equal to map coordinates. The
    ''' bounds are inclusive, and an EndX or EndY of 0 means through MaxX or MaxY. So Draw()
    ''' repaints the whole map, and Draw(5) draws columns 5 to MaxX.
    ''' </summary>
    Public Sub Draw(Optional ByVal InitialX As Integer = 0, Optional ByVal InitialY As Integer = 0, Optional ByVal EndX As Integer = 0, Optional ByVal EndY As Integer = 0)
        Dim X As Integer
        Dim Y As Integer

        If EndX = 0 Then EndX = Me.MaxX
        If EndY = 0 Then EndY = Me.MaxY

        ' The cursor is hidden while it jumps from cell to cell; at the end it is shown again and
        ' the colours are reset.
        Console.CursorVisible = False
        For X = InitialX To EndX
            For Y = InitialY To EndY
                Console.CursorTop = Y
                Console.CursorLeft = X

                ' The light level decides the colours: Med uses the stored ones, Low darkens the
                ' foreground, and Not blacks the cell out. A light value that matches none of
                ' these cases leaves that console cell as it was.
                Select Case Me.XYLight(X, Y)
                    Case LightIntensity.Low
                        ' Visibility is checked before colour, so a hidden cell at Low light draws
                        ' InvisibleChar in the background colours without dimming.
                        If Me.XYVisible(X, Y) = True Then
                            ' Each bright colour maps to its dark counterpart, and White maps
                            ' to Gray. Colours not listed here, DarkGray among them, have no
                            ' darker one and are written in their own colours.
                            Select Case Me.XYColor(X, Y)
                                Case ConsoleColor.Blue
                                    Console.ForegroundColor = ConsoleColor.DarkBlue
                                    Console.BackgroundColor = Me.XYBColor(X, Y)
                                    Console.Write(Me.XY(X, Y))
                                Case ConsoleColor.Cyan
                                    Console.ForegroundColor = ConsoleColor.DarkCyan
                                    Console.BackgroundColor = Me.XYBColor(X, Y)
                                    Console.Write(Me.XY(X, Y))
                                Case ConsoleColor.Gray
                                    Console.ForegroundColor = ConsoleColor.DarkGray
                                    Console.BackgroundColor = Me.XYBColor(X, Y)
                                    Console.Write(Me.XY(X, Y))
                                Case ConsoleColor.Green
                                    Console.ForegroundColor = ConsoleColor.DarkGreen
                                    Console.BackgroundColor = Me.XYBColor(X, Y)
                                    Console.Write(Me.XY(X, Y))
                                Case ConsoleColor.Magenta
                                    Console.ForegroundColor = ConsoleColor.DarkMagenta
                                    Console.BackgroundColor = Me.XYBColor(X, Y)
                                    Console.Write(Me.XY(X, Y))
                                Case ConsoleColor.Red
                                    Console.ForegroundColor = ConsoleColor.DarkRed
                                    Console.BackgroundColor = Me.XYBColor(X, Y)
                                    Console.Write(Me.XY(X, Y))
                                Case ConsoleColor.White
                                    Console.ForegroundColor = ConsoleColor.Gray
                                    Console.BackgroundColor = Me.XYBColor(X, Y)
                                    Console.Write(Me.XY(X, Y))
                                Case ConsoleColor.Yellow
                                    Console.ForegroundColor = ConsoleColor.DarkYellow
                                    Console.BackgroundColor = Me.XYBColor(X, Y)
                                    Console.Write(Me.XY(X, Y))
                                Case Else
                                    Console.ForegroundColor = Me.XYColor(X, Y)
                                    Console.BackgroundColor = Me.XYBColor(X, Y)
                                    Console.Write(Me.XY(X, Y))
                            End Select
                        Else
                            ' Hidden cells show InvisibleChar in the map's background colours, not
                            ' in the cell's own colours.
                            Console.ForegroundColor = Me.BckColor
                            Console.BackgroundColor = Me.BckBackColor
                            Console.Write(Me.InvisibleChar)

                        End If
                    Case LightIntensity.Med
                        If Me.XYVisible(X, Y) = True Then
                            Console.ForegroundColor = Me.XYColor(X, Y)
                            Console.BackgroundColor = Me.XYBColor(X, Y)
                            Console.Write(Me.XY(X, Y))
                        Else
                            Console.ForegroundColor = Me.BckColor
                            Console.BackgroundColor = Me.BckBackColor
                            Console.Write(Me.InvisibleChar)
                        End If
                    ' An unlit cell writes InvisibleChar black on black whatever its visibility,
                    ' so even a visible glyph is hidden.
                    Case LightIntensity.Not
                        Console.ForegroundColor = ConsoleColor.Black
                        Console.BackgroundColor = ConsoleColor.Black
                        Console.Write(Me.InvisibleChar)
                End Select
            Next Y
        Next X

        Console.ResetColor()
        Console.CursorVisible = True
    End Sub
    ''' <summary>
    ''' Sets the one cell (X, Y) through the cell properties, so change events are raised, a veto
    ''' holds and a cell off the map changes nothing. With JTurn ("just turn") only the
    ''' visibility and the light are set; glyph and colours stay as they are.
    ''' </summary>
    Public Sub Point(ByVal X As Integer, ByVal Y As Integer, ByVal G As Char, ByVal C As ConsoleColor, ByVal BC As ConsoleColor, ByVal Visible As Boolean, Optional ByVal Light As LightIntensity = LightIntensity.Med, Optional ByVal JTurn As Boolean = False)
        ' Each assignment goes through its own property, so up to five events are raised in the
        ' order glyph, colour, background, visibility, light. A veto during an early one also
        ' blocks the rest, because ContinueChange stays False.
        If JTurn = False Then
            Me.XY(X, Y) = G
            Me.XYColor(X, Y) = C
            Me.XYBColor(X, Y) = BC
        End If
        Me.XYVisible(X, Y) = Visible
        Me.XYLight(X, Y) = Light
    End Sub
    ''' <summary>
    ''' Sets Lenght cells starting at (X, Y), the start included, moving one cell per step along
    ''' Direction, with Y growing downward. From (2, 5) with Lenght 3 and UpRight the cells are (2,
    ''' 5), (3, 4) and (4, 3). A Lenght of 0 or less, or a direction not listed, sets nothing, and
    ''' Point skips any cells that leave the map.
    ''' </summary>
    Public Sub Line(ByVal X As Integer, ByVal Y As Integer, ByVal G As Char, ByVal Lenght As Integer, ByVal Direction As Directions, ByVal C As ConsoleColor, ByVal BC As ConsoleColor, ByVal Visible As Boolean, Optional ByVal Light As LightIntensity = LightIntensity.Med, Optional ByVal JTurn As Boolean = False)
        On Error Resume Next
        Dim N As Integer
        Select Case Direction
            Case Directions.Up
                For N = 0 To Lenght - 1
                    Point(X, Y - N, G, C, BC, Visible, Light, JTurn)
                Next N
            Case Directions.Down
                For N = 0 To Lenght - 1
                    Point(X, Y + N, G, C, BC, Visible, Light, JTurn)
                Next N
            Case Directions.Left
                For N = 0 To Lenght - 1
                    Point(X - N, Y, G, C, BC, Visible, Light, JTurn)
                Next N
            Case Directions.Right
                For N = 0 To Lenght - 1
                    Point(X + N, Y, G, C, BC, Visible, Light, JTurn)
                Next N
            Case Directions.UpLeft
                For N = 0 To Lenght - 1
                    Point(X - N, Y - N, G, C, BC, Visible, Light, JTurn)
                Next N
            Case Directions.UpRight
                For N = 0 To Lenght - 1
                    Point(X + N, Y - N, G, C, BC, Visible, Light, JTurn)
                Next N
            Case Directions.DownLeft
                For N = 0 To Lenght - 1
                    Point(X - N, Y + N, G, C, BC, Visible, Light, JTurn)
                Next N
            Case Directions.DownRight
                For N = 0 To Lenght - 1
                    Point(X + N, Y + N, G, C, BC, Visible, Light, JTurn)
                Next N
        End Select
    End Sub
    ''' <summary>
    ''' Direction is the way the triangle opens from its apex at (X, Y). Two diagonals of Sides
    ''' cells each run from the apex, and a base of 2 * Sides - 1 cells joins their far ends. For
    ''' Down with apex (5, 0) and Sides 3, the diagonals end at (3, 2) and (7, 2), and the base
    ''' covers (3, 2) to (7, 2).
    ''' </summary>
    Public Sub Triangle(ByVal X As Integer, ByVal Y As Integer, ByVal G As Char, ByVal Direction As Directions, ByVal Sides As Integer, ByVal C As ConsoleColor, ByVal BC As ConsoleColor, ByVal Visible As Boolean, Optional ByVal Light As LightIntensity = LightIntensity.Med, Optional ByVal JTurn As Boolean = False)
        On Error Resume Next
        Select Case Direction
            Case Directions.Down
                Line(X, Y, G, Sides, Directions.DownLeft, C, BC, Visible, Light, JTurn)
                Line(X, Y, G, Sides, Directions.DownRight, C, BC, Visible, Light, JTurn)
                Line(X - (Sides - 1), Y + (Sides - 1), G, Sides + Sides - 1, Directions.Right, C, BC, Visible, Light, JTurn)
            Case Directions.Left
                Line(X, Y, G, Sides, Directions.UpLeft, C, BC, Visible, Light, JTurn)
                Line(X, Y, G, Sides, Directions.DownLeft, C, BC, Visible, Light, JTurn)
                ' For Left the base is vertical: it starts at the lower diagonal's end, (X -
                ' (Sides - 1), Y + (Sides - 1)), and runs Up for 2 * Sides - 1 cells to the end of
                ' the upper diagonal.
                Line(X - (Sides - 1), Y + (Sides - 1), G, Sides + Sides - 1, Directions.Up, C, BC, Visible, Light, JTurn)
            Case Directions.Right
                Line(X, Y, G, Sides, Directions.UpRight, C, BC, Visible, Light, JTurn)
                Line(X, Y, G, Sides, Directions.DownRight, C, BC, Visible, Light, JTurn)
                Line(X + (Sides - 1), Y + (Sides - 1), G, Sides + Sides - 1, Directions.Up, C, BC, Visible, Light, JTurn)
            Case Directions.Up
                Line(X, Y, G, Sides, Directions.UpLeft, C, BC, Visible, Light, JTurn)
                Line(X, Y, G, Sides, Directions.UpRight, C, BC, Visible, Light, JTurn)
                Line(X - (Sides - 1), Y - (Sides - 1), G, Sides + Sides - 1, Directions.Right, C, BC, Visible, Light, JTurn)
        End Select
    End Sub
    ''' <summary>
    ''' Draws the outline as Triangle does, then fills it with ever smaller triangles of the same
    ''' direction. A Black FillColor or FillBColor, and a FillChar of Nothing, fall back to the
    ''' outline's C, BC and G, so the fill is black only when the outline colours are black too.
    ''' </summary>
    Public Sub TriangleFilled(ByVal X As Integer, ByVal Y As Integer, ByVal G As Char, ByVal Direction As Directions, ByVal Sides As Integer, ByVal C As ConsoleColor, ByVal BC As ConsoleColor, ByVal Visible As Boolean, Optional ByVal FillChar As Char = "", Optional ByVal FillColor As ConsoleColor = ConsoleColor.Black, Optional ByVal FillBColor As ConsoleColor = ConsoleColor.Black, Optional ByVal Light As LightIntensity = LightIntensity.Med, Optional ByVal JTurn As Boolean = False)
        On Error Resume Next
        Dim N As Integer
        If FillBColor = ConsoleColor.Black Then FillBColor = BC
        If FillColor = ConsoleColor.Black Then FillColor = C
        If FillChar = Nothing Then FillChar = G
        Select Case Direction
            Case Directions.Down
                Line(X, Y, G, Sides, Directions.DownLeft, C, BC, Visible, Light, JTurn)
                Line(X, Y, G, Sides, Directions.DownRight, C, BC, Visible, Light, JTurn)
                Line(X - (Sides - 1), Y + (Sides - 1), G, Sides + Sides - 1, Directions.Right, C, BC, Visible, Light, JTurn)

                ' Layer N has its apex N cells inward and a side of Sides - N - 1, so it lies just
                ' inside the layer before it. For Down with apex (5, 0) and Sides 4, layer 1
                ' covers (5, 1), (4, 2), (5, 2) and (6, 2), and layer 2 covers (5, 2) again. Later
                ' layers have a side of 0 or less and set nothing.
                For N = 1 To Sides
                    Triangle(X, Y + N, FillChar, Direction, Sides - N - 1, FillColor, FillBColor, Visible, Light, JTurn)
                Next N

            Case Directions.Left
                Line(X, Y, G, Sides, Directions.UpLeft, C, BC, Visible, Light, JTurn)
                Line(X, Y, G, Sides, Directions.DownLeft, C, BC, Visible, Light, JTurn)
                Line(X - (Sides - 1), Y + (Sides - 1), G, Sides + Sides - 1, Directions.Up, C, BC, Visible, Light, JTurn)

                For N = 1 To Sides
                    ' For Left and Right the apex steps along X; for Up and Down it steps along Y.
                    Triangle(X - N, Y, FillChar, Direction, Sides - N - 1, FillColor, FillBColor, Visible, Light, JTurn)
                Next N

            Case Directions.Right
                Line(X, Y, G, Sides, Directions.UpRight, C, BC, Visible, Light, JTurn)
                Line(X, Y, G, Sides, Directions.DownRight, C, BC, Visible, Light, JTurn)
                Line(X + (Sides - 1), Y + (Sides - 1), G, Sides + Sides - 1, Directions.Up, C, BC, Visible, Light, JTurn)

                For N = 1 To Sides
                    Triangle(X + N, Y, FillChar, Direction, Sides - N - 1, FillColor, FillBColor, Visible, Light, JTurn)
                Next N
            Case Directions.Up
                Line(X, Y, G, Sides, Directions.UpLeft, C, BC, Visible, Light, JTurn)
                Line(X, Y, G, Sides, Directions.UpRight, C, BC, Visible, Light, JTurn)
                Line(X - (Sides - 1), Y - (Sides - 1), G, Sides + Sides - 1, Directions.Right, C, BC, Visible, Light, JTurn)

                For N = 1 To Sides
                    Triangle(X, Y - N, FillChar, Direction, Sides - N - 1, FillColor, FillBColor, Visible, Light, JTurn)
                Next N
        End Select
    End Sub
    ''' <summary>
    ''' SideA is the width along X and SideB the height along Y, both counted in cells with the
    ''' corners included, and the corner cells are set twice. X = 1, Y = 1, SideA = 4, SideB = 3
    ''' gives the top row (1..4, 1), the bottom row (1..4, 3) and the columns at X = 1 and X = 4.
    ''' </summary>
    Public Sub Rectangle(ByVal X As Integer, ByVal Y As Integer, ByVal SideA As Integer, ByVal SideB As Integer, ByVal G As Char, ByVal C As ConsoleColor, ByVal BC As ConsoleColor, ByVal Visible As Boolean, Optional ByVal Light As LightIntensity = LightIntensity.Med, Optional ByVal JTurn As Boolean = False)
        On Error Resume Next
        Line(X, Y, G, SideA, Directions.Right, C, BC, Visible, Light, JTurn)
        Line(X, Y, G, SideB, Directions.Down, C, BC, Visible, Light, JTurn)

        Line(X, Y + (SideB - 1), G, SideA, Directions.Right, C, BC, Visible, Light, JTurn)
        Line(X + (SideA - 1), Y, G, SideB, Directions.Down, C, BC, Visible, Light, JTurn)
    End Sub
    ''' <summary>
    ''' Draws the same outline as Rectangle, then gives every inner cell the fill. Black fill
    ''' colours and a FillChar of Nothing fall back to the outline's values, as in TriangleFilled.
    ''' </summary>
    Public Sub RectangleFilled(ByVal X As Integer, ByVal Y As Integer, ByVal SideA As Integer, ByVal SideB As Integer, ByVal G As Char, ByVal C As ConsoleColor, ByVal BC As ConsoleColor, ByVal Visible As Boolean, Optional ByVal FillChar As Char = "", Optional ByVal FillColor As ConsoleColor = ConsoleColor.Black, Optional ByVal FillBColor As ConsoleColor = ConsoleColor.Black, Optional ByVal Light As LightIntensity = LightIntensity.Med, Optional ByVal JTurn As Boolean = False)
        On Error Resume Next
        Dim rX As Integer
        Dim rY As Integer

        Line(X, Y, G, SideA, Directions.Right, C, BC, Visible, Light, JTurn)
        Line(X, Y, G, SideB, Directions.Down, C, BC, Visible, Light, JTurn)

        Line(X, Y + (SideB - 1), G, SideA, Directions.Right, C, BC, Visible, Light, JTurn)
        Line(X + (SideA - 1), Y, G, SideB, Directions.Down, C, BC, Visible, Light, JTurn)

        If FillBColor = ConsoleColor.Black Then FillBColor = BC
        If FillColor = ConsoleColor.Black Then FillColor = C
        If FillChar = Nothing Then FillChar = G

        ' The interior runs from one cell inside each edge. With SideA or SideB of 2 or less the
        ' loops are empty and only the outline remains. For the 4 by 3 example under Rectangle,
        ' the fill covers (2, 2) and (3, 2).
        For rX = X + 1 To X + SideA - 2
            For rY = Y + 1 To Y + SideB - 2
                Point(rX, rY, FillChar, FillColor, FillBColor, Visible, Light, JTurn)
            Next rY
        Next rX
    End Sub
    ''' <summary>
    ''' Writes the characters returned by Functions.SplitString left to right from (X, Y), one
    ''' column each. Each cell is made visible at Med light, and its glyph and colours are replaced;
    ''' Point drops characters that fall past the right edge.
    ''' </summary>
    Public Sub Text(ByVal T As String, ByVal X As Integer, ByVal Y As Integer, ByVal CL As ConsoleColor, ByVal BC As ConsoleColor)
        On Error Resume Next
        Dim CarArr() As Char
        Dim N As Integer
        Dim lFunctions As New Functions

        CarArr = lFunctions.SplitString(T)

        For N = 0 To UBound(CarArr)
            Point(X + N, Y, CarArr(N), CL, BC, True, LightIntensity.Med, False)
        Next N
    End Sub
    ''' <summary>
    ''' Each line of the file goes to its own row, line N at Y + N, all starting at column X and in
    ''' the same colours. Because of On Error Resume Next, no exception leaves this method,
    ''' including one from reading the file.
    ''' </summary>
    Public Sub File(ByVal F As String, ByVal X As Integer, ByVal Y As Integer, ByVal Cl As ConsoleColor, ByVal Bc As ConsoleColor)
        On Error Resume Next
        Dim Lns() As String = IO.File.ReadAllLines(F)
        Dim N As Integer
        For N = 0 To UBound(Lns)
            Text(Lns(N), X, Y + N, Cl, Bc)
        Next N
    End Sub
End Class
