Imports System.Windows.Media.Imaging

''' <summary>
''' The facts of a photo that its thumbnail's tooltip shows, read once from the photo's own metadata.
''' An entry that the photo lacks gives Nothing, "" for the camera model, ExposureMode.Unknown and
''' FlashMode.NoFlash.
''' </summary>
Public Class ExifMetadata
    Private m_Metadata As BitmapMetadata

    Public ReadOnly Property DateImageTaken As Object
    Public ReadOnly Property Width As Integer
    Public ReadOnly Property Height As Integer
    Public ReadOnly Property CameraModel As String = ""
    Public ReadOnly Property LensAperture As Object
    ''' <summary>
    ''' The denominator of the exposure time: 250 for 1/250 s.
    ''' </summary>
    Public ReadOnly Property ExposureTime As Object
    Public ReadOnly Property FocalLength As Object
    Public ReadOnly Property IsoSpeed As Object
    Public ReadOnly Property ExposureMode As ExposureMode = ExposureMode.Unknown
    Public ReadOnly Property FlashMode As FlashMode = FlashMode.NoFlash

    Public Sub New(ByVal ImageUri As Uri)
        Dim Value As Object

        ' The file is read and closed here, so no later access keeps it open.
        Using Stream As New IO.FileStream(ImageUri.LocalPath, IO.FileMode.Open, IO.FileAccess.Read, IO.FileShare.Read)
            Dim Frame As BitmapFrame = BitmapFrame.Create(Stream, BitmapCreateOptions.DelayCreation, BitmapCacheOption.None)
            Width = Frame.PixelWidth
            Height = Frame.PixelHeight
            m_Metadata = TryCast(Read(Function() Frame.Metadata), BitmapMetadata)
            If m_Metadata Is Nothing Then Exit Sub

            Value = Read(Function() m_Metadata.DateTaken)
            If IsDate(Value) Then DateImageTaken = CDate(Value)
            Value = Read(Function() m_Metadata.CameraModel)
            If Value IsNot Nothing Then CameraModel = Value

            ' EXIF tags: 33437 FNumber, 33434 ExposureTime and 37386 FocalLength are rationals,
            ' 34855 ISOSpeedRatings, 34850 ExposureProgram and 37385 Flash are numbers.
            Value = Rational(33437)
            If Value IsNot Nothing Then LensAperture = Math.Round(Value, 1)
            Value = Rational(33434)
            If Value > 0 Then ExposureTime = Math.Round(1 / Value, 1)
            Value = Rational(37386)
            If Value IsNot Nothing Then FocalLength = Math.Round(Value, 1)
            IsoSpeed = Query(34855)
            ' ExposureProgram 1 (manual) to 8 (landscape) follow the order of ExposureMode.
            Value = Query(34850)
            If Value >= 1 And Value <= 8 Then ExposureMode = CType(Value - 1, ExposureMode)
            Value = Query(37385)
            If Value IsNot Nothing AndAlso (Value And 1) = 1 Then FlashMode = FlashMode.FlashFired
        End Using
    End Sub

    ''' <summary>
    ''' What Getter reads from the photo, or Nothing where the photo's format or metadata lacks it.
    ''' </summary>
    Private Function Read(ByVal Getter As Func(Of Object)) As Object
        Try
            Return Getter()
        Catch ex As Exception
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' The value of an EXIF tag (the first, where the tag holds several), or Nothing where the photo
    ''' has none. A TIFF holds its EXIF block in its first IFD, a JPEG in its APP1 segment.
    ''' </summary>
    Private Function Query(ByVal Tag As Integer) As Object
        Dim Value As Object = Read(Function() m_Metadata.GetQuery(If(m_Metadata.Format = "tiff", "/ifd", "/app1/ifd") & "/exif/{ushort=" & Tag & "}"))
        If TypeOf Value Is Array Then Value = Value(0)
        Return Value
    End Function

    ''' <summary>
    ''' An EXIF rational comes as 64 bits: the numerator in the low 32, the denominator in the high 32.
    ''' </summary>
    Private Function Rational(ByVal Tag As Integer) As Object
        Dim Value As Object = Query(Tag)
        If Value Is Nothing Then Return Nothing
        Dim Bits As ULong = CULng(Value)
        Dim Denominator As ULong = Bits >> 32
        If Denominator = 0 Then Return Nothing
        Return (Bits And &HFFFFFFFFUL) / Denominator
    End Function

End Class
