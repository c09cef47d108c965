' Extends the DWM glass frame of a WPF window into its client area through user32 and dwmapi
' interop. ExtendGlassFrame checks that desktop composition is on, takes the window's native
' handle, and clears both the WPF and the Direct3D backgrounds to transparent. It then passes the
' requested thickness to DwmExtendFrameIntoClientArea as a MARGINS value. The style, position and
' message constants and the user32 imports are public for callers; ExtendGlassFrame itself does
' not use them.
Imports System.Runtime
Imports System.Windows
Imports System.Windows.Media
Imports System.Windows.Interop
Imports System.Windows.Media.Effects
Imports System.Windows.Controls
Imports System.Runtime.InteropServices

Public Class GlassHelper

    Public Const GWL_EXSTYLE As Integer = -20
    Public Const WS_EX_DLGMODALFRAME As Integer = &H1

    Public Const SWP_NOSIZE As Integer = &H1
    Public Const SWP_NOMOVE As Integer = &H2
    Public Const SWP_NOZORDER As Integer = &H4
    Public Const SWP_FRAMECHANGED As Integer = &H20

    Public Const WM_SETICON As UInteger = &H80


    ''' <summary>
    ''' Sequential layout keeps the fields in declaration order (Left, Right, Top, Bottom), which is
    ''' the order the native MARGINS structure expects, so the fields must not be reordered.
    ''' </summary>
    <StructLayout(LayoutKind.Sequential)> _
    Public Structure MARGINS
        ''' <summary>
        ''' Fix truncates toward zero, so a Thickness side of 10.7 becomes 10 and -2.5 becomes -2.
        ''' </summary>
        Public Sub New(ByVal t As Thickness)
            Me.Left = CInt(Fix(t.Left))
            Me.Right = CInt(Fix(t.Right))
            Me.Top = CInt(Fix(t.Top))
            Me.Bottom = CInt(Fix(t.Bottom))
        End Sub

        Public Left As Integer
        Public Right As Integer
        Public Top As Integer
        Public Bottom As Integer
    End Structure

    <System.Runtime.InteropServices.DllImport("user32.dll")> _
    Public Shared Function GetWindowLong(ByVal hwnd As IntPtr, ByVal index As Integer) As Integer
    End Function

    <System.Runtime.InteropServices.DllImport("user32.dll")> _
    Public Shared Function SetWindowLong(ByVal hwnd As IntPtr, ByVal index As Integer, ByVal newStyle As Integer) As Integer
    End Function

    <System.Runtime.InteropServices.DllImport("user32.dll")> _
    Public Shared Function SetWindowPos(ByVal hwnd As IntPtr, ByVal hwndInsertAfter As IntPtr, ByVal x As Integer, ByVal y As Integer, ByVal width As Integer, ByVal height As Integer, ByVal flags As UInteger) As Boolean
    End Function

    <System.Runtime.InteropServices.DllImport("user32.dll")> _
    Public Shared Function SendMessage(ByVal hwnd As IntPtr, ByVal msg As UInteger, ByVal wParam As IntPtr, ByVal lParam As IntPtr) As IntPtr
    End Function

    ''' <summary>
    ''' With PreserveSig set to False, a failing HRESULT surfaces as a .NET exception rather than a
    ''' return code.
    ''' </summary>
    <System.Runtime.InteropServices.DllImport("dwmapi.dll", PreserveSig:=False)> _
    Public Shared Sub DwmExtendFrameIntoClientArea(ByVal hwnd As IntPtr, ByRef margins As MARGINS)

    End Sub

    ''' <summary>
    ''' PreserveSig False also turns the native BOOL out-parameter into the function's return value.
    ''' </summary>
    <System.Runtime.InteropServices.DllImport("dwmapi.dll", PreserveSig:=False)> _
    Public Shared Function DwmIsCompositionEnabled() As Boolean
    End Function

    Public Shared Function ExtendGlassFrame(window As Window, margin As Thickness) As Boolean

        ' Returns False before touching the window, so the caller can keep an opaque look when
        ' composition is off.
        If Not DwmIsCompositionEnabled() Then
            Return False
        End If

        Dim helper As New WindowInteropHelper(window)

        Dim hwnd As IntPtr = helper.Handle
        ' The handle stays zero until the window has been shown and its native source exists.
        If hwnd = IntPtr.Zero Then
            Throw New InvalidOperationException("The Window must be shown before extending glass.")
        End If

        Dim red As New SolidColorBrush(Colors.Red)
        red.Opacity = 0.5

        window.Background = Brushes.Transparent
        HwndSource.FromHwnd(hwnd).CompositionTarget.BackgroundColor = Colors.Transparent

        ' Set the background to transparent in both XAML and code. XAML 
        ' sets the Window's background and code sets D3D's background. 
        ' We set both because in partial trust, the CLR may not have 
        ' permission to call Direct3D. In that case, the Background set 
        ' in XAML will make the scene appear. 

        Dim m As New MARGINS(margin)
        ' The margins are passed ByRef, which hands the native call a pointer to the structure.
        DwmExtendFrameIntoClientArea(hwnd, m)

        Return True

    End Function

End Class
