''' <summary>
''' The example program: a plain owner window, and a dialog that inherits MTNClass owned by it.
''' Closing the dialog ends the program.
''' </summary>
Module Program
    Sub Main()
        Dim owner As New Form With {.Text = "Owner"}
        owner.Show()
        Application.Run(New SampleDialog With {.Owner = owner})
    End Sub
End Module

''' <summary>
''' Group 1 fields in a panel, one group 2 field outside it, and group 0 buttons that clear, lock
''' and unlock group 1.
''' </summary>
Public Class SampleDialog
    Inherits MTNClass.MTNClass

    Public Sub New()
        Me.Text = "MTNClass example"
        Me.ClientSize = New System.Drawing.Size(240, 270)

        Dim combo As New LboxCombo With {.Group = 1}
        combo.Items.AddRange(New Object() {"One", "Two", "Three"})
        Dim fields As New FlowLayoutPanel With {.AutoSize = True, .BorderStyle = BorderStyle.FixedSingle, .FlowDirection = FlowDirection.TopDown, .WrapContents = False}
        fields.Controls.AddRange(New Control() { _
            New LboxText With {.Group = 1}, _
            combo, _
            New LboxCheck With {.Group = 1, .Text = "Check"}, _
            New LboxRadio With {.Group = 1, .Text = "Radio"}, _
            New LboxDate With {.Group = 1, .ShowCheckBox = True}})

        Dim clearButton As New LboxButton With {.Text = "Clear"}
        AddHandler clearButton.Click, Sub() Me.ClearField(1)
        Dim lockButton As New LboxButton With {.Text = "Lock"}
        AddHandler lockButton.Click, Sub() Me.Protect(1, True)
        Dim unlockButton As New LboxButton With {.Text = "Unlock"}
        AddHandler unlockButton.Click, Sub() Me.Protect(1, False)

        Dim layout As New FlowLayoutPanel With {.Dock = DockStyle.Fill, .FlowDirection = FlowDirection.TopDown, .WrapContents = False}
        layout.Controls.AddRange(New Control() { _
            fields, New LboxText With {.Group = 2}, clearButton, lockButton, unlockButton})
        Me.Controls.Add(layout)
    End Sub
End Class
