' Runs each test through the real frmMain and prints one line a failure, then "N passed, N failed".
Module Tests
    Const White As Integer = -1 ' Color.White.ToArgb
    Const Black As Integer = &HFF000000

    Function Main() As Integer
        Dim all() As Action = {AddressOf DefaultInstance, AddressOf LoadTakesPictureOrFallback, AddressOf Falling,
                               AddressOf PilingUp, AddressOf ClickStartsAgain, AddressOf ClosingStopsTimer}
        Dim failed As Integer
        For Each test As Action In all
            Try
                test()
            Catch ex As Exception
                ' Tests invoked through reflection, as the click test does with OnClick, come back
                ' wrapped in TargetInvocationException, so the inner exception is unwrapped to
                ' print the real failing check's message.
                If TypeOf ex Is TargetInvocationException Then ex = ex.InnerException
                failed += 1
                Console.WriteLine("FAIL " & test.Method.Name & ": " & ex.Message)
            End Try
        Next
        ' With the six tests listed and one failing, this prints "5 passed, 1 failed".
        Console.WriteLine((all.Length - failed) & " passed, " & failed & " failed")
        ' The failure count is the exit code, so zero means every test passed.
        Return failed
    End Function

    Sub Check(ok As Boolean, what As String)
        If Not ok Then Throw New Exception(what)
    End Sub

    ' A form after Load, its timer stopped so that only the test's ticks move the snow.
    Function Shown() As frmMain
        Dim f As New frmMain
        f.Show()
        Check(f.Timer1.Enabled, "the timer runs after Load")
        f.Timer1.Enabled = False
        Return f
    End Function

    Function Buffer(f As frmMain) As Bitmap
        ' The private field "b" is read by reflection, and the same Bitmap object the form draws
        ' into comes back, so the tests' SetPixel calls change what DrawSnow sees.
        Return GetType(frmMain).GetField("b", BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(f)
    End Function

    Sub Place(i As Integer, x As Integer, y As Integer)
        ' Old and current positions are set to the same cell and iStopped is zeroed, so a placed
        ' particle starts with no earlier movement or waiting.
        Snow(i).X = x : Snow(i).Y = y : Snow(i).oldX = x : Snow(i).oldY = y : Snow(i).iStopped = 0
    End Sub

    Sub DefaultInstance()
        ' Clearing DefInstance first makes the next form built become the default instance,
        ' whatever earlier tests left behind.
        frmMain.DefInstance = Nothing
        Dim first As New frmMain, second As New frmMain
        Check(frmMain.DefInstance Is first, "the first form built is the default instance")
        first.Dispose()
        Dim made As frmMain = frmMain.DefInstance
        Check(made IsNot first AndAlso made IsNot second AndAlso frmMain.DefInstance Is made,
              "a disposed default instance is replaced by one new form")
        second.Dispose() : made.Dispose()
    End Sub

    Sub LoadTakesPictureOrFallback()
        Dim f As frmMain = Shown(), b As Bitmap = Buffer(f)
        Dim picture As String = Path.Combine(Application.StartupPath, "source.bmp")
        ' Image.FromFile keeps the file locked until the image is disposed, so the Using block
        ' frees source.bmp before File.Move renames it below.
        Using source As Image = Image.FromFile(picture)
            Check(b.Size = source.Size AndAlso f.ClientSize = b.Size, "the form takes source.bmp's size")
        End Using
        For x = 0 To b.Width - 1
            Check(b.GetPixel(x, b.Height - 1).ToArgb = White, "the bottom row is white ground")
        Next
        For i = 0 To MAXP
            Check(Snow(i).X >= 0 AndAlso Snow(i).X < b.Width AndAlso Snow(i).Y >= 0 AndAlso Snow(i).Y < b.Height,
                  "every particle lies inside the buffer")
        Next
        f.Close()

        ' With source.bmp renamed, Load has no picture and must make its own buffer; Finally puts
        ' the file back even when a Check throws.
        File.Move(picture, picture & ".away")
        Try
            f = Shown() : b = Buffer(f)
            Check(f.ClientSize = b.Size, "the client area fits the made buffer")
            For y = 0 To b.Height - 1
                For x = 0 To b.Width - 1
                    Check(b.GetPixel(x, y).ToArgb = If(y = b.Height - 1, White, Black), "the made buffer is black above white ground")
                Next
            Next
            f.Close()
        Finally
            File.Move(picture & ".away", picture)
        End Try
    End Sub

    Sub Falling()
        Dim f As frmMain = Shown(), b As Bitmap = Buffer(f)
        ' Every other row a particle at the left side, in open sky and at the right side; the rest on the ground.
        For i = 0 To MAXP
            ' For example, i = 4 gives column Choose(2, …) = 20 and row 2, and i = 5 gives column
            ' Width - 2 and row 2; the 90 particles fill even rows 0 to 58, and all others sit on
            ' the bottom row.
            If i < 90 Then Place(i, Choose(i Mod 3 + 1, 0, 20, b.Width - 2), 2 * (i \ 3)) Else Place(i, 0, b.Height - 1)
        Next
        Dim before() As xParticle = Snow.Clone()
        f.DrawSnow()
        For i = 0 To MAXP
            If i < 90 Then
                Check(Snow(i).Y = before(i).Y + 1 AndAlso Math.Abs(Snow(i).X - before(i).X) <= 1 AndAlso
                      Snow(i).X >= 0 AndAlso Snow(i).X < b.Width - 1, "a particle falls one row, drifting a column at most, inside")
            Else
                Check(Snow(i).Y = 0, "a particle on the ground starts again at the top")
            End If
        Next
        f.Close()
    End Sub

    Sub PilingUp()
        Dim f As frmMain = Shown(), b As Bitmap = Buffer(f)
        For i = 0 To MAXP : Place(i, 10, 20) : Next
        ' Red pixels under columns 9 to 11 block the straight fall and both diagonal steps from
        ' (10, 20).
        For x = 9 To 11 : b.SetPixel(x, 21, Color.Red) : Next
        For tick = 1 To 10 : f.DrawSnow() : Next
        Check(Snow(0).Y = 20, "a blocked particle waits 10 ticks")
        f.DrawSnow()
        Check(Snow(0).Y = 0, "then it settles and starts again at the top")
        f.DrawSnow()
        ' One more tick shows that the settled pixel left behind is not erased.
        Check(b.GetPixel(10, 20).ToArgb = White, "the settled pixel stays white")

        ' At the right side drifting can't reach the free cell: only the down-right step can.
        Dim w As Integer = b.Width - 1
        Place(0, w - 1, 30)
        ' From (w - 1, 30) the cells below and down-left are red, leaving only (w, 31) free.
        b.SetPixel(w - 2, 31, Color.Red) : b.SetPixel(w - 1, 31, Color.Red)
        For tick = 1 To 11 : f.DrawSnow() : Next
        Check(Snow(0).X = w AndAlso Snow(0).Y = 31, "blocked below and left, it moves down-right")
        f.Close()
    End Sub

    Sub ClickStartsAgain()
        Dim f As frmMain = Shown(), searched As String = Environment.GetEnvironmentVariable("PATH")
        ' The stubs folder is looked for four directory levels above the test program's folder.
        Dim stubs As String = Path.GetFullPath(Path.Combine(Application.StartupPath, "../../../../stubs"))
        Try
            ' The entries are joined with ":", the Unix PATH separator.
            For Each browser In {"", stubs & ":" & searched} ' without IExplore.exe, then with the stand-in
                Environment.SetEnvironmentVariable("PATH", browser)
                ' A white pixel is planted so the click's clearing of settled snow can be seen.
                Buffer(f).SetPixel(10, 20, Color.White)
                For i = 0 To MAXP : Place(i, 5, 5) : Next
                ' OnClick is protected, so it is called through reflection on Control to raise the
                ' form's Click handling.
                GetType(Control).GetMethod("OnClick", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(f, {EventArgs.Empty})
                Check(Buffer(f).GetPixel(10, 20).ToArgb = Black, "the click clears the settled snow")
                ' More than half of the particles must have left (5, 5).
                Check(Array.FindAll(Snow, Function(p) p.X <> 5 OrElse p.Y <> 5).Length > MAXP \ 2, "the click scatters the particles")
            Next
        Finally
            Environment.SetEnvironmentVariable("PATH", searched)
        End Try
        f.Close()
    End Sub

    Sub ClosingStopsTimer()
        Dim f As New frmMain
        Dim running As Boolean = True
        ' The Closing handler records whether the timer was still running when the form began
        ' closing; running starts True, so the test also fails if Closing is never raised.
        AddHandler f.Closing, Sub(sender, e) running = f.Timer1.Enabled
        f.Show()
        f.Close()
        Check(Not running, "closing stops the timer")
    End Sub
End Module
