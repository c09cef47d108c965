' Holds one chart series (its string, interval, type, description and units flag) and turns depth
' values from a ProfileBuilder into WPF shapes. Both drawing functions call CalcValues on the
' builder first, then walk its points, placing each at x = index × interval ÷ 60 and y = depth, so
' the series starts at the origin. DrawProfile2 wraps the resulting polyline in a DrawingBrush
' that fills a Rectangle, while DrawProfile3 returns a Path at raw coordinates. ProfileCol keeps
' Profile instances in an observable list that bound UI can follow.
Imports System.Windows.Media
Imports System.Collections.ObjectModel

Partial Public Class Profile

    ''' <summary>
    ''' Builder queried by both drawing functions; each call recomputes its values through
    ''' CalcValues before reading the point count, interval and depths.
    ''' </summary>
    Private clsProfileB As New ProfileBuilder
    Private clsImpConv As New ImperialConvert

    Private m_ProfileString As String
    Private m_ProfileInterval As Integer
    Private m_ProfilePoints As System.Windows.Media.PointCollection
    Private m_MaxValue As Double
    Private m_MinValue As Double
    Private m_TimeValue As Double

    Private m_ProfileDescription As String

    ''' <summary>
    ''' Kind of series a Profile represents; here it is only stored and returned, and the drawing
    ''' code does not branch on it.
    ''' </summary>
    Enum ProfileTypes
        Depth
        Warning
        Ascentrate
        Temperature
        Tank1
        Tank2
        Tank3
        RBT
        Heartrate
    End Enum

    Private m_ProfileType As ProfileTypes
    Private m_Imperial As Boolean

    Public Property MaxValue() As Double
        Get
            Return m_MaxValue
        End Get
        Set(ByVal Value As Double)
            m_MaxValue = Value
        End Set
    End Property

    Public Property MinValue() As Double
        Get
            Return m_MinValue
        End Get
        Set(ByVal Value As Double)
            m_MinValue = Value
        End Set
    End Property

    Public Property TimeValue() As Double
        Get
            Return m_TimeValue
        End Get
        Set(ByVal Value As Double)
            m_TimeValue = Value
        End Set
    End Property
    Public Property ProfileString() As String
        Get
            Return m_ProfileString
        End Get
        Set(ByVal Value As String)
            m_ProfileString = Value
        End Set
    End Property

    Public Property ProfileInterval() As Integer
        Get
            Return m_ProfileInterval
        End Get
        Set(ByVal Value As Integer)
            m_ProfileInterval = Value
        End Set
    End Property

    Public Property ProfilePoints() As System.Windows.Media.PointCollection
        Get
            Return m_ProfilePoints
        End Get
        Set(ByVal Value As System.Windows.Media.PointCollection)
            m_ProfilePoints = Value
        End Set
    End Property

    Public Property ProfileDescription() As String
        Get
            Return m_ProfileDescription
        End Get
        Set(ByVal Value As String)
            m_ProfileDescription = Value
        End Set
    End Property

    Public Property ProfileType() As ProfileTypes
        Get
            Return m_ProfileType
        End Get
        Set(ByVal value As ProfileTypes)
            m_ProfileType = value
        End Set
    End Property

    Public Property Imperial() As Boolean
        Get
            Return m_Imperial
        End Get
        Set(ByVal value As Boolean)
            m_Imperial = value
        End Set
    End Property

    ''' <summary>
    ''' Builds a connected line chart of the builder's depth samples, starting at the origin, and
    ''' returns the rectangle that it fills.
    ''' </summary>
    Public Function DrawProfile2() As System.Windows.Shapes.Rectangle

        Dim dg As New GeometryDrawing
        Dim line As System.Windows.Media.LineGeometry
        Dim rect As System.Windows.Shapes.Rectangle
        Dim index As Long

        ' create a geometry group and set it as the drawing's geometry 
        Dim gg As New GeometryGroup
        ' The polyline begins at (0,0), so with index 0 giving X = 0 the first line runs straight
        ' down from the origin to (0, GetDepth(1)).
        Dim startpoint As New System.Windows.Point(0, 0)
        Dim endpoint As System.Windows.Point
        ' Must run before ProfilePoints, Interval and GetDepth are read so the loop sees freshly
        ' computed values.
        clsProfileB.CalcValues()
        ' create lines for the geometry
        For index = 0 To clsProfileB.ProfilePoints(1) - 1
            ' The / operator divides in floating point, so with Interval 20 index 1 gives 0.333…
            ' and index 6 gives 120 / 60 = 2.
            endpoint.X = (index * clsProfileB.Interval) / 60
            ' WPF's Y axis points downward, so greater depths are plotted lower.
            endpoint.Y = clsProfileB.GetDepth(index + 1)
            line = New LineGeometry
            line.StartPoint = startpoint
            line.EndPoint = endpoint
            gg.Children.Add(line)
            ' Point is a structure, so this copies the value: setting endpoint on the next pass
            ' does not move the line just added, and the next line joins onto its end.
            startpoint = endpoint
        Next

        dg.Geometry = gg

        dg.Brush = Brushes.Blue
        'pen 
        Dim resize_pen As New System.Windows.Media.Pen
        ' Thickness is in the drawing's own coordinates, so it scales with the brush's stretching
        ' rather than keeping a fixed screen width.
        resize_pen.Thickness = 0.1
        resize_pen.Brush = New System.Windows.Media.LinearGradientBrush(System.Windows.Media.Colors.Black, System.Windows.Media.Colors.Gray, New System.Windows.Point(0, 0), New System.Windows.Point(1, 1))
        dg.Pen = resize_pen

        ' put the drawing in a DrawingBrush 
        Dim db As New DrawingBrush
        ' A DrawingBrush stretches its drawing to fill the painted area by default, so the chart
        ' scales to whatever size the rectangle is given.
        db.Drawing = dg

        ' use the DrawingBrush to draw a rectangle 
        rect = New System.Windows.Shapes.Rectangle
        rect.Stroke = System.Windows.Media.Brushes.Black
        rect.StrokeThickness = 1
        rect.Fill = db
        Return rect

    End Function

    Public Function DrawProfile3() As System.Windows.Shapes.Path
        ' create a PathFigure  
        Dim pathF As New System.Windows.Media.PathFigure

        ' Every segment continues from the previous point, so this path also starts at the origin.
        pathF.StartPoint = New System.Windows.Point(0, 0)
        Dim pss As New System.Windows.Media.PathSegmentCollection
        Dim index As Long
        Dim ls As System.Windows.Media.LineSegment
        Dim endpoint As System.Windows.Point

        clsProfileB.CalcValues()
        ' add one LineSegment for each item 
        For index = 0 To clsProfileB.ProfilePoints(1) - 1
            endpoint.X = (index * clsProfileB.Interval) / 60
            endpoint.Y = clsProfileB.GetDepth(index + 1)

            ls = New LineSegment
            ls.Point = endpoint

            pss.Add(ls)

        Next
        pathF.Segments = pss

        ' put the PathFigure into a PathFigureCollection  
        Dim pfc As New System.Windows.Media.PathFigureCollection
        pfc.Add(pathF)

        ' put the PathFigureCollection into a PathGeometry  
        Dim pg As New System.Windows.Media.PathGeometry
        pg.Figures = pfc

        ' Use the PathGeometry to draw a Path 
        Dim path As New System.Windows.Shapes.Path
        path.Stroke = System.Windows.Media.Brushes.Black
        path.StrokeThickness = 1
        ' Nothing stretches the path, so it spans its raw coordinates: from X = 0 to the last X,
        ' and from 0 down to the largest depth.
        path.Data = pg
        Return path

    End Function
    Public Sub New()

    End Sub

    Public Sub New(ByVal ProfInt As Integer, ByVal ProfString As String, ByVal ProfType As ProfileTypes, Optional ByVal ProfDesc As String = "", Optional ByVal ProfImperial As Boolean = False)
        m_ProfileInterval = ProfInt
        m_ProfileString = ProfString
        m_ProfileDescription = ProfDesc
        m_ProfileType = ProfType
        m_Imperial = ProfImperial
        ' Called after every field is assigned, so anything it reads from them already holds the
        ' constructor's arguments.
        DrawProfile()

    End Sub

End Class

Public Class ProfileCol

    Private m_Profiles As ObservableCollection(Of Profile)

    ''' <summary>
    ''' The property is read-only, yet callers can still add to or clear the returned collection;
    ''' its change notifications keep bound lists current.
    ''' </summary>
    Public ReadOnly Property Profiles() As ObservableCollection(Of Profile)
        Get
            Return m_Profiles
        End Get
    End Property

    Public Sub AddProfile(ByVal NewProfInt As Integer, ByVal NewProfString As String, ByVal NewProfType As Profile.ProfileTypes, Optional ByVal NewProfDesc As String = "", Optional ByVal NewProfImperial As Boolean = False)
        ' Each new Profile runs its constructor, including the DrawProfile call, before it is
        ' added and the collection raises its change notification.
        m_Profiles.Add(New Profile(ProfInt:=NewProfInt, ProfString:=NewProfString, ProfType:=NewProfType, ProfDesc:=NewProfDesc, ProfImperial:=NewProfImperial))
    End Sub

    Public Sub ClearProfiles()
        m_Profiles.Clear()
    End Sub


    Public Sub New()
        ' Created here so AddProfile and ClearProfiles always have a list to act on.
        m_Profiles = New ObservableCollection(Of Profile)
        m_Profiles.Clear()
    End Sub


End Class
