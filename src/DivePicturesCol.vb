''' <summary>
''' An ObservableCollection is used so bound lists update when pictures are added or cleared.
''' </summary>
Public Class DivePicturesCol
	''' <summary>
	''' Created once in the constructor and never reassigned, so views bound to it keep one
	''' instance.
	''' </summary>
	Private m_DivePictures As System.Collections.ObjectModel.ObservableCollection(Of DivePictures)
	Public ReadOnly Property DivePictures() As System.Collections.ObjectModel.ObservableCollection(Of DivePictures)
		Get
			Return Me.m_DivePictures
		End Get
	End Property

	''' <summary>
	''' Both overloads only differ in passing DivePictures a path or an already loaded BitmapImage;
	''' the description defaults to empty.
	''' </summary>
	Public Sub AddPicture(ByVal NewID As Integer, ByVal NewPath As String, Optional ByVal NewDescription As String = "")
		Me.m_DivePictures.Add(New DivePictures(NewID, NewPath, NewDescription))
	End Sub
	Public Sub AddPicture(ByVal NewID As Integer, ByVal NewThumb As System.Windows.Media.Imaging.BitmapImage, Optional ByVal NewDescription As String = "")
		Me.m_DivePictures.Add(New DivePictures(NewID, NewThumb, NewDescription))
	End Sub

	''' <summary>
	''' Clear raises one Reset change notification rather than a removal per item.
	''' </summary>
	Public Sub ClearPictures()
		Me.m_DivePictures.Clear()
	End Sub

	Public Sub New()
		Me.m_DivePictures = New System.Collections.ObjectModel.ObservableCollection(Of DivePictures)
		Me.m_DivePictures.Clear()
	End Sub
End Class
