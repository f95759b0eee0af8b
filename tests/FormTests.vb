Imports System.Reflection
Imports gmv

' Form1 as the program builds it, driven through its own handlers: a key, a mouse event or a drop
' is raised on the form or its picture the way Windows Forms raises it. The form is not shown, so
' its Load (which reads this test host's command line) does not run.
Public Class FormTests

    ''' <summary>
    ''' xUnit builds a new instance of the class for each test, so each test writes its pictures
    ''' into a fresh folder of its own.
    ''' </summary>
    Private ReadOnly dir As String = NewFolder()

    Private Shared Sub Raise(target As Control, name As String, e As EventArgs)
        ' Calls the protected On* method on the control's runtime type through reflection, which
        ' raises the matching event so the form's attached handlers run. A misspelled name makes
        ' GetMethod return Nothing and Invoke then fails.
        target.GetType().GetMethod(name, BindingFlags.Instance Or BindingFlags.NonPublic).Invoke(target, New Object() {e})
    End Sub

    ''' <summary>
    ''' The drop is raised on the form's first control, which the tests treat as the picture box
    ''' (Shown casts it to one). The paths arrive in order as a FileDrop string array.
    ''' </summary>
    Private Shared Function Dropped(ParamArray paths() As String) As Form1
        Dim form As New Form1
        Dim data As New DataObject(DataFormats.FileDrop, paths)
        Raise(form.Controls(0), "OnDragDrop", New DragEventArgs(data, 0, 0, 0, DragDropEffects.Copy, DragDropEffects.Copy))
        Return form
    End Function

    Private Shared Sub Press(form As Form1, ParamArray keys() As Keys)
        For Each k As Keys In keys
            ' Each key gets its own KeyDown, in the order given. No KeyUp is raised.
            Raise(form, "OnKeyDown", New KeyEventArgs(k))
        Next
    End Sub

    Private Shared Sub Drag(form As Form1, x1 As Integer, y1 As Integer, x2 As Integer, y2 As Integer)
        Dim pic As Control = form.Controls(0)
        ' Only one move lies between down and up, so the handlers see just the start and end
        ' points, in picture coordinates.
        Raise(pic, "OnMouseDown", New MouseEventArgs(MouseButtons.Left, 1, x1, y1, 0))
        Raise(pic, "OnMouseMove", New MouseEventArgs(MouseButtons.Left, 0, x2, y2, 0))
        Raise(pic, "OnMouseUp", New MouseEventArgs(MouseButtons.Left, 1, x2, y2, 0))
    End Sub

    Private Shared Function Shown(form As Form1) As Image
        Return CType(form.Controls(0), PictureBox).Image
    End Function

    <Fact>
    Public Sub DropJoinsFolderFilesAndFilesToTheListAndShowsTheLast()
        Dim folder As String = Path.Combine(dir, "folder")
        Picture(folder, "b.gif", 50, 100)
        ' An empty folder first, while no picture is shown yet, gives nothing to show.
        Dim empty As String = Directory.CreateDirectory(Path.Combine(dir, "empty")).FullName
        ' The last entry is a.png, which is shown. Its 200x100 size makes the width twice the
        ' height. Each Z then steps back through b.gif from the folder, then x.png.
        Dim form As Form1 = Dropped(empty, Picture(dir, "x.png", 20, 10), folder, Picture(dir, "a.png", 200, 100))

        Assert.Equal("a.png", form.Text)
        Assert.Equal(form.Height * 2, form.Width)
        Press(form, Keys.Z)
        Assert.Equal("b.gif", form.Text)
        Press(form, Keys.Z)
        Assert.Equal("x.png", form.Text)
    End Sub

    <Fact>
    Public Sub OnlyPictureExtensionsEnterTheList()
        Dim names() As String = {"a.JPG", "b.jpeg", "c.tiff", "d.txt", "e.Bmp", "f.png.bak", "g.tif", "h.PNG", "i.gif"}
        ' d.txt and f.png.bak are left out. Extensions match whatever their letter case.
        Dim form As Form1 = Dropped(Array.ConvertAll(names, Function(n) Picture(dir, n, 20, 10)))

        Dim seen As New List(Of String)
        For Each n As String In names
            Press(form, Keys.X)
            seen.Add(form.Text)
        Next
        ' The list starts on i.gif, so X wraps to a.JPG. With seven entries, the eighth and ninth
        ' presses come round to a.JPG and b.jpeg again.
        Assert.Equal({"a.JPG", "b.jpeg", "c.tiff", "e.Bmp", "g.tif", "h.PNG", "i.gif", "a.JPG", "b.jpeg"}, seen)
    End Sub

    <Fact>
    Public Sub PagingWithKeysAndTopDragsWrapsAtBothEnds()
        Dim form As Form1 = Dropped(Picture(dir, "a.png", 20, 10), Picture(dir, "b.png", 20, 10), Picture(dir, "c.png", 20, 10))
        Assert.Equal("c.png", form.Text)

        Press(form, Keys.X)
        Assert.Equal("a.png", form.Text)
        Press(form, Keys.Z)
        Assert.Equal("c.png", form.Text)
        Press(form, Keys.Z)
        Assert.Equal("b.png", form.Text)
        ' At y=10 the press lies in the top quarter: a rightward drag steps forward like X, and a
        ' leftward one steps back like Z.
        Drag(form, 100, 10, 150, 10)
        Assert.Equal("c.png", form.Text)
        Drag(form, 100, 10, 150, 10)
        Assert.Equal("a.png", form.Text)
        Drag(form, 100, 10, 50, 10)
        Assert.Equal("c.png", form.Text)
    End Sub

    <Fact>
    Public Sub RotatingTurnsThePictureAndTheWindow()
        Dim wide As String = Picture(dir, "wide.png", 200, 100)
        Dim form As Form1 = Dropped(wide)
        ' Each list entry is the picture's path with its turn count appended as one digit.
        Dim list As FieldInfo = GetType(Form1).GetField("flist", BindingFlags.Instance Or BindingFlags.NonPublic)

        Press(form, Keys.S)
        Assert.Equal(New Size(100, 200), Shown(form).Size)
        Assert.Equal(form.Height \ 2, form.Width)
        Assert.Equal(wide & "1", list.GetValue(form)(0))
        ' S adds a quarter turn and A takes one away, modulo 4: 1 becomes 0, then 3. Both 1 and 3
        ' give the upright 100x200 size.
        Press(form, Keys.A, Keys.A)
        Assert.Equal(New Size(100, 200), Shown(form).Size)
        Assert.Equal(wide & "3", list.GetValue(form)(0))
        ' A drag from the bottom left quarter: rightward turns clockwise, leftward back.
        Drag(form, 10, form.Height - 5, 60, form.Height - 5)
        Assert.Equal(New Size(200, 100), Shown(form).Size)
        Assert.Equal(wide & "0", list.GetValue(form)(0))
        Drag(form, 10, form.Height - 5, 5, form.Height - 5)
        Assert.Equal(wide & "3", list.GetValue(form)(0))
    End Sub

    <Fact>
    Public Sub EachPictureComesBackWithItsOwnTurn()
        Dim form As Form1 = Dropped(Picture(dir, "p.png", 200, 100), Picture(dir, "q.png", 300, 100))
        ' Z moves from q.png to p.png, and S turns only p.png.
        Press(form, Keys.Z, Keys.S)
        Assert.Equal("p.png", form.Text)

        Press(form, Keys.X)
        ' q.png shows unturned at 300x100, so the width is three times the height.
        Assert.Equal(New Size(300, 100), Shown(form).Size)
        Assert.Equal(form.Height * 3, form.Width)
        Press(form, Keys.X)
        Assert.Equal("p.png", form.Text)
        Assert.Equal(New Size(100, 200), Shown(form).Size)
        Assert.Equal(form.Height \ 2, form.Width)
    End Sub

    <Fact>
    Public Sub ResizingKeepsTheAspectRatio()
        Dim form As Form1 = Dropped(Picture(dir, "a.png", 200, 100))
        Dim h As Integer = form.Height

        ' C adds 10 to the height and D takes 10 off. The width follows at twice the height.
        Press(form, Keys.C)
        Assert.Equal(New Size((h + 10) * 2, h + 10), form.Size)
        Press(form, Keys.D, Keys.D)
        Assert.Equal(New Size((h - 10) * 2, h - 10), form.Size)
        ' A drag from the bottom right quarter sets the height by the distance dragged.
        Drag(form, form.Width - 5, form.Height - 5, form.Width - 5, form.Height + 25)
        Assert.Equal(New Size((h + 20) * 2, h + 20), form.Size)
    End Sub

    <Fact>
    Public Sub HeightStaysAtLeast50WhileDraggingAndWidthWithinTheScreen()
        Dim form As Form1 = Dropped(Picture(dir, "a.png", 200, 100))
        ' The height is held at 50, and the 2:1 ratio makes the width 100.
        Drag(form, form.Width - 5, form.Height - 5, form.Width - 5, -1000)
        Assert.Equal(New Size(100, 50), form.Size)

        Dim screenWidth As Integer = Screen.PrimaryScreen.Bounds.Width
        form = Dropped(Picture(dir, "band.png", 800, 100))
        ' The 800x100 band is held to the screen's width, with the height kept at an eighth of it.
        ' C then leaves the width at the screen's width.
        Assert.Equal(New Size(screenWidth, screenWidth \ 8), form.Size)
        Press(form, Keys.C)
        Assert.Equal(screenWidth, form.Width)
    End Sub

    <Fact>
    Public Sub MovingWithArrowsWrapsAcrossTheScreenAndDragsMove()
        Dim form As Form1 = Dropped(Picture(dir, "a.png", 200, 100))
        Dim bounds As Rectangle = Screen.PrimaryScreen.Bounds
        form.Location = New Point(100, 100)

        ' Each arrow press moves the form by 10 pixels.
        Press(form, Keys.Right, Keys.Down)
        Assert.Equal(New Point(110, 110), form.Location)
        Press(form, Keys.Left, Keys.Up)
        Assert.Equal(New Point(100, 100), form.Location)
        ' The middle of the picture is neither the top quarter nor a bottom corner: a drag moves.
        Drag(form, form.Width \ 2, form.Height \ 2, form.Width \ 2 + 30, form.Height \ 2 - 20)
        Assert.Equal(New Point(130, 80), form.Location)

        form.Location = New Point(bounds.Width - 55, bounds.Height - 55)
        ' Moving from W-55 to W-45 passes W-50, so the form wraps to 50-Width, leaving only its
        ' last 50 pixels on screen. Going back by 10 passes that point and wraps to W-50.
        Press(form, Keys.Right, Keys.Down)
        Assert.Equal(New Point(50 - form.Width, 50 - form.Height), form.Location)
        Press(form, Keys.Left, Keys.Up)
        Assert.Equal(New Point(bounds.Width - 50, bounds.Height - 50), form.Location)
    End Sub

End Class
