' Drives the main window of a dive log viewer: a grid of dives read from a logbook database, with
' a media area that slides in to show the selected dive's comments, photos or depth profile.
' Search controls build a SQL query, LoadData binds its rows to the grid, and selecting a record
' runs three more queries on the shared connection that fill the comment document, the photo
' collection and the profile collections. CurrentDisplay records which view is showing and steers
' the media buttons, the zoom slider's range and the status text; each view's zoom is kept in a
' field and restored when the view returns. A background worker loads photo thumbnails, a file
' watcher reruns the search when the logbook file is written, and view mode, window placement and
' unit options are read from and written to the registry.
Imports Infragistics.Windows.DataPresenter
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Input
Imports System.Windows.Media
Imports System.Windows.Media.Animation
Imports System.Windows.Media.Imaging
Imports System.ComponentModel
Imports Microsoft.Win32
Partial Public Class frmMain

    ''' <summary>
    ''' Connection reused for every query; its DBTable is overwritten by each LoadData call, so one
    ''' result must be read before the next query runs.
    ''' </summary>
    Private LogDB As New DBConn
    ''' <summary>
    ''' Replaced in New by the instance owned by the XAML data provider, so pictures added here
    ''' appear in the bound photo list.
    ''' </summary>
    Private PhotoCol As New DivePicturesCol
    ''' <summary>
    ''' Replaced in New by the provider's instance, so the secondary profiles added in
    ''' SelectedItemsChanged appear in ProfileListBox.
    ''' </summary>
    Private ProfCol As New ProfileCol
    ''' <summary>
    ''' Holds the unit flags set by LoadUnits; SearchData and DrawProfileScale2 read them to convert
    ''' typed search values and axis labels.
    ''' </summary>
    Public clsImpConv As New ImperialConvert
    ''' <summary>
    ''' Depth profile of the selected dive, rebuilt on each selection and read by DrawProfileScale
    ''' for the main axes.
    ''' </summary>
    Private clsProfile As New Profile

    ''' <summary>
    ''' Loads thumbnails and tooltips for PhotoCol off the UI thread; a new pass starts for every
    ''' selected dive that has photos.
    ''' </summary>
    Dim WithEvents ThumbWorker As New BackgroundWorker
    ''' <summary>
    ''' Polls every 100 ms while a cancelled thumbnail pass is still running, and starts the next
    ''' pass once the worker is free.
    ''' </summary>
    Dim WithEvents ThumbTimer As New System.Windows.Threading.DispatcherTimer
    ''' <summary>
    ''' Watches the open logbook file and posts a refresh to the UI thread when it is written.
    ''' </summary>
    Dim WithEvents LogWatcher As New System.IO.FileSystemWatcher

    Private LogFile As String
    ''' <summary>
    ''' Last query built by SearchData and run by LoadData; an early exit in SearchData leaves the
    ''' previous query and grid contents in place.
    ''' </summary>
    Private SQLstr As String
    Private DBOpen As Boolean
    ''' <summary>
    ''' Either empty or " DESC", appended to the ORDER BY Number clause of every query SearchData
    ''' builds.
    ''' </summary>
    Private SortOrder As String
    ''' <summary>
    ''' Field type whose operators cmbSearchOpt currently lists; the operator list is rebuilt only
    ''' when a newly chosen field has a different type.
    ''' </summary>
    Private CurFieldType As MyListData.FieldType
    ''' <summary>
    ''' Heights, in device-independent units, by which the glass frame is extended into the top and
    ''' bottom bars.
    ''' </summary>
    Private GlassTop As Double = 40
    Private GlassBottom As Double = 55
    ''' <summary>
    ''' Which view is showing; nearly every handler branches on it, and SetMediaTooltips and
    ''' SetZoomSettings derive the buttons' tooltips and the slider's range from it.
    ''' </summary>
    Private CurrentDisplay As DisplayMode
    Private CurrentDiveNumber As Integer
    ''' <summary>
    ''' True unless the registry ScrollWheel value is "1"; when true, the wheel over a photo or
    ''' profile steps the zoom slider instead of scrolling.
    ''' </summary>
    Private MouseWheelZooms As Boolean
    ''' <summary>
    ''' Mouse position and scroll offsets taken when a pan starts on the photo or profile viewer;
    ''' each move is measured from these, not from the previous move.
    ''' </summary>
    Private MouseDragStartPoint As Point
    ''' <summary>
    ''' Set once a photo pan actually moves, so the release that ends it does not also close the
    ''' photo.
    ''' </summary>
    Private MouseWasDragged As Boolean
    Private ScrollStartOffset As Point
    ''' <summary>
    ''' Character count of the current dive's comment, shown in the status bar in the comments view;
    ''' 0 when the comment is empty or failed to load.
    ''' </summary>
    Private CommentsAnzZeichen As Long
    ''' <summary>
    ''' Comments zoom as a document zoom percentage, saved when leaving the comments view and
    ''' restored by SetZoomSettings within 80 to 200.
    ''' </summary>
    Private ZoomComments As Double = 100
    ''' <summary>
    ''' Thumbnail item width and height, saved when leaving the thumbnails and restored within the
    ''' 80 to 320 slider range.
    ''' </summary>
    Private ZoomPhotoThumbs As Double = 160
    ''' <summary>
    ''' Slider value SetZoomSettings applies whenever the profile view opens.
    ''' </summary>
    Private ZoomProfile As Double = 1
    ''' <summary>
    ''' Dive summary built on selection; put back in the top bar when a single photo, whose
    ''' description replaces it, is closed.
    ''' </summary>
    Private TopInfoText As String
    Private SelectedDiveProfile2 As Profile.ProfileTypes = Profile.ProfileTypes.Depth
    ''' <summary>
    ''' Key used for the settings reads; the writes spell out the same key in full.
    ''' </summary>
    Friend Const RegPath As String = "HKEY_CURRENT_USER\Software\Divinglog\Divinglog50\"
    Private WindowTitle As String = "Diving Log Viewer"

    ''' <summary>
    ''' Storyboards from the window resources that show and hide the media panels when entering or
    ''' leaving the main list; switches between two media views are animated in code by
    ''' ChangeViewMode instead.
    ''' </summary>
    Private sbShowPhoto As Storyboard
    Private sbHidePhoto As Storyboard
    Private sbShowPhotoThumbs As Storyboard
    Private sbHidePhotoThumbs As Storyboard
    Private sbShowComments As Storyboard
    Private sbHideComments As Storyboard
    Private sbShowProfile As Storyboard
    Private sbHideProfile As Storyboard
    Private sbProfile2Popup As Storyboard
    Private sbProfile2Popdown As Storyboard

    Private StoryboardCollection As New List(Of Storyboard)

    ''' <summary>
    ''' Each member names a switch From-To between two media views; ChangeViewMode orders the panels
    ''' comments, photos, profile and uses the pair to pick direction and panels.
    ''' </summary>
    Enum DisplayTransition
        CommentsPhotos
        PhotosComments
        CommentsProfile
        ProfileComments
        PhotosProfile
        ProfilePhotos
    End Enum

    ''' <summary>
    ''' MainList shows only the grid; PhotoThumbs and PhotoPic are the thumbnail grid and a single
    ''' enlarged photo, both within the photo view.
    ''' </summary>
    Enum DisplayMode
        MainList
        PhotoThumbs
        PhotoPic
        Comments
        Profile
    End Enum

    ''' <summary>
    ''' Matches LogbookChanged so the watcher's event can be handed to the dispatcher.
    ''' </summary>
    Delegate Sub DelgLogbookChanged(ByVal e As IO.FileSystemEventArgs)

    ''' <summary>
    ''' Looks up the XAML resources the code drives, sets up the thumbnail worker and timer, and
    ''' hides every media panel so the window opens on the dive list; any failure is reported in a
    ''' message box and leaves setup as far as it got.
    ''' </summary>
    Public Sub New()

        ' Dieser Aufruf ist für den Designer erforderlich.
        InitializeComponent()

        Try
            ' Fügen Sie Initialisierungen nach dem InitializeComponent()-Aufruf hinzu.
            AddHandler SourceInitialized, AddressOf frmMain_SourceInitialized
            ' The data providers own the collections the photo and profile lists bind to, so the
            ' fields are pointed at those instances instead of the ones made by the field
            ' initialisers.
            Dim DSPhotoCol As Data.ObjectDataProvider = Me.FindResource("DivePicturesColDS")
            PhotoCol = DSPhotoCol.ObjectInstance
            Dim DSProfCol As Data.ObjectDataProvider = Me.FindResource("ProfileColDS")
            ProfCol = DSProfCol.ObjectInstance
            sbShowPhoto = Me.FindResource("ShowPhoto")
            sbHidePhoto = Me.FindResource("HidePhoto")
            sbShowPhotoThumbs = Me.FindResource("ShowPhotoThumbs")
            sbHidePhotoThumbs = Me.FindResource("HidePhotoThumbs")
            sbShowComments = Me.FindResource("ShowComments")
            sbHideComments = Me.FindResource("HideComments")
            sbShowProfile = Me.FindResource("ShowProfile")
            sbHideProfile = Me.FindResource("HideProfile")
            sbProfile2Popup = Me.FindResource("Profile2Popup")
            sbProfile2Popdown = Me.FindResource("Profile2Popdown")

            StoryboardCollection.Add(sbShowPhoto)
            StoryboardCollection.Add(sbHidePhoto)
            StoryboardCollection.Add(sbShowPhotoThumbs)
            StoryboardCollection.Add(sbHidePhotoThumbs)
            StoryboardCollection.Add(sbShowComments)
            StoryboardCollection.Add(sbHideComments)

            ' Cancellation must be enabled for SelectedItemsChanged to stop a thumbnail pass that
            ' is still running for the previous dive.
            ThumbTimer.Interval = TimeSpan.FromMilliseconds(100)
            ThumbWorker.WorkerReportsProgress = True
            ThumbWorker.WorkerSupportsCancellation = True

            ' All media panels start hidden; the show storyboards and ChangeViewMode make them
            ' visible later.
            brdPhoto.Visibility = Visibility.Hidden
            PhotoThumbs.Visibility = Visibility.Hidden
            brdComments.Visibility = Visibility.Hidden
            brdProfile.Visibility = Visibility.Hidden

            ' Below OS major version 6 there is no glass frame, so the bars get a solid background
            ' and a simpler layout.
            If RunsOnVista() = False Then ModifyForXP()
        Catch ex As Exception
            MessageBox.Show("Error loading program (Position: New)", "Diving Log Viewer", MessageBoxButton.OK, MessageBoxImage.Error)
        End Try

    End Sub

    ''' <summary>
    ''' True for OS major version 6 or later; every glass call and the dialog's custom places are
    ''' gated on it.
    ''' </summary>
    Public Function RunsOnVista() As Boolean
        If Environment.OSVersion.Version.Major >= 6 Then Return True Else Return False
    End Function

    ''' <summary>
    ''' Gives the top and bottom bars a resource brush instead of glass, centres their controls
    ''' vertically with smaller margins, and removes the status labels' glow.
    ''' </summary>
    Public Sub ModifyForXP()
        GridTop.Background = Me.FindResource("MainWindowBackBottom")
        GridBottom.Background = Me.FindResource("MainWindowBackBottom")
        btnFile.Margin = New Thickness(10, 0, 0, 0)
        btnFile.VerticalAlignment = Windows.VerticalAlignment.Center
        txtSearch.Margin = New Thickness(0, 0, 10, 0)
        txtSearch.VerticalAlignment = Windows.VerticalAlignment.Center
        cmbSearch.Margin = New Thickness(0, 0, cmbSearch.Margin.Right + 10, 0)
        cmbSearch.VerticalAlignment = Windows.VerticalAlignment.Center
        cmbSearchOpt.Margin = New Thickness(0, 0, cmbSearchOpt.Margin.Right + 10, 0)
        cmbSearchOpt.VerticalAlignment = Windows.VerticalAlignment.Center
        GridMedia.Margin = New Thickness(0, 0, 0, 0)
        GridMedia.VerticalAlignment = Windows.VerticalAlignment.Center
        pathMediaGroup.Margin = New Thickness(0, 0, 0, 0)
        pathMediaGroup.VerticalAlignment = Windows.VerticalAlignment.Center
        lblStatus1.Margin = New Thickness(20, 0, 0, 0)
        lblStatus1.VerticalAlignment = Windows.VerticalAlignment.Center
        lblStatus2.Margin = New Thickness(0, 0, 20, 0)
        lblStatus2.VerticalAlignment = Windows.VerticalAlignment.Center
        lblStatus1.BitmapEffect = Nothing
        lblStatus2.BitmapEffect = Nothing
        Sep1.Margin = New Thickness(0, 4, 0, 4)
        Sep2.Margin = New Thickness(0, 4, 0, 4)
        Sep3.Margin = New Thickness(0, 4, 0, 4)
    End Sub

    ''' <summary>
    ''' Restores the saved window placement before the window is shown: a maximized window only gets
    ''' its state, a normal one also size and position, defaulting to 800 by 600 at 0,0 when values
    ''' are missing. If the key is absent GetValue returns Nothing and ToString throws, so the catch
    ''' keeps the XAML defaults.
    ''' </summary>
    Protected Overrides Sub OnSourceInitialized(ByVal e As System.EventArgs)
        ' The base raises SourceInitialized, whose handler extends the glass frame.
        MyBase.OnSourceInitialized(e)
        Try
            If Registry.GetValue("HKEY_CURRENT_USER\Software\Divinglog\Divinglog50\WPFViewer", "WindowType", "").ToString = "Maximized" Then
                Me.WindowState = WindowState.Maximized
            ElseIf Registry.GetValue("HKEY_CURRENT_USER\Software\Divinglog\Divinglog50\WPFViewer", "WindowType", "").ToString = "Normal" Then
                Me.WindowState = WindowState.Normal
                ' The stored values are strings and convert to Double implicitly, in the current
                ' culture.
                Me.Width = Registry.GetValue("HKEY_CURRENT_USER\Software\Divinglog\Divinglog50\WPFViewer", "WindowWidth", "800")
                Me.Height = Registry.GetValue("HKEY_CURRENT_USER\Software\Divinglog\Divinglog50\WPFViewer", "WindowHeight", "600")
                Me.Left = Registry.GetValue("HKEY_CURRENT_USER\Software\Divinglog\Divinglog50\WPFViewer", "WindowLeft", "0")
                Me.Top = Registry.GetValue("HKEY_CURRENT_USER\Software\Divinglog\Divinglog50\WPFViewer", "WindowTop", "0")
            End If
        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Extends the glass into the top and bottom bars when desktop composition is on; activation
    ''' and deactivation repeat this, since composition can be switched while the window is open.
    ''' </summary>
    Private Sub frmMain_SourceInitialized(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.SourceInitialized
        If RunsOnVista() = True Then
            If GlassHelper.DwmIsCompositionEnabled() Then
                GlassHelper.ExtendGlassFrame(Me, New Thickness(0, GlassTop, 0, GlassBottom))
            End If
        End If
    End Sub

    ''' <summary>
    ''' Composition is checked on every activation: without it the background takes the system's
    ''' active caption gradient and the label glow is dropped; with it the background is cleared so
    ''' the glass shows through, the frame is extended again and the glow restored.
    ''' </summary>
    Private Sub frmMain_Activated(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Activated
        If RunsOnVista() = True Then
            If Not GlassHelper.DwmIsCompositionEnabled() Then
                Me.Background = System.Windows.SystemColors.GradientActiveCaptionBrush
                lblStatus1.BitmapEffect = Nothing
                lblStatus2.BitmapEffect = Nothing
            Else
                Me.Background = Nothing
                GlassHelper.ExtendGlassFrame(Me, New Thickness(0, GlassTop, 0, GlassBottom))
                lblStatus1.BitmapEffect = Me.FindResource("lblStatusGlow")
                lblStatus2.BitmapEffect = Me.FindResource("lblStatusGlow")
            End If
        End If
    End Sub

    ''' <summary>
    ''' Same as activation, except that without composition the inactive caption gradient is used.
    ''' </summary>
    Private Sub frmMain_Deactivated(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Deactivated
        If RunsOnVista() = True Then
            If Not GlassHelper.DwmIsCompositionEnabled() Then
                Me.Background = System.Windows.SystemColors.GradientInactiveCaptionBrush
                lblStatus1.BitmapEffect = Nothing
                lblStatus2.BitmapEffect = Nothing
            Else
                Me.Background = Nothing
                GlassHelper.ExtendGlassFrame(Me, New Thickness(0, GlassTop, 0, GlassBottom))
                lblStatus1.BitmapEffect = Me.FindResource("lblStatusGlow")
                lblStatus2.BitmapEffect = Me.FindResource("lblStatusGlow")
            End If
        End If
    End Sub

    ''' <summary>
    ''' On glass, status labels are white while maximized and dark blue otherwise. A single photo
    ''' shown at fit zoom, slider between -1 and 1, is refitted to the new size; that branch of
    ''' ZoomSlider_ValueChanged never reads its event argument, so the Nothing passed here is not
    ''' used.
    ''' </summary>
    Private Sub frmMain_SizeChanged(ByVal sender As Object, ByVal e As SizeChangedEventArgs) Handles Me.SizeChanged
        If RunsOnVista() = True Then
            If GlassHelper.DwmIsCompositionEnabled() Then
                If Me.WindowState = Windows.WindowState.Maximized Then
                    lblStatus1.Foreground = Brushes.White
                    lblStatus2.Foreground = Brushes.White
                Else
                    lblStatus1.Foreground = New SolidColorBrush(Color.FromRgb(0, 41, 99))
                    lblStatus2.Foreground = New SolidColorBrush(Color.FromRgb(0, 41, 99))
                End If
            End If
        End If

        If CurrentDisplay = DisplayMode.PhotoPic Then
            If ZoomSlider.Value >= -1 And ZoomSlider.Value <= 1 Then ZoomSlider_ValueChanged(Me, Nothing)
        End If
    End Sub

    ''' <summary>
    ''' Starts a window drag only when the press lands on the window element itself, such as the
    ''' bare glass bars, not on one of its controls.
    ''' </summary>
    Private Sub frmMain_MouseLeftButtonDown(ByVal sender As Object, ByVal e As System.Windows.Input.MouseButtonEventArgs) Handles Me.MouseLeftButtonDown
        If TypeOf (e.Source) Is Window And e.Source.Name = "MainWindow" Then DragMove()
    End Sub

    Private Sub frmMain_MouseDoubleClick(ByVal sender As Object, ByVal e As System.Windows.Input.MouseButtonEventArgs) Handles Me.MouseDoubleClick
    End Sub

    ''' <summary>
    ''' Stops the watcher and closes the database, then saves the view mode (0 comments, 1 photos, 2
    ''' profile) and the window placement; a minimized window writes no placement, keeping the
    ''' previous values. Errors are ignored so closing always proceeds.
    ''' </summary>
    Private Sub frmMain_Closing(ByVal sender As System.Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles Me.Closing
        Try
            LogWatcher.EnableRaisingEvents = False
            LogDB.CloseDB()
            If optPhoto.IsChecked Then
                Registry.SetValue("HKEY_CURRENT_USER\Software\Divinglog\Divinglog50\WPFViewer", "ViewMode", "1")
            ElseIf optProfile.IsChecked = True Then
                Registry.SetValue("HKEY_CURRENT_USER\Software\Divinglog\Divinglog50\WPFViewer", "ViewMode", "2")
            Else
                Registry.SetValue("HKEY_CURRENT_USER\Software\Divinglog\Divinglog50\WPFViewer", "ViewMode", "0")
            End If
            If WindowState = Windows.WindowState.Maximized Then
                Registry.SetValue("HKEY_CURRENT_USER\Software\Divinglog\Divinglog50\WPFViewer", "WindowType", "Maximized")
            ElseIf WindowState = Windows.WindowState.Normal Then
                Registry.SetValue("HKEY_CURRENT_USER\Software\Divinglog\Divinglog50\WPFViewer", "WindowType", "Normal")
                Registry.SetValue("HKEY_CURRENT_USER\Software\Divinglog\Divinglog50\WPFViewer", "WindowWidth", Me.ActualWidth)
                Registry.SetValue("HKEY_CURRENT_USER\Software\Divinglog\Divinglog50\WPFViewer", "WindowHeight", Me.ActualHeight)
                Registry.SetValue("HKEY_CURRENT_USER\Software\Divinglog\Divinglog50\WPFViewer", "WindowLeft", Me.Left)
                Registry.SetValue("HKEY_CURRENT_USER\Software\Divinglog\Divinglog50\WPFViewer", "WindowTop", Me.Top)
            End If
        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Reads the saved settings, each falling back to "0" when reading throws, prepares grid and
    ''' search controls and leaves CurrentDisplay at MainList; the logbook itself is opened later,
    ''' in ContentRendered.
    ''' </summary>
    Private Sub frmMain_Loaded(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles Me.Loaded
        Dim SetValue As String = ""
        CurrentDisplay = DisplayMode.MainList

        ' WPF formats bound values as en-US unless Language is set, so the grid gets the user's
        ' culture for dates and numbers.
        XamDataGrid1.Language = System.Windows.Markup.XmlLanguage.GetLanguage(Globalization.CultureInfo.CurrentCulture.IetfLanguageTag)

        Try
            SetValue = Registry.GetValue(RegPath & "WPFViewer", "ViewMode", "").ToString
        Catch ex As Exception
            SetValue = "0"
        End Try
        If SetValue = "1" Then
            optPhoto.IsChecked = True
            mnuModePhotos.IsChecked = True
        ElseIf SetValue = "2" Then
            optProfile.IsChecked = True
            mnuModeProfile.IsChecked = True
        Else
            optComments.IsChecked = True
            mnuModeComments.IsChecked = True
        End If

        Try
            SetValue = Registry.GetValue(RegPath & "WPFViewer", "SortOrder", "").ToString
        Catch ex As Exception
            SetValue = "0"
        End Try
        ' "1" lists the highest dive numbers first by appending DESC to every query.
        If SetValue = "1" Then SortOrder = " DESC" Else SortOrder = ""

        Try
            SetValue = Registry.GetValue(RegPath & "WPFViewer", "ScrollWheel", "").ToString
        Catch ex As Exception
            SetValue = "0"
        End Try
        ' Any value but "1", including a missing one, leaves wheel zoom on.
        If SetValue = "1" Then MouseWheelZooms = False Else MouseWheelZooms = True

        Try
            SetValue = Registry.GetValue(RegPath & "WPFViewer", "DateGroup", "").ToString
        Catch ex As Exception
            SetValue = "0"
        End Try


        ' DateGroup 1, 2 and 3 group the Divedate column by quarter, year and month; any other
        ' value keeps the layout's default grouping.
        Dim dgField As Field = XamDataGrid1.FieldLayouts(0).Fields("Divedate")
        If SetValue = "1" Then
            dgField.Settings.GroupByMode = FieldGroupByMode.Quarter
        ElseIf SetValue = "2" Then
            dgField.Settings.GroupByMode = FieldGroupByMode.Year
        ElseIf SetValue = "3" Then
            dgField.Settings.GroupByMode = FieldGroupByMode.Month
        End If


        ' Records where this executable lives, rewritten at every start.
        SetValue = My.Application.Info.DirectoryPath & "\" & My.Application.Info.AssemblyName & ".exe"
        Registry.SetValue("HKEY_CURRENT_USER\Software\Divinglog\Divinglog50\WPFViewer", "ExePath", SetValue)

        GridProfile2.Height = 0
        If GridProfile2.Height > 0 Then ProfileExpander.IsExpanded = False Else ProfileExpander.IsExpanded = True

        ' Tooltips and slider range for MainList; LoadUnits then sets the grid converters before
        ' any data is bound.
        Me.SetMediaTooltips()
        Me.SetZoomSettings()
        Me.LoadUnits()

        DisplayStatus1("")
        DisplayStatus2("")

        ' Setting the index here raises cmbSearch_SelectionChanged, which fills the operator list.
        Me.LoadSearchCombo()

    End Sub

    ''' <summary>
    ''' Opens the logbook only after the window has first rendered, so the window is on screen while
    ''' the database opens. The path comes from the fifth command-line element when that file
    ''' exists, otherwise from the registry; a failure leaves an empty path.
    ''' </summary>
    Private Sub frmMain_ContentRendered(ByVal sender As Object, ByVal e As EventArgs) Handles Me.ContentRendered
        LogDB.DBType = DBConn.DBTypes.AccessDB

        Try
            Dim CmdLine() As String
            CmdLine = Environment.GetCommandLineArgs
            ' Index 0 is the program path, so an upper bound above 3 means an element at index 4
            ' exists.
            If UBound(CmdLine) > 3 Then
                If IO.File.Exists(CmdLine(4)) = True Then
                    LogFile = CmdLine(4)
                Else
                    LogFile = Registry.GetValue("HKEY_CURRENT_USER\Software\Divinglog\Divinglog50\Start", "LogFile", "").ToString
                End If
            Else
                LogFile = Registry.GetValue("HKEY_CURRENT_USER\Software\Divinglog\Divinglog50\Start", "LogFile", "").ToString
            End If
        Catch ex As Exception
            LogFile = ""
        End Try

        ' CMLineArgs looks up records in the grid, so it must run after OpenLogbook has loaded
        ' them.
        Me.OpenLogbook()
        Me.CMLineArgs()

    End Sub

    ''' <summary>
    ''' Each entry pairs a label with the SQL expression used in the WHERE clause and the field type
    ''' that chooses the operator list; Day, Month and Year wrap Divedate in the database's date
    ''' functions.
    ''' </summary>
    Private Sub LoadSearchCombo()
        cmbSearch.Items.Clear()
        cmbSearch.Items.Add(New MyListData("Log Number", "Number", MyListData.FieldType.ftNumber))
        cmbSearch.Items.Add(New MyListData("Divedate", "Divedate", MyListData.FieldType.ftDate))
        cmbSearch.Items.Add(New MyListData("Day", "Day(Divedate)", MyListData.FieldType.ftNumber))
        cmbSearch.Items.Add(New MyListData("Month", "Month(Divedate)", MyListData.FieldType.ftNumber))
        cmbSearch.Items.Add(New MyListData("Year", "Year(Divedate)", MyListData.FieldType.ftNumber))
        cmbSearch.Items.Add(New MyListData("Depth", "Depth", MyListData.FieldType.ftNumber))
        cmbSearch.Items.Add(New MyListData("Divetime", "Divetime", MyListData.FieldType.ftNumber))
        cmbSearch.Items.Add(New MyListData("Country", "Country", MyListData.FieldType.ftString))
        cmbSearch.Items.Add(New MyListData("City / Island", "City", MyListData.FieldType.ftString))
        cmbSearch.Items.Add(New MyListData("Dive Site", "Place", MyListData.FieldType.ftString))
        cmbSearch.Items.Add(New MyListData("Buddy", "Buddy", MyListData.FieldType.ftString))
        cmbSearch.Items.Add(New MyListData("Comments", "Comments", MyListData.FieldType.ftString))
        cmbSearch.Items.Add(New MyListData("Tank Size", "Tanksize", MyListData.FieldType.ftNumber))
        cmbSearch.Items.Add(New MyListData("Start Pressure", "PresS", MyListData.FieldType.ftNumber))
        cmbSearch.Items.Add(New MyListData("End Pressure", "PresE", MyListData.FieldType.ftNumber))
        cmbSearch.Items.Add(New MyListData("Weather", "Weather", MyListData.FieldType.ftString))
        cmbSearch.Items.Add(New MyListData("Air Temperature", "Airtemp", MyListData.FieldType.ftNumber))
        cmbSearch.Items.Add(New MyListData("Water Temperature", "Watertemp", MyListData.FieldType.ftNumber))
        cmbSearch.Items.Add(New MyListData("Waves", "Waves", MyListData.FieldType.ftString))
        cmbSearch.Items.Add(New MyListData("Current", "Current", MyListData.FieldType.ftString))
        cmbSearch.Items.Add(New MyListData("Altitude", "Altitude", MyListData.FieldType.ftString))
        cmbSearch.Items.Add(New MyListData("Weight", "Weight", MyListData.FieldType.ftNumber))
        cmbSearch.Items.Add(New MyListData("Divesuit", "Divesuit", MyListData.FieldType.ftString))
        cmbSearch.Items.Add(New MyListData("Computer", "Computer", MyListData.FieldType.ftString))
        cmbSearch.Items.Add(New MyListData("Deco", "Deco", MyListData.FieldType.ftBoolean))
        cmbSearch.Items.Add(New MyListData("Repetitive", "Rep", MyListData.FieldType.ftBoolean))
        cmbSearch.SelectedIndex = 0
    End Sub

    ''' <summary>
    ''' For each unit setting, "1" sets the matching ImperialConvert flag and gives the grid columns
    ''' the metric-to-imperial converter parameter; any other value clears the flag and sets the
    ''' opposite parameter. Each setting has its own Try, so one failure leaves the others applied.
    ''' After the options dialog, SearchData follows so the grid rebinds with the new parameters.
    ''' </summary>
    Public Sub LoadUnits()

        Try
            If CStr(Registry.GetValue("HKEY_CURRENT_USER\Software\Divinglog\Divinglog50\Start", "UnitFeet", "")) = "1" Then
                clsImpConv.UnitFeet = True
                XamDataGrid1.FieldLayouts(0).Fields("Depth").ConverterParameter = ImperialConvert.impConvert.MeterToFeet
            Else
                clsImpConv.UnitFeet = False
                XamDataGrid1.FieldLayouts(0).Fields("Depth").ConverterParameter = ImperialConvert.impConvert.FeetToMeter
            End If
        Catch ex As Exception

        End Try

        Try
            If CStr(Registry.GetValue("HKEY_CURRENT_USER\Software\Divinglog\Divinglog50\Start", "UnitCuft", "")) = "1" Then
                clsImpConv.UnitCuft = True
                XamDataGrid1.FieldLayouts(0).Fields("ImpTank").ConverterParameter = ImperialConvert.impConvert.LiterToCuft
            Else
                clsImpConv.UnitCuft = False
                XamDataGrid1.FieldLayouts(0).Fields("ImpTank").ConverterParameter = ImperialConvert.impConvert.CuftToLiter
            End If
        Catch ex As Exception

        End Try

        Try
            If CStr(Registry.GetValue("HKEY_CURRENT_USER\Software\Divinglog\Divinglog50\Start", "UnitPsi", "")) = "1" Then
                clsImpConv.UnitPsi = True
                XamDataGrid1.FieldLayouts(0).Fields("PresS").ConverterParameter = ImperialConvert.impConvert.BarToPsi
                XamDataGrid1.FieldLayouts(0).Fields("PresE").ConverterParameter = ImperialConvert.impConvert.BarToPsi
            Else
                clsImpConv.UnitPsi = False
                XamDataGrid1.FieldLayouts(0).Fields("PresS").ConverterParameter = ImperialConvert.impConvert.PsiToBar
                XamDataGrid1.FieldLayouts(0).Fields("PresE").ConverterParameter = ImperialConvert.impConvert.PsiToBar
            End If
        Catch ex As Exception

        End Try

        Try
            If CStr(Registry.GetValue("HKEY_CURRENT_USER\Software\Divinglog\Divinglog50\Start", "UnitFahrenh", "")) = "1" Then
                clsImpConv.UnitFahrenh = True
                XamDataGrid1.FieldLayouts(0).Fields("Airtemp").ConverterParameter = ImperialConvert.impConvert.CelsiusToFahrenh
                XamDataGrid1.FieldLayouts(0).Fields("Watertemp").ConverterParameter = ImperialConvert.impConvert.CelsiusToFahrenh
            Else
                clsImpConv.UnitFahrenh = False
                XamDataGrid1.FieldLayouts(0).Fields("Airtemp").ConverterParameter = ImperialConvert.impConvert.FahrenhToCelsius
                XamDataGrid1.FieldLayouts(0).Fields("Watertemp").ConverterParameter = ImperialConvert.impConvert.FahrenhToCelsius
            End If
        Catch ex As Exception

        End Try

        Try
            If CStr(Registry.GetValue("HKEY_CURRENT_USER\Software\Divinglog\Divinglog50\Start", "UnitLbs", "")) = "1" Then
                clsImpConv.UnitLbs = True
                XamDataGrid1.FieldLayouts(0).Fields("Weight").ConverterParameter = ImperialConvert.impConvert.KgToLbs
            Else
                clsImpConv.UnitLbs = False
                XamDataGrid1.FieldLayouts(0).Fields("Weight").ConverterParameter = ImperialConvert.impConvert.LbsToKg
            End If
        Catch ex As Exception

        End Try

    End Sub

    ''' <summary>
    ''' Applies optional positional arguments: index 1 the view mode (0, 1 or 2), index 2 a value
    ''' matched against each record's first cell, index 3 a picture ID within that dive. Each step
    ''' has its own Try and reports a numbered error.
    ''' </summary>
    Private Sub CMLineArgs()
        Dim CmdLine() As String
        ' Stays true only when argument 1 is a valid view mode; otherwise the matching record is
        ' made active but not selected, so the media view does not open.
        Dim FromCMLine As Boolean = True
        CmdLine = Environment.GetCommandLineArgs
        Dim rd As DataRecord

        If UBound(CmdLine) > 0 Then
            Try
                Select Case CmdLine(1)
                    Case "0"
                        optComments.IsChecked = True
                        mnuModeComments.IsChecked = True
                    Case "1"
                        optPhoto.IsChecked = True
                        mnuModePhotos.IsChecked = True
                    Case "2"
                        optProfile.IsChecked = True
                        mnuModeProfile.IsChecked = True
                    Case Else
                        FromCMLine = False
                End Select
            Catch ex As Exception
                MessageBox.Show("Commandline Error (1)", "Load commandline", MessageBoxButton.OK, MessageBoxImage.Error)
            End Try
        End If

        If UBound(CmdLine) > 1 Then
            Try
                If IsNumeric(CmdLine(2)) = True And XamDataGrid1.Records.Count > 0 Then
                    ' Records are matched on the first cell, the value SelectedItemsChanged uses
                    ' as the logbook ID; selecting the record raises SelectedItemsChanged, which
                    ' loads that dive's photos for the next step.
                    For Each rc As Record In XamDataGrid1.Records
                        rd = TryCast(rc, DataRecord)
                        If rd IsNot Nothing AndAlso rd.Cells(0).Value = CmdLine(2) Then
                            XamDataGrid1.SelectedItems.Records.Clear()
                            XamDataGrid1.ActiveRecord = rc
                            If FromCMLine = True Then XamDataGrid1.ActiveRecord.IsSelected = True
                        End If
                    Next
                End If
            Catch ex As Exception
                MessageBox.Show("Commandline Error (2)", "Load commandline", MessageBoxButton.OK, MessageBoxImage.Error)
            End Try
        End If

        If UBound(CmdLine) > 2 Then
            Try
                If IsNumeric(CmdLine(3)) = True And PhotosListBox.Items.Count > 0 Then
                    Dim dp As DivePictures
                    ' The photo list was filled synchronously when the dive was selected above; a
                    ' single match opens that photo as if its thumbnail had been clicked.
                    For Each dp In PhotosListBox.Items
                        If dp.ID = CmdLine(3) Then PhotosListBox.SelectedItem = dp
                    Next
                    If PhotosListBox.SelectedItems.Count = 1 Then PhotosListBox_MouseLeftButtonUp(Nothing, Nothing)
                End If
            Catch ex As Exception
                MessageBox.Show("Commandline Error (3)", "Load commandline", MessageBoxButton.OK, MessageBoxImage.Error)
            End Try
        End If

    End Sub

    ''' <summary>
    ''' Loads everything the media area shows for the first selected record: the top summary, the
    ''' comment document, the photo list and the profiles, each from its own query on the shared
    ''' connection. For each part, a checked option button makes that view current, with its show
    ''' storyboard run only when coming from the main list; otherwise only the content behind the
    ''' view changes. Ends by setting tooltips and the zoom slider for the resulting view.
    ''' </summary>
    Private Sub XamDataGrid1_SelectedItemsChanged(ByVal sender As Object, ByVal e As Infragistics.Windows.DataPresenter.Events.SelectedItemsChangedEventArgs) Handles XamDataGrid1.SelectedItemsChanged
        Dim SQLtext As String
        Dim curRecord As Long
        Dim rd As DataRecord
        Dim CurDate As Date
        Dim CurDiveNumberS As String
        Dim sbDefault As New Text.StringBuilder
        ' Nine spaces separate the parts of the summary: dive number, date with optional time,
        ' then country, city and place.
        Dim StatusSep As String = "         "

        If XamDataGrid1.SelectedItems.Records.Count > 0 Then
            rd = TryCast(XamDataGrid1.SelectedItems.Records(0), DataRecord)
            If rd IsNot Nothing Then
                ' The first cell is the logbook ID that all three queries below filter on.
                curRecord = rd.Cells(0).Value

                CurDiveNumberS = rd.Cells("Number").Value.ToString
                DisplayStatus2("Dive " & CurDiveNumberS)
                sbDefault.Append("Dive " & CurDiveNumberS)

                CurDate = rd.Cells("Divedate").Value
                sbDefault.Append(StatusSep & CurDate.ToShortDateString)

                ' The combined date/time cell is shown through its converter, and only when that
                ' yields text.
                If rd.Cells("DiveDateTime").ConvertedValue.ToString <> "" Then sbDefault.Append("  " & rd.Cells("DiveDateTime").ConvertedValue.ToString)

                ' The location is added when any of its three parts is set; empty parts still
                ' leave their separating commas.
                If rd.Cells("Country").Value.ToString <> "" Or rd.Cells("City").Value.ToString <> "" Or rd.Cells("Place").Value.ToString <> "" Then
                    sbDefault.Append(StatusSep & rd.Cells("Country").Value.ToString _
                     & ", " & rd.Cells("City").Value.ToString & ", " & rd.Cells("Place").Value.ToString)
                End If

                TopInfoText = sbDefault.ToString
                txtTopInfo.Text = sbDefault.ToString
                brdTopInfo.Visibility = Windows.Visibility.Visible

                CommentsAnzZeichen = 0

                ' Any failure while loading or parsing the comment clears the document and shows
                ' the no-comments note.
                Try
                    SQLtext = "SELECT Comments FROM Logbook WHERE ID = " & curRecord.ToString
                    LogDB.LoadData(SQLtext, "Logbook")
                    If LogDB.DBTable.Rows.Count > 0 Then
                        Dim FlowDoc As System.Windows.Documents.FlowDocument = New System.Windows.Documents.FlowDocument
                        Dim Comment As String
                        Dim tRange As New System.Windows.Documents.TextRange(FlowDoc.ContentStart, FlowDoc.ContentEnd)
                        Comment = CStr(NullCheck(LogDB.DBTable.Rows(0).Item("Comments"), FTyp.Text))
                        ' Rich text is recognised by its header and loaded through a stream;
                        ' anything else is plain text in Segoe UI 12 with CR LF pairs reduced to
                        ' CR.
                        If Comment.StartsWith("{\rtf") Then
                            Using mem As New IO.MemoryStream
                                ' The writer encodes as UTF-8 and the stream is rewound before
                                ' loading, so the load reads from the start.
                                Using mw As New IO.StreamWriter(mem)
                                    mw.Write(Comment)
                                    mw.Flush()
                                    mem.Seek(0, IO.SeekOrigin.Begin)
                                    If mem.Length > 0 Then tRange.Load(mem, System.Windows.DataFormats.Rtf)
                                End Using
                            End Using
                        Else
                            FlowDoc.FontFamily = New Media.FontFamily("Segoe UI")
                            FlowDoc.FontSize = 12
                            tRange.Text = Replace(Comment, vbCrLf, vbCr)
                        End If
                        DocComments.Document = FlowDoc
                        ' Two characters or fewer count as no comment, so a document holding only
                        ' a line break still shows the placeholder.
                        If tRange.Text.Length <= 2 Then
                            txtNoComments.Visibility = Windows.Visibility.Visible
                        Else
                            CommentsAnzZeichen = tRange.Text.Length
                            txtNoComments.Visibility = Windows.Visibility.Hidden
                        End If
                    End If
                Catch ex As Exception
                    CommentsAnzZeichen = 0
                    DocComments.Document = Nothing
                    txtNoComments.Visibility = Windows.Visibility.Visible
                End Try
                If optComments.IsChecked = True Then
                    If CurrentDisplay = DisplayMode.MainList Then sbShowComments.Begin(Me)
                    CurrentDisplay = DisplayMode.Comments
                    DisplayStatus1(CommentsAnzZeichen.ToString & " characters")
                End If

                ' Pictures are added in ID order, which is the order the thumbnails and the left
                ' and right buttons follow.
                SQLtext = "SELECT * FROM Pictures WHERE LogID = " & curRecord.ToString & " ORDER BY ID"
                LogDB.LoadData(SQLtext, "Logbook")

                ' The collection is emptied even for a dive without photos, so the previous dive's
                ' thumbnails never remain.
                PhotoCol.ClearPictures()
                If LogDB.DBTable.Rows.Count > 0 Then
                    txtNoPhotos.Visibility = Windows.Visibility.Hidden
                    Dim y As Integer
                    For y = 0 To LogDB.DBTable.Rows.Count - 1
                        PhotoCol.AddPicture(LogDB.DBTable.Rows(y).Item("ID"), LogDB.DBTable.Rows(y).Item("Path").ToString, LogDB.DBTable.Rows(y).Item("Description").ToString)
                    Next
                    ' A pass still running for the previous dive is asked to cancel and the timer
                    ' restarts the worker once it is free, since RunWorkerAsync throws while the
                    ' worker is busy.
                    If Not ThumbWorker.IsBusy Then
                        ThumbWorker.RunWorkerAsync()
                    Else
                        ThumbWorker.CancelAsync()
                        ThumbTimer.Start()
                    End If
                Else
                    txtNoPhotos.Visibility = Windows.Visibility.Visible
                End If
                If optPhoto.IsChecked = True Then
                    If CurrentDisplay = DisplayMode.MainList Then sbShowPhotoThumbs.Begin(Me)
                    CurrentDisplay = DisplayMode.PhotoThumbs
                    ' LogDB.DBTable still holds the picture query here; the profile query below
                    ' replaces it.
                    DisplayStatus1(LogDB.DBTable.Rows.Count & " photos")
                End If

                ' The Profile column decides whether any profile is shown; ProfileInt is the first
                ' argument of every Profile built below.
                SQLtext = "SELECT ProfileInt, Profile, Profile2, Profile3 FROM Logbook WHERE ID = " & curRecord.ToString
                LogDB.LoadData(SQLtext, "Logbook")

                If LogDB.DBTable.Rows.Count > 0 Then
                    If NullCheck(LogDB.DBTable.Rows(0).Item("Profile"), FTyp.Text) <> "" Then
                        DockProfile.Visibility = Windows.Visibility.Visible
                        GridProfile2.Visibility = Windows.Visibility.Visible
                        btnProfile2.Visibility = Windows.Visibility.Visible
                        brdProfile2Popup.Visibility = Windows.Visibility.Visible
                        txtNoProfile.Visibility = Windows.Visibility.Hidden
                        Dim ProfileIndex As Integer
                        ' The chosen secondary series is kept by its index across dives, because
                        ' the list is cleared and refilled.
                        If ProfileListBox.SelectedIndex > -1 Then ProfileIndex = ProfileListBox.SelectedIndex Else ProfileIndex = 0

                        ' Temperature, Tank 1 and RBT are read from Profile2; Tank 2, Tank 3 and
                        ' Heartrate from Profile3. These pass False as last argument, while the
                        ' depth profile below gets the feet setting.
                        ProfCol.ClearProfiles()
                        ProfCol.AddProfile(NullCheck(LogDB.DBTable.Rows(0).Item("ProfileInt"), FTyp.Zahl), NullCheck(LogDB.DBTable.Rows(0).Item("Profile2"), FTyp.Text), Profile.ProfileTypes.Temperature, "Temperature", False)
                        ProfCol.AddProfile(NullCheck(LogDB.DBTable.Rows(0).Item("ProfileInt"), FTyp.Zahl), NullCheck(LogDB.DBTable.Rows(0).Item("Profile2"), FTyp.Text), Profile.ProfileTypes.Tank1, "Tank 1", False)
                        ProfCol.AddProfile(NullCheck(LogDB.DBTable.Rows(0).Item("ProfileInt"), FTyp.Zahl), NullCheck(LogDB.DBTable.Rows(0).Item("Profile3"), FTyp.Text), Profile.ProfileTypes.Tank2, "Tank 2", False)
                        ProfCol.AddProfile(NullCheck(LogDB.DBTable.Rows(0).Item("ProfileInt"), FTyp.Zahl), NullCheck(LogDB.DBTable.Rows(0).Item("Profile3"), FTyp.Text), Profile.ProfileTypes.Tank3, "Tank 3", False)
                        ProfCol.AddProfile(NullCheck(LogDB.DBTable.Rows(0).Item("ProfileInt"), FTyp.Zahl), NullCheck(LogDB.DBTable.Rows(0).Item("Profile2"), FTyp.Text), Profile.ProfileTypes.RBT, "RBT", False)
                        ProfCol.AddProfile(NullCheck(LogDB.DBTable.Rows(0).Item("ProfileInt"), FTyp.Zahl), NullCheck(LogDB.DBTable.Rows(0).Item("Profile3"), FTyp.Text), Profile.ProfileTypes.Heartrate, "Heartrate", False)

                        clsProfile = New Profile(NullCheck(LogDB.DBTable.Rows(0).Item("ProfileInt"), FTyp.Zahl), NullCheck(LogDB.DBTable.Rows(0).Item("Profile"), FTyp.Text), Profile.ProfileTypes.Depth, "Depth", clsImpConv.UnitFeet)

                        ' The main polyline gets the depth points before the axes are recomputed
                        ' from clsProfile.
                        MainProfile.Points = clsProfile.ProfilePoints
                        Me.DrawProfileScale()
                        ProfileListBox.SelectedIndex = ProfileIndex
                        ' Redraws the secondary chart for the restored selection, just as a click
                        ' on the list would.
                        ProfileListBox_MouseLeftButtonUp(Me, Nothing)
                    Else
                        ' An empty profile, like a missing row, hides every profile control and
                        ' shows the no-profile note.
                        MainProfile.Points = Nothing
                        DockProfile.Visibility = Windows.Visibility.Hidden
                        GridProfile2.Visibility = Windows.Visibility.Hidden
                        btnProfile2.Visibility = Windows.Visibility.Hidden
                        brdProfile2Popup.Visibility = Windows.Visibility.Hidden
                        txtNoProfile.Visibility = Windows.Visibility.Visible
                    End If
                Else
                    MainProfile.Points = Nothing
                    DockProfile.Visibility = Windows.Visibility.Hidden
                    GridProfile2.Visibility = Windows.Visibility.Hidden
                    btnProfile2.Visibility = Windows.Visibility.Hidden
                    brdProfile2Popup.Visibility = Windows.Visibility.Hidden
                    txtNoProfile.Visibility = Windows.Visibility.Visible
                End If
                If optProfile.IsChecked = True Then
                    If CurrentDisplay = DisplayMode.MainList Then sbShowProfile.Begin(Me)
                    CurrentDisplay = DisplayMode.Profile
                    DisplayStatus1("Depth Profile")
                End If

                Me.SetMediaTooltips()
                Me.SetZoomSettings()
            End If
        End If

    End Sub

    ''' <summary>
    ''' Adds a folder under My Documents to the dialog's list of places; its caller does this only
    ''' on OS major version 6 or later.
    ''' </summary>
    Private Sub AddCustPlace(ByRef diag As System.Windows.Forms.OpenFileDialog)
        diag.CustomPlaces.Add(modDir.GetSpecialFolder(Environment.SpecialFolder.MyDocuments) & "\Diving Log")
    End Sub

    ''' <summary>
    ''' Command handler for opening a logbook, also called by OpenLogbook when the current path does
    ''' not exist. The dialog starts at the current file; on OK the choice is saved to the registry
    ''' and opened, while Cancel leaves everything as it was.
    ''' </summary>
    Private Sub cmdOpenLogbook(ByVal sender As Object, ByVal e As System.Windows.Input.ExecutedRoutedEventArgs)

        Dim diag As New System.Windows.Forms.OpenFileDialog
        If modDir.FileExists(LogFile) = True Then
            diag.FileName = modDir.FileOnly(LogFile, False)
            diag.InitialDirectory = modDir.PathOnly(LogFile)
        End If
        If Me.RunsOnVista = True Then AddCustPlace(diag)
        diag.Title = "Open Logbook"
        diag.Filter = "Diving Log (*.mdb)|*.mdb"
        If diag.ShowDialog() = Windows.Forms.DialogResult.OK Then
            LogFile = diag.FileName
            Registry.SetValue("HKEY_CURRENT_USER\Software\Divinglog\Divinglog50\Start", "LogFile", LogFile)
            Me.OpenLogbook()
        End If

    End Sub

    ''' <summary>
    ''' Runs the same refresh as a change to the logbook file.
    ''' </summary>
    Private Sub mnuRefresh_Click(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles mnuRefresh.Click
        Me.LogbookChanged(Nothing)
    End Sub

    Private Sub cmdExit(ByVal sender As Object, ByVal e As System.Windows.Input.ExecutedRoutedEventArgs)
        Me.Close()
    End Sub

    ''' <summary>
    ''' Setting IsChecked from code raises no Click, so each menu item checks its option button and
    ''' calls that button's handler itself.
    ''' </summary>
    Private Sub mnuModeComments_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles mnuModeComments.Click
        optComments.IsChecked = True
        Me.optComments_Click(mnuModeComments, Nothing)
    End Sub

    Private Sub mnuModePhotos_Click(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles mnuModePhotos.Click
        optPhoto.IsChecked = True
        Me.optPhoto_Click(mnuModePhotos, Nothing)
    End Sub

    Private Sub mnuModeProfile_Click(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles mnuModeProfile.Click
        optProfile.IsChecked = True
        Me.optProfile_Click(mnuModeProfile, Nothing)
    End Sub

    ''' <summary>
    ''' After OK the unit settings are reread and the search rerun, so the grid shows the new units.
    ''' </summary>
    Private Sub mnuOptions_Click(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles mnuOptions.Click
        Dim f As New frmOptions
        f.Owner = Me
        f.ShowDialog()
        If f.DialogResult = True Then
            Me.LoadUnits()
            Me.SearchData()
        End If
    End Sub

    Private Sub mnuInfo_Click(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles mnuInfo.Click
        Dim f As New frmInfo
        f.Owner = Me
        f.ShowDialog()
    End Sub

    ''' <summary>
    ''' Shows or hides the grid's group-by area to match the menu check and clears the layout's
    ''' sorted fields.
    ''' </summary>
    Private Sub mnuGroupArea_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles mnuGroupArea.Click
        XamDataGrid1.IsGroupByAreaExpanded = mnuGroupArea.IsChecked
        XamDataGrid1.FieldLayouts(0).SortedFields.Clear()
    End Sub

    ''' <summary>
    ''' Each time btnFile is checked, the group-area menu check is brought in line with the grid.
    ''' </summary>
    Private Sub btnFile_Checked(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles btnFile.Checked
        mnuGroupArea.IsChecked = XamDataGrid1.IsGroupByAreaExpanded
    End Sub

    ''' <summary>
    ''' From the main list the button reopens the media view by selecting the active record, which
    ''' runs SelectedItemsChanged. From a media view it saves that view's zoom, runs the matching
    ''' hide storyboards and returns to MainList with the dive count in the status bar.
    ''' </summary>
    Private Sub btnMediaMain_Click(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles btnMediaMain.Click
        If CurrentDisplay = DisplayMode.MainList Then
            If XamDataGrid1.ActiveRecord IsNot Nothing Then
                XamDataGrid1.ActiveRecord.IsSelected = True
            End If
        Else
            DisplayStatus1(XamDataGrid1.Records.Count & " dives")
            DisplayStatus2("")
            If CurrentDisplay = DisplayMode.Comments Then
                sbHideComments.Begin(Me)
                ZoomComments = ZoomSlider.Value
            End If
            If CurrentDisplay = DisplayMode.PhotoThumbs Or CurrentDisplay = DisplayMode.PhotoPic Then
                sbHidePhotoThumbs.Begin(Me)
                If CurrentDisplay = DisplayMode.PhotoThumbs Then ZoomPhotoThumbs = ZoomSlider.Value
            End If
            ' A photo left open is hidden too, whichever mode is current.
            If brdPhoto.Visibility = Windows.Visibility.Visible Then sbHidePhoto.Begin(Me)
            If CurrentDisplay = DisplayMode.Profile Then sbHideProfile.Begin(Me)
            CurrentDisplay = DisplayMode.MainList
            Me.SetMediaTooltips()
            Me.SetZoomSettings()
            brdTopInfo.Visibility = Windows.Visibility.Hidden
            ' Only a click on this button clears the selection; with nothing selected, choosing
            ' the same dive again raises SelectedItemsChanged.
            If sender.Name = "btnMediaMain" Then XamDataGrid1.SelectedItems.Records.Clear()
        End If
    End Sub

    ''' <summary>
    ''' In PhotoPic it steps to the previous photo, stopping at the first; PhotoPic is not in the
    ''' final check, so the dive never changes there. In the other views the grid moves to the
    ''' previous record, with the view's zoom saved first because SetZoomSettings restores the
    ''' slider from the saved values.
    ''' </summary>
    Private Sub btnMediaLeft_Click(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles btnMediaLeft.Click
        If CurrentDisplay = DisplayMode.PhotoPic Then
            If PhotosListBox.SelectedIndex > 0 Then
                PhotosListBox.SelectedIndex -= 1
                Me.PhotosListBox_MouseLeftButtonUp(PhotosListBox, Nothing)
            End If
        End If
        If CurrentDisplay = DisplayMode.PhotoThumbs Then
            ZoomPhotoThumbs = ZoomSlider.Value
        ElseIf CurrentDisplay = DisplayMode.Comments Then
            ZoomComments = ZoomSlider.Value
        End If
        If CurrentDisplay = DisplayMode.PhotoThumbs Or CurrentDisplay = DisplayMode.Comments Or CurrentDisplay = DisplayMode.Profile Or CurrentDisplay = DisplayMode.MainList Then
            Infragistics.Windows.DataPresenter.DataPresenterCommands.RecordPrevious.Execute(Nothing, XamDataGrid1)
        End If
    End Sub

    ''' <summary>
    ''' Mirror of btnMediaLeft_Click: the next photo, stopping at the last, or the next record.
    ''' </summary>
    Private Sub btnMediaRight_Click(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles btnMediaRight.Click
        If CurrentDisplay = DisplayMode.PhotoPic Then
            If PhotosListBox.SelectedIndex < PhotosListBox.Items.Count - 1 Then
                PhotosListBox.SelectedIndex += 1
                Me.PhotosListBox_MouseLeftButtonUp(PhotosListBox, Nothing)
            End If
        End If
        If CurrentDisplay = DisplayMode.PhotoThumbs Then
            ZoomPhotoThumbs = ZoomSlider.Value
        ElseIf CurrentDisplay = DisplayMode.Comments Then
            ZoomComments = ZoomSlider.Value
        End If
        If CurrentDisplay = DisplayMode.PhotoThumbs Or CurrentDisplay = DisplayMode.Comments Or CurrentDisplay = DisplayMode.Profile Or CurrentDisplay = DisplayMode.MainList Then
            Infragistics.Windows.DataPresenter.DataPresenterCommands.RecordNext.Execute(Nothing, XamDataGrid1)
        End If
    End Sub

    ''' <summary>
    ''' Applies the slider value to the current view; in MainList it has no effect.
    ''' </summary>
    Private Sub ZoomSlider_ValueChanged(ByVal sender As Object, ByVal e As System.Windows.RoutedPropertyChangedEventArgs(Of Double)) Handles ZoomSlider.ValueChanged
        If CurrentDisplay = DisplayMode.Comments Then
            ' The value is the document zoom percentage, from 80 to 200.
            DocComments.Zoom = ZoomSlider.Value
        ElseIf CurrentDisplay = DisplayMode.PhotoThumbs Then
            Dim WrpPhoto As WrapPanel
            ' The thumbnails' WrapPanel lives in the list box template, so it is found by name
            ' there; item width and height follow the slider directly.
            WrpPhoto = PhotosListBox.Template.FindName("WrapPanelPhoto", PhotosListBox)
            WrpPhoto.ItemHeight = ZoomSlider.Value
            WrpPhoto.ItemWidth = ZoomSlider.Value
        ElseIf CurrentDisplay = DisplayMode.PhotoPic Then
            ' Slider -5 to 5: values from -1 to 1 fit the photo to the border, values above 1
            ' enlarge it by that factor, and values below -1 shrink it to 1/|value|, e.g. -4 gives
            ' a quarter of the border size.
            Dim ZVal As Double
            If ZoomSlider.Value > 1 Then
                ZVal = ZoomSlider.Value
                ' Only the bounding side is set and the other left as NaN, keeping the aspect
                ' ratio: a 1600x1200 photo (1.33) in an 800x400 border (2.0) is height-bound, so
                ' at 3 its height is 1200 and its width follows.
                If imgPhoto.Source.Width / imgPhoto.Source.Height > brdPhoto.ActualWidth / brdPhoto.ActualHeight Then
                    imgPhoto.Width = brdPhoto.ActualWidth * ZVal
                    imgPhoto.Height = Double.NaN
                Else
                    imgPhoto.Width = Double.NaN
                    imgPhoto.Height = brdPhoto.ActualHeight * ZVal
                End If
                scrollPhoto.HorizontalScrollBarVisibility = ScrollBarVisibility.Auto
                scrollPhoto.VerticalScrollBarVisibility = ScrollBarVisibility.Auto
                ' Scales the offset of the viewport centre by the zoom ratio so the point in the
                ' middle stays put: with viewport height 400, offset 100 and zoom going from 2 to
                ' 3, the new offset is (100+200)*1.5-200 = 250.
                Dim PercentScrolled As Double = e.NewValue / e.OldValue
                Dim y As Double = scrollPhoto.ViewportHeight / 2
                scrollPhoto.ScrollToVerticalOffset((scrollPhoto.VerticalOffset + y) * PercentScrolled - y)
                Dim x As Double = scrollPhoto.ViewportWidth / 2
                scrollPhoto.ScrollToHorizontalOffset((scrollPhoto.HorizontalOffset + x) * PercentScrolled - x)
            ElseIf ZoomSlider.Value < -1 Then
                ZVal = 1 / (-ZoomSlider.Value)
                imgPhoto.Width = brdPhoto.ActualWidth * ZVal
                imgPhoto.Height = brdPhoto.ActualHeight * ZVal
                scrollPhoto.HorizontalScrollBarVisibility = ScrollBarVisibility.Auto
                scrollPhoto.VerticalScrollBarVisibility = ScrollBarVisibility.Auto
            Else
                ZVal = 1
                imgPhoto.Width = brdPhoto.ActualWidth
                imgPhoto.Height = brdPhoto.ActualHeight
                scrollPhoto.HorizontalScrollBarVisibility = ScrollBarVisibility.Hidden
                scrollPhoto.VerticalScrollBarVisibility = ScrollBarVisibility.Hidden
            End If
        ElseIf CurrentDisplay = DisplayMode.Profile Then
            ' The profile canvas is the viewport size times the zoom, 1 to 10; at 1 it fits
            ' exactly and needs no scroll bars.
            MainProfile.Width = scrollProfile.ActualWidth * ZoomSlider.Value
            MainProfile.Height = scrollProfile.ActualHeight * ZoomSlider.Value
            If ZoomSlider.Value = 1 Then
                scrollProfile.HorizontalScrollBarVisibility = ScrollBarVisibility.Hidden
                scrollProfile.VerticalScrollBarVisibility = ScrollBarVisibility.Hidden
            Else
                scrollProfile.HorizontalScrollBarVisibility = ScrollBarVisibility.Auto
                scrollProfile.VerticalScrollBarVisibility = ScrollBarVisibility.Auto
            End If
            ' The size-changed callers pass Nothing, and then the offsets are left as they are.
            If e IsNot Nothing Then
                Dim PercentScrolled As Double = e.NewValue / e.OldValue
                Dim y As Double = scrollProfile.ViewportHeight / 2
                scrollProfile.ScrollToVerticalOffset((scrollProfile.VerticalOffset + y) * PercentScrolled - y)
                Dim x As Double = scrollProfile.ViewportWidth / 2
                scrollProfile.ScrollToHorizontalOffset((scrollProfile.HorizontalOffset + x) * PercentScrolled - x)
            End If

            ' Both the main and the secondary axes follow the new zoom and offsets.
            DrawProfileScale()
            DrawProfileScale2()
        End If
    End Sub

    ''' <summary>
    ''' Sets the media buttons' tooltips for CurrentDisplay; left and right step photos in PhotoPic
    ''' and dives in the other media views, and MainList clears them.
    ''' </summary>
    Private Sub SetMediaTooltips()
        Select Case CurrentDisplay
            Case DisplayMode.MainList
                btnMediaMain.ToolTip = Nothing
                btnMediaLeft.ToolTip = Nothing
                btnMediaRight.ToolTip = Nothing
                ZoomSlider.ToolTip = Nothing
                optComments.ToolTip = "Comments"
                optPhoto.ToolTip = "Photos"
                optProfile.ToolTip = "Profile"
            Case DisplayMode.PhotoThumbs
                btnMediaMain.ToolTip = "Show Divelist"
                btnMediaLeft.ToolTip = "Previous Dive"
                btnMediaRight.ToolTip = "Next Dive"
                ZoomSlider.ToolTip = "Zoom Thumbnails"
                optComments.ToolTip = "Comments"
                optPhoto.ToolTip = "Photos"
                optProfile.ToolTip = "Profile"
            Case DisplayMode.PhotoPic
                btnMediaMain.ToolTip = "Show Divelist"
                btnMediaLeft.ToolTip = "Previous Photo"
                btnMediaRight.ToolTip = "Next Photo"
                ZoomSlider.ToolTip = "Zoom Photo"
                optComments.ToolTip = "Comments"
                optPhoto.ToolTip = "Photos"
                optProfile.ToolTip = "Profile"
            Case DisplayMode.Comments
                btnMediaMain.ToolTip = "Show Divelist"
                btnMediaLeft.ToolTip = "Previous Dive"
                btnMediaRight.ToolTip = "Next Dive"
                ZoomSlider.ToolTip = "Zoom Comments"
                optComments.ToolTip = "Comments"
                optPhoto.ToolTip = "Photos"
                optProfile.ToolTip = "Profile"
            Case DisplayMode.Profile
                btnMediaMain.ToolTip = "Show Divelist"
                btnMediaLeft.ToolTip = "Previous Dive"
                btnMediaRight.ToolTip = "Next Dive"
                ZoomSlider.ToolTip = "Zoom Profile"
                optComments.ToolTip = "Comments"
                optPhoto.ToolTip = "Photos"
                optProfile.ToolTip = "Profile"
        End Select
    End Sub

    ''' <summary>
    ''' Sets the slider's range and value for CurrentDisplay; when the value changes,
    ''' ZoomSlider_ValueChanged runs and applies it at once. Thumbnail and comment zooms come back
    ''' from their saved fields, while a single photo always opens at fit, 0.
    ''' </summary>
    Private Sub SetZoomSettings()
        Select Case CurrentDisplay
            Case DisplayMode.MainList
                ZoomSlider.Minimum = 0
                ZoomSlider.Maximum = 2
                ZoomSlider.Value = 1
            Case DisplayMode.PhotoThumbs
                ZoomSlider.Minimum = 80
                ZoomSlider.Maximum = 320
                ZoomSlider.Value = ZoomPhotoThumbs
            Case DisplayMode.PhotoPic
                ZoomSlider.Minimum = -5
                ZoomSlider.Maximum = 5
                ZoomSlider.Value = 0
            Case DisplayMode.Comments
                ZoomSlider.Minimum = 80
                ZoomSlider.Maximum = 200
                ZoomSlider.Value = ZoomComments
            Case DisplayMode.Profile
                ZoomSlider.Minimum = 1
                ZoomSlider.Maximum = 10
                ZoomSlider.Value = ZoomProfile
        End Select
    End Sub

    ''' <summary>
    ''' Switches the media area to comments from another media view; in MainList the option only
    ''' takes effect at the next selection. VB reads each test as (CurrentDisplay = X) = False, so
    ''' the guard admits only PhotoThumbs, PhotoPic and Profile, each of which has set TranstionType
    ''' above. The menu checks are synced from the option buttons in every case.
    ''' </summary>
    Private Sub optComments_Click(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles optComments.Click
        Dim TranstionType As DisplayTransition
        If CurrentDisplay = DisplayMode.PhotoThumbs Then
            TranstionType = DisplayTransition.PhotosComments
            ZoomPhotoThumbs = ZoomSlider.Value
        ElseIf CurrentDisplay = DisplayMode.PhotoPic Then
            TranstionType = DisplayTransition.PhotosComments
        ElseIf CurrentDisplay = DisplayMode.Profile Then
            TranstionType = DisplayTransition.ProfileComments
        End If
        If CurrentDisplay = DisplayMode.MainList = False And CurrentDisplay = DisplayMode.Comments = False Then
            CurrentDisplay = DisplayMode.Comments
            Me.SetMediaTooltips()
            Me.SetZoomSettings()
            Me.ChangeViewMode(TranstionType)
            DisplayStatus1(CommentsAnzZeichen.ToString & " characters")
        End If
        mnuModeComments.IsChecked = optComments.IsChecked
        mnuModePhotos.IsChecked = optPhoto.IsChecked
        mnuModeProfile.IsChecked = optProfile.IsChecked
    End Sub

    ''' <summary>
    ''' Switches to the photo view from comments or profile. If a single photo was open when the
    ''' photo view was left, brdPhoto is still visible and the view returns to PhotoPic showing its
    ''' position; otherwise it returns to the thumbnails.
    ''' </summary>
    Private Sub optPhoto_Click(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles optPhoto.Click
        Dim TranstionType As DisplayTransition
        If CurrentDisplay = DisplayMode.Comments Then
            TranstionType = DisplayTransition.CommentsPhotos
            ZoomComments = ZoomSlider.Value
        ElseIf CurrentDisplay = DisplayMode.Profile Then
            TranstionType = DisplayTransition.ProfilePhotos
        End If
        If CurrentDisplay = DisplayMode.MainList = False And CurrentDisplay = DisplayMode.PhotoThumbs = False And CurrentDisplay = DisplayMode.PhotoPic = False Then
            If brdPhoto.Visibility = Windows.Visibility.Visible Then
                CurrentDisplay = DisplayMode.PhotoPic
                DisplayStatus1("Photo " & (PhotosListBox.SelectedIndex + 1).ToString & " / " & PhotosListBox.Items.Count.ToString)
            Else
                CurrentDisplay = DisplayMode.PhotoThumbs
                DisplayStatus1(PhotosListBox.Items.Count.ToString & " photos")
            End If
            Me.SetMediaTooltips()
            Me.SetZoomSettings()
            Me.ChangeViewMode(TranstionType)
        End If
        mnuModeComments.IsChecked = optComments.IsChecked
        mnuModePhotos.IsChecked = optPhoto.IsChecked
        mnuModeProfile.IsChecked = optProfile.IsChecked
    End Sub

    ''' <summary>
    ''' Switches to the profile view from photos or comments, saving the thumbnail or comments zoom
    ''' first so it can be restored later.
    ''' </summary>
    Private Sub optProfile_Click(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles optProfile.Click
        Dim TranstionType As DisplayTransition
        If CurrentDisplay = DisplayMode.PhotoThumbs Then
            TranstionType = DisplayTransition.PhotosProfile
            ZoomPhotoThumbs = ZoomSlider.Value
        ElseIf CurrentDisplay = DisplayMode.PhotoPic Then
            TranstionType = DisplayTransition.PhotosProfile
        ElseIf CurrentDisplay = DisplayMode.Comments Then
            TranstionType = DisplayTransition.CommentsProfile
            ZoomComments = ZoomSlider.Value
        End If
        If CurrentDisplay = DisplayMode.MainList = False And CurrentDisplay = DisplayMode.Profile = False Then
            CurrentDisplay = DisplayMode.Profile
            Me.SetMediaTooltips()
            Me.SetZoomSettings()
            Me.ChangeViewMode(TranstionType)
            DisplayStatus1("Depth Profile")
        End If
        mnuModeComments.IsChecked = optComments.IsChecked
        mnuModePhotos.IsChecked = optPhoto.IsChecked
        mnuModeProfile.IsChecked = optProfile.IsChecked
    End Sub

    ''' <summary>
    ''' Slides the outgoing and incoming panels sideways over 500 ms by animating their margins.
    ''' Panels are ordered comments, photos, profile: forward pairs move the first panel out to the
    ''' left while the second comes in from the right, reverse pairs bring the first back from the
    ''' left while the second leaves to the right. Both panels are made visible and opaque at the
    ''' start, and at 600 ms the panels of the unchosen views are hidden.
    ''' </summary>
    Private Sub ChangeViewMode(ByVal TransType As DisplayTransition)
        ' One grid width is the slide distance; e.g. with a 900-wide grid the incoming panel
        ' starts at left margin 900, right margin -900.
        Dim RenderWidth As Double = XamDataGrid1.ActualWidth
        Dim ThicknessAM1 As New ThicknessAnimationUsingKeyFrames
        Dim KeyFrame1 As SplineThicknessKeyFrame
        Dim ThicknessAM2 As New ThicknessAnimationUsingKeyFrames
        Dim ObjectAM As New ObjectAnimationUsingKeyFrames
        Dim DoubleAM1 As New DoubleAnimationUsingKeyFrames
        Dim ObjectAM2 As New ObjectAnimationUsingKeyFrames
        Dim AnimDuration As Double = 500
        Dim kfv As DiscreteDoubleKeyFrame
        Dim kfo As DiscreteObjectKeyFrame

        Dim Start1, End1, Start2, End2 As Thickness
        Select Case TransType
            Case DisplayTransition.CommentsPhotos, DisplayTransition.CommentsProfile, DisplayTransition.PhotosProfile
                Start1 = New Thickness(0, 0, 0, 0)
                End1 = New Thickness(-RenderWidth, 0, RenderWidth, 0)
                Start2 = New Thickness(RenderWidth, 0, -RenderWidth, 0)
                End2 = New Thickness(0, 0, 0, 0)
            Case DisplayTransition.PhotosComments, DisplayTransition.ProfileComments, DisplayTransition.ProfilePhotos
                Start1 = New Thickness(-RenderWidth, 0, RenderWidth, 0)
                End1 = New Thickness(0, 0, 0, 0)
                Start2 = New Thickness(0, 0, 0, 0)
                End2 = New Thickness(RenderWidth, 0, -RenderWidth, 0)
        End Select

        ' One-millisecond key-frame animations: ObjectAM shows the panels at once, DoubleAM1 holds
        ' their opacity at 1, and ObjectAM2 hides 100 ms after the slide ends.
        ObjectAM.BeginTime = TimeSpan.FromMilliseconds(0)
        ObjectAM.Duration = New Duration(TimeSpan.FromMilliseconds(1))
        kfo = New DiscreteObjectKeyFrame
        kfo.KeyTime = KeyTime.FromTimeSpan(TimeSpan.FromMilliseconds(0))
        kfo.Value = Visibility.Visible
        ObjectAM.KeyFrames.Add(kfo)

        ObjectAM2.BeginTime = TimeSpan.FromMilliseconds(AnimDuration + 100)
        ObjectAM2.Duration = New Duration(TimeSpan.FromMilliseconds(1))
        kfo = New DiscreteObjectKeyFrame
        kfo.KeyTime = KeyTime.FromTimeSpan(TimeSpan.FromMilliseconds(0))
        kfo.Value = Visibility.Hidden
        ObjectAM2.KeyFrames.Add(kfo)

        DoubleAM1.BeginTime = TimeSpan.FromMilliseconds(0)
        DoubleAM1.Duration = New Duration(TimeSpan.FromMilliseconds(1))
        kfv = New DiscreteDoubleKeyFrame
        kfv.KeyTime = KeyTime.FromTimeSpan(TimeSpan.FromMilliseconds(0))
        kfv.Value = 1
        DoubleAM1.KeyFrames.Add(kfv)

        KeyFrame1 = New SplineThicknessKeyFrame
        KeyFrame1.KeyTime = KeyTime.FromTimeSpan(TimeSpan.FromMilliseconds(0))
        KeyFrame1.Value = Start1
        ThicknessAM1.KeyFrames.Add(KeyFrame1)

        KeyFrame1 = New SplineThicknessKeyFrame
        KeyFrame1.KeyTime = KeyTime.FromTimeSpan(TimeSpan.FromMilliseconds(AnimDuration))
        KeyFrame1.Value = End1
        ThicknessAM1.KeyFrames.Add(KeyFrame1)
        ' Full deceleration makes each slide start fast and ease into its final margin.
        ThicknessAM1.DecelerationRatio = 1

        KeyFrame1 = New SplineThicknessKeyFrame
        KeyFrame1.KeyTime = KeyTime.FromTimeSpan(TimeSpan.FromMilliseconds(0))
        KeyFrame1.Value = Start2
        ThicknessAM2.KeyFrames.Add(KeyFrame1)

        KeyFrame1 = New SplineThicknessKeyFrame
        KeyFrame1.KeyTime = KeyTime.FromTimeSpan(TimeSpan.FromMilliseconds(AnimDuration))
        KeyFrame1.Value = End2
        ThicknessAM2.KeyFrames.Add(KeyFrame1)
        ThicknessAM2.DecelerationRatio = 1

        ' The pair decides which two panels move; the direction was fixed by the start and end
        ' margins above.
        Select Case TransType
            Case DisplayTransition.CommentsPhotos, DisplayTransition.PhotosComments
                brdComments.BeginAnimation(MarginProperty, ThicknessAM1)
                PhotoThumbs.BeginAnimation(MarginProperty, ThicknessAM2)
                brdComments.BeginAnimation(VisibilityProperty, ObjectAM)
                PhotoThumbs.BeginAnimation(VisibilityProperty, ObjectAM)
                PhotoThumbs.BeginAnimation(OpacityProperty, DoubleAM1)
                brdComments.BeginAnimation(OpacityProperty, DoubleAM1)
            Case DisplayTransition.CommentsProfile, DisplayTransition.ProfileComments
                brdComments.BeginAnimation(MarginProperty, ThicknessAM1)
                brdProfile.BeginAnimation(MarginProperty, ThicknessAM2)
                brdComments.BeginAnimation(VisibilityProperty, ObjectAM)
                brdProfile.BeginAnimation(VisibilityProperty, ObjectAM)
                brdProfile.BeginAnimation(OpacityProperty, DoubleAM1)
                brdComments.BeginAnimation(OpacityProperty, DoubleAM1)
            Case DisplayTransition.PhotosProfile, DisplayTransition.ProfilePhotos
                PhotoThumbs.BeginAnimation(MarginProperty, ThicknessAM1)
                brdProfile.BeginAnimation(MarginProperty, ThicknessAM2)
                PhotoThumbs.BeginAnimation(VisibilityProperty, ObjectAM)
                brdProfile.BeginAnimation(VisibilityProperty, ObjectAM)
                brdProfile.BeginAnimation(OpacityProperty, DoubleAM1)
                PhotoThumbs.BeginAnimation(OpacityProperty, DoubleAM1)
        End Select

        ' The two panels not belonging to the checked view are hidden after the slide, leaving
        ' only the chosen view visible.
        If optComments.IsChecked = True Then
            PhotoThumbs.BeginAnimation(VisibilityProperty, ObjectAM2)
            brdProfile.BeginAnimation(VisibilityProperty, ObjectAM2)
        ElseIf optPhoto.IsChecked = True Then
            brdComments.BeginAnimation(VisibilityProperty, ObjectAM2)
            brdProfile.BeginAnimation(VisibilityProperty, ObjectAM2)
        ElseIf optProfile.IsChecked = True Then
            brdComments.BeginAnimation(VisibilityProperty, ObjectAM2)
            PhotoThumbs.BeginAnimation(VisibilityProperty, ObjectAM2)
        End If
    End Sub

    ''' <summary>
    ''' Reruns the current search and reselects the record at the same position, not the same ID. If
    ''' no record was active or the index is out of range, the exception leaves nothing selected.
    ''' Selecting again outside MainList reloads the media view with the fresh data.
    ''' </summary>
    Private Sub LogbookChanged(ByVal e As IO.FileSystemEventArgs)
        Dim ActiveIndex As Integer = -1
        If XamDataGrid1.ActiveRecord IsNot Nothing Then ActiveIndex = XamDataGrid1.ActiveRecord.Index
        Me.SearchData()
        Try
            XamDataGrid1.SelectedItems.Records.Clear()
            XamDataGrid1.ActiveRecord = XamDataGrid1.Records(ActiveIndex)
            If CurrentDisplay <> DisplayMode.MainList Then XamDataGrid1.ActiveRecord.IsSelected = True
        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' FileSystemWatcher raises its events on a worker thread, so the refresh is posted to the
    ''' window's dispatcher.
    ''' </summary>
    Private Sub LogWatcher_Changed(ByVal sender As Object, ByVal e As System.IO.FileSystemEventArgs) Handles LogWatcher.Changed
        Me.Dispatcher.BeginInvoke(Threading.DispatcherPriority.Normal, _
    New DelgLogbookChanged(AddressOf LogbookChanged), e)
    End Sub

    ''' <summary>
    ''' Opens LogFile, or asks for a file when it does not exist. The previous database and watcher
    ''' are shut down first; on success the title shows the file name, the search runs and the
    ''' watcher is set on the file's folder, filtered to its name and firing on writes or size
    ''' changes. On failure an error box is shown and DBOpen is false.
    ''' </summary>
    Private Sub OpenLogbook()
        Dim tstr As String
        If modDir.FileExists(LogFile) = False Then
            Me.Title = WindowTitle
            cmdOpenLogbook(Me, Nothing)
        Else
            Try
                ' Watching stops before the close, so a write during the switch cannot start a
                ' refresh against a closed database.
                LogWatcher.EnableRaisingEvents = False
                LogDB.CloseDB()
            Catch ex As Exception

            End Try
            LogDB.DBFile = LogFile
            If LogDB.OpenDB() = False Then
                Title = WindowTitle
                tstr = "Error open Logbook file"
                MessageBox.Show(tstr, Title, MessageBoxButton.OK, MessageBoxImage.Error)
                DBOpen = False
            Else
                tstr = modDir.FileOnly(LogFile, False)
                Me.Title = WindowTitle & " - " & tstr
                DBOpen = True
                Me.SearchData()

                LogWatcher.Path = modDir.PathOnly(LogFile)
                LogWatcher.Filter = modDir.FileOnly(LogFile, False)
                LogWatcher.IncludeSubdirectories = False
                LogWatcher.NotifyFilter = IO.NotifyFilters.LastWrite Or IO.NotifyFilters.Size
                LogWatcher.EnableRaisingEvents = True
            End If
        End If
    End Sub

    ''' <summary>
    ''' Runs SQLstr and binds the table's default view to the grid; the first record becomes active
    ''' but not selected, so the media view stays closed. If the query fails the grid keeps its
    ''' previous data.
    ''' </summary>
    Private Sub LoadData()
        Dim tb As DataTable
        Dim dw As DataView
        If LogDB.LoadData(SQLstr, "Logbook") Then
            tb = Me.LogDB.DBDataSet.Tables("Logbook")
            dw = tb.DefaultView
            XamDataGrid1.DataSource = dw
            If XamDataGrid1.Records.Count > 0 Then XamDataGrid1.ActiveRecord = XamDataGrid1.Records(0)
            Me.DisplayStatus1(LogDB.DBDataSet.Tables("Logbook").Rows.Count & " dives")
        End If

    End Sub

    ''' <summary>
    ''' Builds SQLstr from the search field, operator and text, then loads it. Every query adds
    ''' three computed columns: ImpTank joins PresW and Tanksize with '|', DiveDateTime joins date,
    ''' entry time and dive time, and Photo counts the dive's pictures. Empty text lists all dives
    ''' except for yes/no fields, which need no text. Input that does not fit the field type exits
    ''' early, leaving the grid as it was.
    ''' </summary>
    Sub SearchData()
        Dim disptext As String
        Dim tval As String
        Dim CLData As MyListData
        Dim CLOptData As MyListData2

        If IsNothing(cmbSearch.SelectedItem) Then Exit Sub
        If IsNothing(cmbSearchOpt.SelectedItem) Then Exit Sub
        CLData = cmbSearch.SelectedItem
        CLOptData = cmbSearchOpt.SelectedItem
        disptext = txtSearch.Text
        If txtSearch.Text = "" And CLData.ItemFieldType <> MyListData.FieldType.ftBoolean Then
            Me.SQLstr = "SELECT *, PresW&'|'&Tanksize AS ImpTank, Divedate&'|'&Entrytime&'|'&Divetime AS DiveDateTime, (SELECT COUNT(ID) FROM Pictures WHERE Logbook.ID=Pictures.LogID) AS Photo FROM Logbook ORDER BY Number" & SortOrder
        Else
            Select Case CLData.ItemFieldType
                Case MyListData.FieldType.ftString
                    ' Quotes are doubled and the text is put into the operator template at its ?,
                    ' e.g. Contains with Reef's gives Country LIKE '%Reef''s%'.
                    disptext = Replace(disptext, "'", "''")
                    tval = Replace(CLOptData.ItemField, "?", disptext)
                    Me.SQLstr = "SELECT *, PresW&'|'&Tanksize AS ImpTank, Divedate&'|'&Entrytime&'|'&Divetime AS DiveDateTime, (SELECT COUNT(ID) FROM Pictures WHERE Logbook.ID=Pictures.LogID) AS Photo FROM Logbook WHERE " & CLData.ItemField & " " & tval & " ORDER BY Number" & SortOrder
                Case MyListData.FieldType.ftNumber
                    ' Text that also parses as a date is refused for number fields.
                    If (IsNumeric(disptext) = False) Then Exit Sub
                    If IsDate(disptext) = True Then Exit Sub
                    ' Imperial input is converted to liters, Celsius, meters, kilograms or bar,
                    ' rounded to two decimals, before it is compared.
                    If clsImpConv.UnitCuft = True And CLData.ItemField = "Tanksize" Then disptext = clsImpConv.impConv(disptext, ImperialConvert.impConvert.CuftToLiter, 2, False, False, 0)
                    If clsImpConv.UnitFahrenh = True And (CLData.ItemField = "Watertemp" Or CLData.ItemField = "Airtemp") Then disptext = clsImpConv.impConv(disptext, ImperialConvert.impConvert.FahrenhToCelsius, 2, False, False, 0)
                    If clsImpConv.UnitFeet = True And (CLData.ItemField = "Depth" Or CLData.ItemField = "DepthAvg") Then disptext = clsImpConv.impConv(disptext, ImperialConvert.impConvert.FeetToMeter, 2, False, False, 0)
                    If clsImpConv.UnitLbs = True And CLData.ItemField = "Weight" Then disptext = clsImpConv.impConv(disptext, ImperialConvert.impConvert.LbsToKg, 2, False, False, 0)
                    If clsImpConv.UnitPsi = True And (CLData.ItemField = "PresS" Or CLData.ItemField = "PresE" Or CLData.ItemField = "PresW") Then disptext = clsImpConv.impConv(disptext, ImperialConvert.impConvert.PsiToBar, 2, False, False, 0)
                    ' Decimal commas become points for the SQL literal, e.g. 12,5 with > gives >
                    ' 12.5.
                    disptext = Replace(disptext, ",", ".")
                    tval = Replace(CLOptData.ItemField, "?", disptext)
                    Me.SQLstr = "SELECT *, PresW&'|'&Tanksize AS ImpTank, Divedate&'|'&Entrytime&'|'&Divetime AS DiveDateTime, (SELECT COUNT(ID) FROM Pictures WHERE Logbook.ID=Pictures.LogID) AS Photo FROM Logbook WHERE " & CLData.ItemField & " " & tval & " ORDER BY Number" & SortOrder
                Case MyListData.FieldType.ftDate
                    ' At least six characters are needed, so short partial dates typed on the way
                    ' to a full one are not searched.
                    If IsDate(disptext) = False Then Exit Sub
                    If disptext.Length < 6 Then Exit Sub
                    ' The escaped slashes give month/day/four-digit year whatever the culture's
                    ' separator, the form the # literals in the date templates expect.
                    disptext = CDate(disptext).ToString("M\/d\/yyyy")
                    tval = Replace(CLOptData.ItemField, "?", disptext)
                    Me.SQLstr = "SELECT *, PresW&'|'&Tanksize AS ImpTank, Divedate&'|'&Entrytime&'|'&Divetime AS DiveDateTime, (SELECT COUNT(ID) FROM Pictures WHERE Logbook.ID=Pictures.LogID) AS Photo FROM Logbook WHERE " & CLData.ItemField & " " & tval & " ORDER BY Number" & SortOrder
                Case MyListData.FieldType.ftBoolean
                    ' Yes/no uses the operator text as it is, e.g. Deco = True.
                    tval = CLOptData.ItemField
                    Me.SQLstr = "SELECT *, PresW&'|'&Tanksize AS ImpTank, Divedate&'|'&Entrytime&'|'&Divetime AS DiveDateTime, (SELECT COUNT(ID) FROM Pictures WHERE Logbook.ID=Pictures.LogID) AS Photo FROM Logbook WHERE " & CLData.ItemField & " " & tval & " ORDER BY Number" & SortOrder
            End Select
        End If
        Me.LoadData()
    End Sub

    Private Sub DisplayStatus1(ByVal strStatus As String)
        lblStatus1.Content = strStatus
    End Sub

    Private Sub DisplayStatus2(ByVal strStatus As String)
        lblStatus2.Content = strStatus
    End Sub

    Private Sub txtSearch_MouseEnter(ByVal sender As Object, ByVal e As System.Windows.Input.MouseEventArgs) Handles txtSearch.MouseEnter
    End Sub

    ''' <summary>
    ''' Every keystroke reruns the search.
    ''' </summary>
    Private Sub txtSearch_TextChanged(ByVal sender As System.Object, ByVal e As System.Windows.Controls.TextChangedEventArgs) Handles txtSearch.TextChanged
        Me.SearchData()
    End Sub

    ''' <summary>
    ''' Rebuilds the operator list only when the new field's type differs, so switching between two
    ''' text fields keeps the chosen operator. Each template marks the value position with ?, and
    ''' date templates wrap it in # for date literals. Ends by rerunning the search.
    ''' </summary>
    Private Sub cmbSearch_SelectionChanged(ByVal sender As System.Object, ByVal e As System.Windows.Controls.SelectionChangedEventArgs) Handles cmbSearch.SelectionChanged
        Dim CLData As MyListData
        Dim CLDataCurOpt As MyListData2
        CLData = cmbSearch.SelectedItem
        If CurFieldType <> CLData.ItemFieldType Then
            CLDataCurOpt = cmbSearchOpt.SelectedItem
            ' Clearing raises cmbSearchOpt_SelectionChanged while the list is empty, which is why
            ' that handler checks the item count.
            cmbSearchOpt.Items.Clear()
            Select Case CLData.ItemFieldType
                Case MyListData.FieldType.ftString
                    cmbSearchOpt.Items.Add(New MyListData2("Contains", "LIKE '%?%'"))
                    cmbSearchOpt.Items.Add(New MyListData2("Begins with", "LIKE '?%'"))
                    cmbSearchOpt.Items.Add(New MyListData2("Ends with", "LIKE '%?'"))
                    cmbSearchOpt.Items.Add(New MyListData2("Exact match", "= '?'"))
                    cmbSearchOpt.SelectedIndex = 0
                Case MyListData.FieldType.ftNumber
                    cmbSearchOpt.Items.Add(New MyListData2("=", "= ?"))
                    cmbSearchOpt.Items.Add(New MyListData2(">", "> ?"))
                    cmbSearchOpt.Items.Add(New MyListData2(">=", ">= ?"))
                    cmbSearchOpt.Items.Add(New MyListData2("<", "< ?"))
                    cmbSearchOpt.Items.Add(New MyListData2("<=", "<= ?"))
                Case MyListData.FieldType.ftDate
                    cmbSearchOpt.Items.Add(New MyListData2("Exact match", "= #?#"))
                    cmbSearchOpt.Items.Add(New MyListData2("Before", "< #?#"))
                    cmbSearchOpt.Items.Add(New MyListData2("After", "> #?#"))
                Case MyListData.FieldType.ftBoolean
                    cmbSearchOpt.Items.Add(New MyListData2("Yes", "= True"))
                    cmbSearchOpt.Items.Add(New MyListData2("No", "= False"))
            End Select
            cmbSearchOpt.SelectedIndex = 0
            CurFieldType = CLData.ItemFieldType
        End If

        Me.SearchData()
    End Sub

    Private Sub cmbSearchOpt_SelectionChanged(ByVal sender As System.Object, ByVal e As System.Windows.Controls.SelectionChangedEventArgs) Handles cmbSearchOpt.SelectionChanged
        If cmbSearchOpt.Items.Count > 0 Then Me.SearchData()
    End Sub

    ''' <summary>
    ''' Opens the selected thumbnail as a single photo; CMLineArgs and the left and right buttons
    ''' also call it with Nothing arguments after changing the selection. The image is loaded from
    ''' the picture's path and a non-empty description replaces the dive summary in the top bar. Any
    ''' failure, such as no selection, clears the image and leaves CurrentDisplay unchanged.
    ''' </summary>
    Private Sub PhotosListBox_MouseLeftButtonUp(ByVal sender As Object, ByVal e As System.Windows.Input.MouseButtonEventArgs) Handles PhotosListBox.MouseLeftButtonUp
        Try
            MouseWasDragged = False
            Dim dp As DivePictures = PhotosListBox.SelectedItem
            imgPhoto.Source = BitmapFrame.Create(New Uri(dp.Path))
            If dp.Description <> "" Then txtTopInfo.Text = dp.Description
            ' The show storyboard runs only from the thumbnails, where the slider holds the
            ' thumbnail zoom that is kept for the way back. When stepping between photos only the
            ' image changes.
            If CurrentDisplay = DisplayMode.PhotoThumbs Then
                ZoomPhotoThumbs = ZoomSlider.Value
                sbShowPhoto.Begin(Me)
            End If
            CurrentDisplay = DisplayMode.PhotoPic
            Me.SetMediaTooltips()
            DisplayStatus1("Photo " & (PhotosListBox.SelectedIndex + 1).ToString & " / " & PhotosListBox.Items.Count.ToString)
            Me.SetZoomSettings()
        Catch ex As Exception
            imgPhoto.Source = Nothing
        End Try
    End Sub

    ''' <summary>
    ''' A click that was not a pan closes the single photo, returning to the thumbnails with the
    ''' dive summary restored; after a pan only the flag is reset, so panning never closes the
    ''' photo.
    ''' </summary>
    Private Sub imgPhoto_MouseLeftButtonUp(ByVal sender As Object, ByVal e As System.Windows.Input.MouseButtonEventArgs) Handles imgPhoto.MouseLeftButtonUp
        If MouseWasDragged = False Then
            CurrentDisplay = DisplayMode.PhotoThumbs
            Me.SetMediaTooltips()
            DisplayStatus1(PhotosListBox.Items.Count.ToString & " photos")
            Me.SetZoomSettings()
            txtTopInfo.Text = TopInfoText
            sbHidePhoto.Begin(Me)
        Else
            MouseWasDragged = False
        End If
    End Sub

    ''' <summary>
    ''' With wheel zoom on, each notch steps the slider by 1 within its range and the event is
    ''' marked handled so the viewer does not scroll too; from fit at 0 it takes two notches up to
    ''' reach the first enlargement at 2.
    ''' </summary>
    Private Sub scrollPhoto_PreviewMouseWheel(ByVal sender As System.Object, ByVal e As System.Windows.Input.MouseWheelEventArgs) Handles scrollPhoto.PreviewMouseWheel
        If MouseWheelZooms = True Then
            If e.Delta > 0 Then
                If ZoomSlider.Value < ZoomSlider.Maximum Then ZoomSlider.Value += 1
            Else
                If ZoomSlider.Value > ZoomSlider.Minimum Then ZoomSlider.Value -= 1
            End If
            e.Handled = True
        End If
    End Sub

    ''' <summary>
    ''' Starts a pan on either mouse button: stores the press position and scroll offsets, shows the
    ''' pan cursor only when the content is larger than the viewport, and captures the mouse so
    ''' moves outside the viewer still arrive.
    ''' </summary>
    Private Sub scrollPhoto_PreviewMouseRightButtonDown(ByVal sender As System.Object, ByVal e As System.Windows.Input.MouseButtonEventArgs) Handles scrollPhoto.PreviewMouseRightButtonDown, scrollPhoto.PreviewMouseLeftButtonDown
        MouseDragStartPoint = e.GetPosition(scrollPhoto)
        ScrollStartOffset.X = scrollPhoto.HorizontalOffset
        ScrollStartOffset.Y = scrollPhoto.VerticalOffset
        If scrollPhoto.ExtentWidth > scrollPhoto.ViewportWidth OrElse scrollPhoto.ExtentHeight > scrollPhoto.ViewportHeight Then
            scrollPhoto.Cursor = Cursors.ScrollAll
        Else
            scrollPhoto.Cursor = Cursors.Arrow
        End If
        scrollPhoto.CaptureMouse()
    End Sub

    Private Sub scrollPhoto_PreviewMouseMove(ByVal sender As System.Object, ByVal e As System.Windows.Input.MouseEventArgs) Handles scrollPhoto.PreviewMouseMove
        If scrollPhoto.IsMouseCaptured Then
            ' Each branch yields start minus current position, so the content follows the mouse:
            ' dragging 30 right and 10 down gives offset (-30, -10), scrolling left and up from
            ' the starting offsets.
            Dim end1 As Point = e.GetPosition(scrollPhoto)
            Dim offset As New Point
            If end1.X > MouseDragStartPoint.X Then
                If end1.Y > MouseDragStartPoint.Y Then
                    offset = New Point(-(end1.X - MouseDragStartPoint.X), -(end1.Y - MouseDragStartPoint.Y))
                Else
                    offset = New Point(-(end1.X - MouseDragStartPoint.X), (MouseDragStartPoint.Y - end1.Y))
                End If
            Else
                If end1.Y > MouseDragStartPoint.Y Then
                    offset = New Point((MouseDragStartPoint.X - end1.X), -(end1.Y - MouseDragStartPoint.Y))
                Else
                    offset = New Point((MouseDragStartPoint.X - end1.X), (MouseDragStartPoint.Y - end1.Y))
                End If
            End If
            ' Any movement at all marks the press as a pan for imgPhoto_MouseLeftButtonUp.
            If offset.X <> 0 OrElse offset.Y <> 0 Then MouseWasDragged = True

            scrollPhoto.ScrollToHorizontalOffset(ScrollStartOffset.X + offset.X)
            scrollPhoto.ScrollToVerticalOffset(ScrollStartOffset.Y + offset.Y)
        End If
    End Sub

    ''' <summary>
    ''' Ends the pan and releases the capture; the photo viewer returns to the hand cursor.
    ''' </summary>
    Private Sub scrollPhoto_PreviewMouseRightButtonUp(ByVal sender As System.Object, ByVal e As System.Windows.Input.MouseButtonEventArgs) Handles scrollPhoto.PreviewMouseLeftButtonUp, scrollPhoto.PreviewMouseRightButtonUp
        If scrollPhoto.IsMouseCaptured Then
            scrollPhoto.Cursor = Cursors.Hand
            scrollPhoto.ReleaseMouseCapture()
        End If
    End Sub

    ''' <summary>
    ''' Runs on a worker thread over the pictures added for the current dive, loading each one's
    ''' thumbnail and tooltip in order; cancellation is checked before each picture, and an
    ''' exception ends the pass without being reported.
    ''' </summary>
    Private Sub ThumbWorker_DoWork(ByVal sender As Object, ByVal e As System.ComponentModel.DoWorkEventArgs) Handles ThumbWorker.DoWork
        Try
            Dim i As Integer
            For i = 0 To PhotoCol.DivePictures.Count - 1
                If ThumbWorker.CancellationPending = True Then Exit For
                PhotoCol.DivePictures(i).LoadThumb()
                PhotoCol.DivePictures(i).LoadTooltip()
            Next
        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Waits out a cancelled pass: once the worker is idle it starts a pass for the current
    ''' pictures and stops polling.
    ''' </summary>
    Private Sub ThumbTimer_Tick(ByVal sender As Object, ByVal e As System.EventArgs) Handles ThumbTimer.Tick
        If Not ThumbWorker.IsBusy Then
            ThumbWorker.RunWorkerAsync()
            ThumbTimer.Stop()
        End If
    End Sub

    ''' <summary>
    ''' Sets start, end and tick spacing of the main profile's axes for the visible part of the
    ''' zoomed canvas. At zoom z the viewport spans Max/z and the scroll range covers the remaining
    ''' Max*(z-1)/z, so the start is that amount times the scrolled fraction: Max 30, zoom 3, half
    ''' scrolled gives start 10 and end 20. Without scrolling the vertical start is MinValue and the
    ''' horizontal start 0.
    ''' </summary>
    Private Sub DrawProfileScale()

        Dim RangeV As Double
        Dim StartV As Double

        If scrollProfile.ScrollableHeight > 0 Then
            StartV = scrollProfile.VerticalOffset * clsProfile.MaxValue / ZoomSlider.Value * (ZoomSlider.Value - 1) / scrollProfile.ScrollableHeight
        Else
            StartV = clsProfile.MinValue
        End If

        ScaleVert.StartValue = StartV
        ScaleVert.EndValue = ((clsProfile.MaxValue) / ZoomSlider.Value) + StartV

        ' Tick spacing grows with the visible range and ranges of 5 or less get one decimal, e.g.
        ' a range of 10 ticks every 1 and a range of 150 every 15.
        RangeV = ScaleVert.EndValue - ScaleVert.StartValue

        If RangeV <= 1 Then
            ScaleVert.TickStep = 0.1
            ScaleVert.TickRound = 1
        ElseIf RangeV > 1 And RangeV <= 5 Then
            ScaleVert.TickStep = 0.5
            ScaleVert.TickRound = 1
        ElseIf RangeV > 5 And RangeV <= 10 Then
            ScaleVert.TickStep = 1
            ScaleVert.TickRound = 0
        ElseIf RangeV > 10 And RangeV <= 20 Then
            ScaleVert.TickStep = 2
            ScaleVert.TickRound = 0
        ElseIf RangeV > 20 And RangeV <= 50 Then
            ScaleVert.TickStep = 5
            ScaleVert.TickRound = 0
        ElseIf RangeV > 50 And RangeV <= 100 Then
            ScaleVert.TickStep = 10
            ScaleVert.TickRound = 0
        ElseIf RangeV > 100 And RangeV <= 200 Then
            ScaleVert.TickStep = 15
            ScaleVert.TickRound = 0
        ElseIf RangeV > 200 And RangeV <= 300 Then
            ScaleVert.TickStep = 20
            ScaleVert.TickRound = 0
        ElseIf RangeV > 300 Then
            ScaleVert.TickStep = 25
            ScaleVert.TickRound = 0
        End If

        ' The horizontal axis maps TimeValue the same way.
        If scrollProfile.ScrollableWidth > 0 Then
            StartV = scrollProfile.HorizontalOffset * clsProfile.TimeValue / ZoomSlider.Value * (ZoomSlider.Value - 1) / scrollProfile.ScrollableWidth
        Else
            StartV = 0
        End If

        ScaleHorz.StartValue = StartV
        ScaleHorz.EndValue = (clsProfile.TimeValue / ZoomSlider.Value) + StartV

        ' Time ticks: above 10 up to 30 every 2, up to 60 every 5, beyond 60 every 10.
        RangeV = ScaleHorz.EndValue - ScaleHorz.StartValue

        If RangeV <= 1 Then
            ScaleHorz.TickStep = 0.1
            ScaleHorz.TickRound = 1
        ElseIf RangeV > 1 And RangeV <= 5 Then
            ScaleHorz.TickStep = 0.5
            ScaleHorz.TickRound = 1
        ElseIf RangeV > 5 And RangeV <= 10 Then
            ScaleHorz.TickStep = 1
            ScaleHorz.TickRound = 0
        ElseIf RangeV > 10 And RangeV <= 30 Then
            ScaleHorz.TickStep = 2
            ScaleHorz.TickRound = 0
        ElseIf RangeV > 30 And RangeV <= 60 Then
            ScaleHorz.TickStep = 5
            ScaleHorz.TickRound = 0
        ElseIf RangeV > 60 Then
            ScaleHorz.TickStep = 10
            ScaleHorz.TickRound = 0
        End If

    End Sub

    ''' <summary>
    ''' Sets the secondary chart's axis for the selected series and does nothing without a
    ''' selection. Depth runs from minimum to maximum, all other series from maximum to minimum.
    ''' Temperature and tank values are converted with no decimals when Fahrenheit or psi are set,
    ''' and the labels round to whole numbers when the series spans more than 5.
    ''' </summary>
    Private Sub DrawProfileScale2()
        If ProfileListBox.SelectedItem Is Nothing Then Exit Sub
        Dim prof As Profile
        prof = ProfileListBox.SelectedItem
        Select Case prof.ProfileType
            Case Profile.ProfileTypes.Depth
                ScaleVert2.StartValue = prof.MinValue
                ScaleVert2.EndValue = prof.MaxValue
            Case Profile.ProfileTypes.Temperature
                If clsImpConv.UnitFahrenh = True Then
                    ScaleVert2.StartValue = clsImpConv.impConv(prof.MaxValue, ImperialConvert.impConvert.CelsiusToFahrenh, 0, False, False, 0)
                    ScaleVert2.EndValue = clsImpConv.impConv(prof.MinValue, ImperialConvert.impConvert.CelsiusToFahrenh, 0, False, False, 0)
                Else
                    ScaleVert2.StartValue = prof.MaxValue
                    ScaleVert2.EndValue = prof.MinValue
                End If
            Case Profile.ProfileTypes.Tank1, Profile.ProfileTypes.Tank2, Profile.ProfileTypes.Tank3
                If clsImpConv.UnitPsi = True Then
                    ScaleVert2.StartValue = clsImpConv.impConv(prof.MaxValue, ImperialConvert.impConvert.BarToPsi, 0, False, False, 0)
                    ScaleVert2.EndValue = clsImpConv.impConv(prof.MinValue, ImperialConvert.impConvert.BarToPsi, 0, False, False, 0)
                Else
                    ScaleVert2.StartValue = prof.MaxValue
                    ScaleVert2.EndValue = prof.MinValue
                End If
            Case Else
                ScaleVert2.StartValue = prof.MaxValue
                ScaleVert2.EndValue = prof.MinValue
        End Select

        If prof.MaxValue - prof.MinValue > 5 Then
            ScaleVert2.TickRound = 0
        Else
            ScaleVert2.TickRound = 1
        End If
    End Sub

    ''' <summary>
    ''' Draws the selected series as a light gray polyline stretched to fill brdProfile2, replacing
    ''' the previous chart, then sets its axis; SelectedItemsChanged also calls it with no event.
    ''' </summary>
    Private Sub ProfileListBox_MouseLeftButtonUp(ByVal sender As Object, ByVal e As System.Windows.Input.MouseButtonEventArgs) Handles ProfileListBox.MouseLeftButtonUp
        If ProfileListBox.SelectedItems.Count = 0 Then Exit Sub

        Dim prof As Profile = ProfileListBox.SelectedItem
        Dim pl As New System.Windows.Shapes.Polyline
        pl.Points = prof.ProfilePoints
        pl.StrokeThickness = 1.5
        pl.Stroke = Brushes.LightGray
        pl.Stretch = Stretch.Fill

        brdProfile2.Child = pl

        Me.DrawProfileScale2()

    End Sub

    ''' <summary>
    ''' Same wheel zoom as for photos, over the profile's 1 to 10 range.
    ''' </summary>
    Private Sub scrollProfile_PreviewMouseWheel(ByVal sender As System.Object, ByVal e As System.Windows.Input.MouseWheelEventArgs) Handles scrollProfile.PreviewMouseWheel
        If MouseWheelZooms = True Then
            If e.Delta > 0 Then
                If ZoomSlider.Value < ZoomSlider.Maximum Then ZoomSlider.Value += 1
            Else
                If ZoomSlider.Value > ZoomSlider.Minimum Then ZoomSlider.Value -= 1
            End If
            e.Handled = True
        End If
    End Sub

    ''' <summary>
    ''' Same pan start as for photos; the profile has no click action, so no pan flag is kept.
    ''' </summary>
    Private Sub scrollProfile_PreviewMouseRightButtonDown(ByVal sender As System.Object, ByVal e As System.Windows.Input.MouseButtonEventArgs) Handles scrollProfile.PreviewMouseRightButtonDown, scrollProfile.PreviewMouseLeftButtonDown
        MouseDragStartPoint = e.GetPosition(scrollProfile)
        ScrollStartOffset.X = scrollProfile.HorizontalOffset
        ScrollStartOffset.Y = scrollProfile.VerticalOffset
        If scrollProfile.ExtentWidth > scrollProfile.ViewportWidth OrElse scrollProfile.ExtentHeight > scrollProfile.ViewportHeight Then
            scrollProfile.Cursor = Cursors.ScrollAll
        Else
            scrollProfile.Cursor = Cursors.Arrow
        End If
        scrollProfile.CaptureMouse()

    End Sub

    ''' <summary>
    ''' Same pan arithmetic as for photos; the scroll it causes raises ScrollChanged, which redraws
    ''' the axes.
    ''' </summary>
    Private Sub scrollProfile_PreviewMouseMove(ByVal sender As System.Object, ByVal e As System.Windows.Input.MouseEventArgs) Handles scrollProfile.PreviewMouseMove
        If scrollProfile.IsMouseCaptured Then
            Dim end1 As Point = e.GetPosition(scrollProfile)
            Dim offset As New Point
            If end1.X > MouseDragStartPoint.X Then
                If end1.Y > MouseDragStartPoint.Y Then
                    offset = New Point(-(end1.X - MouseDragStartPoint.X), -(end1.Y - MouseDragStartPoint.Y))
                Else
                    offset = New Point(-(end1.X - MouseDragStartPoint.X), (MouseDragStartPoint.Y - end1.Y))
                End If
            Else
                If end1.Y > MouseDragStartPoint.Y Then
                    offset = New Point((MouseDragStartPoint.X - end1.X), -(end1.Y - MouseDragStartPoint.Y))
                Else
                    offset = New Point((MouseDragStartPoint.X - end1.X), (MouseDragStartPoint.Y - end1.Y))
                End If
            End If
            scrollProfile.ScrollToHorizontalOffset(ScrollStartOffset.X + offset.X)
            scrollProfile.ScrollToVerticalOffset(ScrollStartOffset.Y + offset.Y)
        End If

    End Sub

    Private Sub scrollProfile_PreviewMouseRightButtonUp(ByVal sender As System.Object, ByVal e As System.Windows.Input.MouseButtonEventArgs) Handles scrollProfile.PreviewMouseLeftButtonUp, scrollProfile.PreviewMouseRightButtonUp
        If scrollProfile.IsMouseCaptured Then
            scrollProfile.Cursor = Cursors.Arrow
            scrollProfile.ReleaseMouseCapture()
        End If
    End Sub

    ''' <summary>
    ''' Any scroll, whether by pan, wheel or zoom recentring, moves the visible range, so the axis
    ''' labels are recomputed.
    ''' </summary>
    Private Sub scrollProfile_ScrollChanged(ByVal sender As Object, ByVal e As System.Windows.Controls.ScrollChangedEventArgs) Handles scrollProfile.ScrollChanged
        Me.DrawProfileScale()
    End Sub

    ''' <summary>
    ''' A resized viewer changes the canvas size derived from the zoom, so the profile zoom is
    ''' reapplied without recentring.
    ''' </summary>
    Private Sub scrollProfile_SizeChanged(ByVal sender As Object, ByVal e As System.Windows.SizeChangedEventArgs) Handles scrollProfile.SizeChanged
        If CurrentDisplay = DisplayMode.Profile Then Me.ZoomSlider_ValueChanged(Me, Nothing)
    End Sub

    ''' <summary>
    ''' The toggle shows or hides the secondary chart panel with the matching storyboard.
    ''' </summary>
    Private Sub btnProfile2_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles btnProfile2.Click
        If btnProfile2.IsChecked = True Then
            sbProfile2Popup.Begin(Me)
        Else
            sbProfile2Popdown.Begin(Me)
        End If
    End Sub
End Class
