' A toggle button that opens its DropDown context menu below itself when clicked. Its checked
' state is bound to the menu's IsOpen, so the button shows as pressed while the menu is open.
Imports System.Windows
Imports System.Windows.Data
Imports System.Windows.Controls.Primitives
Imports System.Windows.Controls

Public Class DropDownButton
    Inherits ToggleButton

    ''' <summary>
    ''' The default is Nothing, and a click then does nothing.
    ''' </summary>
    Public Shared ReadOnly DropDownProperty As DependencyProperty = DependencyProperty.Register("DropDown", GetType(ContextMenu), GetType(DropDownButton), New UIPropertyMetadata(Nothing))

    Public Property DropDown() As ContextMenu
        Get
            Return DirectCast(GetValue(DropDownProperty), ContextMenu)
        End Get
        Set(ByVal value As ContextMenu)
            SetValue(DropDownProperty, value)
        End Set
    End Property

    Public Sub New()
        MyBase.New()
        ' The path starts from the button itself, so replacing DropDown re-targets the binding to
        ' the new menu.
        Dim myBinding As New Binding("DropDown.IsOpen")
        myBinding.Source = Me
        Me.SetBinding(DropDownButton.IsCheckedProperty, myBinding)
    End Sub


    ''' <summary>
    ''' The base method isn't called, so ToggleButton's own toggling and the Click event are
    ''' skipped. IsChecked changes only through the menu.
    ''' </summary>
    Protected Overrides Sub OnClick()
        If DropDown IsNot Nothing Then
            DropDown.PlacementTarget = Me
            DropDown.Placement = PlacementMode.Bottom
            DropDown.IsOpen = True
        End If
    End Sub

End Class
