''' <summary>
''' The jobs of MainForm, clicked as a user would, with the camera stand-in of stubs/ showing frames
''' that each test writes into a folder of its own.
''' </summary>
Public Class MainFormTests
    Private Const FrameWidth As Integer = 64
    Private Const FrameHeight As Integer = 48

    Private Shared Function Pixel(frame As Integer, x As Integer, y As Integer) As Integer
        ' Each frame number adds 70 to every grey level, so consecutive frames differ at every
        ' pixel, and Mod 256 keeps values in byte range for CByte. For example, frame 1 at x=2,
        ' y=1 gives 6+5+70 = 81, and frame 2 gives 151 there.
        Return (x * 3 + y * 5 + frame * 70) Mod 256
    End Function

    ''' <summary>
    ''' Runs test on a started MainForm whose camera has frames 1.pgm to frames.pgm; closing the form
    ''' afterwards is the Quit job.
    ''' </summary>
    Private Shared Sub WithForm(frames As Integer, test As Action(Of MainForm))
        Dim folder = Path.Combine(Path.GetTempPath(), Path.GetRandomFileName())
        Directory.CreateDirectory(folder)
        For frame = 1 To frames
            ' This is a binary PGM header: P5, width, height and maximum grey 255, followed by one
            ' line feed before the raw bytes.
            Dim pgm = System.Text.Encoding.ASCII.GetBytes($"P5 {FrameWidth} {FrameHeight} 255" & vbLf).ToList()
            For i = 0 To FrameWidth * FrameHeight - 1
                ' Pixels are written row by row, one byte each. Index i gives x = i Mod 64 and y =
                ' i \ 64, so i=65 is x=1, y=1.
                pgm.Add(CByte(Pixel(frame, i Mod FrameWidth, i \ FrameWidth)))
            Next
            File.WriteAllBytes(Path.Combine(folder, frame & ".pgm"), pgm.ToArray())
        Next
        ' This is set before the form is made and before any Init click, so the camera finds this
        ' test's frames.
        Environment.SetEnvironmentVariable("MV_CAMERA_FRAMES", folder)
        Dim form As New MainForm()
        Try
            form.Show()
            ' Lets the newly shown form handle its pending messages before the test clicks buttons
            ' or reads the screen.
            Application.DoEvents()
            test(form)
        Finally
            ' The form is closed before its frame folder is deleted, even when the test fails.
            form.Close()
            Directory.Delete(folder, True)
        End Try
    End Sub

    Private Shared Function Buttons(form As MainForm) As String
        ' Joining the four Booleans yields text such as "True False False False", in the order
        ' Init, Close, Snap, Invert.
        Return String.Join(" ", form.InitBtn.Enabled, form.CloseBtn.Enabled, form.SnapBtn.Enabled, form.InvertBtn.Enabled)
    End Function

    ''' <summary>
    ''' Reads the screen where Picture1 shows the frame and compares every grey level.
    ''' </summary>
    Private Shared Sub AssertShows(form As MainForm, expected As Func(Of Integer, Integer, Integer))
        Using screen As New Bitmap(FrameWidth, FrameHeight), g = Graphics.FromImage(screen)
            ' This copies real screen pixels at Picture1's top-left corner, so the form must be
            ' visible and uncovered. Only the red channel is compared, which suits grey pixels.
            g.CopyFromScreen(form.Picture1.PointToScreen(Point.Empty), Point.Empty, screen.Size)
            For y = 0 To FrameHeight - 1
                For x = 0 To FrameWidth - 1
                    Assert.Equal(expected(x, y), CInt(screen.GetPixel(x, y).R))
                Next
            Next
        End Using
    End Sub

    Private Shared Sub InitOpensTheCamera(form As MainForm)
        form.InitBtn.PerformClick()
        Assert.Equal("False True True True", Buttons(form))
    End Sub

    <Fact>
    Public Sub StartEnablesOnlyInit()
        WithForm(1, Sub(form) Assert.Equal("True False False False", Buttons(form)))
    End Sub

    <Fact>
    Public Sub InitOpensTheCameraAndWithoutOneChangesNothing()
        WithForm(1, AddressOf InitOpensTheCamera)
        WithForm(1, Sub(form)
                        ' The variable is cleared after the form exists, so the Init click happens
                        ' without a frame folder.
                        Environment.SetEnvironmentVariable("MV_CAMERA_FRAMES", Nothing)
                        form.InitBtn.PerformClick()
                        Assert.Equal("True False False False", Buttons(form))
                    End Sub)
    End Sub

    <Fact>
    Public Sub SnapShowsEachFrameInTurn()
        WithForm(2, Sub(form)
                        form.InitBtn.PerformClick()
                        form.SnapBtn.PerformClick()
                        AssertShows(form, Function(x, y) Pixel(1, x, y))
                        form.SnapBtn.PerformClick()
                        AssertShows(form, Function(x, y) Pixel(2, x, y))
                    End Sub)
    End Sub

    <Fact>
    Public Sub InvertShowsTheNegative()
        WithForm(1, Sub(form)
                        form.InitBtn.PerformClick()
                        form.SnapBtn.PerformClick()
                        form.InvertBtn.PerformClick()
                        AssertShows(form, Function(x, y) 255 - Pixel(1, x, y))
                    End Sub)
    End Sub

    <Fact>
    Public Sub CloseLetsInitOpenTheCameraAgain()
        WithForm(1, Sub(form)
                        form.InitBtn.PerformClick()
                        form.SnapBtn.PerformClick()
                        form.CloseBtn.PerformClick()
                        Assert.Equal("True False False False", Buttons(form))
                        InitOpensTheCamera(form)
                    End Sub)
    End Sub

    <Fact>
    Public Sub QuitWithTheCameraOpenLeavesItFree()
        WithForm(1, Sub(form)
                        form.InitBtn.PerformClick()
                        form.SnapBtn.PerformClick()
                    End Sub)
        ' A fresh form must open the camera again after the previous form quit with it open.
        WithForm(1, AddressOf InitOpensTheCamera)
    End Sub

    <Fact>
    Public Sub ABrokenFrameDrawsNothingNew()
        WithForm(2, Sub(form)
                        ' This overwrites the written frame 2 with a truncated header. The second
                        ' Snap and the Invert that follows must then leave frame 1 shown
                        ' unchanged, not inverted.
                        File.WriteAllText(Path.Combine(Environment.GetEnvironmentVariable("MV_CAMERA_FRAMES"), "2.pgm"), "P5 broken")
                        form.InitBtn.PerformClick()
                        form.SnapBtn.PerformClick()
                        form.SnapBtn.PerformClick()
                        form.InvertBtn.PerformClick()
                        AssertShows(form, Function(x, y) Pixel(1, x, y))
                    End Sub)
    End Sub
End Class
