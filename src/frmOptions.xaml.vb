' Options dialog for display units and viewer settings, backed by the registry. On load, each unit
' flag under the Start subkey is read as "1" or "0", and "1" checks the second radio button. Each
' viewer combo index under the WPFViewer subkey is restored, with 0 as the fallback. OK writes
' every value back as a string, sets DialogResult and closes the dialog.
Imports System.Windows
Imports Microsoft.Win32

Partial Public Class frmOptions

    ''' <summary>
    ''' Shares frmMain's registry root, so both forms read and write the same keys; subkey names are
    ''' appended to it directly.
    ''' </summary>
    Private Const RegPath As String = frmMain.RegPath

    Private Sub frmOptions_Loaded(sender As Object, e As System.Windows.RoutedEventArgs) Handles MyBase.Loaded
        Dim Result As String

        'Units aus Registry holen: US-Units
        ' GetValue gives Nothing while the subkey is missing, and Nothing is not "1".
        Result = CStr(Registry.GetValue(RegPath & "Start", "UnitFeet", ""))
        ' Only "1" switches to the second unit; any other value leaves the radio buttons as they
        ' are defined in XAML.
        If Result = "1" Then
            optDepth2.IsChecked = True
        End If

        Result = CStr(Registry.GetValue(RegPath & "Start", "UnitPsi", ""))
        If Result = "1" Then
            optPress2.IsChecked = True
        End If

        Result = CStr(Registry.GetValue(RegPath & "Start", "UnitLbs", ""))
        If Result = "1" Then
            optWeight2.IsChecked = True
        End If

        Result = CStr(Registry.GetValue(RegPath & "Start", "UnitFahrenh", ""))
        If Result = "1" Then
            optTemp2.IsChecked = True
        End If

        Result = CStr(Registry.GetValue(RegPath & "Start", "UnitCuft", ""))
        If Result = "1" Then
            optVol2.IsChecked = True
        End If

        'Ansichtsmodus
        Try
            ' A missing subkey yields Nothing, which CInt turns into 0; a stored non-numeric
            ' string throws, and the Catch resets the index to 0.
            Me.cmbViewMode.SelectedIndex = CInt(Registry.GetValue(RegPath & "WPFViewer", "ViewMode", "0"))
        Catch ex As Exception
            Me.cmbViewMode.SelectedIndex = 0
        End Try

        'Primäre Sortierung
        Try
            Me.cmbSortOrder.SelectedIndex = CInt(Registry.GetValue(RegPath & "WPFViewer", "SortOrder", "0"))
        Catch ex As Exception
            Me.cmbSortOrder.SelectedIndex = 0
        End Try

        'Scroll-Wheel-Action
        Try
            Me.cmbScrollWheel.SelectedIndex = CInt(Registry.GetValue(RegPath & "WPFViewer", "ScrollWheel", "0"))
        Catch ex As Exception
            Me.cmbScrollWheel.SelectedIndex = 0
        End Try
        'Datumsgruppierung
        Try
            Me.cmbDateGroup.SelectedIndex = CInt(Registry.GetValue(RegPath & "WPFViewer", "DateGroup", "0"))
        Catch ex As Exception
            Me.cmbDateGroup.SelectedIndex = 0
        End Try


    End Sub

    ''' <summary>
    ''' Each unit is written as "0" only when its first option is checked; any other state,
    ''' including an unset one, is stored as "1", the second unit.
    ''' </summary>
    Private Sub btnOK_Click(sender As Object, e As System.Windows.RoutedEventArgs) Handles btnOK.Click

        '-------------------------------------------------------------------------------------
        'US-Units speichern Start-Key änderwenn nötig

        If optDepth1.IsChecked = True Then
            Registry.SetValue(RegPath & "Start", "UnitFeet", "0")
        Else
            Registry.SetValue(RegPath & "Start", "UnitFeet", "1")
        End If

        If optPress1.IsChecked = True Then
            Registry.SetValue(RegPath & "Start", "UnitPsi", "0")
        Else
            Registry.SetValue(RegPath & "Start", "UnitPsi", "1")
        End If

        If optWeight1.IsChecked = True Then
            Registry.SetValue(RegPath & "Start", "UnitLbs", "0")
        Else
            Registry.SetValue(RegPath & "Start", "UnitLbs", "1")
        End If

        If optTemp1.IsChecked = True Then
            Registry.SetValue(RegPath & "Start", "UnitFahrenh", "0")
        Else
            Registry.SetValue(RegPath & "Start", "UnitFahrenh", "1")
        End If


        If optVol1.IsChecked = True Then
            Registry.SetValue(RegPath & "Start", "UnitCuft", "0")
        Else
            Registry.SetValue(RegPath & "Start", "UnitCuft", "1")
        End If

        'viewMode
        Registry.SetValue(RegPath & "WPFViewer", "ViewMode", Me.cmbViewMode.SelectedIndex.ToString)
        ' Indices are stored as strings, so a combo with no selection is saved as "-1" and
        ' restored as no selection on the next load.
        Registry.SetValue(RegPath & "WPFViewer", "SortOrder", Me.cmbSortOrder.SelectedIndex.ToString)

        Registry.SetValue(RegPath & "WPFViewer", "ScrollWheel", Me.cmbScrollWheel.SelectedIndex.ToString)
        Registry.SetValue(RegPath & "WPFViewer", "DateGroup", Me.cmbDateGroup.SelectedIndex.ToString)


        ' Setting DialogResult to True lets the code that called ShowDialog know that the settings
        ' were saved.
        Me.DialogResult = True
        Me.Close()

    End Sub

End Class
