Imports System.Diagnostics

' gmv.exe run under Mono on the test display and driven with xdotool, as a user would: these jobs
' start or end the process, or pass through the modal file dialog.
Public Class ProgramTests
    Implements IDisposable

    Private ReadOnly start As String = NewFolder()
    Private ReadOnly temp As String = Path.Combine(start, "temp")
    Private ReadOnly pics As String = NewFolder()
    Private gmv As Process

    Private Sub Run(ParamArray args() As String)
        Dim exe As String = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "gmv.exe")
        Dim info As New ProcessStartInfo("mono", exe & " " & String.Join(" ", args)) With {.WorkingDirectory = start, .UseShellExecute = False}
        ' A home of its own, so that Mono's file dialog starts afresh, not in a folder a former run left.
        info.EnvironmentVariables("HOME") = pics
        gmv = Process.Start(info)
    End Sub

    Private Shared Function Xdotool(args As String) As String
        Using p As Process = Process.Start(New ProcessStartInfo("timeout", "20 xdotool " & args) With {.UseShellExecute = False, .RedirectStandardOutput = True})
            Dim out As String = p.StandardOutput.ReadToEnd()
            p.WaitForExit()
            Return out.Trim()
        End Using
    End Function

    ' Waits for a visible window whose title matches, makes it the active one and gives its id.
    ' xdotool ends on BadWindow when a window closes during its search, so it is asked again.
    Private Shared Function Window(title As String) As String
        Dim id As String = ""
        Dim t As Date = Date.Now.AddSeconds(20)
        While id = "" And Date.Now < t
            id = Xdotool("search --sync --onlyvisible --name """ & title & """").Split(ControlChars.Lf)(0)
        End While
        Assert.True(id <> "", "no window " & title)
        Xdotool("windowactivate --sync " & id)
        Return id
    End Function

    ' Picks files in the file dialog (its title starts with "gmv2 ") by typing their paths.
    Private Sub Pick(ParamArray files() As String)
        Window("^gmv2 ")
        Xdotool("type --delay 20 """ & String.Join(" ", Array.ConvertAll(files, Function(f) "\""" & f & "\""")) & """")
        Xdotool("key Return")
        Dim t As Date = Date.Now.AddSeconds(10)
        While Xdotool("search --onlyvisible --name ""^gmv2 """) <> "" And Date.Now < t
            Threading.Thread.Sleep(100)
        End While
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        If gmv IsNot Nothing AndAlso Not gmv.HasExited Then gmv.Kill()
    End Sub

    <Fact>
    Public Sub StartOpensTheWindowAndTheDialogInItsOwnTempFolder()
        Directory.CreateDirectory(temp)
        Run()
        Window("^gmv2 ")
        Assert.True(Directory.Exists(temp & "1"))
        Xdotool("key Escape")

        ' The window is 320x240 as designed, scaled by Mono to its font as any such form is.
        Dim geometry As String = Xdotool("getwindowgeometry --shell " & Window("^gmv$"))
        Using plain As New Form With {.AutoScaleBaseSize = New Size(5, 12), .ClientSize = New Size(320, 240), .FormBorderStyle = FormBorderStyle.None}
            plain.Show()
            Assert.Contains($"WIDTH={plain.Width}{vbLf}HEIGHT={plain.Height}", geometry)
        End Using
    End Sub

    <Fact>
    Public Sub CommandLineShowsTheLastPictureNamed()
        Dim a As String = Picture(pics, "a.png", 100, 100)
        Picture(start, "r.png", 100, 100)
        Picture(Path.Combine(pics, "dir"), "b.png", 200, 100)
        File.WriteAllText(Path.Combine(pics, "dir", "c.txt"), "not a picture")
        ' A relative path comes first, with no previous piece to be glued onto.
        Run("r.png", a, Path.Combine(pics, "dir"))

        Dim geometry As String = Xdotool("getwindowgeometry --shell " & Window("^b\.png$"))
        Dim height As Integer = CInt(Split(Split(geometry, "HEIGHT=")(1), vbLf)(0))
        Assert.Contains($"WIDTH={height * 2}{vbLf}", geometry)
        Assert.True(Directory.Exists(temp))
        Xdotool("key x")
        Window("^r\.png$")
        Xdotool("key x")
        Window("^a\.png$")
    End Sub

    <Fact>
    Public Sub DialogAddsPicturesButNotTheOneShown()
        Dim a As String = Picture(pics, "a.png", 20, 10)
        Dim b As String = Picture(pics, "b.png", 20, 10)
        Run()
        Pick(a, b)
        Window("^b\.png$")

        ' The dialog comes back holding the shown picture; picked alone, it is shown again.
        Xdotool("key space")
        Pick()
        Window("^b\.png$")
        Xdotool("key z")
        Window("^a\.png$")
        Xdotool("key z")
        Window("^b\.png$")
    End Sub

    <Fact>
    Public Sub TemporaryInternetFilesAreShownFromCopiesInTheTempFolder()
        Dim cache As String = Path.Combine(pics, "Temporary Internet Files")
        Run()
        Pick(Picture(Path.Combine(cache, "x"), "cat[1].png", 20, 10), Picture(Path.Combine(cache, "y"), "cat[1].png", 10, 20))

        Window("^cat_1\.png$")
        Assert.Equal({"cat.png", "cat_1.png"}, Directory.GetFiles(temp).Select(AddressOf Path.GetFileName).OrderBy(Function(f) f))
        Xdotool("key Escape")
        Assert.True(gmv.WaitForExit(10000))
        Assert.False(Directory.Exists(temp))
    End Sub

    <Fact>
    Public Sub EscapeDeleteDoubleClickAndClosingEndTheProgramAndRemoveTheTempFolder()
        Dim a As String = Picture(pics, "a.png", 200, 100)
        For Each way As String In {"key Escape", "key Delete", "click --repeat 2 --delay 100 1", "key alt+F4"}
            Run(a)
            Xdotool("mousemove --window " & Window("^a\.png$") & " 100 100")
            Xdotool(way)
            Assert.True(gmv.WaitForExit(10000), way)
            Assert.False(Directory.Exists(temp), way)
        Next
    End Sub

End Class
