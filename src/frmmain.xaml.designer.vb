Partial Public Class frmMain

    '''<summary>
    '''MainWindow-Steuerelement.
    '''</summary>
    Friend WithEvents MainWindow As WPFViewer.frmMain

    '''<summary>
    '''TopInfoShow_BeginStoryboard-Steuerelement.
    '''</summary>
    Friend WithEvents TopInfoShow_BeginStoryboard As System.Windows.Media.Animation.BeginStoryboard

    '''<summary>
    '''TopInfoHide_BeginStoryboard-Steuerelement.
    '''</summary>
    Friend WithEvents TopInfoHide_BeginStoryboard As System.Windows.Media.Animation.BeginStoryboard

    '''<summary>
    '''ExpandProfile2_BeginStoryboard-Steuerelement.
    '''</summary>
    Friend WithEvents ExpandProfile2_BeginStoryboard As System.Windows.Media.Animation.BeginStoryboard

    '''<summary>
    '''CollapseProfile2_BeginStoryboard-Steuerelement.
    '''</summary>
    Friend WithEvents CollapseProfile2_BeginStoryboard As System.Windows.Media.Animation.BeginStoryboard

    '''<summary>
    '''GridMain-Steuerelement.
    '''</summary>
    Friend WithEvents GridMain As System.Windows.Controls.Grid

    '''<summary>
    '''GridTop-Steuerelement.
    '''</summary>
    Friend WithEvents GridTop As System.Windows.Controls.Grid

    '''<summary>
    '''txtSearch-Steuerelement.
    '''</summary>
    Friend WithEvents txtSearch As Global.WPFViewer.InfoTextBox

    '''<summary>
    '''cmbSearch-Steuerelement.
    '''</summary>
    Friend WithEvents cmbSearch As System.Windows.Controls.ComboBox

    '''<summary>
    '''cmbSearchOpt-Steuerelement.
    '''</summary>
    Friend WithEvents cmbSearchOpt As System.Windows.Controls.ComboBox

    '''<summary>
    '''btnFile-Steuerelement.
    '''</summary>
    Friend WithEvents btnFile As Global.WPFViewer.DropDownButton

    '''<summary>
    '''mnuOpenLogbook-Steuerelement.
    '''</summary>
    Friend WithEvents mnuOpenLogbook As System.Windows.Controls.MenuItem

    '''<summary>
    '''mnuRefresh-Steuerelement.
    '''</summary>
    Friend WithEvents mnuRefresh As System.Windows.Controls.MenuItem

    '''<summary>
    '''Sep1-Steuerelement.
    '''</summary>
    Friend WithEvents Sep1 As System.Windows.Controls.Separator

    '''<summary>
    '''mnuModeComments-Steuerelement.
    '''</summary>
    Friend WithEvents mnuModeComments As System.Windows.Controls.MenuItem

    '''<summary>
    '''mnuModePhotos-Steuerelement.
    '''</summary>
    Friend WithEvents mnuModePhotos As System.Windows.Controls.MenuItem

    '''<summary>
    '''mnuModeProfile-Steuerelement.
    '''</summary>
    Friend WithEvents mnuModeProfile As System.Windows.Controls.MenuItem

    '''<summary>
    '''Sep2-Steuerelement.
    '''</summary>
    Friend WithEvents Sep2 As System.Windows.Controls.Separator

    '''<summary>
    '''mnuGroupArea-Steuerelement.
    '''</summary>
    Friend WithEvents mnuGroupArea As System.Windows.Controls.MenuItem

    '''<summary>
    '''mnuOptions-Steuerelement.
    '''</summary>
    Friend WithEvents mnuOptions As System.Windows.Controls.MenuItem

    '''<summary>
    '''mnuInfo-Steuerelement.
    '''</summary>
    Friend WithEvents mnuInfo As System.Windows.Controls.MenuItem

    '''<summary>
    '''Sep3-Steuerelement.
    '''</summary>
    Friend WithEvents Sep3 As System.Windows.Controls.Separator

    '''<summary>
    '''mnuClose-Steuerelement.
    '''</summary>
    Friend WithEvents mnuClose As System.Windows.Controls.MenuItem

    '''<summary>
    '''XamDataGrid1-Steuerelement.
    '''</summary>
    Friend WithEvents XamDataGrid1 As Infragistics.Windows.DataPresenter.XamDataGrid

    '''<summary>
    '''GridBottom-Steuerelement.
    '''</summary>
    Friend WithEvents GridBottom As System.Windows.Controls.Grid

    '''<summary>
    '''pathMediaGroup-Steuerelement.
    '''</summary>
    Friend WithEvents pathMediaGroup As System.Windows.Shapes.Path

    '''<summary>
    '''GridMedia-Steuerelement.
    '''</summary>
    Friend WithEvents GridMedia As System.Windows.Controls.Grid

    '''<summary>
    '''btnMediaRight-Steuerelement.
    '''</summary>
    Friend WithEvents btnMediaRight As System.Windows.Controls.Button

    '''<summary>
    '''btnMediaMain-Steuerelement.
    '''</summary>
    Friend WithEvents btnMediaMain As System.Windows.Controls.Button

    '''<summary>
    '''btnMediaLeft-Steuerelement.
    '''</summary>
    Friend WithEvents btnMediaLeft As System.Windows.Controls.Button

    '''<summary>
    '''ZoomSlider-Steuerelement.
    '''</summary>
    Friend WithEvents ZoomSlider As System.Windows.Controls.Slider

    '''<summary>
    '''optComments-Steuerelement.
    '''</summary>
    Friend WithEvents optComments As System.Windows.Controls.RadioButton

    '''<summary>
    '''optPhoto-Steuerelement.
    '''</summary>
    Friend WithEvents optPhoto As System.Windows.Controls.RadioButton

    '''<summary>
    '''optProfile-Steuerelement.
    '''</summary>
    Friend WithEvents optProfile As System.Windows.Controls.RadioButton

    '''<summary>
    '''lblStatus1-Steuerelement.
    '''</summary>
    Friend WithEvents lblStatus1 As System.Windows.Controls.Label

    '''<summary>
    '''lblStatus2-Steuerelement.
    '''</summary>
    Friend WithEvents lblStatus2 As System.Windows.Controls.Label

    '''<summary>
    '''PhotoThumbs-Steuerelement.
    '''</summary>
    Friend WithEvents PhotoThumbs As System.Windows.Controls.Border

    '''<summary>
    '''PhotosListBox-Steuerelement.
    '''</summary>
    Friend WithEvents PhotosListBox As System.Windows.Controls.ListBox

    '''<summary>
    '''brdPhoto-Steuerelement.
    '''</summary>
    Friend WithEvents brdPhoto As System.Windows.Controls.Border

    '''<summary>
    '''scrollPhoto-Steuerelement.
    '''</summary>
    Friend WithEvents scrollPhoto As System.Windows.Controls.ScrollViewer

    '''<summary>
    '''imgPhoto-Steuerelement.
    '''</summary>
    Friend WithEvents imgPhoto As System.Windows.Controls.Image

    '''<summary>
    '''txtNoPhotos-Steuerelement.
    '''</summary>
    Friend WithEvents txtNoPhotos As System.Windows.Controls.TextBlock

    '''<summary>
    '''brdComments-Steuerelement.
    '''</summary>
    Friend WithEvents brdComments As System.Windows.Controls.Border

    '''<summary>
    '''DocComments-Steuerelement.
    '''</summary>
    Friend WithEvents DocComments As System.Windows.Controls.FlowDocumentReader

    '''<summary>
    '''txtNoComments-Steuerelement.
    '''</summary>
    Friend WithEvents txtNoComments As System.Windows.Controls.TextBlock

    '''<summary>
    '''brdProfile-Steuerelement.
    '''</summary>
    Friend WithEvents brdProfile As System.Windows.Controls.Border

    '''<summary>
    '''GridProfile-Steuerelement.
    '''</summary>
    Friend WithEvents GridProfile As System.Windows.Controls.Grid

    '''<summary>
    '''DockProfile-Steuerelement.
    '''</summary>
    Friend WithEvents DockProfile As System.Windows.Controls.DockPanel

    '''<summary>
    '''ScaleVert-Steuerelement.
    '''</summary>
    Friend WithEvents ScaleVert As Global.WPFViewer.Scale

    '''<summary>
    '''ProfileExpander-Steuerelement.
    '''</summary>
    Friend WithEvents ProfileExpander As System.Windows.Controls.Expander

    '''<summary>
    '''ScaleHorz-Steuerelement.
    '''</summary>
    Friend WithEvents ScaleHorz As Global.WPFViewer.Scale

    '''<summary>
    '''scrollProfile-Steuerelement.
    '''</summary>
    Friend WithEvents scrollProfile As System.Windows.Controls.ScrollViewer

    '''<summary>
    '''MainProfile-Steuerelement.
    '''</summary>
    Friend WithEvents MainProfile As System.Windows.Shapes.Polygon

    '''<summary>
    '''brdProfile2Popup-Steuerelement.
    '''</summary>
    Friend WithEvents brdProfile2Popup As System.Windows.Controls.Border

    '''<summary>
    '''ProfileListBox-Steuerelement.
    '''</summary>
    Friend WithEvents ProfileListBox As System.Windows.Controls.ListBox

    '''<summary>
    '''GridProfile2-Steuerelement.
    '''</summary>
    Friend WithEvents GridProfile2 As System.Windows.Controls.Grid

    '''<summary>
    '''ScaleVert2-Steuerelement.
    '''</summary>
    Friend WithEvents ScaleVert2 As Global.WPFViewer.Scale

    '''<summary>
    '''brdProfile2-Steuerelement.
    '''</summary>
    Friend WithEvents brdProfile2 As System.Windows.Controls.Border

    '''<summary>
    '''SecProfile-Steuerelement.
    '''</summary>
    Friend WithEvents SecProfile As System.Windows.Shapes.Polygon

    '''<summary>
    '''btnProfile2-Steuerelement.
    '''</summary>
    Friend WithEvents btnProfile2 As System.Windows.Controls.Primitives.ToggleButton

    '''<summary>
    '''txtNoProfile-Steuerelement.
    '''</summary>
    Friend WithEvents txtNoProfile As System.Windows.Controls.TextBlock

    '''<summary>
    '''brdTopInfo-Steuerelement.
    '''</summary>
    Friend WithEvents brdTopInfo As System.Windows.Controls.Border

    '''<summary>
    '''txtTopInfo-Steuerelement.
    '''</summary>
    Friend WithEvents txtTopInfo As System.Windows.Controls.TextBlock
End Class
