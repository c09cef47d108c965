' Keeps the program's settings under a single per-user registry key and uses them in three places.
' RegistryClass reads and writes those values and swallows any registry error. LanguageRes and
' ImperialConvert create their own RegistryClass to pick the text resource set and the unit flags.
' RegCode checks a name and code that the caller must assign first, and does not read the registry
' itself. modDir is a separate set of path, file-size and OS-name helpers built on System.IO and a
' few ANSI kernel32 calls.
Imports System.IO

Public Class RegistryClass
  ''' <summary>
  ''' Every named property below except RapiEnabled is one value under this key, and the value name
  ''' is the property's own name.
  ''' </summary>
  Dim m_MainKey As String = "HKEY_CURRENT_USER\Software\Divinglog\Divinglog50"

  Private m_RegCode As String
  ''' <summary>
  ''' Each getter reads the registry again and overwrites the backing field, so the field only holds
  ''' the last value read or written. Each setter writes at once. If the value is missing,
  ''' ReadRegistry returns an empty string. If the key itself is missing, Registry.GetValue returns
  ''' Nothing.
  ''' </summary>
  Public Property RegCode As String
    Set(value As String)
      m_RegCode = value
      WriteRegistry("Code", m_RegCode)
    End Set
    Get
      m_RegCode = ReadRegistry("Code")
      Return m_RegCode
    End Get
  End Property

  Private m_RegName As String
  Public Property RegName As String
    Set(value As String)
      m_RegName = value
      WriteRegistry("Name", m_RegName)
    End Set
    Get
      m_RegName = ReadRegistry("Name")
      Return m_RegName
    End Get
  End Property


  Private m_LogFile As String
  Public Property LogFile As String
    Set(value As String)
      m_LogFile = value
      WriteRegistry("LogFile", m_LogFile)
    End Set
    Get
      m_LogFile = ReadRegistry("LogFile")
      Return m_LogFile
    End Get
  End Property


  Private m_Language As String
  Public Property Language As String
    Set(value As String)
      m_Language = value
      WriteRegistry("Language", m_Language)
    End Set
    Get
      m_Language = ReadRegistry("Language")
      Return m_Language
    End Get
  End Property


  ''' <summary>
  ''' Uses a DWORD under HKEY_LOCAL_MACHINE rather than the program's own key, so writing it needs
  ''' access to that hive, and a failed write is silently ignored.
  ''' </summary>
  Public Property RapiEnabled As Integer
    Set(value As Integer)
      Try
        ' The integer goes through UInt32.Parse, so a negative value throws before anything is
        ' written, and the Catch leaves the registry as it was.
        Microsoft.Win32.Registry.SetValue("HKEY_LOCAL_MACHINE\Security\Policies\Policies", "00001001", UInt32.Parse(value.ToString), Microsoft.Win32.RegistryValueKind.DWord)
      Catch ex As Exception

      End Try
    End Set
    Get
      Dim mErg As String = ""
      Dim mRapi As Integer
      Try
        ' If the key is absent, GetValue returns Nothing and ToString throws. That exception, a
        ' denied read and a non-numeric value all end in the Catch, so -1 stands for both "unset"
        ' and "unreadable".
        mErg = Microsoft.Win32.Registry.GetValue("HKEY_LOCAL_MACHINE\Security\Policies\Policies", "00001001", "-1").ToString
        mRapi = Integer.Parse(mErg)
      Catch ex As Exception
        mRapi = -1
      End Try
      Return mRapi
    End Get
  End Property

  Private m_Version As String
  Public Property Version As String
    Set(value As String)
      m_Version = value
      WriteRegistry("Version", m_Version)
    End Set
    Get
      m_Version = ReadRegistry("Version")
      Return m_Version
    End Get
  End Property

  Private m_CFVersion As String
  Public Property CFVersion As String
    Set(value As String)
      m_CFVersion = value
      WriteRegistry("CFVersion", m_CFVersion)
    End Set
    Get
      m_CFVersion = ReadRegistry("CFVersion")
      Return m_CFVersion
    End Get
  End Property

  Private m_UnitFeet As String
  Public Property UnitFeet As String
    Set(value As String)
      m_UnitFeet = value
      WriteRegistry("UnitFeet", m_UnitFeet)
    End Set
    Get
      m_UnitFeet = ReadRegistry("UnitFeet")
      Return m_UnitFeet
    End Get
  End Property

  Private m_UnitPsi As String
  Public Property UnitPsi As String
    Set(value As String)
      m_UnitPsi = value
      WriteRegistry("UnitPsi", m_UnitPsi)
    End Set
    Get
      m_UnitPsi = ReadRegistry("UnitPsi")
      Return m_UnitPsi
    End Get
  End Property

  Private m_UnitLbs As String
  Public Property UnitLbs As String
    Set(value As String)
      m_UnitLbs = value
      WriteRegistry("UnitLbs", m_UnitLbs)
    End Set
    Get
      m_UnitLbs = ReadRegistry("UnitLbs")
      Return m_UnitLbs
    End Get
  End Property

  Private m_UnitFahrenh As String
  Public Property UnitFahrenh As String
    Set(value As String)
      m_UnitFahrenh = value
      WriteRegistry("UnitFahrenh", m_UnitFahrenh)
    End Set
    Get
      m_UnitFahrenh = ReadRegistry("UnitFahrenh")
      Return m_UnitFahrenh
    End Get
  End Property

  Private m_UnitCuft As String
  Public Property UnitCuft As String
    Set(value As String)
      m_UnitCuft = value
      WriteRegistry("UnitCuft", m_UnitCuft)
    End Set
    Get
      m_UnitCuft = ReadRegistry("UnitCuft")
      Return m_UnitCuft
    End Get
  End Property

  Private m_ShowNav As String
  Public Property ShowNav As String
    Set(value As String)
      m_ShowNav = value
      WriteRegistry("ShowNav", m_ShowNav)
    End Set
    Get
      m_ShowNav = ReadRegistry("ShowNav")
      Return m_ShowNav
    End Get
  End Property

  Private m_ShowNavSIP As String
  Public Property ShowNavSIP As String
    Set(value As String)
      m_ShowNavSIP = value
      WriteRegistry("ShowNavSIP", m_ShowNavSIP)
    End Set
    Get
      m_ShowNavSIP = ReadRegistry("ShowNavSIP")
      Return m_ShowNavSIP
    End Get
  End Property

  ''' <summary>
  ''' Returns the raw registry object, which the String properties convert implicitly, and gives an
  ''' empty string when the read throws.
  ''' </summary>
  Private Function ReadRegistry(ByVal KeyName As String) As Object
    Dim mErg As Object
    Try
      mErg = Microsoft.Win32.Registry.GetValue(m_MainKey, KeyName, "")
    Catch ex As Exception
      mErg = ""
    End Try

    Return mErg
  End Function

  ''' <summary>
  ''' Registry.SetValue without a kind infers it from the object, so the String properties store
  ''' string values. Any exception is dropped and the caller cannot tell that the write failed.
  ''' </summary>
  Private Sub WriteRegistry(ByVal KeyName As String, ByVal KeyValue As Object)
    Try
      Microsoft.Win32.Registry.SetValue(m_MainKey, KeyName, KeyValue)
    Catch ex As Exception

    End Try
  End Sub


  Public Sub New()
    CreateDivinglogKey()
  End Sub

  Private Sub CreateDivinglogKey()
    Try
    Catch ex As Exception

    End Try
  End Sub

End Class
''' <summary>
''' Holds a name and code pair, and CheckCode decides from them whether the program runs as Demo or
''' Full. The values only come from the caller, never from the registry.
''' </summary>
Public Class RegCode


  Private m_RegName As String
  Public Property RegName As String
    Set(value As String)
      m_RegName = value
    End Set
    Get
      Return m_RegName
    End Get
  End Property


  Private m_RegCode As String
  ''' <summary>
  ''' The code that CheckCode compares against is stored and read through this property.
  ''' </summary>
  Public Property b As String
    Set(value As String)
      m_RegCode = value
    End Set
    Get
      Return m_RegCode
    End Get
  End Property


  Private m_Status As SoftState
  ''' <summary>
  ''' Holds the result of the last CheckCode call. Before any call it holds the enum default 0,
  ''' which is neither Demo nor Full.
  ''' </summary>
  Public ReadOnly Property Status As SoftState
    Get
      Return m_Status
    End Get
  End Property

  Public Enum SoftState As Integer
    Demo = 1
    Full = 2
  End Enum

  Public Function CheckCode() As SoftState
    Dim i As Long
    Dim mCount As Long
    Dim mName As String = m_RegName
    Dim mCode As String = m_RegCode

    Dim mRegName() As String
    Dim mlRegName As Double
    Dim mLen, mLen1 As Long
    Dim mCodeErg As String
    Dim mVorne, mHinten As String

    ' Empty inputs get fixed placeholders, so a blank code becomes "Nocode" and can never match a
    ' generated code.
    If mName = "" Then mName = "Unregistered"
    If mCode = "" Then mCode = "Nocode"

    mLen = Len(mName)
    ' The array runs from index 0 to mLen, and only indices 1 to mLen are used, one slot per
    ' character.
    ReDim mRegName(mLen)

    'Jedes Zeichen in seinen Zeichencode umwandeln und
    'um 3 erhöhen (Muss vorher auch getan werden)
    For i = 1 To mLen
      ' Each pass takes the first remaining character and then cuts the string to its last mLen -
      ' i characters. With "Ab", pass 1 stores Asc("A")+3 = 68 and leaves "b", and pass 2 stores
      ' 101 and leaves "".
      mRegName(i) = Mid(mName, 1, 1)
      mRegName(i) = Asc(mRegName(i)) + 3
      mName = Right(mName, mLen - i)
    Next

    ' 1. mlRegName  Chr(i) = Char an Position i.
    ' Der Chr-Wert wird in der Schleife mit sich selber
    ' multipliziert, und als reelle Zahl hochgerechnet.
    ' Als Zahlenwert schreibe ich die Multiplikation in den
    ' Chr-Code, da würde ich nicht ran gehen, da regt sich der Bauch.
    '
    'Die Formel als solche kannst du gerne hinzufügen. Ich denke
    'der Vergleich der Strings kann problemlos geschehen, hochgerechnete
    'Zahlen mit Nachkommastellen als Zahl vergleichen könnte bald unmöglich sein, bei grössren
    'Nachkommazahlen.

    '2. Die Berechnung der Prüfziffer
    '
    If mLen <= 18 Then
      ' mCount is the name length capped at 18. It is used both as a multiplier and as an exponent
      ' in the weighting below.
      mCount = mLen
    Else
      mCount = 18
    End If
    mlRegName = 0
    For i = 1 To mLen
      If i <= 18 Then
        ' Only the first 18 characters are weighted, as (shifted code + position)^5 * mCount +
        ' 5^mCount + 2. Characters after 18 add just their shifted code. The array is of String,
        ' so each step goes through implicit number conversions.
        mRegName(i) = mRegName(i) + i
        mRegName(i) = mRegName(i) ^ 5
        mRegName(i) = mRegName(i) * mCount + (5 ^ mCount + 2)
        mlRegName = mlRegName + mRegName(i)
      Else
        mlRegName = mlRegName + mRegName(i)
      End If
    Next

    ' The sum is turned into text and split. The first three characters form one group, and the
    ' last six characters of the rest form the other. A sum printed as "1234567890" gives the
    ' groups "123" and "567890".
    mLen1 = Len(mlRegName.ToString)
    mVorne = Mid(mlRegName.ToString, 1, 3)
    mHinten = Right(mlRegName.ToString, mLen1 - 3)

    '4. gesamte Prüfsumme
    'Die Gesamte Prüfsumme
    mCodeErg = "DL4.0-PPC-" & mVorne & "-" & Right(mHinten, 6)
    ' Two prefixes are accepted for the same digits, "DL4.0-PPC-" and then "DL3.0-PPC-". Any other
    ' code, including one with the right digits and another prefix, gives Demo. With the groups
    ' above, "DL4.0-PPC-123-567890" would be accepted.
    If (mCodeErg = mCode) Then
      m_Status = SoftState.Full
      Return m_Status
    Else
      mCodeErg = "DL3.0-PPC-" & mVorne & "-" & Right(mHinten, 6)
      If (mCodeErg = mCode) Then
        m_Status = SoftState.Full
        Return m_Status
      Else
        m_Status = SoftState.Demo
        Return m_Status
      End If
    End If

  End Function

  Public Sub New()

  End Sub
End Class
''' <summary>
''' Provides the program's UI strings from an embedded resource set chosen by the stored language
''' name.
''' </summary>
Public Class LanguageRes
  Private m_Lang As String = ""

  Public ReadOnly Property ProgTitle As String
    Get
      Return "Diving Log 4.0"
    End Get
  End Property

  Public ReadOnly Property ProgLanguage As String
    Get
      Return LoadText(0)
    End Get
  End Property

  Public ReadOnly Property ProgLangDate As String
    Get
      Return LoadText(1)
    End Get
  End Property

  Public ReadOnly Property FehlerNrStr As String
    Get
      ' Like ProgLanguage and ProgLangDate, this only looks up a fixed resource number through
      ' LoadText with the current language.
      Return LoadText(1009)
    End Get
  End Property


  Private Reg As RegistryClass

  ''Default-Konstruktor
  Public Sub New()
    Reg = New RegistryClass
    ' If the value is missing, Reg.Language yields Nothing, and VB's string comparison treats
    ' Nothing as equal to "", so the English fallback covers both an unset and an empty setting.
    m_Lang = Reg.Language
    If m_Lang = "" Then m_Lang = "English"
  End Sub

  Public Enum Lang As Integer
    English = 1
    German = 2
  End Enum

  Public Property Language As Lang
    Set(value As Lang)
      ' Only the two enum members change m_Lang. Any other value leaves it as it was, but the
      ' registry write below still runs.
      If value = Lang.English Then
        m_Lang = "English"
      ElseIf value = Lang.German Then
        m_Lang = "German"
      End If
      ' Writes through RegistryClass right away, so the choice persists for the next LanguageRes
      ' instance.
      Reg.Language = m_Lang
    End Set
    Get
      If m_Lang = "English" Then
        Return Lang.English
      ElseIf m_Lang = "German" Then
        Return Lang.German
      End If
    End Get
  End Property

  Public Function LoadText(ByVal ResID As Long) As String
    Dim mRet As String
    Try
      Dim mAssembly As System.Reflection.Assembly = Me.GetType.Assembly
      ' The resource base name is "Divelog." followed by the language name, for example
      ' "Divelog.German". The key is "str" followed by the id, so id 1009 looks up "str1009".
      Dim rm As New System.Resources.ResourceManager("Divelog." & m_Lang, mAssembly)

      ' A missing key makes GetString return Nothing. A missing resource set throws instead, and
      ' that ends in the marker text below.
      mRet = rm.GetString("str" & ResID.ToString)

    Catch ex As Exception
      mRet = "### error loading text " & ResID.ToString & " ###"
    End Try
    Return mRet
  End Function

End Class
''' <summary>
''' Converts values between metric and imperial units and keeps the user's unit choices as flags.
''' </summary>
Public Class ImperialConvert
  Public Enum impConvert As Integer
    MeterToFeet = 0
    FeetToMeter = 1
    BarToPsi = 2
    PsiToBar = 3
    KgToLbs = 4
    LbsToKg = 5
    CelsiusToFahrenh = 6
    FahrenhToCelsius = 7
    LiterToCuft = 8
    CuftToLiter = 9
  End Enum

  'Die Einstellungen der Registry einlesen!

  Private m_UnitFeet As Boolean
  Public Property UnitFeet As Boolean
    Get
      ' These flags are all False until RefreshSettings copies them from the registry, because the
      ' constructor does not load them.
      Return m_UnitFeet
    End Get
    Set(value As Boolean)
      m_UnitFeet = value
    End Set
  End Property

  Private m_UnitPsi As Boolean
  Public Property UnitPsi As Boolean
    Get
      Return m_UnitPsi
    End Get
    Set(value As Boolean)
      m_UnitPsi = value
    End Set
  End Property

  Private m_UnitLbs As Boolean
  Public Property UnitLbs As Boolean
    Get
      Return m_UnitLbs
    End Get
    Set(value As Boolean)
      m_UnitLbs = value
    End Set
  End Property

  Private m_UnitFahrenh As Boolean
  Public Property UnitFahrenh As Boolean
    Get
      Return m_UnitFahrenh
    End Get
    Set(value As Boolean)
      m_UnitFahrenh = value
    End Set
  End Property

  Private m_UnitCuft As Boolean
  Public Property UnitCuft As Boolean
    Get
      Return m_UnitCuft
    End Get
    Set(value As Boolean)
      m_UnitCuft = value
    End Set
  End Property

  ''' <summary>
  ''' impStellen is the number of decimals passed to Math.Round. GetNothing and GetNull decide
  ''' whether empty input is returned as Nothing or DBNull instead of "". PresW is a pressure used
  ''' only by the volume conversions.
  ''' </summary>
  Public Function impConv(ByVal impWert As Object, ByVal impType As impConvert, ByVal impStellen As Integer, Optional ByVal GetNothing As Boolean = False, Optional ByVal GetNull As Boolean = False, Optional ByVal PresW As Single = 0) As Object
    'Imperiale in Metrische Einheiten umwandeln

    Dim mImpWert As Double


    Try

      ' Empty inputs are answered before any conversion. Nothing gives Nothing or "", DBNull gives
      ' DBNull or "", and an empty string always gives "".
      If IsNothing(impWert) = True Then
        If GetNothing = True Then Return Nothing
        Return ""
      End If

      If IsDBNull(impWert) = True Then
        If GetNull = True Then Return System.DBNull.Value
        Return ""
      ElseIf impWert.ToString = "" Then
        Return ""
      Else
        ' Non-numeric text is not rejected. mImpWert stays 0, so "abc" converted with
        ' CelsiusToFahrenh returns 32.
        If IsNumeric(impWert) = True Then
          mImpWert = Double.Parse(impWert)
        End If

      End If

      ' Each case multiplies and then rounds. For example, 10 with MeterToFeet and impStellen 1
      ' gives 32.808399, rounded to 32.8.
      Select Case impType
        Case impConvert.MeterToFeet
          'Feet
          Return Math.Round((mImpWert) * 3.2808399, impStellen)

        Case impConvert.FeetToMeter
          'Meter
          Return Math.Round((mImpWert) * 0.3048, impStellen)

        Case impConvert.BarToPsi
          'Psi
          Return Math.Round((mImpWert) * 14.503774, impStellen)

        Case impConvert.PsiToBar
          'Bar
          Return Math.Round((mImpWert) * 0.068947573, impStellen)

        Case impConvert.KgToLbs
          'Lbs
          Return Math.Round((mImpWert) * 2.2046226, impStellen)

        Case impConvert.LbsToKg
          'Kg
          Return Math.Round((mImpWert) * 0.45359237, impStellen)

        Case impConvert.CelsiusToFahrenh
          'Fahrenh
          '(celsius(c) to fahrenheit(f) conversion) case
          Return Math.Round((mImpWert) * 1.8 + 32, impStellen)

        Case impConvert.FahrenhToCelsius
          'Celsius
          '(fahrenheit(f) to celsius(c) conversion) case
          Return Math.Round((mImpWert - 32) * (5 / 9), impStellen)

        Case impConvert.LiterToCuft
          'Cuft
          If PresW = 0 Then
            Return Math.Round((mImpWert) * 7, impStellen)
          Else
            Return Math.Round((impWert * 0.035335689046 * PresW), impStellen)
          End If

        Case impConvert.CuftToLiter
          If PresW = 0 Then
            Return Math.Round((mImpWert) / 7, impStellen)
          Else
            ' Reverses the pressure form: 80 at PresW 200 gives 80 * 28.3 / 200 = 11.32.
            Return Math.Round((impWert * 28.3) / (PresW), impStellen)
          End If

        Case Else
          ' Values outside the enum are returned as passed, without rounding.
          Return impWert

      End Select


    Catch ex As Exception
      ' Any exception in parsing or arithmetic is turned into the same empty result as missing
      ' input.
      If GetNothing = True Then Return Nothing
      Return ""
    End Try

  End Function

  ''' <summary>
  ''' Reads fresh values through a new RegistryClass. Only the exact string "1" sets a flag, so a
  ''' missing, empty or other value gives False.
  ''' </summary>
  Public Sub RefreshSettings()

    Dim Reg As RegistryClass
    Reg = New RegistryClass

    If Reg.UnitCuft = "1" Then
      m_UnitCuft = True
    Else
      m_UnitCuft = False
    End If

    If Reg.UnitFahrenh = "1" Then
      m_UnitFahrenh = True
    Else
      m_UnitFahrenh = False
    End If

    If Reg.UnitFeet = "1" Then
      m_UnitFeet = True
    Else
      m_UnitFeet = False
    End If

    If Reg.UnitLbs = "1" Then
      m_UnitLbs = True
    Else
      m_UnitLbs = False
    End If

    If Reg.UnitPsi = "1" Then
      m_UnitPsi = True
    Else
      m_UnitPsi = False
    End If

  End Sub


  Public Sub New()

  End Sub

End Class
''' <summary>
''' Wraps System.IO and a few ANSI kernel32 calls into path, file-size and OS-name helpers. The API
''' wrappers pass space-filled buffers and trim them at the first NUL with StripTerminator.
''' </summary>
Module modDir

#Region "MS API Declarations"
  Private Declare Function GetSystemDirectory Lib "kernel32" _
                      Alias "GetSystemDirectoryA" (ByVal lpBuffer As String, _
                      ByVal nSize As Integer) As Integer

  Private Declare Function GetLongPathName Lib "kernel32" _
                      Alias "GetLongPathNameA" (ByVal lpszShortPath As String, _
                      ByVal lpszLongPath As String, ByVal cchBuffer As Integer) As Integer

  Private Declare Function GetWindowsDirectory Lib "kernel32" _
                       Alias "GetWindowsDirectoryA" (ByVal lpBuffer As String, _
                       ByVal nSize As Integer) As Integer

  Private Declare Function GetShortPathName Lib "kernel32" _
                      Alias "GetShortPathNameA" (ByVal lpszLongPath As String, _
                      ByVal lpszShortPath As String, ByVal cchBuffer As Integer) As Integer

  Private Declare Function GetTempFileName Lib "kernel32" _
                      Alias "GetTempFileNameA" (ByVal lpszPath As String, _
                      ByVal lpPrefixString As String, ByVal wUnique As Integer, _
                      ByVal lpTempFilename As String) As Integer
#End Region


  Public Function GetSpecialFolder(ByVal mFolder As System.Environment.SpecialFolder) As String
    'Echten Pfad zu einem Sonderordner zurückgeben

    Return System.Environment.GetFolderPath(mFolder)


  End Function

  Public Function GetWindowsFolder(Optional ByVal LongPath As Boolean = False) As String
    'Den Windows folder zurückgeben
    Dim mStausBuffer As String

    ' Reserve genügend Speicherplatz als Puffer (MAX_PATH ist 260)
    mStausBuffer = New String(" "c, 200)
    ' Pfad checken
    GetWindowsDirectory(mStausBuffer, 200)
    ' The API writes the path followed by a NUL into the space-filled buffer. StripTerminator cuts
    ' at that NUL, and RemoveBackSlash drops a trailing backslash.
    If LongPath Then
      Return RemoveBackSlash(GetLongPath(StripTerminator(mStausBuffer)))
    Else
      Return RemoveBackSlash(StripTerminator(mStausBuffer))
    End If

  End Function

  Public Function GetSystemFolder(Optional ByVal LongPath As Boolean = False) As String
    'Den System-Folder zurückgeben
    Dim mStausBuffer As String

    ' Reserve genügend Speicherplatz als Puffer (MAX_PATH ist 260)
    mStausBuffer = New String(" "c, 200)
    ' Pfad checken
    GetSystemDirectory(mStausBuffer, 200)

    If LongPath Then
      Return RemoveBackSlash(GetLongPath(StripTerminator(mStausBuffer)))
    Else
      Return RemoveBackSlash(StripTerminator(mStausBuffer))
    End If

  End Function

  ''' <summary>
  ''' Path.GetTempPath ends in a backslash, so the result keeps it unless remBackSlash is set.
  ''' </summary>
  Public Function GetTempFolder(Optional ByVal LongPath As Boolean = False, Optional ByVal remBackSlash As Boolean = False) As String
    Dim mPath As String
    If LongPath Then
      mPath = GetLongPath(System.IO.Path.GetTempPath)
    Else
      mPath = System.IO.Path.GetTempPath
    End If
    If remBackSlash Then
      Return RemoveBackSlash(mPath)
    Else
      Return mPath
    End If
  End Function

  Public Function FileExists(ByVal mPath As String) As Boolean
    'Prüft ob ein File vorhanden ist
    Return System.IO.File.Exists(mPath)
  End Function

  Public Function FolderExists(ByVal mPath As String) As Boolean
    'Prüft ob ein Folder vorhanden ist
    Return System.IO.Directory.Exists(mPath)
  End Function

  Public Function FileOnly(ByVal mPath As String, Optional ByVal WithoutExtension As Boolean = False) As String
    'Filename ohne Path zurückgeben
    Dim mNamen As String
    mNamen = mPath
    If WithoutExtension Then
      mNamen = System.IO.Path.GetFileNameWithoutExtension(mPath)
    Else
      mNamen = System.IO.Path.GetFileName(mPath)
    End If
    Return mNamen
  End Function

  Public Function PathOnly(ByVal mPath As String) As String
    'Path ohne Filename zurückgeben
    Return System.IO.Path.GetDirectoryName(mPath)

  End Function

  ''' <summary>
  ''' Takes the directory part and then its last segment, so "C:\Data\Logs\file.dlg" gives "Logs".
  ''' </summary>
  Public Function FolderNameOnly(ByVal mPath As String) As String
    'Den Namen des Ordners zurückgeben (ganz rechts)
    Return modDir.FileOnly(System.IO.Path.GetDirectoryName(mPath))
  End Function

  Public Function ExtOnly(ByVal mPath As String, Optional ByVal WithoutDot As Boolean = False) As String
    'Nur die File-Endung zurückgeben
    Dim mEnd As String = ""
    mEnd = System.IO.Path.GetExtension(mPath)
    ' GetExtension returns the dot with the extension, so "log.dlg" gives ".dlg", or "dlg" when
    ' WithoutDot is set.
    If WithoutDot Then
      'Den Punkt entfernen
      mEnd = mEnd.TrimStart("."c)
    End If

    Return mEnd
  End Function

  Public Function ChangeExt(ByVal mPath As String, Optional NewExt As String = "") As String
    'File-Endung ändern
    Return System.IO.Path.ChangeExtension(mPath, NewExt)
  End Function

  Public Function GetTempFile(Optional ByVal mPrefix As String = "bb", Optional ByVal AlternateTempPath As String = "") As String
    'Einen temporären Pfad und File-Namen erzeugen
    Dim mStausBuffer As String


    ' Reserve genügend Speicherplatz als Puffer (MAX_PATH ist 260)
    mStausBuffer = New String(" "c, 255)

    ' With wUnique 0, GetTempFileName also creates the empty file, so the returned name already
    ' exists on disk.
    If AlternateTempPath = "" Then AlternateTempPath = GetTempFolder()

    ' Temporären Name mittels der API erzeugen
    GetTempFileName(AlternateTempPath, mPrefix, 0, mStausBuffer)

    'Abschliessende Leerzeichen entfernen
    Return StripTerminator(mStausBuffer)

  End Function

  Public Function StripTerminator(ByVal mString As String) As String
    ' Suche nach dem Nullzeichen
    Dim endPos As Integer = mString.IndexOf(ChrW(0))
    ' Wurde ein Nullzeichen gefunden, wird der restliche
    ' Teil des Strings entfernt
    If endPos > -1 Then
      ' Keeps only the text before the first NUL, so "C:\WINDOWS" followed by NUL and padding
      ' gives "C:\WINDOWS". A string without a NUL comes back unchanged, padding included.
      Return mString.Remove(endPos, mString.Length - endPos)
    End If
    ' Falls kein Nullzeichen gefunden, originalen String zurückgeben
    Return mString
  End Function

  Public Function GetLongPath(ByVal sShortFilename As String) As String
    'Den LongPath zum ShortPath retournieren
    Dim mStautsBuffer As String
    Dim mLen As Integer


    ' Reserve ausreichend viel Speicherplatz für den Puffer
    mStautsBuffer = New String(" "c, 1024)

    ' Pfad ermittel
    mLen = GetLongPathName(sShortFilename, mStautsBuffer, mStautsBuffer.Length)

    ' Pfandanzeige (unnötige Leerzeichen entfernen)
    Return StripTerminator(mStautsBuffer)

  End Function

  Public Function GetShortPath(ByVal LongPath As String) As String
    'Den ShotPath zum LongPath retournieren
    Dim ShortPath As String
    Dim lenPath As Integer
    lenPath = LongPath.Length + 1

    ' The buffer is as long as the input plus one NUL. The API fills it, and the text is then cut
    ' at the terminator.
    ShortPath = New String(vbNullChar, LongPath.Length + 1)

    GetShortPathName(LongPath, ShortPath, LongPath.Length + 1)
    Return StripTerminator(ShortPath)

  End Function


  Public Function RemoveBackSlash(ByVal mPath As String) As String
    'Abschliessende Backslash-Zeichen entfernen
    If mPath.EndsWith("\") = True Then
      ' Removes only one trailing backslash, so "C:\Temp\\" becomes "C:\Temp\".
      Return mPath.Remove(mPath.Length - 1, 1)
    Else
      Return mPath
    End If
  End Function

  Public Function AddBackSlash(ByVal mPath As String) As String
    'Backslash anhängen, wenn nicht vorhanden
    If mPath.EndsWith("\") = True Then
      Return mPath
    Else
      Return mPath & "\"
    End If
  End Function

  Public Function AppPath(Optional ByVal WithFilename As Boolean = False) As String
    'Path der Applikation zurückgeben 
    'Oder Path und Filename der Applikation
    If WithFilename = False Then

      ' Without a file name, returns the folder with no trailing backslash. AppPath2 returns the
      ' same folder with one added.
      Return My.Application.Info.DirectoryPath
    Else
      Return System.Reflection.Assembly.GetExecutingAssembly.Location
    End If
  End Function

  Public Function AppPath2() As String
    Dim mDir As String
    mDir = My.Application.Info.DirectoryPath
    Return AddBackSlash(mDir)
  End Function

  ''' <summary>
  ''' Decides from Platform and the version numbers. NT 6.0 is reported as Vista, and later NT 6
  ''' minors and higher majors give "Unknown".
  ''' </summary>
  Public Function GetWindowsVersion() As String
    'Name des Betriebssystems zurückgeben
    'oder Versions-Info
    Dim MyOS As System.OperatingSystem = Environment.OSVersion
    With MyOS
      ' The platform first separates the Windows 95 line from the NT line, and the version numbers
      ' then name the release inside that line.
      Select Case .Platform
        Case PlatformID.Win32Windows
          'Windows OS
          Select Case .Version.Minor
            ' Within the Windows 95 line, minor versions 0, 10 and 90 are told apart, and only
            ' build 2222 of minor 10 counts as the second edition.
            Case 0
              Return "Windows 95"
            Case 10
              ' The second edition is build 2222.
              If .Version.Build = 2222 Then
                Return "Windows 98 Second Edition"
              Else
                Return "Windows 98"
              End If
            Case 90
              Return "Windows Me"
            Case Else
              Return "Unknown"
          End Select

        Case PlatformID.Win32NT
          'Windows NT,2000, XP
          Select Case .Version.Major
            Case 3
              Return "Windows NT 3.51"
            Case 4
              Return "Windows NT 4.0"
            Case 5
              Select Case .Version.Minor
                Case 0
                  Return "Windows 2000"
                Case 1
                  Return "Windows XP"
                Case 2
                  Return "Windows Server 2003"
                Case Else
                  Return "Unknown"
              End Select
            Case 6
              ' Later systems can report 6.2 to a program without a manifest, so only 6.0 is named.
              If .Version.Minor = 0 Then Return "Windows Vista" Else Return "Unknown"
            Case Else
              Return "Unknown"

          End Select
        Case Else
          Return "Unknown"
      End Select
    End With
  End Function

  Function GetFileSize(ByVal path As String) As String
    Try
      Dim finfo As System.IO.FileInfo = New System.IO.FileInfo(path)
      Dim s As Single
      ' A missing file is treated as size 0 and reported as "0 Bytes" instead of raising an error.
      If finfo.Exists = False Then
        s = 0
      Else
        s = finfo.Length
      End If
      ' The ranges are in bytes on a Single. 1536 gives 1536/1024 = "1.50 KB", and 1048576 gives
      ' "1.00 MB". The decimal separator follows the current culture.
      Select Case s
        Case 0 To 1023
          Return s & " " & "Bytes"
        Case 1024 To 1048575
          Return Format(s / 1024, "###0.00") & " " & "KB"
        Case 1048576 To 1073741823
          Return Format(s / 1048576.0, "###0.00") & " " & "MB"
        Case Is > 1073741823
          Return Format(s / 1073741824.0, "###0.00") & " " & "GB"
        Case Else
          Return "0 bytes"
      End Select
    Catch ex As Exception
      Return "0 bytes"
    End Try
  End Function
End Module
