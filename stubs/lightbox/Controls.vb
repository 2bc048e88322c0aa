' Stand-in for the outside lightbox.control control library, which no registry serves.
' Each control is the plain Windows Forms control with only the member that MTNClass reads:
' Group, the number of the group that ClearField and Protect act on.
Namespace lightbox.control

    Public Class LboxText
        Inherits System.Windows.Forms.TextBox
        Public Property Group As Integer
    End Class

    Public Class LboxCombo
        Inherits System.Windows.Forms.ComboBox
        Public Property Group As Integer
    End Class

    Public Class LboxCheck
        Inherits System.Windows.Forms.CheckBox
        Public Property Group As Integer
    End Class

    Public Class LboxRadio
        Inherits System.Windows.Forms.RadioButton
        Public Property Group As Integer
    End Class

    Public Class LboxDate
        Inherits System.Windows.Forms.DateTimePicker
        Public Property Group As Integer
    End Class

    Public Class LboxButton
        Inherits System.Windows.Forms.Button
        Public Property Group As Integer
    End Class

End Namespace
