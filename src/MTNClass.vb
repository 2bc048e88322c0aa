' Provides a base dialog form that blocks the window's close command, forces key preview, taskbar
' and minimize settings on load, and turns Enter into focus movement and Escape into a confirmed
' close. Minimizing the dialog hides its owner form and restoring it shows the owner again.
' ClearField and Protect walk the whole control tree recursively and act on lightbox controls
' whose Group number matches the argument, so one call covers a numbered group of fields spread
' across nested panels.
Imports lightbox.control

<System.ComponentModel.DesignerCategory("")> _
Public Class MTNClass
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' X ボタン無効化
    ''' </summary>
    Protected Overrides Sub WndProc(ByRef message As System.Windows.Forms.Message)
        ' Well-known Win32 values: WM_SYSCOMMAND with SC_CLOSE, sent by the title-bar X and the
        ' system menu, is swallowed here. Me.Close() sends no system command, so the Escape path
        ' still closes the form.
        If message.Msg = &H112 And message.WParam.ToInt32 = &HF060 Then
            ' Do nothing
        Else
            MyBase.WndProc(message)
        End If
    End Sub

    ''' <summary>
    ''' 各プロパティの初期化
    ''' </summary>
    Protected Overrides Sub OnLoad(ByVal e As System.EventArgs)

        ' These are set before MyBase.OnLoad raises Load, so Load handlers already see them, and
        ' any value set earlier in the designer or constructor is overwritten.
        MyBase.KeyPreview = True
        MyBase.ShowInTaskbar = True
        MyBase.MinimizeBox = True

        MyBase.OnLoad(e)
    End Sub

    ''' <summary>
    ''' KeyPreview プロパティ非表示
    ''' </summary>
    <System.ComponentModel.Browsable(False)> _
    Public Shadows Property KeyPreview() As Boolean
        Get
            ' The getter and setter only forward to the base property; Browsable(False) just hides
            ' it from the designer, because OnLoad forces the value anyway.
            Return MyBase.KeyPreview
        End Get
        Set(ByVal value As Boolean)
            MyBase.KeyPreview = value
        End Set
    End Property

    ''' <summary>
    ''' ShowInTaskbar プロパティ非表示
    ''' </summary>
    <System.ComponentModel.Browsable(False)> _
    Public Shadows Property ShowInTaskbar() As Boolean
        Get
            Return MyBase.ShowInTaskbar
        End Get
        Set(ByVal value As Boolean)
            MyBase.ShowInTaskbar = value
        End Set
    End Property

    ''' <summary>
    ''' MinimizeBox プロパティ非表示
    ''' </summary>
    <System.ComponentModel.Browsable(False)> _
    Public Shadows Property MinimizeBox() As Boolean
        Get
            Return MyBase.MinimizeBox
        End Get
        Set(ByVal value As Boolean)
            MyBase.MinimizeBox = value
        End Set
    End Property

    ''' <summary>
    ''' Enter キー押下のフォーカス制御
    ''' </summary>
    Protected Overrides Sub OnKeyPress(ByVal e As System.Windows.Forms.KeyPressEventArgs)

        If e.KeyChar = Microsoft.VisualBasic.ChrW(Keys.Return) Then
            ' The arguments are forward, tab-stop-only, nested and wrap, so Enter jumps from the
            ' last control back to the first. Controls with TabStop False, which Protect sets, are
            ' skipped.
            Me.SelectNextControl(Me.ActiveControl, True, True, True, True)
            ' Marking the key handled keeps the Enter character from reaching the control that
            ' just lost focus.
            e.Handled = True
        End If
        MyBase.OnKeyPress(e)
    End Sub


    ''' <summary>
    ''' Esc キー押下制御
    ''' </summary>
    Protected Overrides Sub OnKeyDown(ByVal e As System.Windows.Forms.KeyEventArgs)
        If e.KeyCode = Keys.Escape Then
            '------------------------------------------------------------------
            If MessageBox.Show("ダイアログを終了しますか?", _
                                    "ESC", _
                                    MessageBoxButtons.YesNo, _
                                    MessageBoxIcon.Question) = DialogResult.Yes Then
                ' Answering No leaves the form open. MyBase.OnKeyDown still runs afterwards in
                ' both cases, so KeyDown handlers fire even after Close.
                Me.Close()
            End If
            '------------------------------------------------------------------
        End If
        MyBase.OnKeyDown(e)
    End Sub

    ''' <summary>
    ''' サイズ変更
    ''' </summary>
    Private Sub MTNClass_SizeChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.SizeChanged
        Try
            ' Only Minimized and Normal are acted on, so maximizing leaves the owner's visibility
            ' unchanged. With no owner, Me.Owner is Nothing, and the resulting exception is
            ' swallowed by the Catch.
            If Me.WindowState = FormWindowState.Minimized Then
                Me.Owner.Visible = False
            End If
            If Me.WindowState = FormWindowState.Normal Then
                Me.Owner.Visible = True
            End If
        Catch ex As Exception
            '処理なし
        End Try
    End Sub

    ''' <summary>
    ''' フィールドクリア
    ''' </summary>
    Public Sub ClearField(ByVal target As Integer)
        ' Example: ClearField(2) empties text boxes, deselects combos, unchecks checks, radios and
        ' dates whose Group is 2 anywhere on the form, and leaves other groups untouched.
        Me.ClearFieldSetting(Me, target)
    End Sub

    ''' <summary>
    ''' フィールドクリア実行
    ''' </summary>
    ''' <param name="targetObj">設定対象オブジェクト</param>
    ''' <param name="target">グループ(数値)</param>
    Private Sub ClearFieldSetting(ByVal targetObj As Object, ByVal target As Integer)

        For Each targetCtl As Object In targetObj.Controls

            Try
                ' Children are cleared before the control itself is tested, so containers at any
                ' depth are covered. A failure inside a child is caught in that child's own loop
                ' and does not stop its siblings.
                Me.ClearFieldSetting(targetCtl, target)

                ' The comparison is on the exact full type name, so classes derived from these
                ' controls are not matched.
                If targetCtl.GetType.ToString() = "lightbox.control.LboxText" Then
                    If CType(targetCtl, LboxText).Group = target Then
                        CType(targetCtl, LboxText).Clear()
                    End If
                End If

                If targetCtl.GetType.ToString() = "lightbox.control.LboxCombo" Then
                    If CType(targetCtl, LboxCombo).Group = target Then
                        CType(targetCtl, LboxCombo).SelectedIndex = -1
                    End If
                End If

                If targetCtl.GetType.ToString() = "lightbox.control.LboxCheck" Then
                    If CType(targetCtl, LboxCheck).Group = target Then
                        CType(targetCtl, LboxCheck).Checked = False
                    End If
                End If

                If targetCtl.GetType.ToString() = "lightbox.control.LboxRadio" Then
                    If CType(targetCtl, LboxRadio).Group = target Then
                        CType(targetCtl, LboxRadio).Checked = False
                    End If
                End If

                If targetCtl.GetType.ToString() = "lightbox.control.LboxDate" Then
                    If CType(targetCtl, LboxDate).Group = target Then
                        ' Value is set first, because setting it on a shown picker ticks its check box.
                        CType(targetCtl, LboxDate).Value = Date.Today
                        CType(targetCtl, LboxDate).Checked = False
                    End If
                End If

            Catch ex As Exception
                '処理なし
            End Try
        Next
    End Sub

    ''' <summary>
    ''' 活性/非活性制御
    ''' </summary>
    Public Sub Protect(ByVal target As Integer, ByVal flg As Boolean)
        Me.ProtectSetting(Me, target, flg)
    End Sub

    ''' <summary>
    ''' 活性/非活性制御実行
    ''' </summary>
    Private Sub ProtectSetting(ByVal targetObj As Object, ByVal target As Integer, ByVal flg As Boolean)

        For Each targetCtl As Object In targetObj.Controls

            Try
                Me.ProtectSetting(targetCtl, target, flg)

                ' Late-bound member access on Object requires Option Strict Off. A failing lookup
                ' throws and is swallowed, skipping only this control.
                If targetCtl.GetType.ToString() = "lightbox.control.LboxText" Then
                    If targetCtl.Group = target Then
                        ' Text boxes become read-only rather than disabled, unlike the other
                        ' types. TabStop follows the flag so protected fields are also skipped by
                        ' Enter navigation in OnKeyPress.
                        targetCtl.ReadOnly = flg
                        targetCtl.TabStop = Not flg
                    End If
                End If

                If targetCtl.GetType.ToString() = "lightbox.control.LboxCombo" Then
                    If targetCtl.Group = target Then
                        targetCtl.Enabled = Not flg
                        targetCtl.TabStop = Not flg
                    End If
                End If

                ' Buttons can be protected here, but ClearFieldSetting has no case for them.
                If targetCtl.GetType.ToString() = "lightbox.control.LboxButton" Then
                    If targetCtl.Group = target Then
                        targetCtl.Enabled = Not flg
                        targetCtl.TabStop = Not flg
                    End If
                End If

                If targetCtl.GetType.ToString() = "lightbox.control.LboxRadio" Then
                    If targetCtl.Group = target Then
                        targetCtl.Enabled = Not flg
                        targetCtl.TabStop = Not flg
                    End If
                End If

                If targetCtl.GetType.ToString() = "lightbox.control.LboxCheck" Then
                    If targetCtl.Group = target Then
                        targetCtl.Enabled = Not flg
                        targetCtl.TabStop = Not flg
                    End If
                End If

                If targetCtl.GetType.ToString() = "lightbox.control.LboxDate" Then
                    If targetCtl.Group = target Then
                        targetCtl.Enabled = Not flg
                        targetCtl.TabStop = Not flg
                    End If
                End If

            Catch ex As Exception
                '処理なし
            End Try
        Next
    End Sub

End Class
