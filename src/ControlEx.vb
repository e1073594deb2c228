''' <summary>
''' The dialog's own control classes; they add nothing to the Windows Forms controls.
''' </summary>
Public Class CheckBoxEx
    Inherits CheckBox
End Class

Public Class ButtonEx
    Inherits Button
End Class

Public Class LabelEx
    Inherits Label
End Class
