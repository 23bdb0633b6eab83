' Runs a full-screen DirectDraw and DirectInput game. Main shows a borderless maximized form,
' starts modDD and modDI, loads every bitmap into a surface index kept in a module field, creates
' the two players, then cycles forever through Intro, Menu and the chosen action. MainLoop runs
' one frame per pass: it reads keys, steers the players, moves, wraps and ages every object in
' Objects, tests all pairs for overlap, draws light onto the iVit surface and sprites onto
' surfBackBuffer, then flips. Objects is not changed while it is enumerated; hits go to
' TempObjectsToRemove and spawns to TempObjectsToAdd, which the timer handlers also fill from
' their own threads.
Option Explicit On

Imports System.Windows.Forms
Imports System.Timers


Module modMain

    Public DX As DxVBLib.DirectX7 = New DxVBLib.DirectX7

    Public frmDD As frmMain = New frmMain

    ''' <summary>
    ''' Win32 ShowCursor: Main passes 0 to hide the cursor before the menus and 1 to show it again
    ''' before ending.
    ''' </summary>
    Private Declare Function ShowCursor Lib "user32" (ByVal bShow As Integer) As Integer

    ''' <summary>
    ''' Two elements, indexed 0 and 1. The same two objects are reused in every game, and MainLoop
    ''' puts them back into Objects at each start.
    ''' </summary>
    Public Player(1) As clsObject
    ''' <summary>
    ''' Lives start at 3. When either player reaches 0, both are reset to 3 and play goes on.
    ''' </summary>
    Public PlayerLives(1) As Integer

    ''' <summary>
    ''' Each field holds the index LoadSurface returned. The collision code compares an object's
    ''' Surface against these to tell explosions, mines and monsters apart.
    ''' </summary>
    Public iManetSurfaceNr As Integer
    Public iSkottSurfaceNr As Integer
    Public iBomSurfaceNr As Integer
    Public iMonsterSurfaceNr As Integer
    Public iSplatSurfaceNr As Integer
    Public iRedSurfaceNr As Integer
    Public iRedSurfaceNr2 As Integer
    Public iMinaSurfaceNr As Integer
    
    ''' <summary>
    ''' One full-screen menu image per highlighted item, chosen by Menu's br value 1 to 4.
    ''' </summary>
    Public MenuO As Integer
    Public MenuT As Integer
    Public MenuC As Integer
    Public MenuE As Integer
    Public credits As Integer
    Public Objects As New ArrayList
    ''' <summary>
    ''' Filled during the frame pass and emptied after it. An object hit by several others in one
    ''' frame is listed once per hit.
    ''' </summary>
    Public TempObjectsToRemove As New ArrayList
    ''' <summary>
    ''' Wrapped with Synchronized because System.Timers.Timer raises Elapsed on thread-pool threads,
    ''' which add to this list while the frame loop runs.
    ''' </summary>
    Public TempObjectsToAdd As ArrayList = ArrayList.Synchronized(New ArrayList)

    ''' <summary>
    ''' Surface index of the light layer. It is cleared each frame, drawn on with rays, then laid
    ''' over the back buffer with a source color key.
    ''' </summary>
    Public iVit As Integer

    <STAThread()> _
    Sub Main()
        ' Called with no argument, so it writes a blank console line.
        Dump()
        Dump(Application.ExecutablePath & " startup @ " & DateTime.Now.ToLocalTime().ToString)
        Dump("Displaying winform...")
        frmDD.Text = "Roter Schnee"
        frmDD.FormBorderStyle = FormBorderStyle.None
        frmDD.BackColor = Color.Thistle
        frmDD.WindowState = FormWindowState.Maximized
        frmDD.Show()
        Dump("Done.")

        Dump("Initializing DirectDraw...")
        modDD.Initialize()
        Dump("Done.")
        Dump("Initializing DirectInput...")
        modDI.Initialize()
        Dump("Done.")
        PlayerLives(0) = 3
        PlayerLives(1) = 3
        Dump("Loading surfaces...")
        iBomSurfaceNr = LoadSurface("bom.bmp")
        iManetSurfaceNr = LoadSurface("manet.bmp")
        iSkottSurfaceNr = LoadSurface("skott.bmp")
        iMonsterSurfaceNr = LoadSurface("kraken.bmp")
        iSplatSurfaceNr = LoadSurface("splat.bmp")
        iMinaSurfaceNr = LoadSurface("mina.bmp")
        iVit = LoadSurface("vit.bmp")
        iRedSurfaceNr = LoadSurface("ubåt2.bmp")
        iRedSurfaceNr2 = LoadSurface("ubåt2_b.bmp")
        MenuO = LoadSurface("Load_o.bmp")
        MenuT = LoadSurface("Load_t.bmp")
        MenuC = LoadSurface("Load_c.bmp")
        MenuE = LoadSurface("Load_e.bmp")
        credits = LoadSurface("credits.bmp")
        ' A TTL of -1 is decremented each frame and removal needs TTL to be exactly 0, so the
        ' players never expire by age. Owner Nothing makes a hit player respawn at a random spot
        ' instead of being dropped.
        Player(0) = New clsObject(iRedSurfaceNr, 10, 10, 0, 0, -1, Nothing, False)
        Objects.Add(Player(0))

        ' Player 2 starts near the bottom-right corner of the 1024x768 playfield.
        Player(1) = New clsObject(iRedSurfaceNr2, 1000, 740, 0, 0, -1, Nothing, False)
        Objects.Add(Player(1))


        Dump("Done.")
        ShowCursor(0)
        ' Only menu choice 4 leaves this loop, through End. Every other choice returns here and
        ' replays the intro.
        While True
            Intro()
            Select Case Menu()
                Case 1
                    MainLoop(1)
                    Outro()
                Case 2
                    MainLoop()
                    Outro()
                Case 3
                    ' Shows the credits image each frame until Enter is read as active, then falls
                    ' back to the intro.
                    Do
                        surfBackBuffer.BltFast(0, 0, Surfaces(credits).a, Surfaces(credits).srcRect, DxVBLib.CONST_DDBLTFASTFLAGS.DDBLTFAST_NOCOLORKEY)
                        surfPrimary.Flip(Nothing, DxVBLib.CONST_DDFLIPFLAGS.DDFLIP_WAIT)
                        CheckKeys()
                    Loop Until aKeys(DI_ENTER).Active
                Case 4
                    Outro()
                    ShowCursor(1)
                    Dump("Terminating DirectInput...")
                    modDI.Terminate()
                    Dump("Done.")
                    Dump("Terminating DirectDraw...")
                    modDD.Terminate()
                    Dump("Done.")
                    Dump("Issuing 'End' - bye!")
                    End
            End Select
        End While
    End Sub

    ''' <summary>
    ''' Draws a 2-pixel green-edged bar that grows from the centre to full height (i 1 to 383, 192
    ''' frames). It then widens from the centre to full width (j 1 to 497, 125 frames). Each frame
    ''' is first cleared with a box a little larger than the screen so its border lies off-screen.
    ''' </summary>
    Private Sub Intro()
        surfBackBuffer.SetFillColor(vbBlack)
        surfBackBuffer.SetFillStyle(0)
        surfBackBuffer.SetForeColor(vbGreen)
        Dim i As Integer
        Dim j As Integer
        For i = 1 To 384 Step 2
            surfBackBuffer.DrawBox(-1, -1, 1024 + 1, 768 + 1)
            surfBackBuffer.DrawBox(511, 384 - i, 513, 384 + i)
            surfPrimary.Flip(Nothing, DxVBLib.CONST_DDFLIPFLAGS.DDFLIP_WAIT)
        Next
        For j = 1 To 500 Step 4
            surfBackBuffer.DrawBox(-2, -2, 1024 + 2, 768 + 2)
            surfBackBuffer.DrawBox(512 - j, 0, 512 + j, 768)
            surfPrimary.Flip(Nothing, DxVBLib.CONST_DDFLIPFLAGS.DDFLIP_WAIT)
        Next
        surfBackBuffer.SetFillStyle(0)
        surfBackBuffer.SetFillColor(vbBlack)
        ' Leaves the fore colour set for later DrawBox calls, such as the clear at the top of each
        ' Menu frame.
        surfBackBuffer.SetForeColor(&HFFF00)

    End Sub

    Private Function Menu() As Integer
        ' br is the highlighted item, kept in 1..4. From 1, Up gives 0, which wraps to 4. From 4,
        ' Down gives 5, which wraps to 1.
        Dim br As Integer = 1
        While True
            surfBackBuffer.DrawBox(0, 0, 1024, 768)
            If br = 1 Then
                surfBackBuffer.BltFast(0, 0, Surfaces(MenuO).a, Surfaces(MenuO).srcRect, DxVBLib.CONST_DDBLTFASTFLAGS.DDBLTFAST_WAIT Or DxVBLib.CONST_DDBLTFASTFLAGS.DDBLTFAST_SRCCOLORKEY)
            End If
            If br = 2 Then
                surfBackBuffer.BltFast(0, 0, Surfaces(MenuT).a, Surfaces(MenuT).srcRect, DxVBLib.CONST_DDBLTFASTFLAGS.DDBLTFAST_WAIT Or DxVBLib.CONST_DDBLTFASTFLAGS.DDBLTFAST_SRCCOLORKEY)
            End If
            If br = 3 Then
                surfBackBuffer.BltFast(0, 0, Surfaces(MenuC).a, Surfaces(MenuC).srcRect, DxVBLib.CONST_DDBLTFASTFLAGS.DDBLTFAST_WAIT Or DxVBLib.CONST_DDBLTFASTFLAGS.DDBLTFAST_SRCCOLORKEY)
            End If
            If br = 4 Then
                surfBackBuffer.BltFast(0, 0, Surfaces(MenuE).a, Surfaces(MenuE).srcRect, DxVBLib.CONST_DDBLTFASTFLAGS.DDBLTFAST_WAIT Or DxVBLib.CONST_DDBLTFASTFLAGS.DDBLTFAST_SRCCOLORKEY)
            End If

            surfPrimary.Flip(Nothing, DxVBLib.CONST_DDFLIPFLAGS.DDFLIP_WAIT)
            CheckKeys()
            If aKeys(DI_UP).Active Then
                br -= 1
            End If
            If aKeys(DI_DOWN).Active Then
                br += 1
            End If
            If br = 0 Then
                br = 4
            End If
            If br = 5 Then
                br = 1
            End If
            If aKeys(DI_ENTER).Active Then
                Return br
            End If
        End While
    End Function

    ''' <summary>
    ''' Plays Intro's wipe in reverse: the wide box shrinks from 500 to 4 in steps of 4, then the
    ''' vertical bar shrinks from 384 to 2.
    ''' </summary>
    Private Sub Outro()
        surfBackBuffer.SetFillColor(vbBlack)
        Dim i As Integer
        For i = 500 To 1 Step -4
            surfBackBuffer.DrawBox(-2, -2, 1024 + 2, 768 + 2)
            surfBackBuffer.DrawBox(512 - i, 0, 512 + i, 768)
            surfPrimary.Flip(Nothing, DxVBLib.CONST_DDFLIPFLAGS.DDFLIP_WAIT)
        Next
        For i = 384 To 1 Step -2
            surfBackBuffer.DrawBox(-1, -1, 1024 + 1, 768 + 1)
            surfBackBuffer.DrawBox(511, 384 - i, 513, 384 + i)
            surfPrimary.Flip(Nothing, DxVBLib.CONST_DDFLIPFLAGS.DDFLIP_WAIT)
        Next
    End Sub

    ''' <summary>
    ''' nPlayers defaults to 2, and menu choice 1 passes 1. The per-player loops run over 0 to
    ''' nPlayers - 1, so in a one-player game player 2 takes no input and has no light cone.
    ''' </summary>
    Private Sub MainLoop(Optional ByVal nPlayers As Integer = 2)
        Objects.Clear()
        Objects.Add(Player(0))
        Objects.Add(Player(1))
        If nPlayers = 1 Then
            ' In one-player mode the second player is taken out of play: nothing hits it, and
            ' monsters chase player 1 alone.
            Objects.Remove(Player(1))
        End If
        Dim OtherPlayer As Integer

        ' Drifting objects arrive every 10 s and monsters every 60 s, for as long as the game
        ' runs. The timers are disposed when it ends.
        Dim timer As New System.Timers.Timer
        Dim timer_monster As New System.Timers.Timer

        AddHandler timer.Elapsed, AddressOf AddManet
        timer.Interval = 10000
        timer.Enabled = True
        timer.AutoReset = True

        AddHandler timer_monster.Elapsed, AddressOf AddMonster
        timer_monster.Interval = 60000
        timer_monster.Enabled = True
        timer_monster.AutoReset = True


        Dump("Entering Main loop")
        ' aKeys is refreshed by CheckKeys inside the loop, so Esc ends the game at the start of
        ' the frame after it is read.
        While Not aKeys(DI_ESC).Active

            ' Clears the light layer so each frame's rays start from a blank surface.
            Surfaces(iVit).a.SetFillColor(1118481)
            Surfaces(iVit).a.DrawBox(0, 0, 1024, 768)
            Surfaces(iVit).a.SetFillColor(0)

            Dim Entity As clsObject
            CheckKeys()

            ' Raw key codes 78 and 50 spawn a drifting object or a monster at (1,1) with velocity
            ' (1,1) each frame the key reads active.
            If aKeys(78).Active Then
                Objects.Add(New clsObject(iManetSurfaceNr, 1, 1, 1, 1, , , False))
            End If
            If aKeys(50).Active Then
                Objects.Add(New clsObject(iMonsterSurfaceNr, 1, 1, 1, 1, , , True))
            End If

            For p As Byte = 0 To (nPlayers - 1)

                ' Up and Down change speed V by 0.95 per held frame. Left and Right turn heading R
                ' by 0.06 radians per frame.
                If aKeys(PKeys.Up(p)).Pressed Then
                    Player(p).V -= 0.95
                End If

                If aKeys(PKeys.Down(p)).Pressed Then
                    Player(p).V += 0.95
                End If

                If aKeys(PKeys.Left(p)).Pressed Then
                    Player(p).R -= 0.06
                End If

                If aKeys(PKeys.Right(p)).Pressed Then
                    Player(p).R += 0.06
                End If

                ' Velocity follows from heading and speed. With R = 0 and V = 2, XV = 2 and YV =
                ' 0, so the player moves right; with R = π/2 it moves down, since screen y grows
                ' downward. This is computed before the clamp and decay below, so this frame can
                ' move at up to 7.95 and the 1% decay only shows next frame.
                Player(p).XV = Math.Cos(Player(p).R) * Player(p).V
                Player(p).YV = Math.Sin(Player(p).R) * Player(p).V


                ' A mine sits still at the player's position for 70 frames. Its owner is the
                ' player, so the owner's overlap with it is ignored.
                If aKeys(PKeys.Mine(p)).Active Then
                    Objects.Add(New clsObject(iMinaSurfaceNr, Player(p).X, Player(p).Y, 0, 0, 70, Player(p)))
                End If
                ' A shot travels at three times the player's velocity and lasts 20 frames. At V =
                ' 7 heading right, XV is 21.
                If aKeys(PKeys.Fire(p)).Active Then
                    Objects.Add(New clsObject(iSkottSurfaceNr, Player(p).X, Player(p).Y, Player(p).XV * 3, _
                        Player(p).YV * 3, 20, Player(p)))
                End If
                ' R changes by at most 0.06 per frame, so one correction of 2π keeps it within
                ' that range.
                If Player(p).R < -2 * Math.PI Then
                    Player(p).R += 2 * Math.PI
                End If
                If Player(p).R > 2 * Math.PI Then
                    Player(p).R -= 2 * Math.PI
                End If
                If Player(p).V > 7 Then
                    Player(p).V = 7
                End If
                If Player(p).V < -7 Then
                    Player(p).V = -7
                End If

                ' Speed decays 1% per frame with no input: 7 becomes 6.93, then about 6.86.
                Player(p).V *= 0.99
            Next

            surfBackBuffer.SetFillColor(&H3E3705)
            surfBackBuffer.DrawBox(0, 0, 1024, 768)
            For Each Entity In Objects
                ' Monsters steer by adding 1 per frame toward the target on each axis, capped at
                ' ±5. A monster at (100,100) chasing a player at (50,200) gets XV - 1 and YV + 1.
                ' On an axis where the two are level, nothing changes.
                If Entity.ÄrEttMonster Then
                    OtherPlayer = 0
                    ' The monster chases the nearer player by straight-line distance. On a tie, or in
                    ' a one-player game, it picks player 0.
                    If nPlayers = 2 And Math.Sqrt(Math.Pow(Player(1).X - Entity.X, 2) + Math.Pow(Player(1).Y - Entity.Y, 2)) < Math.Sqrt(Math.Pow(Player(0).X - Entity.X, 2) + Math.Pow(Player(0).Y - Entity.Y, 2)) Then
                        OtherPlayer = 1
                    End If

                    If Player(OtherPlayer).X < Entity.X Then
                        Entity.XV -= 1
                    End If
                    If Player(OtherPlayer).X > Entity.X Then
                        Entity.XV += 1
                    End If

                    If Player(OtherPlayer).Y < Entity.Y Then
                        Entity.YV -= 1
                    End If
                    If Player(OtherPlayer).Y > Entity.Y Then
                        Entity.YV += 1
                    End If

                    If Entity.XV > 5 Then Entity.XV = 5
                    If Entity.XV < -5 Then Entity.XV = -5

                    If Entity.YV > 5 Then Entity.YV = 5
                    If Entity.YV < -5 Then Entity.YV = -5


                End If


                ' Screen wrap: an object fully past the top (Y below -Height) reappears at 768,
                ' and one past 768 reappears at -Height. The X axis wraps the same way at 1024.
                Entity.Y += Entity.YV
                If Entity.Y < -Entity.Height Then
                    Entity.Y = 768
                End If
                If Entity.Y > 768 Then
                    Entity.Y = -Entity.Height
                End If

                Entity.X += Entity.XV
                If Entity.X < -Entity.Width Then
                    Entity.X = 1024
                End If
                If Entity.X > 1024 Then
                    Entity.X = -Entity.Width
                End If
                Entity.TTL -= 1
                ' Only an exact 0 removes an object, so any object whose TTL starts below 1 is
                ' never removed by age.
                If Entity.TTL = 0 Then
                    TempObjectsToRemove.Add(Entity)
                End If

                ' Tests every pair with strict axis-aligned box overlap, so edges that only touch
                ' do not count. Each overlapping pair is met twice, once from each side, and each
                ' visit queues the Other.
                For Each Other As clsObject In Objects

                    If (Entity.X < Other.X + Other.Width) And _
                        (Entity.X + Entity.Width > Other.X) Then

                        If (Entity.Y < Other.Y + Other.Height) And _
                            (Entity.Y + Entity.Height > Other.Y) Then
                            ' Skips self, owner links in either direction, explosion sprites as
                            ' the Other, and mine-on-mine overlaps. The replacement effect appears
                            ' at Entity's position for 5 frames and is owned by Entity, so it does
                            ' not collide with it.
                            If Not ((Other Is Entity) Or (Other.Owner Is Entity) Or (Entity.Owner Is Other)) And Not (Other.Surface = iBomSurfaceNr) And Not (Entity.Surface = iMinaSurfaceNr And Other.Surface = iMinaSurfaceNr) Then
                                TempObjectsToRemove.Add(Other)
                                If Other.Surface = iMonsterSurfaceNr Then
                                    TempObjectsToAdd.Add(New clsObject(iSplatSurfaceNr, Entity.X, Entity.Y, 0, 0, 5, Entity))
                                Else
                                    TempObjectsToAdd.Add(New clsObject(iBomSurfaceNr, Entity.X, Entity.Y, 0, 0, 5, Entity))
                                End If
                            End If
                        End If
                    End If

                Next

                ' Casts about 63 rays of length lightradius, 0.1 radians apart, from the object's
                ' centre. The starting angle is random each frame. A failed DrawLine is logged and
                ' the remaining rays are still drawn.
                Dim sr As Single = 6.28 * Rnd()
                For fr As Single = -3.14 + sr To 3.14 + sr Step 0.1
                    Try
                        Surfaces(iVit).a.DrawLine(Entity.X + (Entity.Width / 2), Entity.Y + (Entity.Height / 2), Entity.X + (Entity.Width / 2) + Math.Cos(fr) * Entity.lightradius, Entity.Y + (Entity.Height / 2) + Math.Sin(fr) * Entity.lightradius)
                    Catch ex As Exception
                        DumpError(ex)
                    End Try
                Next

                surfBackBuffer.BltFast(Entity.X, Entity.Y, Surfaces(Entity.Surface).a, Surfaces(Entity.Surface).srcRect, DxVBLib.CONST_DDBLTFASTFLAGS.DDBLTFAST_WAIT Or DxVBLib.CONST_DDBLTFASTFLAGS.DDBLTFAST_SRCCOLORKEY)

            Next

            ' A hit object with no owner, such as a player, is put back at a random position with
            ' each velocity sign flipped by a coin toss. An owned object such as a shot, mine or
            ' explosion is simply dropped.
            For Each Entity In TempObjectsToRemove
                Objects.Remove(Entity)
                If Entity.Owner Is Nothing Then
                    Entity.X = Int(Rnd() * 1024)
                    Entity.Y = Int(Rnd() * 768)
                    If Int(Rnd() * 2) = 1 Then Entity.YV = -Entity.YV
                    If Int(Rnd() * 2) = 1 Then Entity.XV = -Entity.XV
                    Objects.Add(Entity)
                End If
                ' Each entry for a player costs one life. At 0 the frame stops with a message
                ' until Space is held, then both players get 3 lives again.
                For p As Integer = 0 To (nPlayers - 1)
                    If Entity Is Player(p) Then
                        PlayerLives(p) -= 1
                        If PlayerLives(p) = 0 Then
                            surfBackBuffer.DrawText(1, 1, _
                                "Player " & p + 1 & " died... pity...   Press space!", True)
                            surfPrimary.Flip(Nothing, DxVBLib.CONST_DDFLIPFLAGS.DDFLIP_WAIT)
                            Do Until aKeys(DI_SPACE).Pressed
                                CheckKeys()

                            Loop
                            PlayerLives(0) = 3
                            PlayerLives(1) = 3
                        End If
                        Exit For
                    End If
                Next
            Next
            TempObjectsToRemove.Clear()

            ' The lock stops a timer thread from adding while this loop enumerates and clears the
            ' list. The Synchronized wrapper alone does not make For Each safe.
            SyncLock TempObjectsToAdd.SyncRoot
                For Each Entity In TempObjectsToAdd
                    Objects.Add(Entity)
                Next
                TempObjectsToAdd.Clear()
            End SyncLock

            For p As Integer = 0 To (nPlayers - 1)
                ' The cone points along the velocity. When a player is stopped, Atan2(0,0) is 0,
                ' so it points right. It spans ±0.25 radians in 0.01 steps, about 51 rays 400
                ' pixels long.
                Dim r As Single = Math.Atan2(Player(p).YV, Player(p).XV)
                For f As Single = (-0.25) + r To (+0.25) + r Step 0.01

                    Surfaces(iVit).a.DrawLine(Player(p).X + (Player(p).Width / 2), Player(p).Y + (Player(p).Height / 2), Player(p).X + (Math.Cos(f) * 400) + (Player(p).Width / 2), Player(p).Y + (Math.Sin(f) * 400) + (Player(p).Height / 2))
                Next
            Next

            surfBackBuffer.BltFast(0, 0, Surfaces(iVit).a, Surfaces(iVit).srcRect, DxVBLib.CONST_DDBLTFASTFLAGS.DDBLTFAST_WAIT Or DxVBLib.CONST_DDBLTFASTFLAGS.DDBLTFAST_SRCCOLORKEY)
            surfBackBuffer.DrawText(1, 20, "Player 1 lives: " & PlayerLives(0), False)
            If nPlayers = 2 Then
                surfBackBuffer.DrawText(1, 40, "Player 2 lives: " & PlayerLives(1), False)
            End If
            surfPrimary.Flip(Nothing, DxVBLib.CONST_DDFLIPFLAGS.DDFLIP_WAIT)

        End While
        ' Disposing stops both timers, so no more spawns are queued once the player leaves with
        ' Esc.
        timer.Dispose()
        timer_monster.Dispose()

    End Sub

    ''' <summary>
    ''' Timer events arrive outside the frame loop, so new objects go to TempObjectsToAdd, a
    ''' synchronized list. The loop merges them under its lock after its own pass over Objects.
    ''' </summary>
    Private Sub AddMonster(ByVal source As Object, ByVal e As System.Timers.ElapsedEventArgs)
        TempObjectsToAdd.Add(New clsObject(iMonsterSurfaceNr, 1, 1, 1, 1, , , True))
    End Sub
    ''' <summary>
    ''' Queues a drifting object every 10 seconds, with the same arguments as the key-78 spawn in
    ''' the frame loop.
    ''' </summary>
    Private Sub AddManet(ByVal source As Object, ByVal e As System.Timers.ElapsedEventArgs)
        TempObjectsToAdd.Add(New clsObject(iManetSurfaceNr, 1, 1, 1, 1, , , False))
    End Sub

    ''' <summary>
    ''' Writes to the console; the empty default prints a blank line.
    ''' </summary>
    Public Sub Dump(Optional ByVal s As String = "")
        Console.WriteLine(s)
    End Sub

    ''' <summary>
    ''' Beeps, then prints the exception's full ToString, including its stack trace.
    ''' </summary>
    Public Sub DumpError(ByVal ex As Exception)
        Beep()
        Console.WriteLine("ACHTUNG: " & ex.ToString)
    End Sub

    Public Sub DumpError(ByVal s As String)
        Beep()
        Console.WriteLine("ACHTUNG: " & s)
    End Sub

    ''' <summary>
    ''' Index 0 holds player 1's keys (arrows, raw code 157 to fire, right Shift for a mine). Index
    ''' 1 holds player 2's keys (W, A, S, D, left Control and left Shift). MainLoop indexes each
    ''' array by player number.
    ''' </summary>
    Public Class PKeys
        Public Shared Up() As Integer = {DI_UP, DI_W}
        Public Shared Down() As Integer = {DI_DOWN, DI_S}
        Public Shared Left() As Integer = {DI_LEFT, DI_A}
        Public Shared Right() As Integer = {DI_RIGHT, DI_D}
        Public Shared Fire() As Integer = {157, DI_LCONTROL}
        Public Shared Mine() As Integer = {DI_RSHIFT, DI_LSHIFT}
    End Class
End Module
