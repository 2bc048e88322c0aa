<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' A dialog as a program builds it: group 1 fields inside a GroupBox, one group 2 field outside.
''' </summary>
Public Class TestDialog
    Inherits MTNClass.MTNClass

    ''' <summary>
    ''' These fields are built before the constructor body runs, so every control already exists
    ''' when New places it. Button1 is in group 1 only so that Protect can be seen disabling a
    ''' button.
    ''' </summary>
    Public ReadOnly Box As New GroupBox
    Public ReadOnly Text1 As New LboxText With {.Group = 1, .Text = "one"}
    Public ReadOnly Combo1 As New LboxCombo With {.Group = 1}
    Public ReadOnly Check1 As New LboxCheck With {.Group = 1, .Checked = True}
    Public ReadOnly Radio1 As New LboxRadio With {.Group = 1, .Checked = True}
    Public ReadOnly Date1 As New LboxDate With {.Group = 1, .ShowCheckBox = True, .Value = New Date(2000, 1, 1), .Checked = True}
    Public ReadOnly Button1 As New LboxButton With {.Group = 1}
    ''' <summary>
    ''' Text2 is group 2 and sits outside Box, so every test can check that acting on group 1 leaves
    ''' it unchanged.
    ''' </summary>
    Public ReadOnly Text2 As New LboxText With {.Group = 2, .Text = "two"}
    ''' <summary>The system commands that got past WndProc to the base window procedure.</summary>
    Public ReadOnly PassedCommands As New List(Of Integer)

    Public Sub New()
        ' Selecting index 1 gives Combo1 a value that ClearField must reset to -1.
        Me.Combo1.Items.AddRange(New Object() {"a", "b"})
        Me.Combo1.SelectedIndex = 1
        ' All group 1 controls sit inside Box rather than on the form, so the tests only pass if
        ' the group search reaches controls nested in containers.
        Me.Box.Controls.AddRange(New Control() {Me.Text1, Me.Combo1, Me.Check1, Me.Radio1, Me.Date1, Me.Button1})
        Me.Controls.AddRange(New Control() {Me.Box, Me.Text2})
    End Sub

    Public Sub SendSystemCommand(ByVal command As Integer)
        ' Builds a WM_SYSCOMMAND message (&H112) with the command in WParam and hands it straight
        ' to WndProc, bypassing the window manager. Reading Handle creates the window if it does
        ' not exist yet.
        Me.WndProc(Message.Create(Me.Handle, &H112, New IntPtr(command), IntPtr.Zero))
    End Sub

    Protected Overrides Sub DefWndProc(ByRef m As Message)
        ' Records each system command that gets this far, then still calls the base so the default
        ' handling runs.
        If m.Msg = &H112 Then Me.PassedCommands.Add(m.WParam.ToInt32)
        MyBase.DefWndProc(m)
    End Sub
End Class

''' <summary>
''' These tests show real windows and press real keys through the one message loop, which is why the
''' assembly attribute turns off parallel test runs.
''' </summary>
Public Class MTNClassTests

    ''' <summary>
    ''' Runs the message loop until the condition holds, for at most two seconds.
    ''' </summary>
    Private Shared Function PumpUntil(ByVal condition As Func(Of Boolean)) As Boolean
        Dim limit As Date = Date.Now.AddSeconds(2)
        Do
            ' The condition is checked right after each DoEvents, so a met condition returns at
            ' once. The loop body runs at least once even if the deadline has already passed.
            Application.DoEvents()
            If condition() Then Return True
            System.Threading.Thread.Sleep(20)
        Loop While Date.Now < limit
        Return False
    End Function

    ''' <summary>
    ''' Shows the dialog and waits until it has the focus, so that pressed keys and the window
    ''' manager's requests reach it.
    ''' </summary>
    Private Shared Sub ShowAndWait(ByVal dialog As Form, Optional ByVal owner As Form = Nothing)
        ' With owner left as Nothing, the dialog is shown without an owner.
        dialog.Show(owner)
        Assert.True(PumpUntil(Function() dialog.ContainsFocus))
    End Sub

    ''' <summary>
    ''' Presses a key as a person would, through the X server, on the window that has the focus.
    ''' </summary>
    Private Shared Sub PressKey(ByVal key As String)
        ' Waiting for the process to exit means the key has been sent before the caller starts
        ' pumping messages. The key goes to whichever window has the focus, which is why
        ' ShowAndWait comes first.
        Process.Start("xdotool", "key " & key).WaitForExit()
    End Sub

    <Fact>
    Public Sub TitleBarCloseStopsInWndProcAndOtherSystemCommandsPass()
        Using dialog As New TestDialog
            ' &HF060 is the close command and &HF020 the minimize command. The expected list holds
            ' only &HF020, which shows that close was stopped in WndProc and minimize was passed
            ' on.
            dialog.SendSystemCommand(&HF060)
            dialog.SendSystemCommand(&HF020)
            Assert.Equal(New Integer() {&HF020}, dialog.PassedCommands)
        End Using
    End Sub

    <Fact>
    Public Sub LoadForcesKeyPreviewShowInTaskbarAndMinimizeBoxButLoadHandlerWins()
        ' All three properties start off, so finding them on after the dialog is shown shows that
        ' Load switched them on.
        Dim forced As New TestDialog With {.KeyPreview = False, .ShowInTaskbar = False, .MinimizeBox = False}
        ShowAndWait(forced)
        Assert.True(forced.KeyPreview And forced.ShowInTaskbar And forced.MinimizeBox)
        ' Turning ShowInTaskbar on makes Mono recreate the window, and a focus message for it can
        ' still arrive after the dialog is disposed; so the dialog is hidden and kept.
        forced.Hide()
        Using dialog As New TestDialog
            ' The handler sets MinimizeBox after construction, and the test expects its value to
            ' win over the one Load forces.
            AddHandler dialog.Load, Sub() dialog.MinimizeBox = False
            ShowAndWait(dialog)
            Assert.False(dialog.MinimizeBox)
        End Using
    End Sub

    <Fact>
    Public Sub EnterMovesFocusToNextTabStopAndIsHandled()
        Using dialog As New TestDialog
            Dim reachedControl As Boolean = False
            AddHandler dialog.Text1.KeyPress, Sub() reachedControl = True
            ' With Combo1 no longer a tab stop, the next stop after Text1 is Check1. Landing there
            ' shows Enter followed tab order, and no KeyPress on Text1 shows the key was handled.
            dialog.Combo1.TabStop = False
            ShowAndWait(dialog)
            dialog.Text1.Focus()
            PressKey("Return")
            Assert.True(PumpUntil(Function() dialog.ActiveControl Is dialog.Check1))
            Assert.False(reachedControl)
        End Using
    End Sub

    <Theory>
    <InlineData(DialogResult.Yes, False)>
    <InlineData(DialogResult.No, True)>
    Public Sub EscAsksAndClosesOnlyOnYes(ByVal answer As DialogResult, ByVal staysOpen As Boolean)
        Using dialog As New TestDialog
            ShowAndWait(dialog)
            Dim asked As Boolean = False
            ' The question box runs its own modal loop, and timer ticks still fire inside it. The
            ' tick finds the box by its "ESC" title and sets DialogResult, which closes it with
            ' the chosen answer. Stopping the timer keeps the box from being answered twice.
            Dim timer As New Timer With {.Interval = 100}
            AddHandler timer.Tick, _
                Sub()
                    For Each box As Form In Application.OpenForms.Cast(Of Form)().ToArray()
                        If box.Text = "ESC" Then
                            timer.Stop()
                            asked = True
                            box.DialogResult = answer
                        End If
                    Next
                End Sub
            timer.Start()
            PressKey("Escape")
            Assert.True(PumpUntil(Function() asked))
            timer.Dispose()
            ' On Yes the dialog closes, so PumpUntil times out and returns False. On No it stays
            ' visible and PumpUntil returns True.
            Assert.Equal(staysOpen, PumpUntil(Function() dialog.Visible))
        End Using
    End Sub

    <Fact>
    Public Sub MinimisingHidesOwnerAndRestoringShowsIt()
        Using owner As New Form, dialog As New TestDialog
            owner.Show()
            ShowAndWait(dialog, owner)
            dialog.WindowState = FormWindowState.Minimized
            Assert.True(PumpUntil(Function() Not owner.Visible))
            ' Activating asks the window manager to restore the dialog.
            dialog.Activate()
            Assert.True(PumpUntil(Function() owner.Visible And dialog.WindowState = FormWindowState.Normal))
        End Using
    End Sub

    <Fact>
    Public Sub FormWithoutOwnerMinimisesWithoutError()
        Dim errors As New List(Of Exception)
        ' Exceptions thrown in handlers while DoEvents runs go to ThreadException, so they are
        ' collected here instead of ending the run. The handler is removed afterwards so later
        ' tests are not affected.
        Dim recordError As New Threading.ThreadExceptionEventHandler(Sub(sender, e) errors.Add(e.Exception))
        AddHandler Application.ThreadException, recordError
        Using dialog As New TestDialog
            ShowAndWait(dialog)
            dialog.WindowState = FormWindowState.Minimized
            Assert.True(PumpUntil(Function() dialog.WindowState = FormWindowState.Minimized))
        End Using
        RemoveHandler Application.ThreadException, recordError
        Assert.Empty(errors)
    End Sub

    <Fact>
    Public Sub ClearFieldClearsOnlyThatGroupInsideContainers()
        Using dialog As New TestDialog
            ShowAndWait(dialog)
            dialog.ClearField(1)
            Assert.Equal("", dialog.Text1.Text)
            Assert.Equal(-1, dialog.Combo1.SelectedIndex)
            Assert.False(dialog.Check1.Checked Or dialog.Radio1.Checked Or dialog.Date1.Checked)
            ' After clearing, the test expects the date to be unchecked and its value reset to
            ' today.
            Assert.Equal(Date.Today, dialog.Date1.Value.Date)
            Assert.Equal("two", dialog.Text2.Text)
        End Using
    End Sub

    <Fact>
    Public Sub ProtectLocksAndUnlocksOnlyThatGroup()
        Using dialog As New TestDialog
            ' Text1 is kept out of this list because it is locked with ReadOnly rather than
            ' Enabled. It still loses TabStop like the others.
            Dim locked As Control() = {dialog.Combo1, dialog.Button1, dialog.Radio1, dialog.Check1, dialog.Date1}
            Dim lockedWithText As Control() = locked.Concat({dialog.Text1}).ToArray()
            dialog.Protect(1, True)
            Assert.True(dialog.Text1.ReadOnly)
            Assert.All(locked, Sub(field) Assert.False(field.Enabled))
            Assert.All(lockedWithText, Sub(field) Assert.False(field.TabStop))
            Assert.False(dialog.Text2.ReadOnly Or Not dialog.Text2.TabStop)
            dialog.Protect(1, False)
            Assert.False(dialog.Text1.ReadOnly)
            Assert.All(locked, Sub(field) Assert.True(field.Enabled))
            Assert.All(lockedWithText, Sub(field) Assert.True(field.TabStop))
        End Using
    End Sub

End Class
