''' <summary>Spel.exe in its own process, on an X display of its own.</summary>
Public Class StartTests
    <Fact>
    Public Sub UpWrapsToExitAndEnterEndsTheProgram()
        ' -displayfd 1 makes Xvfb pick a free display and print its number on standard output,
        ' where the next line reads it.
        Dim xvfb As Process = Start("Xvfb", "-displayfd 1 -screen 0 1024x768x24", Nothing)
        Try
            Dim display As String = ":" & xvfb.StandardOutput.ReadLine()
            Assert.True(WaitFor(Function() Run("xdotool", "getmouselocation", display).Contains("x:")))
            Using game As Process = Start("mono", IO.Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "Spel.exe"), display)
                ' The output is read while the game runs so that a full pipe cannot stall it; the
                ' text is checked after the game exits.
                Dim output As Tasks.Task(Of String) = game.StandardOutput.ReadToEndAsync()
                Assert.True(WaitFor(Function() Pixel(display) = MenuColour(0), 60))
                ' Up from the first entry wraps round to the last.
                Assert.True(Hold("Up", Function() Pixel(display) = MenuColour(3), display))
                Hold("Return", Function() game.HasExited, display)
                Assert.True(game.WaitForExit(10000))
                Assert.Equal(0, game.ExitCode)
                Assert.EndsWith("Issuing 'End' - bye!", output.Result.TrimEnd())
            End Using
        Finally
            ' This runs in Finally so that the X server is stopped even when an assertion fails.
            Run("kill", xvfb.Id.ToString(), Nothing)
            xvfb.WaitForExit()
        End Try
    End Sub
End Class
