' Draws a row or column of numeric tick labels into grdScale, rebuilt by DrawScale whenever most
' properties change. Ticks come either from TickStep, as the multiples of the step between
' StartValue and EndValue, or, with UseTickCount, from TickCount values spread evenly from
' StartValue to EndValue. The grid's margins and cell count are worked out from grdMain's current
' size so that each cell spans one step. TickCount and UseTickCount don't redraw, so set them
' before a property that does.
Imports System.Windows
Imports System.Windows.Controls

Public Class Scale
    Public Enum OrientationType
        Vertical
        Horizontal
    End Enum


    'private member vars
    Private m_Orientation As OrientationType
    ''' <summary>
    ''' Input in count mode. In step mode DrawScale overwrites it with the derived count.
    ''' </summary>
    Private m_TickCount As Integer
    ''' <summary>
    ''' Input in step mode. In count mode DrawScale overwrites it with the spacing derived from the
    ''' count, and that spacing stays if UseTickCount is later turned off.
    ''' </summary>
    Private m_TickStep As Double
    Private m_TickRound As Integer
    Private m_StartValue As Double
    Private m_EndValue As Double
    Private m_ValuePrefix As String
    Private m_ValueSuffix As String
    Private m_UseTickCount As Boolean

    ''' <summary>
    ''' The defaults give step mode with labels 1 to 5. grdMain has no size yet, so the margins stay
    ''' zero until a later redraw.
    ''' </summary>
    Sub New()
        ' This call is required by the designer.
        InitializeComponent()

        m_TickCount = 0
        m_TickStep = 1
        m_TickRound = 0
        m_StartValue = 1
        m_EndValue = 5
        m_ValuePrefix = ""
        m_ValueSuffix = ""
        m_Orientation = OrientationType.Vertical
        m_UseTickCount = False
        'Add any initialization after the InitializeComponent() call.
        DrawScale()
    End Sub

    Public Property Orientation() As OrientationType
        Get
            Return m_Orientation
        End Get
        Set(ByVal value As OrientationType)
            m_Orientation = value
            ' Vertical pins the grid to the left and stretches it in height. Horizontal stretches
            ' it in width along the bottom.
            If m_Orientation = OrientationType.Vertical Then
                grdScale.HorizontalAlignment = Windows.HorizontalAlignment.Left
                grdScale.VerticalAlignment = Windows.VerticalAlignment.Stretch
            Else
                grdScale.HorizontalAlignment = Windows.HorizontalAlignment.Stretch
                grdScale.VerticalAlignment = Windows.VerticalAlignment.Bottom
            End If
            DrawScale()
        End Set
    End Property

    ''' <summary>
    ''' Setting this doesn't redraw. It takes effect at the next redraw caused by another property.
    ''' </summary>
    Public Property TickCount() As Integer
        Get
            Return m_TickCount
        End Get
        Set(ByVal value As Integer)
            m_TickCount = value
        End Set
    End Property

    Public Property TickStep() As Double
        Get
            Return m_TickStep
        End Get
        Set(ByVal value As Double)
            m_TickStep = value
            DrawScale()
        End Set
    End Property

    Public Property TickRound() As Integer
        Get
            Return m_TickRound
        End Get
        Set(ByVal value As Integer)
            m_TickRound = value
            DrawScale()
        End Set
    End Property

    Public Property StartValue() As Double
        Get
            Return m_StartValue
        End Get
        Set(ByVal value As Double)
            m_StartValue = value
            DrawScale()
        End Set
    End Property

    Public Property EndValue() As Double
        Get
            Return m_EndValue
        End Get
        Set(ByVal value As Double)
            m_EndValue = value
            DrawScale()
        End Set
    End Property

    Public Property ValuePrefix() As String
        Get
            Return m_ValuePrefix
        End Get
        Set(ByVal value As String)
            m_ValuePrefix = value
            DrawScale()
        End Set
    End Property

    Public Property ValueSuffix() As String
        Get
            Return m_ValueSuffix
        End Get
        Set(ByVal value As String)
            m_ValueSuffix = value
            DrawScale()
        End Set
    End Property

    ''' <summary>
    ''' Like TickCount, this doesn't redraw on its own.
    ''' </summary>
    Public Property UseTickCount() As Boolean
        Get
            Return m_UseTickCount
        End Get
        Set(ByVal value As Boolean)
            m_UseTickCount = value
        End Set
    End Property

    Private Sub DrawScale()
        ' Any exception in here stops the redraw without notice, keeping the labels added so far.
        Try
            Dim bottomMargin As Double
            Dim topMargin As Double
            'clear label control
            grdScale.Children.Clear()

            ' Fixed-point format with TickRound decimals, so TickRound 2 shows 2.5 as 2.50.
            Dim sFormat As String = "F" & m_TickRound.ToString
            Dim myFloatStart As Double
            Dim myFloatEnd As Double
            Dim myFloatTicks As Double = 0
            Dim iFloat As Double

            If UseTickCount Then
                myFloatStart = StartValue
                myFloatEnd = EndValue
                myFloatTicks = m_TickCount
                ' Start 0, End 10 and five ticks give a step of 2.5 and labels 0, 2.5, 5, 7.5 and
                ' 10.
                m_TickStep = (myFloatEnd - myFloatStart) / (myFloatTicks - 1)
            Else
                ' The range is snapped inward to multiples of the step. Start 0.5, End 9.7 and
                ' step 2 give first 2, last 8 and four ticks.
                myFloatStart = (Math.Ceiling(m_StartValue / TickStep) * TickStep)
                myFloatEnd = (Math.Floor(m_EndValue / TickStep) * TickStep)
                myFloatTicks = ((myFloatEnd - myFloatStart) / TickStep) + 1
                m_TickCount = CInt(myFloatTicks)
            End If

            If m_Orientation = OrientationType.Vertical Then
                ' With that example and a height of 92, the top margin is 15. The bottom margin is
                ' the 1.7 left over minus one step, which is -3. That leaves 80 for four rows of
                ' 20, so each row spans one step and each top-aligned label sits at its value. One
                ' step is taken off because n rows cover n steps while n ticks span only n-1.
                topMargin = ((myFloatStart - m_StartValue) * grdMain.ActualHeight) / (m_EndValue - m_StartValue)
                bottomMargin = (((m_EndValue - myFloatEnd) - TickStep) * grdMain.ActualHeight) / (m_EndValue - m_StartValue)
                grdScale.Margin = New Thickness(0, topMargin, 0, bottomMargin)
                grdScale.Columns = 1
                ' CInt rounds, so a count that drifts to 3.9999 still gives four rows.
                grdScale.Rows = CInt(myFloatTicks)


                ' Half a step past the end keeps the last label when the summed steps overshoot it.
                For iFloat = myFloatStart To myFloatEnd + TickStep / 2 Step TickStep
                    Dim myLabel As New Label
                    myLabel.Content = m_ValuePrefix & iFloat.ToString(sFormat) & m_ValueSuffix
                    myLabel.VerticalAlignment = Windows.VerticalAlignment.Top
                    myLabel.Foreground = Foreground
                    ' Labels longer than three characters get less left padding.
                    If myLabel.Content.ToString.Length > 3 Then
                        myLabel.Padding = New Thickness(1, 0, 0, 0)
                    Else
                        myLabel.Padding = New Thickness(5, 0, 0, 0)
                    End If
                    ' Only in count mode are the last two labels lifted by 7.5 and 15.
                    ' The summed steps drift, so a label within half a step of a value counts as it.
                    If Math.Abs(iFloat - (myFloatEnd - TickStep)) < TickStep / 2 And UseTickCount = True Then
                        myLabel.Margin = New Thickness(0, -7.5, 0, 0)
                    End If
                    If Math.Abs(iFloat - myFloatEnd) < TickStep / 2 And UseTickCount = True Then
                        myLabel.Margin = New Thickness(0, -15, 0, 0)
                    End If
                    grdScale.Children.Add(myLabel)

                Next
            Else
                ' The same arithmetic runs along the width. Here bottomMargin holds the left
                ' margin and topMargin the right one.
                bottomMargin = ((myFloatStart - m_StartValue) * grdMain.ActualWidth) / (m_EndValue - m_StartValue)
                topMargin = (((m_EndValue - myFloatEnd) - TickStep) * grdMain.ActualWidth) / (m_EndValue - m_StartValue)
                grdScale.Margin = New Thickness(bottomMargin, 0, topMargin, 0)
                grdScale.Columns = CInt(myFloatTicks)
                grdScale.Rows = 1
                For iFloat = myFloatStart To myFloatEnd + TickStep / 2 Step TickStep
                    Dim myLabel As New Label
                    myLabel.Content = m_ValuePrefix & iFloat.ToString(sFormat) & m_ValueSuffix
                    myLabel.HorizontalAlignment = Windows.HorizontalAlignment.Left
                    myLabel.Foreground = Foreground
                    myLabel.Padding = New Thickness(0, 0, 0, 5)
                    grdScale.Children.Add(myLabel)
                Next
            End If
        Catch ex As Exception

        End Try
    End Sub
End Class
