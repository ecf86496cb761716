''' <summary>
''' Windows Forms combo box subclass that adds no members of its own.
''' </summary>
Public Class ComboBoxEx
    Inherits System.Windows.Forms.ComboBox

End Class
