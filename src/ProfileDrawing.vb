Imports System.Windows
Imports System.Windows.Media

Partial Public Class Profile

    ''' <summary>
    ''' Fills ProfilePoints, MaxValue, MinValue and TimeValue from the profile string. Sample i lies at
    ''' x = i * interval / 60 minutes. A depth lies at y = depth, so that depth grows downward, and the
    ''' points run from (0, 0) to (TimeValue, 0) to close the depth polygon. Every other type lies at
    ''' y = minus its value, so that a higher value is drawn higher. Warning and Ascentrate have no
    ''' getter and get no points.
    ''' </summary>
    Private Sub DrawProfile()
        Dim ProfileID As Integer
        Dim GetValue As Func(Of Long, Single)
        Dim Count As Long
        Dim Value As Double
        Dim i As Long

        m_ProfilePoints = New PointCollection
        ' Profile 1 holds depths, profile 2 temperature, tank 1 and RBT, profile 3 tanks 2 and 3
        ' and heart rate.
        Select Case m_ProfileType
            Case ProfileTypes.Depth
                ProfileID = 1
                GetValue = AddressOf clsProfileB.GetDepth
            Case ProfileTypes.Temperature
                ProfileID = 2
                GetValue = AddressOf clsProfileB.GetTemperature
            Case ProfileTypes.Tank1
                ProfileID = 2
                GetValue = AddressOf clsProfileB.GetPress1
            Case ProfileTypes.RBT
                ProfileID = 2
                GetValue = AddressOf clsProfileB.GetRBT
            Case ProfileTypes.Tank2
                ProfileID = 3
                GetValue = AddressOf clsProfileB.GetPress2
            Case ProfileTypes.Tank3
                ProfileID = 3
                GetValue = AddressOf clsProfileB.GetPress3
            Case ProfileTypes.Heartrate
                ProfileID = 3
                GetValue = AddressOf clsProfileB.GetHeartrate
            Case Else
                Exit Sub
        End Select

        clsProfileB(ProfileID) = m_ProfileString
        clsProfileB.Interval = m_ProfileInterval
        clsProfileB.CalcValues()
        Count = clsProfileB.ProfilePoints(ProfileID)
        If Count = 0 Then Exit Sub

        m_TimeValue = Count * m_ProfileInterval / 60
        If m_ProfileType = ProfileTypes.Depth Then m_ProfilePoints.Add(New Point(0, 0))
        For i = 1 To Count
            Value = GetValue(i)
            If m_ProfileType = ProfileTypes.Depth And m_Imperial Then Value = clsImpConv.impConv(Value, ImperialConvert.impConvert.MeterToFeet, 2)
            If i = 1 Or Value > m_MaxValue Then m_MaxValue = Value
            ' The depth scale starts at the surface, 0.
            If m_ProfileType <> ProfileTypes.Depth And (i = 1 Or Value < m_MinValue) Then m_MinValue = Value
            m_ProfilePoints.Add(New Point(i * m_ProfileInterval / 60, If(m_ProfileType = ProfileTypes.Depth, Value, -Value)))
        Next
        If m_ProfileType = ProfileTypes.Depth Then m_ProfilePoints.Add(New Point(m_TimeValue, 0))
    End Sub

End Class
