''' <summary>
''' Four enumerations whose members carry explicit zero-based integer values: white balance
''' settings, flash fired or not, exposure programs, and sRGB versus uncalibrated color
''' representation.
''' </summary>
Public Class ProfileBuilder


    ''' <summary>
    ''' String 1 blocks hold depth times 100 in characters 1-5, then five 0/1 flags, then padding.
    ''' String 2 holds temperature times 10 (1-3), pressure times 10 (4-7), a tank digit (8) and RBT
    ''' (9-11). String 3 holds two pressures times 10 (1-4, 5-8), heart rate (9-11) and composite
    ''' data (12-14).
    ''' </summary>
    Private m_ProfileString1 As String
    Private m_ProfileString2 As String
    Private m_ProfileString3 As String

    ''' <summary>
    ''' Row index is the character position within a block and column index is the sample. Only row
    ''' 0 of arrays 1 and 2 is ever filled, and array 3 is only resized.
    ''' </summary>
    Private m_ProfileArr1(,) As Single = New Single(0, 0) {}
    Private m_ProfileArr2(,) As Single = New Single(0, 0) {}
    Private m_ProfileArr3(,) As Single = New Single(0, 0) {}

    ''' <summary>
    ''' Seconds per sample, since CalcValues divides points times interval by 60 to get minutes.
    ''' </summary>
    Private m_Interval As Integer

    ''' <summary>
    ''' Block lengths are set only in the constructor and must match the widths the Append overloads
    ''' produce, or every later sample is read at the wrong offset.
    ''' </summary>
    Private m_BlockLength1 As Integer
    Private m_BlockLength2 As Integer
    Private m_BlockLength3 As Integer

    Private m_ProfilePoints1 As Long
    Private m_ProfilePoints2 As Long
    Private m_ProfilePoints3 As Long
    Private m_MaxDepth As Single
    Private m_AvgDepth As Single
    Private m_DiveTime As Integer
    Private m_MinTemp As Single
    Private m_MaxTemp As Single
    Private m_MinPress As Integer
    Private m_MaxPress As Integer

    Public Enum TimeUnit
        Seconds
        Minutes
    End Enum

    ''' <summary>
    ''' Default property, so builder(2) reads string 2. The getter returns an empty string for an
    ''' unknown ID, but the setter writes any unknown ID to string 1. Assigning a string does not
    ''' update point counts or summaries.
    ''' </summary>
    Default Public Property ProfileString(ByVal ProfileID As Integer) As String
        Get
            Select Case ProfileID
                Case 1
                    Return m_ProfileString1
                Case 2
                    Return m_ProfileString2
                Case 3
                    Return m_ProfileString3
                Case Else
                    Return ""
            End Select
        End Get
        Set(ByVal Value As String)
            Select Case ProfileID
                Case 1
                    m_ProfileString1 = Value
                Case 2
                    m_ProfileString2 = Value
                Case 3
                    m_ProfileString3 = Value
                Case Else
                    m_ProfileString1 = Value
            End Select

        End Set
    End Property

    Public Property Interval() As Integer
        Get
            Return m_Interval
        End Get
        Set(ByVal Value As Integer)
            m_Interval = Value
        End Set
    End Property

    ''' <summary>
    ''' Holds the count from the last CalcValues call, or from the last Get function that read that
    ''' string.
    ''' </summary>
    Public ReadOnly Property ProfilePoints(ByVal ProfileID As Integer) As Long
        Get
            Select Case ProfileID
                Case 1
                    Return m_ProfilePoints1
                Case 2
                    Return m_ProfilePoints2
                Case 3
                    Return m_ProfilePoints3
                Case Else
                    Return 0
            End Select
        End Get
    End Property

    Public ReadOnly Property MaxDepth() As Single
        Get
            Return m_MaxDepth
        End Get
    End Property
    Public ReadOnly Property AvgDepth() As Single
        Get
            Return m_AvgDepth
        End Get
    End Property


    Public ReadOnly Property DiveTime() As Integer
        Get
            Return m_DiveTime
        End Get
    End Property

    Public ReadOnly Property MinTemp() As Single
        Get
            Return m_MinTemp
        End Get
    End Property
    Public ReadOnly Property MaxTemp() As Single
        Get
            Return m_MaxTemp
        End Get
    End Property

    Public ReadOnly Property MinPress() As Integer
        Get
            Return m_MinPress
        End Get
    End Property
    Public ReadOnly Property MaxPress() As Integer
        Get
            Return m_MaxPress
        End Get
    End Property

    ''' <summary>
    ''' Each array starts with a single column so it exists before any data is appended.
    ''' </summary>
    Public Sub New()
        m_BlockLength1 = 12
        m_ProfileString1 = ""
        ReDim m_ProfileArr1(0 To m_BlockLength1 - 1, 0)

        m_BlockLength2 = 11
        m_ProfileString2 = ""
        ReDim m_ProfileArr2(0 To m_BlockLength2 - 1, 0)

        m_BlockLength3 = 14
        m_ProfileString3 = ""
        ReDim m_ProfileArr3(0 To m_BlockLength3 - 1, 0)
    End Sub

    Private Function Bool2Bin(ByVal Wert As Boolean) As String
        If Wert = True Then
            Return "1"
        Else
            Return "0"
        End If
    End Function


    ''' <summary>
    ''' Nothing about string 3 is summarised beyond its point count. The temperature pass reuses the
    ''' CurrentDepth variable for temperatures.
    ''' </summary>
    Public Sub CalcValues()
        Dim CurrentDepth As Single
        Dim CurrentPointer As Long = 1
        Dim CurrentData As String
        Dim i As Long

        'Tauchgangszeit ermitteln
        m_ProfilePoints1 = CLng(Len(m_ProfileString1) / m_BlockLength1)
        m_ProfilePoints2 = CLng(Len(m_ProfileString2) / m_BlockLength2)
        m_ProfilePoints3 = CLng(Len(m_ProfileString3) / m_BlockLength3)

        ' Example: 90 points at a 20-second interval give 1800 / 60 = 30 minutes.
        m_DiveTime = CInt(m_ProfilePoints1 * m_Interval / 60)

        'max. und durchschnittliche Tiefe ermitteln
        m_MaxDepth = 0.0
        m_AvgDepth = 0.0
        m_MaxTemp = 0.0
        ' MinTemp starts at 100 so the first lower reading replaces it. MaxTemp starts at 0, so
        ' readings at or below zero leave it at 0.
        m_MinTemp = 100.0

        ' ReDim without Preserve discards earlier contents. With zero points the upper bound is
        ' -1, which gives an empty second dimension.
        ReDim m_ProfileArr1(0 To m_BlockLength1 - 1, 0 To m_ProfilePoints1 - 1)
        ReDim m_ProfileArr2(0 To m_BlockLength2 - 1, 0 To m_ProfilePoints2 - 1)
        ReDim m_ProfileArr3(0 To m_BlockLength3 - 1, 0 To m_ProfilePoints3 - 1)

        For i = 1 To m_ProfilePoints1
            ' Mid$ is 1-based, and the pointer is advanced so that sample i starts at character
            ' (i-1)*12+1.
            CurrentData = Mid$(m_ProfileString1, CurrentPointer, m_BlockLength1)
            ' The five-character text is implicitly converted to a number before dividing. For
            ' example, "01250" / 100 = 12.5. Non-numeric text throws InvalidCastException.
            CurrentDepth = CSng(Math.Round(Mid$(CurrentData, 1, 5) / 100, 2))
            If CurrentDepth > m_MaxDepth Then m_MaxDepth = CurrentDepth
            m_AvgDepth = m_AvgDepth + CurrentDepth

            ' save data into an array
            m_ProfileArr1(0, i - 1) = CurrentDepth

            CurrentPointer = i * m_BlockLength1 + 1
        Next

        'max./min. Temperatur ermitteln
        CurrentPointer = 1
        For i = 1 To m_ProfilePoints2
            CurrentData = Mid$(m_ProfileString2, CurrentPointer, m_BlockLength2)
            ' The first three characters are tenths of a degree, so "215" gives 21.5.
            CurrentDepth = CSng(Math.Round(Mid$(CurrentData, 1, 3) / 10, 2))
            If CurrentDepth > m_MaxTemp Then m_MaxTemp = CurrentDepth
            If CurrentDepth < m_MinTemp Then m_MinTemp = CurrentDepth

            ' save data into an array
            m_ProfileArr2(0, i - 1) = CurrentDepth

            CurrentPointer = i * m_BlockLength2 + 1
        Next

        ' Single division by the point count. With no points this is 0/0, which yields NaN.
        m_AvgDepth = m_AvgDepth / m_ProfilePoints1


    End Sub

    ''' <summary>
    ''' Only strings and arrays are reset. Point counts, dive time, depths, temperatures and
    ''' pressures keep their previous values until CalcValues runs again.
    ''' </summary>
    Public Sub Clear()
        m_ProfileString1 = ""
        ReDim m_ProfileArr1(0 To m_BlockLength1 - 1, 0)
        m_ProfileString2 = ""
        ReDim m_ProfileArr2(0 To m_BlockLength2 - 1, 0)
        m_ProfileString3 = ""
        ReDim m_ProfileArr3(0 To m_BlockLength3 - 1, 0)
    End Sub

    ''' <summary>
    ''' An unknown ProfileID falls through to string 1, matching the indexer's setter.
    ''' </summary>
    Private Sub AppendProfile(ByVal NewEntry As String, Optional ByVal ProfileID As Integer = 1)
        Select Case ProfileID
            Case 1
                m_ProfileString1 = m_ProfileString1 + NewEntry
            Case 2
                m_ProfileString2 = m_ProfileString2 + NewEntry
            Case 3
                m_ProfileString3 = m_ProfileString3 + NewEntry
            Case Else
                m_ProfileString1 = m_ProfileString1 + NewEntry
        End Select
    End Sub

    Public Sub Append1()
        Const ZeroChar As Char = "0"c
        Dim builder As New System.Text.StringBuilder()
        ' A blank sample keeps later samples aligned to the 12-character grid.
        builder.Append(ZeroChar, m_BlockLength1) ' append 12 zeros 
        AppendProfile(builder.ToString(), 1)
    End Sub
    Public Sub Append1(ByVal Depth As Single)
        Const ZeroChar As Char = "0"c
        Dim builder As New System.Text.StringBuilder()
        ' The format rounds to whole hundredths, so 12.345 becomes "01235". Depths needing more
        ' than five digits, or negative values, produce a longer block.
        builder.Append((Depth * 100.0F).ToString("00000")) 'append depth
        builder.Append(ZeroChar, m_BlockLength1 - 5) ' append 7 zeros
        AppendProfile(builder.ToString(), 1)
    End Sub
    ''' <summary>
    ''' The flags fill characters 6-10 in the order Deko, RBT, Aufstieg, Abstieg, Arbeit, and two
    ''' zeros pad the block to 12 characters.
    ''' </summary>
    Public Sub Append1(ByVal Depth As Single, ByVal Deko As Boolean, ByVal RBT As Boolean, ByVal Aufstieg As Boolean, ByVal Abstieg As Boolean, ByVal Arbeit As Boolean)
        Const ZeroChar As Char = "0"c
        Dim builder As New System.Text.StringBuilder()
        builder.Append((Depth * 100.0F).ToString("00000")) 'append depth
        builder.Append(Bool2Bin(Deko)) 'append Deko
        builder.Append(Bool2Bin(RBT)) 'append RBT
        builder.Append(Bool2Bin(Aufstieg)) 'append Aufstieg
        builder.Append(Bool2Bin(Abstieg)) 'append Abstieg
        builder.Append(Bool2Bin(Arbeit)) 'append Arbeit
        builder.Append(ZeroChar, m_BlockLength1 - 10) ' append 2 zeros
        AppendProfile(builder.ToString(), 1)
    End Sub
    Public Sub Append2()
        Const ZeroChar As Char = "0"c
        Dim builder As New System.Text.StringBuilder()
        builder.Append(ZeroChar, m_BlockLength2) ' append 11 zeros 
        AppendProfile(builder.ToString(), 2)
    End Sub
    Public Sub Append2(ByVal Temp As Single)
        Const ZeroChar As Char = "0"c
        Dim builder As New System.Text.StringBuilder()
        ' Example: 21.5 becomes "215". Values of 100 degrees or more give four digits.
        builder.Append((Temp * 10).ToString("000")) ' append temp
        builder.Append(ZeroChar, m_BlockLength2 - 3) ' append 8 zeros
        AppendProfile(builder.ToString(), 2)
    End Sub
    ''' <summary>
    ''' Right keeps the last n characters, so oversized values lose leading digits instead of
    ''' widening the block. Temp 21.46 rounds to 21.5 and gives "215". Pres 200 gives "2000". Tank
    ''' 12 keeps only "2". RBT 7 gives "007".
    ''' </summary>
    Public Sub Append2(ByVal Temp As Single, ByVal Pres As Single, ByVal Tank As Integer, ByVal RBT As Integer)
        Dim CurrentEntry As String
        CurrentEntry = Right("000" & CStr(Math.Round(Temp, 1) * 10), 3) ' append Temp
        CurrentEntry = CurrentEntry & Right("0000" & CStr(Math.Round(Pres, 1) * 10), 4) ' append Pres
        CurrentEntry = CurrentEntry & Right("0" & CStr(Tank), 1) ' append Tank
        CurrentEntry = CurrentEntry & Right("000" & CStr(RBT), 3) ' append RBT
        AppendProfile(CurrentEntry, 2)
    End Sub
    ''' <summary>
    ''' Builds the 14-character block of string 3 with the same left-padding and truncation rules as
    ''' the four-argument Append2. For example, pressures 180 and 95.5 give "1800" and "0955".
    ''' </summary>
    Public Sub Append3(ByVal Pres2 As Single, ByVal Pres3 As Single, ByVal HeartR As Integer, ByVal Comp As Integer)
        Dim CurrentEntry As String
        CurrentEntry = Right("0000" & CStr(Math.Round(Pres2, 1) * 10), 4) ' append p2
        CurrentEntry = CurrentEntry & Right("0000" & CStr(Math.Round(Pres3, 1) * 10), 4) ' append p3
        CurrentEntry = CurrentEntry & Right("000" & CStr(HeartR), 3)
        CurrentEntry = CurrentEntry & Right("000" & CStr(Comp), 3) ' append composite data
        AppendProfile(CurrentEntry, 3)
    End Sub

    Public Function GetDepth(ByVal DiveTime As Integer, ByVal TimeUnit As TimeUnit) As Single

    End Function

    ''' <summary>
    ''' PointNumber is 1-based. Point 3 starts at character (3-1)*12+1 = 25. An empty string returns
    ''' the default 0. A point past the end yields empty text, which fails numeric conversion. Also
    ''' refreshes the stored point count as a side effect.
    ''' </summary>
    Public Function GetDepth(ByVal PointNumber As Long) As Single
        Dim CurrentIndex As Long
        Dim CurrentDepth As Single
        Dim CurrentData As String

        If m_ProfileString1 = "" Then 'early exit if no profile data was aquired
            Exit Function
        End If

        m_ProfilePoints1 = CLng(Len(m_ProfileString1) / m_BlockLength1)
        CurrentIndex = (PointNumber - 1) * m_BlockLength1 + 1
        CurrentData = Mid$(m_ProfileString1, CurrentIndex, m_BlockLength1)
        CurrentDepth = CSng(Math.Round(Mid$(CurrentData, 1, 5) / 100, 2))

        GetDepth = CurrentDepth
    End Function

    ''' <summary>
    ''' Reads characters 1-3 of the chosen string-2 block as tenths of a degree, the same decoding
    ''' CalcValues uses.
    ''' </summary>
    Public Function GetTemperature(ByVal PointNumber As Long) As Single
        Dim CurrentIndex As Long
        Dim CurrentTemp As Single
        Dim CurrentData As String

        If m_ProfileString2 = "" Then 'early exit if no profile data was aquired
            Exit Function
        End If

        m_ProfilePoints2 = CLng(Len(m_ProfileString2) / m_BlockLength2)
        CurrentIndex = (PointNumber - 1) * m_BlockLength2 + 1
        CurrentData = Mid$(m_ProfileString2, CurrentIndex, m_BlockLength2)
        CurrentTemp = CSng(Math.Round(Mid$(CurrentData, 1, 3) / 10, 2))

        GetTemperature = CurrentTemp
    End Function

    ''' <summary>
    ''' Characters 4-7 of the string-2 block hold tenths, so "2000" gives 200.
    ''' </summary>
    Public Function GetPress1(ByVal PointNumber As Long) As Single
        Dim CurrentIndex As Long
        Dim CurrentPres As Single
        Dim CurrentData As String

        If m_ProfileString2 = "" Then 'early exit if no profile data was aquired
            Exit Function
        End If

        m_ProfilePoints2 = CLng(Len(m_ProfileString2) / m_BlockLength2)
        CurrentIndex = (PointNumber - 1) * m_BlockLength2 + 1
        CurrentData = Mid$(m_ProfileString2, CurrentIndex, m_BlockLength2)
        CurrentPres = CSng(Math.Round(Mid$(CurrentData, 4, 4) / 10, 2))

        GetPress1 = CurrentPres
    End Function

    ''' <summary>
    ''' Reads characters 1-4 of a string-3 block as tenths, written there by Append3's Pres2.
    ''' </summary>
    Public Function GetPress2(ByVal PointNumber As Long) As Single
        Dim CurrentIndex As Long
        Dim CurrentPres As Single
        Dim CurrentData As String

        If m_ProfileString3 = "" Then 'early exit if no profile data was aquired
            Exit Function
        End If

        m_ProfilePoints3 = CLng(Len(m_ProfileString3) / m_BlockLength3)
        CurrentIndex = (PointNumber - 1) * m_BlockLength3 + 1
        CurrentData = Mid$(m_ProfileString3, CurrentIndex, m_BlockLength3)
        CurrentPres = CSng(Math.Round(Mid$(CurrentData, 1, 4) / 10, 2))

        GetPress2 = CurrentPres
    End Function
    ''' <summary>
    ''' Reads characters 5-8 of a string-3 block, the Pres3 field written by Append3.
    ''' </summary>
    Public Function GetPress3(ByVal PointNumber As Long) As Single
        Dim CurrentIndex As Long
        Dim CurrentPres As Single
        Dim CurrentData As String

        If m_ProfileString3 = "" Then 'early exit if no profile data was aquired
            Exit Function
        End If

        m_ProfilePoints3 = CLng(Len(m_ProfileString3) / m_BlockLength3)
        CurrentIndex = (PointNumber - 1) * m_BlockLength3 + 1
        CurrentData = Mid$(m_ProfileString3, CurrentIndex, m_BlockLength3)
        CurrentPres = CSng(Math.Round(Mid$(CurrentData, 5, 4) / 10, 2))

        GetPress3 = CurrentPres
    End Function

    ''' <summary>
    ''' Characters 9-11 hold a whole number, so rounding to 0 decimals leaves "007" as 7.
    ''' </summary>
    Public Function GetRBT(ByVal PointNumber As Long) As Single
        Dim CurrentIndex As Long
        Dim CurrentRBT As Single
        Dim CurrentData As String

        If m_ProfileString2 = "" Then 'early exit if no profile data was aquired
            Exit Function
        End If

        m_ProfilePoints2 = CLng(Len(m_ProfileString2) / m_BlockLength2)
        CurrentIndex = (PointNumber - 1) * m_BlockLength2 + 1
        CurrentData = Mid$(m_ProfileString2, CurrentIndex, m_BlockLength2)
        CurrentRBT = CSng(Math.Round(CDbl(Mid$(CurrentData, 9, 3)), 0))

        GetRBT = CurrentRBT
    End Function

    ''' <summary>
    ''' Reads characters 9-11 of a string-3 block, where Append3 stores the heart rate as a padded
    ''' integer.
    ''' </summary>
    Public Function GetHeartrate(ByVal PointNumber As Long) As Single
        Dim CurrentIndex As Long
        Dim CurrentHR As Single
        Dim CurrentData As String

        If m_ProfileString3 = "" Then 'early exit if no profile data was aquired
            Exit Function
        End If

        m_ProfilePoints3 = CLng(Len(m_ProfileString3) / m_BlockLength3)
        CurrentIndex = (PointNumber - 1) * m_BlockLength3 + 1
        CurrentData = Mid$(m_ProfileString3, CurrentIndex, m_BlockLength3)
        CurrentHR = CSng(Math.Round(CDbl(Mid$(CurrentData, 9, 3)), 2))

        GetHeartrate = CurrentHR
    End Function


End Class
