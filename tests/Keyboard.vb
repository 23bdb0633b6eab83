''' <summary>
''' Keys held on an X display with xdotool, and a pixel of its screen read with ImageMagick's import.
''' </summary>
Module Keyboard
    ' The placeholders' colours: the menu with entry 1 to 4 highlighted, and the credits.
    Public ReadOnly MenuColour() As String = {"#800000", "#000080", "#800080", "#808000"}
    Public Const CreditsColour As String = "#008080"
    ' Right Ctrl and Right Shift by their X keycodes under Xvfb: named, xdotool holds the left one too.
    Public Const RightCtrl As String = "105"
    Public Const RightShift As String = "62"

    Function Start(ByVal file As String, ByVal args As String, ByVal display As String) As Process
        Dim info As New ProcessStartInfo(file, args) With {.UseShellExecute = False, .RedirectStandardOutput = True}
        If display IsNot Nothing Then info.EnvironmentVariables("DISPLAY") = display
        Return Process.Start(info)
    End Function

    Function Run(ByVal file As String, ByVal args As String, ByVal display As String) As String
        Using p As Process = Start(file, args, display)
            Run = p.StandardOutput.ReadToEnd()
            p.WaitForExit()
        End Using
    End Function

    Function WaitFor(ByVal condition As Func(Of Boolean), Optional ByVal seconds As Double = 15) As Boolean
        Dim clock As Stopwatch = Stopwatch.StartNew()
        Do Until condition()
            If clock.Elapsed.TotalSeconds > seconds Then Return False
            Thread.Sleep(1)
        Loop
        Return True
    End Function

    ''' <summary>
    ''' Holds the key down until the condition holds, or the time is up. The condition is watched
    ''' from the moment xdotool starts, so that what lasts a few frames is seen.
    ''' </summary>
    Function Hold(ByVal key As String, ByVal condition As Func(Of Boolean), Optional ByVal display As String = Nothing) As Boolean
        Dim down As Process = Start("xdotool", "keydown " & key, display)
        Try
            Return WaitFor(condition)
        Finally
            down.WaitForExit()
            Run("xdotool", "keyup " & key, display)
        End Try
    End Function

    ''' <summary>The colour at the centre of the screen, as #RRGGBB.</summary>
    Function Pixel(Optional ByVal display As String = Nothing) As String
        Return Regex.Match(Run("import", "-window root -crop 1x1+512+384 -depth 8 txt:-", display), "#[0-9A-F]{6}").Value
    End Function
End Module
