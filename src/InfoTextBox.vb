''' <summary>
''' The main window's search box: a TextBox.
''' </summary>
Public Class InfoTextBox
    Inherits System.Windows.Controls.TextBox
End Class
