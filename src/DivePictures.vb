' Holds one picture's id, file path, description, thumbnail and tooltip for data binding.
' LoadThumb and LoadTooltip read the file at Path, store their results and raise PropertyChanged
' so bound views refresh; the plain setters raise nothing. Exifdata builds metadata from Path on
' each read. The thumbnail constructor leaves Path unset, so those members need an instance built
' from a path.
Imports System.ComponentModel

Public Class DivePictures
	Implements System.ComponentModel.INotifyPropertyChanged
	Public Event PropertyChanged As PropertyChangedEventHandler Implements System.ComponentModel.INotifyPropertyChanged.PropertyChanged
	Private m_ID As Integer
	Public Property ID() As Integer
		Get
			Return Me.m_ID
		End Get
		Set(ByVal value As Integer)
			Me.m_ID = value
		End Set
	End Property
	Private m_Path As String
	Public Property Path() As String
		Get
			Return Me.m_Path
		End Get
		Set(ByVal value As String)
			Me.m_Path = value
		End Set
	End Property
	Private m_Description As String
	Public Property Description() As String
		Get
			Return Me.m_Description
		End Get
		Set(ByVal value As String)
			Me.m_Description = value
		End Set
	End Property
	Private m_Thumb As System.Windows.Media.Imaging.BitmapImage
	Public Property Thumb() As System.Windows.Media.Imaging.BitmapImage
		Get
			Return Me.m_Thumb
		End Get
		Set(ByVal value As System.Windows.Media.Imaging.BitmapImage)
			Me.m_Thumb = value
		End Set
	End Property
	Private m_Tooltip As String
	Public Property Tooltip() As String
		Get
			Return Me.m_Tooltip
		End Get
		Set(ByVal value As String)
			Me.m_Tooltip = value
		End Set
	End Property
	''' <summary>
	''' Builds a new ExifMetadata on every read; Path must form an absolute Uri, or the Uri
	''' constructor throws.
	''' </summary>
	Public ReadOnly Property Exifdata() As ExifMetadata
		Get
			Return New ExifMetadata(New Uri(Me.m_Path))
		End Get
	End Property

	Public Sub New(ByVal intID As Integer, ByVal strPath As String, ByVal strDescription As String)
		Me.m_ID = intID
		Me.m_Path = strPath
		Me.m_Description = strDescription
	End Sub

	Public Sub New(ByVal intID As Integer, ByVal bmpThumb As System.Windows.Media.Imaging.BitmapImage, ByVal strDescription As String)
		Me.m_ID = intID
		Me.m_Thumb = bmpThumb
		Me.m_Description = strDescription
	End Sub

	''' <summary>
	''' Decodes at 100 pixels wide, with height scaled to the aspect ratio. OnLoad reads the whole
	''' file during EndInit, so the file is not held open. Freeze lets the image be created on a
	''' worker thread and used by the UI.
	''' </summary>
	Public Sub LoadThumb()
		Dim imageBuffer As System.Windows.Media.Imaging.BitmapImage

		imageBuffer = New System.Windows.Media.Imaging.BitmapImage()
		imageBuffer.BeginInit()
		imageBuffer.DecodePixelWidth = 100
		imageBuffer.CacheOption = System.Windows.Media.Imaging.BitmapCacheOption.OnLoad
		imageBuffer.UriSource = New System.Uri(Me.m_Path)
		imageBuffer.EndInit()
		imageBuffer.Freeze()
		Me.m_Thumb = imageBuffer
		RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs("Thumb"))
	End Sub

	''' <summary>
	''' Builds one tooltip line per known detail: file name, date taken, size with dimensions,
	''' camera, exposure and mode. Example: ExposureTime 250, LensAperture "5,6", FocalLength 18 and
	''' IsoSpeed 200 give "1/250, F5.6, 18mm, ISO200".
	''' </summary>
	Public Sub LoadTooltip()
		Dim sbToolTip As New System.Text.StringBuilder()
		Dim fileEDB As ExifMetadata
		fileEDB = Me.Exifdata

		sbToolTip.Append(modDir.FileOnly(Me.Path, False))
		If IsDate(fileEDB.DateImageTaken) Then
			sbToolTip.Append(vbCrLf).Append(fileEDB.DateImageTaken)
		End If
		If IsNumeric(fileEDB.Width) And IsNumeric(fileEDB.Height) Then
			sbToolTip.Append(vbCrLf).Append(modDir.GetFileSize(Me.Path) & " (" & fileEDB.Width & " x " & fileEDB.Height & ")")

		Else
			sbToolTip.Append(vbCrLf).Append(modDir.GetFileSize(Me.Path))
		End If
		If fileEDB.CameraModel <> "" Then
			sbToolTip.Append(vbCrLf).Append(fileEDB.CameraModel)
		End If
		If IsNumeric(fileEDB.LensAperture) And IsNumeric(fileEDB.ExposureTime) And IsNumeric(fileEDB.FocalLength) And IsNumeric(fileEDB.IsoSpeed) Then
			sbToolTip.Append(vbCrLf).Append("1/" & fileEDB.ExposureTime & ", F" & fileEDB.LensAperture.ToString.Replace(",", ".") & ", " & fileEDB.FocalLength & "mm, ISO" & fileEDB.IsoSpeed)

		End If
		' The flash mode is shown only alongside a known exposure mode.
		If fileEDB.ExposureMode <> ExposureMode.Unknown Then
			sbToolTip.Append(vbCrLf).Append(fileEDB.ExposureMode.ToString & ", " & fileEDB.FlashMode.ToString)
		End If
		Me.m_Tooltip = sbToolTip.ToString()
		RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs("Tooltip"))

	End Sub

End Class
