''' <summary>
''' Main runs once, on a background STA thread, for all of these; each test starts from the menu and
''' reads the program's own state.
''' </summary>
Public Class GameTests
    Shared Sub New()
        Dim game As New Thread(AddressOf modMain.Main) With {.IsBackground = True}
        game.SetApartmentState(ApartmentState.STA)
        game.Start()
    End Sub

    ''' <summary>
    ''' Leaves any game, puts the players at rest at the given places with 3 lives, and picks menu
    ''' entry 0 to 3 (Enter is left to the caller on the credits).
    ''' </summary>
    Private Shared Sub Play(ByVal entry As Integer, ByVal x0 As Single, ByVal y0 As Single, Optional ByVal x1 As Single = 1000, Optional ByVal y1 As Single = 740)
        ' Space first, in case a game halts on a player's death; keys that a failed test held go up.
        Run("xdotool", "keyup Up w", Nothing)
        Run("xdotool", "keydown space", Nothing)
        Dim atMenu As Boolean = Hold("Escape", Function() Pixel() = MenuColour(0))
        Run("xdotool", "keyup space", Nothing)
        Assert.True(atMenu)
        TempObjectsToAdd.Clear()
        For Each p As clsObject In Player
            p.V = 0 : p.R = 0 : p.XV = 0 : p.YV = 0
        Next
        Player(0).X = x0 : Player(0).Y = y0 : Player(1).X = x1 : Player(1).Y = y1
        PlayerLives(0) = 3 : PlayerLives(1) = 3
        ' The game's first frame sets it back to 0.
        Player(0).XV = 1
        For i As Integer = 1 To entry
            Dim colour As String = MenuColour(i)
            Assert.True(Hold("Down", Function() Pixel() = colour))
        Next
        If entry < 2 Then Assert.True(Hold("Return", Function() Player(0).XV = 0))
    End Sub

    Private Shared Function Find(ByVal surface As Integer, Optional ByVal owner As clsObject = Nothing) As clsObject
        Return Objects.ToArray().OfType(Of clsObject)().FirstOrDefault(Function(o) o.Surface = surface AndAlso o.Owner Is owner)
    End Function

    <Fact>
    Public Sub TwoPlayersSteerFireAndDropMinesWithTheirOwnKeys()
        Play(1, 100, 100, 900, 600)
        Dim keys()() As String = {New String() {"Up", "Left", RightCtrl, RightShift}, New String() {"w", "a", "Control_L", "Shift_L"}}
        Dim dropped As New List(Of clsObject)
        For p As Integer = 0 To 1
            Dim self As clsObject = Player(p), other As clsObject = Player(1 - p)
            Dim otherV As Single = other.V, otherR As Single = other.R

            Assert.True(Hold(keys(p)(3), Function() Find(iMinaSurfaceNr, self) IsNot Nothing))
            Dim mine As clsObject = Find(iMinaSurfaceNr, self)
            Assert.Equal(0, mine.XV)
            Assert.Equal(0, mine.YV)

            ' Turn, then drive at full speed and fire.
            Run("xdotool", "keydown " & keys(p)(0), Nothing)
            Assert.True(Hold(keys(p)(1), Function() self.R < -0.3))
            Assert.True(WaitFor(Function() self.V < -6.9))
            Assert.True(Hold(keys(p)(2), Function() Find(iSkottSurfaceNr, self) IsNot Nothing))
            Dim shot As clsObject = Find(iSkottSurfaceNr, self)
            Assert.Equal(self.XV * 3, shot.XV, 3)
            Assert.Equal(self.YV * 3, shot.YV, 3)
            Run("xdotool", "keyup " & keys(p)(0), Nothing)

            Assert.True(other.V >= otherV)
            Assert.Equal(otherR, other.R)
            dropped.Add(shot)
            dropped.Add(mine)
        Next
        ' Shots last 20 frames and mines 70: they leave when their TTL runs out.
        For Each o As clsObject In dropped
            Assert.True(WaitFor(Function() Not Objects.Contains(o)))
            Assert.Equal(0, o.TTL)
        Next
        Assert.True(Hold("Escape", Function() Pixel() = MenuColour(0)))
    End Sub

    <Fact>
    Public Sub OnePlayerGameLeavesPlayerTwoOutOfPlay()
        Play(0, 500, 400)
        Run("xdotool", "keydown w", Nothing)
        Assert.True(Hold("Up", Function() Player(0).V < -3))
        Run("xdotool", "keyup w", Nothing)
        Assert.Equal(0, Player(1).V)
        ' A jellyfish drifting right over player 2's place, as a timer adds it, hits nothing there.
        Dim jellyfish As New clsObject(iManetSurfaceNr, 900, 740, 5, 0)
        TempObjectsToAdd.Add(jellyfish)
        Assert.True(WaitFor(Function() jellyfish.X < 0))
        Assert.Equal(740, Player(1).Y)
        Assert.DoesNotContain(Player(1), Objects.ToArray())
    End Sub

    <Fact>
    Public Sub LeavingAGameStopsItsTimers()
        Play(0, 500, 400)
        Assert.True(Hold("Escape", Function() Pixel() = MenuColour(0)))
        TempObjectsToAdd.Clear()
        ' A game's timer adds a jellyfish every 10 s.
        Thread.Sleep(10500)
        Assert.Empty(TempObjectsToAdd)
    End Sub

    <Fact>
    Public Sub OwnShotsAndMinesNeverHitTheirPlayer()
        Play(0, 500, 400)
        For Each key As String In {RightCtrl, RightShift}
            Dim surface As Integer = If(key = RightCtrl, iSkottSurfaceNr, iMinaSurfaceNr)
            Assert.True(Hold(key, Function() Find(surface, Player(0)) IsNot Nothing))
            Dim dropped As clsObject = Find(surface, Player(0))
            Assert.True(WaitFor(Function() Not Objects.Contains(dropped)))
        Next
        Assert.Equal(3, PlayerLives(0))
    End Sub

    <Fact>
    Public Sub JellyfishAndMonstersCostALifeAndComeBackElsewhere()
        For Each key As String In {"KP_Add", "m"}
            Play(0, 10, 10)
            Dim c() As Integer = If(key = "m", {iMonsterSurfaceNr, iSplatSurfaceNr}, {iManetSurfaceNr, iBomSurfaceNr})
            ' Explosions and splats last 5 frames: look for them while waiting.
            Dim seen As New HashSet(Of Integer)
            Assert.True(Hold(key, Function()
                                       For Each o As clsObject In Objects.ToArray().OfType(Of clsObject)()
                                           seen.Add(o.Surface)
                                       Next
                                       Return PlayerLives(0) = 2 AndAlso seen.Contains(c(1))
                                   End Function))
            Assert.Contains(iBomSurfaceNr, seen)
            Assert.Contains(Player(0), Objects.ToArray())
            Assert.True(Player(0).X <> 10 OrElse Player(0).Y <> 10)
            Dim hit As clsObject = Find(c(0))
            Assert.True(hit.X > 30 OrElse hit.Y > 30)
        Next
    End Sub

    <Fact>
    Public Sub AtNoLivesTheGameHaltsUntilSpaceThenBothHaveThreeLives()
        Play(0, 10, 10)
        PlayerLives(0) = 1
        PlayerLives(1) = 2
        Assert.True(Hold("KP_Add", Function() PlayerLives(0) = 0))
        Dim jellyfish As clsObject = Find(iManetSurfaceNr)
        Dim x As Single = jellyfish.X, y As Single = jellyfish.Y
        ' Halted: no frame moves the jellyfish.
        Thread.Sleep(500)
        Assert.Equal(x, jellyfish.X)
        Assert.Equal(y, jellyfish.Y)
        Assert.True(Hold("space", Function() PlayerLives(0) = 3))
        Assert.Equal(3, PlayerLives(1))
    End Sub

    <Fact>
    Public Sub MonsterHeadsForTheNearerPlayer()
        ' Player 2 is nearer; in a one-player game the monster heads for player 1 all the same.
        For Each p As Integer In {1, 0}
            Play(p, 300, 500, 10, 100)
            Assert.True(Hold("m", Function() Find(iMonsterSurfaceNr) IsNot Nothing))
            Assert.True(WaitFor(Function() PlayerLives(p) = 2))
            Assert.Equal(3, PlayerLives(1 - p))
        Next
    End Sub

    <Fact>
    Public Sub CreditsStayUntilEnterThenTheMenuComesBack()
        Play(2, 500, 400)
        Assert.True(Hold("Return", Function() Pixel() = CreditsColour))
        Assert.Equal(CreditsColour, Pixel())
        Assert.True(Hold("Return", Function() Pixel() = MenuColour(0)))
    End Sub
End Class
