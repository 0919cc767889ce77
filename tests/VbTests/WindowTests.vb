Imports Microsoft.Win32

Public Class WindowTests

    ''' <summary>
    ''' The stand-in moves the window on the X server; the form's bounds follow once its events run.
    ''' </summary>
    Private Shared Function WaitFor(ByVal condition As Func(Of Boolean)) As Boolean
        ' Polls for at most about five seconds, pumping the message queue between checks; the
        ' final re-check lets a condition met right at the deadline still pass.
        Dim until As Date = Date.Now.AddSeconds(5)
        Do Until condition() OrElse Date.Now > until
            Application.DoEvents()
            Threading.Thread.Sleep(20)
        Loop
        Return condition()
    End Function

    <Fact>
    Public Sub WinFullSizesTheFormToTheScreen()
        Using form As New Form
            SoftInterface.WinFull(form)
            ' The second argument puts the actual bounds into the failure message, so a mismatch
            ' shows what the form ended up with.
            Assert.True(WaitFor(Function() form.Bounds = Screen.PrimaryScreen.Bounds), form.Bounds.ToString())
            Assert.True(form.TopMost)
        End Using
    End Sub

    <Fact>
    Public Sub WinPosMovesTheForm()
        Using form As New Form
            ' Manual start position keeps the default placement from overriding the coordinates
            ' set below.
            form.StartPosition = FormStartPosition.Manual
            form.Show()
            SoftInterface.WinPos(form, True, 40, 30, False, False)
            Assert.True(WaitFor(Function() form.Location = New Point(40, 30)), form.Location.ToString())
        End Using
    End Sub

    <Fact>
    Public Sub WindowPositionsSavesBoundsOnCloseAndRestoresThemOnOpen()
        ' A fresh name per run gives this test its own registry key, so values left by earlier
        ' runs cannot supply the restored bounds.
        Helper.SoftName = "WindowTest" & Guid.NewGuid().ToString("N")
        Try
            Reg.SetValue(True, "Options\WindowsModes", "WindowsPosition", "True")
            Using form As New Form With {.Name = "Editor", .StartPosition = FormStartPosition.Manual}
                form.Show()
                form.SetBounds(20, 10, 610, 420)
                ' With False this call stores the current bounds; the later calls pass True to
                ' read them back.
                SoftInterface.WindowPositions(form, False, True)
            End Using
            Using form As New Form With {.Name = "Editor", .StartPosition = FormStartPosition.Manual}
                form.Show()
                SoftInterface.WindowPositions(form, True, True)
                Assert.True(WaitFor(Function() form.Bounds = New Rectangle(20, 10, 610, 420)), form.Bounds.ToString())
            End Using
            ' Overwrites only the saved height with 50; the assertion below expects 400 to come
            ' back instead.
            Reg.SetValue(True, "Windows\Editor", "Height", 50, RegistryValueKind.DWord)
            Using form As New Form With {.Name = "Editor", .StartPosition = FormStartPosition.Manual}
                form.Show()
                SoftInterface.WindowPositions(form, True, True)
                Assert.True(WaitFor(Function() form.Bounds = New Rectangle(20, 10, 610, 400)), form.Bounds.ToString())
            End Using
        Finally
            ' Runs even when an assertion fails; False means a missing key raises no error.
            Registry.CurrentUser.DeleteSubKeyTree("SOFTWARE\Ixvonix Software\" & Helper.SoftName, False)
        End Try
    End Sub
End Class
