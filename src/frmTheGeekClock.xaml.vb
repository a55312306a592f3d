' Displays the current date and time as a 64-bit pattern on an 8 × 8 grid of rectangles, and keeps
' a window icon, a saveable PNG buffer and a notification-area icon in step with it.
' ContentRendered measures the window chrome, builds the defaults and the 64 cells, loads the INI
' file, builds the tray menu and starts a DispatcherTimer. On each tick BitsValues returns the
' group at each of the ten positions, and UpdateBits packs that group into TByte, the cells and
' both icon buffers. Options, WindowOptions, TByte, IconData and LegacyIconData are shared by all
' of these methods, and LoadINI and SaveINI must list the keys in the same order.
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Input
Imports System.Windows.Media
Imports System.Windows.Media.Imaging
Imports System.Windows.Threading

Partial Public Class MainWindow

    ''' <summary>
    ''' Built from the first three parts of the assembly version; the fourth part is dropped.
    ''' ContentRendered puts it in place of "#.#.#" in the title, and that title then heads the INI
    ''' file, the tray text and the copy report.
    ''' </summary>
    Public AppVersion As String = Format(My.Application.Info.Version.Major, "") & "." & Format(My.Application.Info.Version.Minor, "") & "." & Format(My.Application.Info.Version.Build, "")
    ''' <summary>
    ''' Holds ten digits, one per group in the order Year, Month, Day, Hour, Minute, Second,
    ''' Fraction, Week, DayOfWeek, DayOfYear. Each digit is that group's position. SetDefaultOptions
    ''' sets it to "0126789543", which is the same layout CheckPositions builds from Options.
    ''' </summary>
    Public DefaultOrder As String   'Stores the default order of the bits for future reset to defaults
    ''' <summary>
    ''' LoadINI sizes it to 256 × CxFull² bytes, four bytes per pixel in B, G, R, A order. That is a
    ''' square image 8 × CxFull pixels wide, where CxFull = IconFillThickness + 2 ×
    ''' IconStrokeThickness. With the defaults 6 and 1, that is 64 × 64 pixels and 16384 bytes.
    ''' </summary>
    Public IconData() As Byte       'Contains the pixels. Pixels are ordered: byte, right to left, up to bottoom
    ''' <summary>
    ''' The size and location handlers set it, startup clears it once layout is done, and closing
    ''' reads it to decide whether SaveINI runs. MainWindow_MouseMove restores it after its own
    ''' relayout, so hovering alone does not set it.
    ''' </summary>
    Public WindowOptionsChanged As Boolean = False  'True if the WindowOptions variable has changed and must be configured at the next INI write
    ''' <summary>
    ''' Every tick ends by setting it to the offset after the last active group, padding included;
    ''' with the defaults it is 64. It can exceed 64 when the groups do not fit, because cells past
    ''' 63 are skipped but still counted.
    ''' </summary>
    Public TotalUsedBits As Integer = -1    'Stores the total number of used bits

    ''' <summary>
    ''' Cell i sits in grid column i And 7 and row i \ 8. UpdateBits gives it bit 7 - (i And 7) of
    ''' TByte(i \ 8). The grid therefore reads left to right and top to bottom, from the most
    ''' significant bit of N down to the least.
    ''' </summary>
    Private Bit(63) As System.Windows.Shapes.Rectangle 'The 64 rectangles that compose the grid of the GUI (8 rows of 8 rectangles each)
    ''' <summary>
    ''' Rebuilt from empty on every tick with one character per cell, 64 in all. cmdCopy_Click cuts
    ''' it into eight rows of eight.
    ''' </summary>
    Private BitMapLegend As String  'The string that stores how the bits are ordered with its associated tags Y: Year, M: Month, D: Day, p: AM/PM, W: Week, w: DayOfWeek, y: DayOfYear, h: Hour, m: Minute, s: Seconds, f: Fraction, U: Unused bit by the user or because of its dimension. Used for reporting purposes
    ''' <summary>
    ''' ContentRendered measures it once as half the difference between the window and grid widths.
    ''' TitleH is what remains of the height after the grid and one border. Both feed the default
    ''' size, the minimum size, the INI position limits and the docking of the options window.
    ''' </summary>
    Private BorderW As Double       'The horizontal width in pixels of the titlebar's border
    ''' <summary>
    ''' Only ever grows, taking the largest button-stack width seen whenever the displayed value
    ''' changes. SizeChanged hides cmdCopy when the window is narrower than this plus the borders
    ''' and 16.
    ''' </summary>
    Private ButtonsWidth As Double  'Stores the maximum value that the width of the grid of buttons acquire when being updated (this way, the value is "read only one time")
    Private HomePath As String      'The program's home path
    ''' <summary>
    ''' Always ends in ".png" once ContentRendered has set it, so the last four characters can be
    ''' cut off to insert a timestamp before the extension.
    ''' </summary>
    Private IconPath As String      'The user INI's icon path
    ''' <summary>
    ''' Rebuilt each tick as TByte(0) × 256^7 + … + TByte(7), so TByte(0) is the most significant
    ''' byte.
    ''' </summary>
    Private N As ULong              'The value of the bit pattern as a 64 bit unsigned integer
    ''' <summary>
    ''' Captured at the start of each tick and converted to UTC when Options.UTC is set. The copy
    ''' report and the saved icon name read this value, so they match the pattern last drawn.
    ''' </summary>
    Private T As Date               'The date ad time, in a variable
    ''' <summary>
    ''' Cleared at the start of each tick. UpdateBits then adds one power of two per lit cell, so
    ''' each byte holds exactly one grid row.
    ''' </summary>
    Private TByte(7) As Byte        'The value of the bit pattern as an 8 bytes array
    Private TitleH As Double        'The vertical height in pixels of the titlebar's border

    ''' <summary>
    ''' Maps a position n (0 to 9) to the group whose Options position equals it, and returns that
    ''' group's state through the ByRef arguments. The first matching Case wins, so the ten
    ''' positions must be distinct, as CheckPositions enforces on load. A position held by no group
    ''' reaches Case Else. FFBit is the cell where this group would start and is used only for the
    ''' snap padding. For a group whose snap option is not -1, the padding is recomputed and written
    ''' back into that option, even when the group is inactive.
    ''' </summary>
    Private Sub BitsValues(n As Integer, ByRef Active As Boolean, ByRef UnusedBits As Integer, ByRef UsedBits As Integer, ByRef Value As Integer, ByRef FillColour As Color, ByRef StrokeColour As Color, ByRef LegendChar As Char, FFBit As Integer, T As DateTime)
        'Returns the current values of the selected bits group, used for updating the GUI and the INI file

        Select Case n

            'Year
            Case Options.YearPosition
                ' Year holds a bit count, 0 to 16 after loading. Zero switches the group off, and
                ' any other value is its width.
                Active = Options.Year > 0
                UsedBits = Options.Year
                If Options.YearSnap = -1 Then
                    UnusedBits = 0
                Else
                    ' The padding places the group so it ends on a byte boundary. With FFBit 16
                    ' and 4 used bits, (16 + 4) Mod 8 = 4 and (8 - 4) Mod 8 = 4, so four unused
                    ' cells come first and the group fills cells 20 to 23. When the end already
                    ' falls on a boundary, the outer Mod turns 8 into 0.
                    UnusedBits = (8 - ((FFBit + UsedBits) Mod 8)) Mod 8
                    ' Any snap value other than -1 is overwritten here with the padding actually
                    ' used. Only -1 versus not -1 therefore changes the layout, and SaveINI later
                    ' stores the computed padding.
                    Options.YearSnap = UnusedBits
                End If
                ' A 7-bit year keeps only the last two digits, 0 to 99. Any other width gets the
                ' full year, and UpdateBits draws only its lowest UsedBits bits.
                If UsedBits = 7 Then Value = T.Year Mod 100 Else Value = T.Year
                FillColour = Options.YearFill
                StrokeColour = Options.YearStroke
                LegendChar = "Y"c

            'Month
            Case Options.MonthPosition
                Active = Options.Month
                ' The fixed widths below are the fewest bits for each range: 4 for months 1 to 12,
                ' 5 for days 1 to 31 and hours 0 to 23, and 6 for minutes, seconds and weeks up to
                ' 59 or 53. Weekdays 0 to 7 take 3 bits and day-of-year up to 366 takes 9.
                UsedBits = 4
                If Options.MonthSnap = -1 Then
                    UnusedBits = 0
                Else
                    UnusedBits = (8 - ((FFBit + UsedBits) Mod 8)) Mod 8
                    Options.MonthSnap = UnusedBits
                End If
                Value = T.Month
                FillColour = Options.MonthFill
                StrokeColour = Options.MonthStroke
                LegendChar = "M"c

            'Day
            Case Options.DayPosition
                Active = Options.Day
                UsedBits = 5
                If Options.DaySnap = -1 Then
                    UnusedBits = 0
                Else
                    UnusedBits = (8 - ((FFBit + UsedBits) Mod 8)) Mod 8
                    Options.DaySnap = UnusedBits
                End If
                Value = T.Day
                FillColour = Options.DayFill
                StrokeColour = Options.DayStroke
                LegendChar = "D"c

            'Hour
            Case Options.HourPosition
                Active = Options.Hour
                UsedBits = 5
                If Options.HourSnap = -1 Then
                    UnusedBits = 0
                Else
                    UnusedBits = (8 - ((FFBit + UsedBits) Mod 8)) Mod 8
                    Options.HourSnap = UnusedBits
                End If
                ' ISO mode shows the 24-hour value, 0 to 23. Otherwise the first two characters of
                ' the 12-hour text are parsed, so 15:07 gives "03" and then 3, and midnight gives
                ' 12. For that case the tick does not use this Value; it computes the same 12-hour
                ' figure again in its AM/PM split.
                If Options.HourISO Then
                    Value = T.Hour
                Else
                    Value = CInt(Val(Strings.Left(Format(T, "hh:mm t"), 2)))
                End If
                FillColour = Options.HourFill
                StrokeColour = Options.HourStroke
                LegendChar = "h"c

            'Minute
            Case Options.MinutePosition
                Active = Options.Minute
                UsedBits = 6
                If Options.MinuteSnap = -1 Then
                    UnusedBits = 0
                Else
                    UnusedBits = (8 - ((FFBit + UsedBits) Mod 8)) Mod 8
                    Options.MinuteSnap = UnusedBits
                End If
                Value = T.Minute
                FillColour = Options.MinuteFill
                StrokeColour = Options.MinuteStroke
                LegendChar = "m"c

            'Second
            Case Options.SecondPosition
                Active = Options.Second
                UsedBits = 6
                If Options.SecondSnap = -1 Then
                    UnusedBits = 0
                Else
                    UnusedBits = (8 - ((FFBit + UsedBits) Mod 8)) Mod 8
                    Options.SecondSnap = UnusedBits
                End If
                Value = T.Second
                FillColour = Options.SecondFill
                StrokeColour = Options.SecondStroke
                LegendChar = "s"c

            'Fraction
            Case Options.FractionPosition
                Active = Options.Fraction > 0
                If Active Then
                    ' Fraction is how many parts each second is split into. The width is the
                    ' base-2 logarithm rounded up: 4 parts take 2 bits, 10 take 4 and 65536 take
                    ' 16. A Fraction of 1 is active but gets 0 bits.
                    UsedBits = CInt(Math.Ceiling(Math.Log(Options.Fraction) / Math.Log(2)))
                Else
                    UsedBits = 0
                End If
                If Options.FractionSnap = -1 Then
                    UnusedBits = 0
                Else
                    UnusedBits = (8 - ((FFBit + UsedBits) Mod 8)) Mod 8
                    Options.FractionSnap = UnusedBits
                End If
                ' Milliseconds are scaled to the part count and floored. For example, 750 ms with
                ' Fraction 4 gives 3000 / 1000 = 3. The largest result, Fraction - 1, always fits
                ' the width above.
                Value = CInt(Int(T.Millisecond * Options.Fraction / 1000))
                FillColour = Options.FractionFill
                StrokeColour = Options.FractionStroke
                LegendChar = "f"c

            'Week
            Case Options.WeekPosition
                Active = Options.Week
                UsedBits = 6
                If Options.WeekSnap = -1 Then
                    UnusedBits = 0
                Else
                    UnusedBits = (8 - ((FFBit + UsedBits) Mod 8)) Mod 8
                    Options.WeekSnap = UnusedBits
                End If
                ' The week number starts from the weekday of 1 January, with Sunday moved from 0
                ' to 7 so that Monday is 1. If 1 January falls on Friday, Saturday or Sunday, days
                ' before the first Monday keep the seed 53. Otherwise the seed is 1 and the week
                ' is w + 1.
                Dim dow As Integer = CInt(New Date(T.Year, 1, 1, 6, 0, 0).DayOfWeek)
                If dow = 0 Then dow = 7
                If dow > 4 Then Value = 53 Else Value = 1
                ' w counts the Mondays passed since the start of the week that holds 1 January. If
                ' 1 January is a Monday (dow 1), day 1 gives (1 + 1 - 2) \ 7 = 0, week 1, and day
                ' 8 gives 1, week 2. If it is a Friday (dow 5), day 1 gives 4 \ 7 = 0 and stays
                ' 53, while day 4, a Monday, gives 7 \ 7 = 1, week 1.
                Dim w As Integer = (T.DayOfYear + dow - 2) \ 7
                If Value = 53 Then
                    If w > 0 Then Value = w
                Else
                    Value = w + 1
                End If
                FillColour = Options.WeekFill
                StrokeColour = Options.WeekStroke
                LegendChar = "W"c

            'DayOfWeek
            Case Options.DayOfWeekPosition
                Active = Options.DayOfWeek
                UsedBits = 3
                If Options.DayOfWeekSnap = -1 Then
                    UnusedBits = 0
                Else
                    UnusedBits = (8 - ((FFBit + UsedBits) Mod 8)) Mod 8
                    Options.DayOfWeekSnap = UnusedBits
                End If
                ' DayOfWeek counts Sunday as 0 and Saturday as 6. In UTC mode Sunday is shown as 7
                ' instead, so there Monday to Sunday run 1 to 7. Both ranges fit the 3 bits.
                Value = CInt(T.DayOfWeek)
                If Value = 0 And Options.UTC Then Value = 7
                FillColour = Options.DayOfWeekFill
                StrokeColour = Options.DayOfWeekStroke
                LegendChar = "w"c

            'DayOfYear
            Case Options.DayOfYearPosition
                Active = Options.DayOfYear
                UsedBits = 9
                If Options.DayOfYearSnap = -1 Then
                    UnusedBits = 0
                Else
                    UnusedBits = (8 - ((FFBit + UsedBits) Mod 8)) Mod 8
                    Options.DayOfYearSnap = UnusedBits
                End If
                Value = T.DayOfYear
                FillColour = Options.DayOfYearFill
                StrokeColour = Options.DayOfYearStroke
                LegendChar = "y"c

            'Undefined
            Case Else
                ' Reached only when no group holds position n. Active False makes the tick skip
                ' it, so nothing is drawn and FFBit does not move.
                Active = False
                UsedBits = 0
                UnusedBits = 0
                Value = 0
                FillColour = Color.FromArgb(255, 0, 0, 0)
                StrokeColour = Color.FromArgb(0, 0, 0, 0)
                LegendChar = Chr(0)

        End Select

    End Sub

    ''' <summary>
    ''' Joins the ten positions as digits, in the same order as DefaultOrder. It accepts them only
    ''' if the result is exactly ten characters, all digits, with no digit repeated, which means the
    ''' positions are a permutation of 0 to 9; the defaults give "0126789543". On any failure all
    ''' ten positions are reset to DefaultOptions and "" is returned, so callers test for the empty
    ''' string.
    ''' </summary>
    Public Function CheckPositions() As String
        'Performs multiple checks for verifying the order values storage. If all checks pass, it returns it as a string
        Dim Valid As Boolean = True
        Dim Order As String = Format(Options.YearPosition, "") & Format(Options.MonthPosition, "") & Format(Options.DayPosition, "") & Format(Options.HourPosition, "") & Format(Options.MinutePosition, "") & Format(Options.SecondPosition, "") & Format(Options.FractionPosition, "") & Format(Options.WeekPosition, "") & Format(Options.DayOfWeekPosition, "") & Format(Options.DayOfYearPosition, "")
        ' A position that is negative or has two digits makes the string longer than 10; for
        ' example, a position of 10 adds a character.
        If Len(Order) <> 10 Then Valid = False
        Dim i As Integer
        For i = 1 To 10
            ' Codes 48 to 57 are the characters 0 to 9, so a minus sign from a negative position
            ' also fails here.
            If AscW(Mid(Order, i, 1)) < 48 Or AscW(Mid(Order, i, 1)) > 57 Then Valid = False
        Next
        For i = 1 To 10
            ' Compares every digit with each later one, 45 comparisons in all. With ten distinct
            ' digits from 0 to 9, every group gets its own position.
            For j As Integer = i + 1 To 10
                If Mid(Order, i, 1) = Mid(Order, j, 1) Then Valid = False
            Next
        Next
        If Valid Then
            Return Order
        Else
            Options.YearPosition = DefaultOptions.YearPosition
            Options.MonthPosition = DefaultOptions.MonthPosition
            Options.DayPosition = DefaultOptions.DayPosition
            Options.HourPosition = DefaultOptions.HourPosition
            Options.MinutePosition = DefaultOptions.MinutePosition
            Options.SecondPosition = DefaultOptions.SecondPosition
            Options.FractionPosition = DefaultOptions.FractionPosition
            Options.WeekPosition = DefaultOptions.WeekPosition
            Options.DayOfWeekPosition = DefaultOptions.DayOfWeekPosition
            Options.DayOfYearPosition = DefaultOptions.DayOfYearPosition
            Return ""
        End If
    End Function

    ''' <summary>
    ''' Reads one key from one line, and the type of def picks the parser. On a wrong key, a bad
    ''' value or a limit breach, it returns def and clears INIok. It never sets INIok back to True,
    ''' so one failure anywhere in a load is remembered. The sentinel defaults of min and max mean
    ''' no limit. Callers cast the Object result with CInt, CBool, CDbl or CByte.
    ''' </summary>
    Private Function IniData(line As String, head As String, def As Object, ByRef INIok As Boolean, Optional min As Integer = Integer.MinValue, Optional max As Integer = Integer.MaxValue) As Object
        'Generic function that checks and returns the parameters stored in a given line of an INI file
        'Parameters:
        '   line: the actual line of the INI file
        '   head: a string containing the parameter's prefix in the INI file (like "FirstBit=")
        '   def: the default value of the parameter. It gives the suggestion also about the parameter's type. If no INI items are loaded with proper values, all will set to their defaults
        '   INIok: a reference value that receives the ok status. If the suggested value has a type (= string) and if the read value is ok and has the same type, it's kept and the ok status is returned. If it's out of type (a string where an integer is asked) or is out of limits the suggested value is returned and the ok status is set to false. The string type is the only one not validated by a min/max value. WARNING: adily adjust also out of range or bad formatted strings stored in an INI file!
        '   min: a minimum limit. If it's bigger than -2147483648 is valid for int, single and strings. On integers, single and strings it can be tested against the item's lengths
        '   max: a minimun limit. If it's smaller than 2147483648 is valid for int, single and strings. On integers, single and strings it can be tested against the item's lengths
        Dim result As Object
        ' A line of Nothing, from a file that ends early, throws in this branch and in the Integer
        ' and String branches. The Boolean branch instead falls to its default.
        If TypeOf def Is Double Then
            ' Commas are first turned into dots, so "12,5" reads as 12.5; this also reads back
            ' what SaveINI writes in a culture with a decimal comma. Val reads the leading number
            ' and stops at the first character it cannot use, so "12.5px" gives 12.5 and "abc"
            ' gives 0 without error.
            If line.StartsWith(head) And Len(line) > Len(head) Then
                result = Val(Right(line, Len(line) - Len(head)).Replace(",", "."))
                If min > Integer.MinValue And result < min Then result = def : INIok = False
                If max < Integer.MaxValue And result > max Then result = def : INIok = False
            Else
                result = def
                INIok = False
            End If
        ElseIf TypeOf def Is Integer Then
            ' The value after the key must be 1 to 9 characters, so CInt never sees more than nine
            ' digits and cannot overflow. "Fraction=65536" passes, while a ten-digit number falls
            ' back to def.
            If line.StartsWith(head) And Len(line) > Len(head) And Len(line) < Len(head) + 10 Then
                result = CInt(Val(Right(line, Len(line) - Len(head))))
                ' A value below min or above max is replaced by def, not clamped. For example,
                ' "YearSnap=9" with limits -1 to 7 returns the default and marks the load as
                ' failed.
                If min > Integer.MinValue And result < min Then result = def : INIok = False
                If max < Integer.MaxValue And result > max Then result = def : INIok = False
            Else
                result = def
                INIok = False
            End If
        ElseIf TypeOf def Is Boolean Then
            ' Only the exact texts True and False, case included, are accepted, and those are what
            ' SaveINI writes. "true", "1" or a line of Nothing give def and clear INIok.
            Select Case line
                Case head & "True"
                    result = True
                Case head & "False"
                    result = False
                Case Else
                    result = def
                    INIok = False
            End Select
        ElseIf line.StartsWith(head) And TypeOf def Is String Then
            result = Right(line, Len(line) - Len(head))
        Else
            result = def
            INIok = False
        End If
        Return result
    End Function

    ''' <summary>
    ''' Reads the file strictly by position: each ReadLine must hold the next expected key, in
    ''' exactly the order SaveINI writes them. A missing or extra line shifts every later line, and
    ''' each shifted key then falls back to its default. Any change of key or order must be made
    ''' here and in SaveINI together. Every path starts from the defaults. A short file reaches a
    ''' line that is Nothing; the Catch then keeps whatever was read so far, with the defaults for
    ''' the rest, and the file is rewritten.
    ''' </summary>
    Private Sub LoadINI()
        'Load the program options from an INI file
        Dim INIok As Boolean = True 'If true, then the loading was successful
        ' Declared outside the Try so that the Catch can close a reader left open by a failed
        ' read.
        Dim f As System.IO.StreamReader = Nothing
        ' Options not read from the file, because it is missing or ends early, keep these.
        Options = DefaultOptions
        WindowOptions = DefaultWindowOptions
        Try 'Try to read the INI file
            ' The file name is the product name plus .ini in the program folder, the same path
            ' SaveINI writes to.
            If System.IO.File.Exists(HomePath & My.Application.Info.ProductName & ".ini") Then 'The INI file exists, then we try to load its data
                f = New System.IO.StreamReader(HomePath & My.Application.Info.ProductName & ".ini")
                ' By now ContentRendered has already replaced "#.#.#" in Me.Title with AppVersion.
                ' A header from another title therefore only clears INIok; reading goes on line by
                ' line, and the file is rewritten at the end.
                If f.ReadLine <> "[" & Me.Title & "]" Then INIok = False  'The first line must be the windows name (without the version)
                WindowOptions.AlwaysOnTop = CBool(IniData(f.ReadLine, "AlwaysOnTop=", DefaultWindowOptions.AlwaysOnTop, INIok))
                ' Each window value is applied to the window right after it is read, so limits
                ' computed further down already see it.
                Me.Topmost = WindowOptions.AlwaysOnTop
                ' Each colour takes four consecutive lines: alpha, then red, green and blue. Each
                ' line is an integer from 0 to 255, because def is passed through CInt, so CByte
                ' always gets a value in range.
                WindowOptions.BackgroundColour = Color.FromArgb( _
                     CByte(IniData(f.ReadLine, "BackgroundA=", CInt(DefaultWindowOptions.BackgroundColour.A), INIok, 0, 255)), _
                     CByte(IniData(f.ReadLine, "BackgroundR=", CInt(DefaultWindowOptions.BackgroundColour.R), INIok, 0, 255)), _
                     CByte(IniData(f.ReadLine, "BackgroundG=", CInt(DefaultWindowOptions.BackgroundColour.G), INIok, 0, 255)), _
                     CByte(IniData(f.ReadLine, "BackgroundB=", CInt(DefaultWindowOptions.BackgroundColour.B), INIok, 0, 255)))
                Me.Background = New SolidColorBrush(WindowOptions.BackgroundColour)
                WindowOptions.IconTimestamp = CBool(IniData(f.ReadLine, "IconTimestamp=", DefaultWindowOptions.IconTimestamp, INIok))
                ' The state is read as a string and matched against the enum names that SaveINI
                ' writes with ToString.
                Select Case CStr(IniData(f.ReadLine, "MainWindowState=", DefaultWindowOptions.MainWindowState.ToString, INIok))
                    Case "Maximized"
                        ' For a maximized or minimized start, the window is first given the
                        ' default 400-pixel-grid size and the 149, 149 position. The width,
                        ' height, left and top lines read next then set these again.
                        Me.Width = 400 + 2 * BorderW
                        Me.Height = 400 + BorderW + TitleH
                        Me.Left = 149
                        Me.Top = 149
                        WindowOptions.MainWindowState = Windows.WindowState.Maximized
                    Case "Minimized"
                        Me.Width = 400 + 2 * BorderW
                        Me.Height = 400 + BorderW + TitleH
                        Me.Left = 149
                        Me.Top = 149
                        WindowOptions.MainWindowState = Windows.WindowState.Minimized
                    Case "Normal"
                        WindowOptions.MainWindowState = Windows.WindowState.Normal
                    ' An unknown state leaves WindowOptions.MainWindowState at its default.
                    Case Else
                        INIok = False
                End Select
                Me.WindowState = WindowOptions.MainWindowState
                ' The floored MinWidth is the lower limit, so a stored width under the window's
                ' minimum falls back to the default. Width and height are read before left and top
                ' because those limits use the new size.
                WindowOptions.MainWindowWidth = CDbl(IniData(f.ReadLine, "MainWindowWidth=", DefaultWindowOptions.MainWindowWidth, INIok, Math.Floor(Me.MinWidth)))
                Me.Width = WindowOptions.MainWindowWidth
                WindowOptions.MainWindowHeight = CDbl(IniData(f.ReadLine, "MainWindowHeight=", DefaultWindowOptions.MainWindowHeight, INIok, Math.Floor(Me.MinHeight)))
                Me.Height = WindowOptions.MainWindowHeight
                ' Left may range from BorderW + 1 - Width to the primary screen width - BorderW -
                ' 1, so part of the window stays on screen. With a 416-pixel window and an 8-pixel
                ' border, values from -407 up to the screen width minus 9 are accepted.
                WindowOptions.MainWindowLeft = IniData(f.ReadLine, "MainWindowLeft=", DefaultWindowOptions.MainWindowLeft, INIok, Math.Floor(BorderW + 1 - Me.Width), Math.Ceiling(SystemParameters.PrimaryScreenWidth - BorderW - 1))
                Me.Left = WindowOptions.MainWindowLeft
                WindowOptions.MainWindowTop = IniData(f.ReadLine, "MainWindowTop=", DefaultWindowOptions.MainWindowTop, INIok, Math.Floor(BorderW + 1 - Me.Height), Math.Ceiling(SystemParameters.PrimaryScreenHeight - BorderW - 1))
                Me.Top = WindowOptions.MainWindowTop
                WindowOptions.NotificationAreaIcon = CBool(IniData(f.ReadLine, "NotificationAreaIcon=", DefaultWindowOptions.NotificationAreaIcon, INIok))
                WindowOptions.OptionWindowSetHFill = Color.FromArgb(CByte(IniData(f.ReadLine, "OptionWindowSetHFillA=", CInt(DefaultWindowOptions.OptionWindowSetHFill.A), INIok, 0, 255)), CByte(IniData(f.ReadLine, "OptionWindowSetHFillR=", CInt(DefaultWindowOptions.OptionWindowSetHFill.R), INIok, 0, 255)), CByte(IniData(f.ReadLine, "OptionWindowSetHFillG=", CInt(DefaultWindowOptions.OptionWindowSetHFill.G), INIok, 0, 255)), CByte(IniData(f.ReadLine, "OptionWindowSetHFillB=", CInt(DefaultWindowOptions.OptionWindowSetHFill.B), INIok, 0, 255)))
                WindowOptions.OptionWindowSetHStroke = Color.FromArgb(CByte(IniData(f.ReadLine, "OptionWindowSetHStrokeA=", CInt(DefaultWindowOptions.OptionWindowSetHStroke.A), INIok, 0, 255)), CByte(IniData(f.ReadLine, "OptionWindowSetHStrokeR=", CInt(DefaultWindowOptions.OptionWindowSetHStroke.R), INIok, 0, 255)), CByte(IniData(f.ReadLine, "OptionWindowSetHStrokeG=", CInt(DefaultWindowOptions.OptionWindowSetHStroke.G), INIok, 0, 255)), CByte(IniData(f.ReadLine, "OptionWindowSetHStrokeB=", CInt(DefaultWindowOptions.OptionWindowSetHStroke.B), INIok, 0, 255)))
                WindowOptions.OptionWindowSetHAlternate = CBool(IniData(f.ReadLine, "OptionWindowSetHAlternate=", DefaultWindowOptions.OptionWindowSetHAlternate, INIok))
                WindowOptions.OptionWindowSetHReverse = CBool(IniData(f.ReadLine, "OptionWindowSetHReverse=", DefaultWindowOptions.OptionWindowSetHReverse, INIok))
                WindowOptions.OptionWindowSetHActiveOnly = CBool(IniData(f.ReadLine, "OptionWindowSetHActiveOnly=", DefaultWindowOptions.OptionWindowSetHActiveOnly, INIok))
                WindowOptions.OptionWindowSetLFill = Color.FromArgb(CByte(IniData(f.ReadLine, "OptionWindowSetLFillA=", CInt(DefaultWindowOptions.OptionWindowSetLFill.A), INIok, 0, 255)), CByte(IniData(f.ReadLine, "OptionWindowSetLFillR=", CInt(DefaultWindowOptions.OptionWindowSetLFill.R), INIok, 0, 255)), CByte(IniData(f.ReadLine, "OptionWindowSetLFillG=", CInt(DefaultWindowOptions.OptionWindowSetLFill.G), INIok, 0, 255)), CByte(IniData(f.ReadLine, "OptionWindowSetLFillB=", CInt(DefaultWindowOptions.OptionWindowSetLFill.B), INIok, 0, 255)))
                WindowOptions.OptionWindowSetLStroke = Color.FromArgb(CByte(IniData(f.ReadLine, "OptionWindowSetLStrokeA=", CInt(DefaultWindowOptions.OptionWindowSetLStroke.A), INIok, 0, 255)), CByte(IniData(f.ReadLine, "OptionWindowSetLStrokeR=", CInt(DefaultWindowOptions.OptionWindowSetLStroke.R), INIok, 0, 255)), CByte(IniData(f.ReadLine, "OptionWindowSetLStrokeG=", CInt(DefaultWindowOptions.OptionWindowSetLStroke.G), INIok, 0, 255)), CByte(IniData(f.ReadLine, "OptionWindowSetLStrokeB=", CInt(DefaultWindowOptions.OptionWindowSetLStroke.B), INIok, 0, 255)))
                WindowOptions.OptionWindowSetLAlternate = CBool(IniData(f.ReadLine, "OptionWindowSetLAlternate=", DefaultWindowOptions.OptionWindowSetLAlternate, INIok))
                WindowOptions.OptionWindowSetLReverse = CBool(IniData(f.ReadLine, "OptionWindowSetLReverse=", DefaultWindowOptions.OptionWindowSetLReverse, INIok))
                WindowOptions.OptionWindowSetLActiveOnly = CBool(IniData(f.ReadLine, "OptionWindowSetLActiveOnly=", DefaultWindowOptions.OptionWindowSetLActiveOnly, INIok))
                ' The blank line and the [ClockOptions] header must sit at exactly these two
                ' places. A mismatch only clears INIok.
                If f.ReadLine <> "" Then INIok = False
                If f.ReadLine <> "[ClockOptions]" Then INIok = False
                Options.UTC = CBool(IniData(f.ReadLine, "UTC=", DefaultOptions.UTC, INIok))
                ' Year is a bit width from 0 (off) to 16. Every snap accepts -1 (no padding) to 7,
                ' and every position accepts 0 to 9.
                Options.Year = CInt(IniData(f.ReadLine, "Year=", DefaultOptions.Year, INIok, 0, 16))
                Options.YearSnap = CInt(IniData(f.ReadLine, "YearSnap=", DefaultOptions.YearSnap, INIok, -1, 7))
                Options.YearFill = Color.FromArgb(CByte(IniData(f.ReadLine, "YearFillA=", CInt(DefaultOptions.YearFill.A), INIok, 0, 255)), CByte(IniData(f.ReadLine, "YearFillR=", CInt(DefaultOptions.YearFill.R), INIok, 0, 255)), CByte(IniData(f.ReadLine, "YearFillG=", CInt(DefaultOptions.YearFill.G), INIok, 0, 255)), CByte(IniData(f.ReadLine, "YearFillB=", CInt(DefaultOptions.YearFill.B), INIok, 0, 255)))
                Options.YearStroke = Color.FromArgb(CByte(IniData(f.ReadLine, "YearStrokeA=", CInt(DefaultOptions.YearStroke.A), INIok, 0, 255)), CByte(IniData(f.ReadLine, "YearStrokeR=", CInt(DefaultOptions.YearStroke.R), INIok, 0, 255)), CByte(IniData(f.ReadLine, "YearStrokeG=", CInt(DefaultOptions.YearStroke.G), INIok, 0, 255)), CByte(IniData(f.ReadLine, "YearStrokeB=", CInt(DefaultOptions.YearStroke.B), INIok, 0, 255)))
                Options.YearPosition = CInt(IniData(f.ReadLine, "YearPosition=", DefaultOptions.YearPosition, INIok, 0, 9))
                Options.Month = CBool(IniData(f.ReadLine, "Month=", DefaultOptions.Month, INIok))
                Options.MonthSnap = CInt(IniData(f.ReadLine, "MonthSnap=", DefaultOptions.MonthSnap, INIok, -1, 7))
                Options.MonthFill = Color.FromArgb(CByte(IniData(f.ReadLine, "MonthFillA=", CInt(DefaultOptions.MonthFill.A), INIok, 0, 255)), CByte(IniData(f.ReadLine, "MonthFillR=", CInt(DefaultOptions.MonthFill.R), INIok, 0, 255)), CByte(IniData(f.ReadLine, "MonthFillG=", CInt(DefaultOptions.MonthFill.G), INIok, 0, 255)), CByte(IniData(f.ReadLine, "MonthFillB=", CInt(DefaultOptions.MonthFill.B), INIok, 0, 255)))
                Options.MonthStroke = Color.FromArgb(CByte(IniData(f.ReadLine, "MonthStrokeA=", CInt(DefaultOptions.MonthStroke.A), INIok, 0, 255)), CByte(IniData(f.ReadLine, "MonthStrokeR=", CInt(DefaultOptions.MonthStroke.R), INIok, 0, 255)), CByte(IniData(f.ReadLine, "MonthStrokeG=", CInt(DefaultOptions.MonthStroke.G), INIok, 0, 255)), CByte(IniData(f.ReadLine, "MonthStrokeB=", CInt(DefaultOptions.MonthStroke.B), INIok, 0, 255)))
                Options.MonthPosition = CInt(IniData(f.ReadLine, "MonthPosition=", DefaultOptions.MonthPosition, INIok, 0, 9))
                Options.Day = CBool(IniData(f.ReadLine, "Day=", DefaultOptions.Day, INIok))
                Options.DaySnap = CInt(IniData(f.ReadLine, "DaySnap=", DefaultOptions.DaySnap, INIok, -1, 7))
                Options.DayFill = Color.FromArgb(CByte(IniData(f.ReadLine, "DayFillA=", CInt(DefaultOptions.DayFill.A), INIok, 0, 255)), CByte(IniData(f.ReadLine, "DayFillR=", CInt(DefaultOptions.DayFill.R), INIok, 0, 255)), CByte(IniData(f.ReadLine, "DayFillG=", CInt(DefaultOptions.DayFill.G), INIok, 0, 255)), CByte(IniData(f.ReadLine, "DayFillB=", CInt(DefaultOptions.DayFill.B), INIok, 0, 255)))
                Options.DayStroke = Color.FromArgb(CByte(IniData(f.ReadLine, "DayStrokeA=", CInt(DefaultOptions.DayStroke.A), INIok, 0, 255)), CByte(IniData(f.ReadLine, "DayStrokeR=", CInt(DefaultOptions.DayStroke.R), INIok, 0, 255)), CByte(IniData(f.ReadLine, "DayStrokeG=", CInt(DefaultOptions.DayStroke.G), INIok, 0, 255)), CByte(IniData(f.ReadLine, "DayStrokeB=", CInt(DefaultOptions.DayStroke.B), INIok, 0, 255)))
                Options.DayPosition = CInt(IniData(f.ReadLine, "DayPosition=", DefaultOptions.DayPosition, INIok, 0, 9))
                Options.Hour = CBool(IniData(f.ReadLine, "Hour=", DefaultOptions.Hour, INIok))
                Options.HourISO = CBool(IniData(f.ReadLine, "HourISO=", DefaultOptions.HourISO, INIok))
                Options.HourSnap = CInt(IniData(f.ReadLine, "HourSnap=", DefaultOptions.HourSnap, INIok, -1, 7))
                Options.HourFill = Color.FromArgb(CByte(IniData(f.ReadLine, "HourFillA=", CInt(DefaultOptions.HourFill.A), INIok, 0, 255)), CByte(IniData(f.ReadLine, "HourFillR=", CInt(DefaultOptions.HourFill.R), INIok, 0, 255)), CByte(IniData(f.ReadLine, "HourFillG=", CInt(DefaultOptions.HourFill.G), INIok, 0, 255)), CByte(IniData(f.ReadLine, "HourFillB=", CInt(DefaultOptions.HourFill.B), INIok, 0, 255)))
                Options.HourStroke = Color.FromArgb(CByte(IniData(f.ReadLine, "HourStrokeA=", CInt(DefaultOptions.HourStroke.A), INIok, 0, 255)), CByte(IniData(f.ReadLine, "HourStrokeR=", CInt(DefaultOptions.HourStroke.R), INIok, 0, 255)), CByte(IniData(f.ReadLine, "HourStrokeG=", CInt(DefaultOptions.HourStroke.G), INIok, 0, 255)), CByte(IniData(f.ReadLine, "HourStrokeB=", CInt(DefaultOptions.HourStroke.B), INIok, 0, 255)))
                Options.HourAMPMFill = Color.FromArgb(CByte(IniData(f.ReadLine, "HourAMPMFillA=", CInt(DefaultOptions.HourAMPMFill.A), INIok, 0, 255)), CByte(IniData(f.ReadLine, "HourAMPMFillR=", CInt(DefaultOptions.HourAMPMFill.R), INIok, 0, 255)), CByte(IniData(f.ReadLine, "HourAMPMFillG=", CInt(DefaultOptions.HourAMPMFill.G), INIok, 0, 255)), CByte(IniData(f.ReadLine, "HourAMPMFillB=", CInt(DefaultOptions.HourAMPMFill.B), INIok, 0, 255)))
                Options.HourAMPMStroke = Color.FromArgb(CByte(IniData(f.ReadLine, "HourAMPMStrokeA=", CInt(DefaultOptions.HourAMPMStroke.A), INIok, 0, 255)), CByte(IniData(f.ReadLine, "HourAMPMStrokeR=", CInt(DefaultOptions.HourAMPMStroke.R), INIok, 0, 255)), CByte(IniData(f.ReadLine, "HourAMPMStrokeG=", CInt(DefaultOptions.HourAMPMStroke.G), INIok, 0, 255)), CByte(IniData(f.ReadLine, "HourAMPMStrokeB=", CInt(DefaultOptions.HourAMPMStroke.B), INIok, 0, 255)))
                Options.HourPosition = CInt(IniData(f.ReadLine, "HourPosition=", DefaultOptions.HourPosition, INIok, 0, 9))
                Options.Minute = CBool(IniData(f.ReadLine, "Minute=", DefaultOptions.Minute, INIok))
                Options.MinuteSnap = CInt(IniData(f.ReadLine, "MinuteSnap=", DefaultOptions.MinuteSnap, INIok, -1, 7))
                Options.MinuteFill = Color.FromArgb(CByte(IniData(f.ReadLine, "MinuteFillA=", CInt(DefaultOptions.MinuteFill.A), INIok, 0, 255)), CByte(IniData(f.ReadLine, "MinuteFillR=", CInt(DefaultOptions.MinuteFill.R), INIok, 0, 255)), CByte(IniData(f.ReadLine, "MinuteFillG=", CInt(DefaultOptions.MinuteFill.G), INIok, 0, 255)), CByte(IniData(f.ReadLine, "MinuteFillB=", CInt(DefaultOptions.MinuteFill.B), INIok, 0, 255)))
                Options.MinuteStroke = Color.FromArgb(CByte(IniData(f.ReadLine, "MinuteStrokeA=", CInt(DefaultOptions.MinuteStroke.A), INIok, 0, 255)), CByte(IniData(f.ReadLine, "MinuteStrokeR=", CInt(DefaultOptions.MinuteStroke.R), INIok, 0, 255)), CByte(IniData(f.ReadLine, "MinuteStrokeG=", CInt(DefaultOptions.MinuteStroke.G), INIok, 0, 255)), CByte(IniData(f.ReadLine, "MinuteStrokeB=", CInt(DefaultOptions.MinuteStroke.B), INIok, 0, 255)))
                Options.MinutePosition = CInt(IniData(f.ReadLine, "MinutePosition=", DefaultOptions.MinutePosition, INIok, 0, 9))
                Options.Second = CBool(IniData(f.ReadLine, "Second=", DefaultOptions.Second, INIok))
                Options.SecondSnap = CInt(IniData(f.ReadLine, "SecondSnap=", DefaultOptions.SecondSnap, INIok, -1, 7))
                Options.SecondFill = Color.FromArgb(CByte(IniData(f.ReadLine, "SecondFillA=", CInt(DefaultOptions.SecondFill.A), INIok, 0, 255)), CByte(IniData(f.ReadLine, "SecondFillR=", CInt(DefaultOptions.SecondFill.R), INIok, 0, 255)), CByte(IniData(f.ReadLine, "SecondFillG=", CInt(DefaultOptions.SecondFill.G), INIok, 0, 255)), CByte(IniData(f.ReadLine, "SecondFillB=", CInt(DefaultOptions.SecondFill.B), INIok, 0, 255)))
                Options.SecondStroke = Color.FromArgb(CByte(IniData(f.ReadLine, "SecondStrokeA=", CInt(DefaultOptions.SecondStroke.A), INIok, 0, 255)), CByte(IniData(f.ReadLine, "SecondStrokeR=", CInt(DefaultOptions.SecondStroke.R), INIok, 0, 255)), CByte(IniData(f.ReadLine, "SecondStrokeG=", CInt(DefaultOptions.SecondStroke.G), INIok, 0, 255)), CByte(IniData(f.ReadLine, "SecondStrokeB=", CInt(DefaultOptions.SecondStroke.B), INIok, 0, 255)))
                Options.SecondPosition = CInt(IniData(f.ReadLine, "SecondPosition=", DefaultOptions.SecondPosition, INIok, 0, 9))
                ' Allows up to 65536 parts per second, which BitsValues turns into at most 16
                ' bits.
                Options.Fraction = CInt(IniData(f.ReadLine, "Fraction=", DefaultOptions.Fraction, INIok, 0, 65536))
                Options.FractionSnap = CInt(IniData(f.ReadLine, "FractionSnap=", DefaultOptions.FractionSnap, INIok, -1, 7))
                Options.FractionFill = Color.FromArgb(CByte(IniData(f.ReadLine, "FractionFillA=", CInt(DefaultOptions.FractionFill.A), INIok, 0, 255)), CByte(IniData(f.ReadLine, "FractionFillR=", CInt(DefaultOptions.FractionFill.R), INIok, 0, 255)), CByte(IniData(f.ReadLine, "FractionFillG=", CInt(DefaultOptions.FractionFill.G), INIok, 0, 255)), CByte(IniData(f.ReadLine, "FractionFillB=", CInt(DefaultOptions.FractionFill.B), INIok, 0, 255)))
                Options.FractionStroke = Color.FromArgb(CByte(IniData(f.ReadLine, "FractionStrokeA=", CInt(DefaultOptions.FractionStroke.A), INIok, 0, 255)), CByte(IniData(f.ReadLine, "FractionStrokeR=", CInt(DefaultOptions.FractionStroke.R), INIok, 0, 255)), CByte(IniData(f.ReadLine, "FractionStrokeG=", CInt(DefaultOptions.FractionStroke.G), INIok, 0, 255)), CByte(IniData(f.ReadLine, "FractionStrokeB=", CInt(DefaultOptions.FractionStroke.B), INIok, 0, 255)))
                Options.FractionPosition = CInt(IniData(f.ReadLine, "FractionPosition=", DefaultOptions.FractionPosition, INIok, 0, 9))
                Options.Week = CBool(IniData(f.ReadLine, "Week=", DefaultOptions.Week, INIok))
                Options.WeekSnap = CInt(IniData(f.ReadLine, "WeekSnap=", DefaultOptions.WeekSnap, INIok, -1, 7))
                Options.WeekFill = Color.FromArgb(CByte(IniData(f.ReadLine, "WeekFillA=", CInt(DefaultOptions.WeekFill.A), INIok, 0, 255)), CByte(IniData(f.ReadLine, "WeekFillR=", CInt(DefaultOptions.WeekFill.R), INIok, 0, 255)), CByte(IniData(f.ReadLine, "WeekFillG=", CInt(DefaultOptions.WeekFill.G), INIok, 0, 255)), CByte(IniData(f.ReadLine, "WeekFillB=", CInt(DefaultOptions.WeekFill.B), INIok, 0, 255)))
                Options.WeekStroke = Color.FromArgb(CByte(IniData(f.ReadLine, "WeekStrokeA=", CInt(DefaultOptions.WeekStroke.A), INIok, 0, 255)), CByte(IniData(f.ReadLine, "WeekStrokeR=", CInt(DefaultOptions.WeekStroke.R), INIok, 0, 255)), CByte(IniData(f.ReadLine, "WeekStrokeG=", CInt(DefaultOptions.WeekStroke.G), INIok, 0, 255)), CByte(IniData(f.ReadLine, "WeekStrokeB=", CInt(DefaultOptions.WeekStroke.B), INIok, 0, 255)))
                Options.WeekPosition = CInt(IniData(f.ReadLine, "WeekPosition=", DefaultOptions.WeekPosition, INIok, 0, 9))
                Options.DayOfWeek = CBool(IniData(f.ReadLine, "DayOfWeek=", DefaultOptions.DayOfWeek, INIok))
                Options.DayOfWeekSnap = CInt(IniData(f.ReadLine, "DayOfWeekSnap=", DefaultOptions.DayOfWeekSnap, INIok, -1, 7))
                Options.DayOfWeekFill = Color.FromArgb(CByte(IniData(f.ReadLine, "DayOfWeekFillA=", CInt(DefaultOptions.DayOfWeekFill.A), INIok, 0, 255)), CByte(IniData(f.ReadLine, "DayOfWeekFillR=", CInt(DefaultOptions.DayOfWeekFill.R), INIok, 0, 255)), CByte(IniData(f.ReadLine, "DayOfWeekFillG=", CInt(DefaultOptions.DayOfWeekFill.G), INIok, 0, 255)), CByte(IniData(f.ReadLine, "DayOfWeekFillB=", CInt(DefaultOptions.DayOfWeekFill.B), INIok, 0, 255)))
                Options.DayOfWeekStroke = Color.FromArgb(CByte(IniData(f.ReadLine, "DayOfWeekStrokeA=", CInt(DefaultOptions.DayOfWeekStroke.A), INIok, 0, 255)), CByte(IniData(f.ReadLine, "DayOfWeekStrokeR=", CInt(DefaultOptions.DayOfWeekStroke.R), INIok, 0, 255)), CByte(IniData(f.ReadLine, "DayOfWeekStrokeG=", CInt(DefaultOptions.DayOfWeekStroke.G), INIok, 0, 255)), CByte(IniData(f.ReadLine, "DayOfWeekStrokeB=", CInt(DefaultOptions.DayOfWeekStroke.B), INIok, 0, 255)))
                Options.DayOfWeekPosition = CInt(IniData(f.ReadLine, "DayOfWeekPosition=", DefaultOptions.DayOfWeekPosition, INIok, 0, 9))
                Options.DayOfYear = CBool(IniData(f.ReadLine, "DayOfYear=", DefaultOptions.DayOfYear, INIok))
                Options.DayOfYearSnap = CInt(IniData(f.ReadLine, "DayOfYearSnap=", DefaultOptions.DayOfYearSnap, INIok, -1, 7))
                Options.DayOfYearFill = Color.FromArgb(CByte(IniData(f.ReadLine, "DayOfYearFillA=", CInt(DefaultOptions.DayOfYearFill.A), INIok, 0, 255)), CByte(IniData(f.ReadLine, "DayOfYearFillR=", CInt(DefaultOptions.DayOfYearFill.R), INIok, 0, 255)), CByte(IniData(f.ReadLine, "DayOfYearFillG=", CInt(DefaultOptions.DayOfYearFill.G), INIok, 0, 255)), CByte(IniData(f.ReadLine, "DayOfYearFillB=", CInt(DefaultOptions.DayOfYearFill.B), INIok, 0, 255)))
                Options.DayOfYearStroke = Color.FromArgb(CByte(IniData(f.ReadLine, "DayOfYearStrokeA=", CInt(DefaultOptions.DayOfYearStroke.A), INIok, 0, 255)), CByte(IniData(f.ReadLine, "DayOfYearStrokeR=", CInt(DefaultOptions.DayOfYearStroke.R), INIok, 0, 255)), CByte(IniData(f.ReadLine, "DayOfYearStrokeG=", CInt(DefaultOptions.DayOfYearStroke.G), INIok, 0, 255)), CByte(IniData(f.ReadLine, "DayOfYearStrokeB=", CInt(DefaultOptions.DayOfYearStroke.B), INIok, 0, 255)))
                Options.DayOfYearPosition = CInt(IniData(f.ReadLine, "DayOfYearPosition=", DefaultOptions.DayOfYearPosition, INIok, 0, 9))
                Options.UnusedFill = Color.FromArgb(CByte(IniData(f.ReadLine, "UnusedFillA=", CInt(DefaultOptions.UnusedFill.A), INIok, 0, 255)), CByte(IniData(f.ReadLine, "UnusedFillR=", CInt(DefaultOptions.UnusedFill.R), INIok, 0, 255)), CByte(IniData(f.ReadLine, "UnusedFillG=", CInt(DefaultOptions.UnusedFill.G), INIok, 0, 255)), CByte(IniData(f.ReadLine, "UnusedFillB=", CInt(DefaultOptions.UnusedFill.B), INIok, 0, 255)))
                Options.UnusedStroke = Color.FromArgb(CByte(IniData(f.ReadLine, "UnusedStrokeA=", CInt(DefaultOptions.UnusedStroke.A), INIok, 0, 255)), CByte(IniData(f.ReadLine, "UnusedStrokeR=", CInt(DefaultOptions.UnusedStroke.R), INIok, 0, 255)), CByte(IniData(f.ReadLine, "UnusedStrokeG=", CInt(DefaultOptions.UnusedStroke.G), INIok, 0, 255)), CByte(IniData(f.ReadLine, "UnusedStrokeB=", CInt(DefaultOptions.UnusedStroke.B), INIok, 0, 255)))
                Options.ZeroFill = Color.FromArgb(CByte(IniData(f.ReadLine, "ZeroFillA=", CInt(DefaultOptions.ZeroFill.A), INIok, 0, 255)), CByte(IniData(f.ReadLine, "ZeroFillR=", CInt(DefaultOptions.ZeroFill.R), INIok, 0, 255)), CByte(IniData(f.ReadLine, "ZeroFillG=", CInt(DefaultOptions.ZeroFill.G), INIok, 0, 255)), CByte(IniData(f.ReadLine, "ZeroFillB=", CInt(DefaultOptions.ZeroFill.B), INIok, 0, 255)))
                Options.UseBorderAsZero = CBool(IniData(f.ReadLine, "UseBorderAsZero=", DefaultOptions.UseBorderAsZero, INIok))
                ' Accepts 0 to 9999. SizeChanged divides the grid size by 8 × this value, and
                ' values under 2 give borderless cells.
                Options.BitStrokeInverseThickness = CDbl(IniData(f.ReadLine, "BitStrokeInverseThickness=", DefaultOptions.BitStrokeInverseThickness, INIok, 0, 9999))
                Options.IconFillThickness = CInt(IniData(f.ReadLine, "IconFillThickness=", DefaultOptions.IconFillThickness, INIok, 0, 512))
                ' The stroke limit depends on the fill just read, keeping CxFull = Fill + 2 ×
                ' Stroke at most 512; with fill 6 the stroke may go up to 253. This line must stay
                ' after IconFillThickness.
                Options.IconStrokeThickness = CInt(IniData(f.ReadLine, "IconStrokeThickness=", DefaultOptions.IconStrokeThickness, INIok, 0, (512 - Options.IconFillThickness) \ 2))
                ' Closed only on the success path; a read that throws leaves the closing to the
                ' Catch.
                f.Close()
            Else 'The INI file does not exist, we are using the default values
                ' A missing file counts as a failed load. Defaults are applied to the window here,
                ' and the file is written out below.
                INIok = False

                Me.Topmost = WindowOptions.AlwaysOnTop
                Me.Background = New SolidColorBrush(WindowOptions.BackgroundColour)
                Me.WindowState = DefaultWindowOptions.MainWindowState
                Me.Height = DefaultWindowOptions.MainWindowHeight
                Me.Width = DefaultWindowOptions.MainWindowWidth
                Me.Left = DefaultWindowOptions.MainWindowLeft
                Me.Top = DefaultWindowOptions.MainWindowTop
            End If
        Catch ex As Exception 'Something doesn't work, we are using the default values
            ' Also catches I/O errors such as a locked or unreadable file. The reader is closed if
            ' it had been opened.
            INIok = False
            If f IsNot Nothing Then f.Close()
        End Try
        ' Runs on every path, so a file that ends between two position lines still gets a valid
        ' order. A broken order resets all ten positions to their defaults as a side effect.
        INIok = INIok And CheckPositions() <> ""
        ' INIok was combined with And, not AndAlso, so CheckPositions ran even when INIok was
        ' already False. Any failure beeps and rewrites the whole file from the values now in
        ' memory, so the next start finds a complete file in the expected order.
        If Not INIok Then
            Beep()
            SaveINI()
        End If
        ' Sized from the final icon thicknesses so that UpdateIconData, which indexes with the
        ' same values, stays inside the array. It must run before the first tick; with fill 6 and
        ' stroke 1 it is 256 × 8 × 8 = 16384 bytes.
        ReDim IconData(256 * (Options.IconFillThickness + 2 * Options.IconStrokeThickness) * (Options.IconFillThickness + 2 * Options.IconStrokeThickness) - 1)

    End Sub

    ''' <summary>
    ''' Writes every key in exactly the order LoadINI reads them, one key per line, so both must
    ''' change together. On Error Resume Next skips any failing statement and goes on. If CreateText
    ''' itself fails, f stays Nothing, every later call fails and is skipped, and no file is
    ''' written, with no message. Numbers go through Format with an empty format string, and LoadINI
    ''' turns a decimal comma back into a dot.
    ''' </summary>
    Public Sub SaveINI()
        'Save the program options to an INI file
        On Error Resume Next
        Dim f As System.IO.StreamWriter = System.IO.File.CreateText(HomePath & My.Application.Info.ProductName & ".ini")
        ' The title written here is the same one LoadINI compares against, after ContentRendered's
        ' "#.#.#" replacement.
        f.WriteLine("[" & Me.Title & "]")
        f.WriteLine("AlwaysOnTop=" & Format(WindowOptions.AlwaysOnTop, ""))
        f.WriteLine("BackgroundA=" & Format(WindowOptions.BackgroundColour.A, ""))
        f.WriteLine("BackgroundR=" & Format(WindowOptions.BackgroundColour.R, ""))
        f.WriteLine("BackgroundG=" & Format(WindowOptions.BackgroundColour.G, ""))
        f.WriteLine("BackgroundB=" & Format(WindowOptions.BackgroundColour.B, ""))
        f.WriteLine("IconTimestamp=" & Format(WindowOptions.IconTimestamp, ""))
        ' The enum name, such as Normal or Maximized, is what LoadINI's Select Case matches.
        f.WriteLine("MainWindowState=" & WindowOptions.MainWindowState.ToString)
        f.WriteLine("MainWindowWidth=" & Format(WindowOptions.MainWindowWidth, ""))
        f.WriteLine("MainWindowHeight=" & Format(WindowOptions.MainWindowHeight, ""))
        f.WriteLine("MainWindowLeft=" & Format(WindowOptions.MainWindowLeft, ""))
        f.WriteLine("MainWindowTop=" & Format(WindowOptions.MainWindowTop, ""))
        f.WriteLine("NotificationAreaIcon=" & Format(WindowOptions.NotificationAreaIcon, ""))
        f.WriteLine("OptionWindowSetHFillA=" & Format(WindowOptions.OptionWindowSetHFill.A, ""))
        f.WriteLine("OptionWindowSetHFillR=" & Format(WindowOptions.OptionWindowSetHFill.R, ""))
        f.WriteLine("OptionWindowSetHFillG=" & Format(WindowOptions.OptionWindowSetHFill.G, ""))
        f.WriteLine("OptionWindowSetHFillB=" & Format(WindowOptions.OptionWindowSetHFill.B, ""))
        f.WriteLine("OptionWindowSetHStrokeA=" & Format(WindowOptions.OptionWindowSetHStroke.A, ""))
        f.WriteLine("OptionWindowSetHStrokeR=" & Format(WindowOptions.OptionWindowSetHStroke.R, ""))
        f.WriteLine("OptionWindowSetHStrokeG=" & Format(WindowOptions.OptionWindowSetHStroke.G, ""))
        f.WriteLine("OptionWindowSetHStrokeB=" & Format(WindowOptions.OptionWindowSetHStroke.B, ""))
        f.WriteLine("OptionWindowSetHAlternate=" & Format(WindowOptions.OptionWindowSetHAlternate, ""))
        f.WriteLine("OptionWindowSetHReverse=" & Format(WindowOptions.OptionWindowSetHReverse, ""))
        f.WriteLine("OptionWindowSetHActiveOnly=" & Format(WindowOptions.OptionWindowSetHActiveOnly, ""))
        f.WriteLine("OptionWindowSetLFillA=" & Format(WindowOptions.OptionWindowSetLFill.A, ""))
        f.WriteLine("OptionWindowSetLFillR=" & Format(WindowOptions.OptionWindowSetLFill.R, ""))
        f.WriteLine("OptionWindowSetLFillG=" & Format(WindowOptions.OptionWindowSetLFill.G, ""))
        f.WriteLine("OptionWindowSetLFillB=" & Format(WindowOptions.OptionWindowSetLFill.B, ""))
        f.WriteLine("OptionWindowSetLStrokeA=" & Format(WindowOptions.OptionWindowSetLStroke.A, ""))
        f.WriteLine("OptionWindowSetLStrokeR=" & Format(WindowOptions.OptionWindowSetLStroke.R, ""))
        f.WriteLine("OptionWindowSetLStrokeG=" & Format(WindowOptions.OptionWindowSetLStroke.G, ""))
        f.WriteLine("OptionWindowSetLStrokeB=" & Format(WindowOptions.OptionWindowSetLStroke.B, ""))
        f.WriteLine("OptionWindowSetLAlternate=" & Format(WindowOptions.OptionWindowSetLAlternate, ""))
        f.WriteLine("OptionWindowSetLReverse=" & Format(WindowOptions.OptionWindowSetLReverse, ""))
        f.WriteLine("OptionWindowSetLActiveOnly=" & Format(WindowOptions.OptionWindowSetLActiveOnly, ""))
        ' LoadINI checks for this blank line and the section header below at these exact places.
        f.WriteLine("")
        f.WriteLine("[ClockOptions]")
        ' CStr and Format both give True or False here, the only spellings LoadINI's Boolean parse
        ' accepts.
        f.WriteLine("UTC=" & CStr(Options.UTC))
        f.WriteLine("Year=" & Format(Options.Year, ""))
        ' Each stored snap is the padding BitsValues last computed, or -1.
        f.WriteLine("YearSnap=" & Format(Options.YearSnap, ""))
        f.WriteLine("YearFillA=" & Format(Options.YearFill.A, ""))
        f.WriteLine("YearFillR=" & Format(Options.YearFill.R, ""))
        f.WriteLine("YearFillG=" & Format(Options.YearFill.G, ""))
        f.WriteLine("YearFillB=" & Format(Options.YearFill.B, ""))
        f.WriteLine("YearStrokeA=" & Format(Options.YearStroke.A, ""))
        f.WriteLine("YearStrokeR=" & Format(Options.YearStroke.R, ""))
        f.WriteLine("YearStrokeG=" & Format(Options.YearStroke.G, ""))
        f.WriteLine("YearStrokeB=" & Format(Options.YearStroke.B, ""))
        f.WriteLine("YearPosition=" & Format(Options.YearPosition, ""))
        f.WriteLine("Month=" & CStr(Options.Month))
        f.WriteLine("MonthSnap=" & Format(Options.MonthSnap, ""))
        f.WriteLine("MonthFillA=" & Format(Options.MonthFill.A, ""))
        f.WriteLine("MonthFillR=" & Format(Options.MonthFill.R, ""))
        f.WriteLine("MonthFillG=" & Format(Options.MonthFill.G, ""))
        f.WriteLine("MonthFillB=" & Format(Options.MonthFill.B, ""))
        f.WriteLine("MonthStrokeA=" & Format(Options.MonthStroke.A, ""))
        f.WriteLine("MonthStrokeR=" & Format(Options.MonthStroke.R, ""))
        f.WriteLine("MonthStrokeG=" & Format(Options.MonthStroke.G, ""))
        f.WriteLine("MonthStrokeB=" & Format(Options.MonthStroke.B, ""))
        f.WriteLine("MonthPosition=" & Format(Options.MonthPosition, ""))
        f.WriteLine("Day=" & CStr(Options.Day))
        f.WriteLine("DaySnap=" & Format(Options.DaySnap, ""))
        f.WriteLine("DayFillA=" & Format(Options.DayFill.A, ""))
        f.WriteLine("DayFillR=" & Format(Options.DayFill.R, ""))
        f.WriteLine("DayFillG=" & Format(Options.DayFill.G, ""))
        f.WriteLine("DayFillB=" & Format(Options.DayFill.B, ""))
        f.WriteLine("DayStrokeA=" & Format(Options.DayStroke.A, ""))
        f.WriteLine("DayStrokeR=" & Format(Options.DayStroke.R, ""))
        f.WriteLine("DayStrokeG=" & Format(Options.DayStroke.G, ""))
        f.WriteLine("DayStrokeB=" & Format(Options.DayStroke.B, ""))
        f.WriteLine("DayPosition=" & Format(Options.DayPosition, ""))
        f.WriteLine("Hour=" & CStr(Options.Hour))
        f.WriteLine("HourISO=" & CStr(Options.HourISO))
        f.WriteLine("HourSnap=" & Format(Options.HourSnap, ""))
        f.WriteLine("HourFillA=" & Format(Options.HourFill.A, ""))
        f.WriteLine("HourFillR=" & Format(Options.HourFill.R, ""))
        f.WriteLine("HourFillG=" & Format(Options.HourFill.G, ""))
        f.WriteLine("HourFillB=" & Format(Options.HourFill.B, ""))
        f.WriteLine("HourStrokeA=" & Format(Options.HourStroke.A, ""))
        f.WriteLine("HourStrokeR=" & Format(Options.HourStroke.R, ""))
        f.WriteLine("HourStrokeG=" & Format(Options.HourStroke.G, ""))
        f.WriteLine("HourStrokeB=" & Format(Options.HourStroke.B, ""))
        f.WriteLine("HourAMPMFillA=" & Format(Options.HourAMPMFill.A, ""))
        f.WriteLine("HourAMPMFillR=" & Format(Options.HourAMPMFill.R, ""))
        f.WriteLine("HourAMPMFillG=" & Format(Options.HourAMPMFill.G, ""))
        f.WriteLine("HourAMPMFillB=" & Format(Options.HourAMPMFill.B, ""))
        f.WriteLine("HourAMPMStrokeA=" & Format(Options.HourAMPMStroke.A, ""))
        f.WriteLine("HourAMPMStrokeR=" & Format(Options.HourAMPMStroke.R, ""))
        f.WriteLine("HourAMPMStrokeG=" & Format(Options.HourAMPMStroke.G, ""))
        f.WriteLine("HourAMPMStrokeB=" & Format(Options.HourAMPMStroke.B, ""))
        f.WriteLine("HourPosition=" & Format(Options.HourPosition, ""))
        f.WriteLine("Minute=" & CStr(Options.Minute))
        f.WriteLine("MinuteSnap=" & Format(Options.MinuteSnap, ""))
        f.WriteLine("MinuteFillA=" & Format(Options.MinuteFill.A, ""))
        f.WriteLine("MinuteFillR=" & Format(Options.MinuteFill.R, ""))
        f.WriteLine("MinuteFillG=" & Format(Options.MinuteFill.G, ""))
        f.WriteLine("MinuteFillB=" & Format(Options.MinuteFill.B, ""))
        f.WriteLine("MinuteStrokeA=" & Format(Options.MinuteStroke.A, ""))
        f.WriteLine("MinuteStrokeR=" & Format(Options.MinuteStroke.R, ""))
        f.WriteLine("MinuteStrokeG=" & Format(Options.MinuteStroke.G, ""))
        f.WriteLine("MinuteStrokeB=" & Format(Options.MinuteStroke.B, ""))
        f.WriteLine("MinutePosition=" & Format(Options.MinutePosition, ""))
        f.WriteLine("Second=" & CStr(Options.Second))
        f.WriteLine("SecondSnap=" & Format(Options.SecondSnap, ""))
        f.WriteLine("SecondFillA=" & Format(Options.SecondFill.A, ""))
        f.WriteLine("SecondFillR=" & Format(Options.SecondFill.R, ""))
        f.WriteLine("SecondFillG=" & Format(Options.SecondFill.G, ""))
        f.WriteLine("SecondFillB=" & Format(Options.SecondFill.B, ""))
        f.WriteLine("SecondStrokeA=" & Format(Options.SecondStroke.A, ""))
        f.WriteLine("SecondStrokeR=" & Format(Options.SecondStroke.R, ""))
        f.WriteLine("SecondStrokeG=" & Format(Options.SecondStroke.G, ""))
        f.WriteLine("SecondStrokeB=" & Format(Options.SecondStroke.B, ""))
        f.WriteLine("SecondPosition=" & Format(Options.SecondPosition, ""))
        f.WriteLine("Fraction=" & Format(Options.Fraction, ""))
        f.WriteLine("FractionSnap=" & Format(Options.FractionSnap, ""))
        f.WriteLine("FractionFillA=" & Format(Options.FractionFill.A, ""))
        f.WriteLine("FractionFillR=" & Format(Options.FractionFill.R, ""))
        f.WriteLine("FractionFillG=" & Format(Options.FractionFill.G, ""))
        f.WriteLine("FractionFillB=" & Format(Options.FractionFill.B, ""))
        f.WriteLine("FractionStrokeA=" & Format(Options.FractionStroke.A, ""))
        f.WriteLine("FractionStrokeR=" & Format(Options.FractionStroke.R, ""))
        f.WriteLine("FractionStrokeG=" & Format(Options.FractionStroke.G, ""))
        f.WriteLine("FractionStrokeB=" & Format(Options.FractionStroke.B, ""))
        f.WriteLine("FractionPosition=" & Format(Options.FractionPosition, ""))
        f.WriteLine("Week=" & CStr(Options.Week))
        f.WriteLine("WeekSnap=" & Format(Options.WeekSnap, ""))
        f.WriteLine("WeekFillA=" & Format(Options.WeekFill.A, ""))
        f.WriteLine("WeekFillR=" & Format(Options.WeekFill.R, ""))
        f.WriteLine("WeekFillG=" & Format(Options.WeekFill.G, ""))
        f.WriteLine("WeekFillB=" & Format(Options.WeekFill.B, ""))
        f.WriteLine("WeekStrokeA=" & Format(Options.WeekStroke.A, ""))
        f.WriteLine("WeekStrokeR=" & Format(Options.WeekStroke.R, ""))
        f.WriteLine("WeekStrokeG=" & Format(Options.WeekStroke.G, ""))
        f.WriteLine("WeekStrokeB=" & Format(Options.WeekStroke.B, ""))
        f.WriteLine("WeekPosition=" & Format(Options.WeekPosition, ""))
        f.WriteLine("DayOfWeek=" & CStr(Options.DayOfWeek))
        f.WriteLine("DayOfWeekSnap=" & Format(Options.DayOfWeekSnap, ""))
        f.WriteLine("DayOfWeekFillA=" & Format(Options.DayOfWeekFill.A, ""))
        f.WriteLine("DayOfWeekFillR=" & Format(Options.DayOfWeekFill.R, ""))
        f.WriteLine("DayOfWeekFillG=" & Format(Options.DayOfWeekFill.G, ""))
        f.WriteLine("DayOfWeekFillB=" & Format(Options.DayOfWeekFill.B, ""))
        f.WriteLine("DayOfWeekStrokeA=" & Format(Options.DayOfWeekStroke.A, ""))
        f.WriteLine("DayOfWeekStrokeR=" & Format(Options.DayOfWeekStroke.R, ""))
        f.WriteLine("DayOfWeekStrokeG=" & Format(Options.DayOfWeekStroke.G, ""))
        f.WriteLine("DayOfWeekStrokeB=" & Format(Options.DayOfWeekStroke.B, ""))
        f.WriteLine("DayOfWeekPosition=" & Format(Options.DayOfWeekPosition, ""))
        f.WriteLine("DayOfYear=" & CStr(Options.DayOfYear))
        f.WriteLine("DayOfYearSnap=" & Format(Options.DayOfYearSnap, ""))
        f.WriteLine("DayOfYearFillA=" & Format(Options.DayOfYearFill.A, ""))
        f.WriteLine("DayOfYearFillR=" & Format(Options.DayOfYearFill.R, ""))
        f.WriteLine("DayOfYearFillG=" & Format(Options.DayOfYearFill.G, ""))
        f.WriteLine("DayOfYearFillB=" & Format(Options.DayOfYearFill.B, ""))
        f.WriteLine("DayOfYearStrokeA=" & Format(Options.DayOfYearStroke.A, ""))
        f.WriteLine("DayOfYearStrokeR=" & Format(Options.DayOfYearStroke.R, ""))
        f.WriteLine("DayOfYearStrokeG=" & Format(Options.DayOfYearStroke.G, ""))
        f.WriteLine("DayOfYearStrokeB=" & Format(Options.DayOfYearStroke.B, ""))
        f.WriteLine("DayOfYearPosition=" & Format(Options.DayOfYearPosition, ""))
        f.WriteLine("UnusedFillA=" & Format(Options.UnusedFill.A, ""))
        f.WriteLine("UnusedFillR=" & Format(Options.UnusedFill.R, ""))
        f.WriteLine("UnusedFillG=" & Format(Options.UnusedFill.G, ""))
        f.WriteLine("UnusedFillB=" & Format(Options.UnusedFill.B, ""))
        f.WriteLine("UnusedStrokeA=" & Format(Options.UnusedStroke.A, ""))
        f.WriteLine("UnusedStrokeR=" & Format(Options.UnusedStroke.R, ""))
        f.WriteLine("UnusedStrokeG=" & Format(Options.UnusedStroke.G, ""))
        f.WriteLine("UnusedStrokeB=" & Format(Options.UnusedStroke.B, ""))
        f.WriteLine("ZeroFillA=" & Format(Options.ZeroFill.A, ""))
        f.WriteLine("ZeroFillR=" & Format(Options.ZeroFill.R, ""))
        f.WriteLine("ZeroFillG=" & Format(Options.ZeroFill.G, ""))
        f.WriteLine("ZeroFillB=" & Format(Options.ZeroFill.B, ""))
        f.WriteLine("UseBorderAsZero=" & Format(Options.UseBorderAsZero, ""))
        f.WriteLine("BitStrokeInverseThickness=" & Format(Options.BitStrokeInverseThickness, ""))
        f.WriteLine("IconFillThickness=" & Format(Options.IconFillThickness, ""))
        f.WriteLine("IconStrokeThickness=" & Format(Options.IconStrokeThickness, ""))
        f.Flush()
        f.Close()
        On Error GoTo 0
    End Sub

    ''' <summary>
    ''' Fills DefaultOptions and DefaultWindowOptions; LoadINI copies these before reading, and
    ''' CheckPositions falls back to them. It needs BorderW and TitleH already measured, because the
    ''' default window size is built from them. ContentRendered therefore calls it after measuring
    ''' and before LoadINI.
    ''' </summary>
    Private Sub SetDefaultOptions()
        'Set the default values for every clock option
        DefaultOptions.UTC = True
        ' With these defaults the layout fills the 64 cells exactly. Year takes 16 bits in cells
        ' 0-15, Month is padded by 4 into 20-23 and Day takes 24-28. DayOfYear is off and
        ' DayOfWeek takes 29-31. Week is padded by 2 into 34-39, Hour by 3 into 43-47 and Minute
        ' by 2 into 50-55. Second takes 56-61, and Fraction, 4 parts in 2 bits, takes 62-63.
        DefaultOptions.Year = 16
        ' The snap defaults other than -1 equal the paddings BitsValues computes for this layout,
        ' for example MonthSnap 4. Only whether a snap is -1 matters, since any other value is
        ' recomputed.
        DefaultOptions.YearSnap = 0
        DefaultOptions.YearFill = Color.FromArgb(255, 255, 0, 0)
        DefaultOptions.YearStroke = Color.FromArgb(255, 128, 0, 0)
        DefaultOptions.YearPosition = 0
        DefaultOptions.Month = True
        DefaultOptions.MonthSnap = 4
        DefaultOptions.MonthFill = Color.FromArgb(255, 0, 255, 0)
        DefaultOptions.MonthStroke = Color.FromArgb(255, 0, 128, 0)
        DefaultOptions.MonthPosition = 1
        DefaultOptions.Day = True
        DefaultOptions.DaySnap = -1
        DefaultOptions.DayFill = Color.FromArgb(255, 0, 0, 255)
        DefaultOptions.DayStroke = Color.FromArgb(255, 0, 0, 128)
        DefaultOptions.DayPosition = 2
        DefaultOptions.Hour = True
        ' Defaults use the 24-hour value. With HourISO off, the tick draws an AM/PM cell followed
        ' by a 4-bit hour.
        DefaultOptions.HourISO = True
        DefaultOptions.HourSnap = 3
        DefaultOptions.HourFill = Color.FromArgb(255, 255, 255, 0)
        DefaultOptions.HourStroke = Color.FromArgb(255, 128, 128, 0)
        DefaultOptions.HourAMPMFill = Color.FromArgb(255, 128, 128, 0)
        DefaultOptions.HourAMPMStroke = Color.FromArgb(255, 255, 255, 0)
        DefaultOptions.HourPosition = 6
        DefaultOptions.Minute = True
        DefaultOptions.MinuteSnap = 2
        DefaultOptions.MinuteFill = Color.FromArgb(255, 0, 255, 255)
        DefaultOptions.MinuteStroke = Color.FromArgb(255, 0, 128, 128)
        DefaultOptions.MinutePosition = 7
        DefaultOptions.Second = True
        DefaultOptions.SecondSnap = -1
        DefaultOptions.SecondFill = Color.FromArgb(255, 255, 0, 255)
        DefaultOptions.SecondStroke = Color.FromArgb(255, 128, 0, 128)
        DefaultOptions.SecondPosition = 8
        DefaultOptions.Fraction = 4
        DefaultOptions.FractionSnap = 0
        DefaultOptions.FractionFill = Color.FromArgb(255, 0, 255, 128)
        DefaultOptions.FractionStroke = Color.FromArgb(255, 0, 128, 64)
        DefaultOptions.FractionPosition = 9
        DefaultOptions.Week = True
        DefaultOptions.WeekSnap = 2
        DefaultOptions.WeekFill = Color.FromArgb(255, 255, 128, 0)
        DefaultOptions.WeekStroke = Color.FromArgb(255, 128, 64, 0)
        DefaultOptions.WeekPosition = 5
        DefaultOptions.DayOfWeek = True
        DefaultOptions.DayOfWeekSnap = -1
        DefaultOptions.DayOfWeekFill = Color.FromArgb(255, 128, 0, 255)
        DefaultOptions.DayOfWeekStroke = Color.FromArgb(255, 64, 0, 128)
        DefaultOptions.DayOfWeekPosition = 4
        ' DayOfYear starts off, which leaves room for all the other groups in 64 cells.
        DefaultOptions.DayOfYear = False
        DefaultOptions.DayOfYearSnap = -1
        DefaultOptions.DayOfYearFill = Color.FromArgb(255, 255, 255, 255)
        DefaultOptions.DayOfYearStroke = Color.FromArgb(255, 128, 128, 128)
        DefaultOptions.DayOfYearPosition = 3
        DefaultOptions.UnusedFill = Color.FromArgb(255, 192, 192, 192)
        DefaultOptions.UnusedStroke = Color.FromArgb(255, 192, 192, 192)
        DefaultOptions.ZeroFill = Color.FromArgb(255, 0, 0, 0)
        ' Zero cells show the stroke colour unless UseBorderAsZero is False, in which case they
        ' show ZeroFill.
        DefaultOptions.UseBorderAsZero = True
        ' A value of 16 makes each cell border 1/128 of the smaller grid side, which is 3.125
        ' pixels at 400.
        DefaultOptions.BitStrokeInverseThickness = 16
        ' Cells of 6 + 2 × 1 = 8 pixels give a 64 × 64 saved icon.
        DefaultOptions.IconFillThickness = 6
        DefaultOptions.IconStrokeThickness = 1
        ' Uses the same digit order CheckPositions uses, here giving "0126789543".
        DefaultOrder = Format(DefaultOptions.YearPosition, "") & Format(DefaultOptions.MonthPosition, "") & Format(DefaultOptions.DayPosition, "") & Format(DefaultOptions.HourPosition, "") & Format(DefaultOptions.MinutePosition, "") & Format(DefaultOptions.SecondPosition, "") & Format(DefaultOptions.FractionPosition, "") & Format(DefaultOptions.WeekPosition, "") & Format(DefaultOptions.DayOfWeekPosition, "") & Format(DefaultOptions.DayOfYearPosition, "")
        DefaultWindowOptions.AlwaysOnTop = False
        DefaultWindowOptions.BackgroundColour = Color.FromArgb(255, 128, 128, 128)
        DefaultWindowOptions.IconTimestamp = True
        DefaultWindowOptions.MainWindowState = Windows.WindowState.Normal
        ' The default width is 400 pixels of grid plus the two side borders; the height adds one
        ' bottom border and the title bar. 149, 149 is the default top-left corner.
        DefaultWindowOptions.MainWindowWidth = CInt(400 + 2 * BorderW)
        DefaultWindowOptions.MainWindowHeight = CInt(400 + BorderW + TitleH)
        DefaultWindowOptions.MainWindowLeft = 149
        DefaultWindowOptions.MainWindowTop = 149
        DefaultWindowOptions.NotificationAreaIcon = True
        DefaultWindowOptions.OptionWindowSetHFill = Color.FromArgb(255, 0, 255, 0)
        DefaultWindowOptions.OptionWindowSetHStroke = Color.FromArgb(255, 0, 128, 0)
        DefaultWindowOptions.OptionWindowSetHAlternate = False
        DefaultWindowOptions.OptionWindowSetHReverse = False
        DefaultWindowOptions.OptionWindowSetHActiveOnly = True
        DefaultWindowOptions.OptionWindowSetLFill = Color.FromArgb(255, 0, 255, 0)
        DefaultWindowOptions.OptionWindowSetLStroke = Color.FromArgb(255, 64, 192, 64)
        DefaultWindowOptions.OptionWindowSetLAlternate = False
        DefaultWindowOptions.OptionWindowSetLReverse = False
        DefaultWindowOptions.OptionWindowSetLActiveOnly = True
    End Sub

    ''' <summary>
    ''' Draws one group into the cells from StartingBit onward. The first UnusedBits cells get the
    ''' unused colours; the next UsedBits cells show the lowest UsedBits bits of Value, most
    ''' significant first, so b = 0, the lowest bit, lands in the last cell. Each cell's colours are
    ''' also written into both icon buffers, and every lit cell adds its power of two to TByte. Bits
    ''' of Value above UsedBits are never drawn.
    ''' </summary>
    Private Sub UpdateBits(StartingBit As Integer, UnusedBits As Integer, UsedBits As Integer, Value As Integer, FillColour As Color, StrokeColour As Color)
        'Update the correspondent bits into the bit pattern
        'Parameters:
        '   StartingBit: the value that represent which are the starting bit of the group to be analized
        '   UnusedBits and UsedBits: respectively the number of unused and used bits
        '   Value: the value to be rappresented
        '   FillColour and StrokeColour: the fill colour and the stroke colour for the used bits

        Dim ib As Integer

        'Analyze all the considered bits in a cycle
        For b As Integer = 0 To UnusedBits + UsedBits - 1
            'The real position of the actual bit in the 64 bits pattern
            ib = StartingBit + UnusedBits + UsedBits - b - 1

            ' Cells past 63 are dropped. A group's lowest bits sit at its end, so a group that
            ' runs off the grid loses its least significant bits first. For example, 6 bits
            ' starting at cell 60 keep bits 5 to 2 in cells 60 to 63 and drop bits 1 and 0.
            If ib < 64 Then 'If ib >=64, the bit is out of the bit pattern, so ignore it

                ' b counts from the group's end, so a b at or above UsedBits falls in the leading
                ' padding. For example, Month at cell 16 with 4 padding cells and Value 10 (binary
                ' 1010): b 0 to 3 reach cells 23, 22, 21 and 20 as 0, 1, 0 and 1, and b 4 to 7 pad
                ' cells 19 to 16.
                If b >= UsedBits Then
                    'The bit is one of the unused ones, so set its colour as it is used as unused
                    Bit(ib).Fill = New SolidColorBrush(Options.UnusedFill)
                    Bit(ib).Stroke = New SolidColorBrush(Options.UnusedStroke)
                    UpdateIconData(ib, Options.UnusedFill, Options.UnusedStroke)
                Else
                    'The bit is one of the used ones
                    If (Value And CInt(2 ^ b)) = 0 Then
                        'The bit is 0, so it is filled as zero
                        If Options.UseBorderAsZero Then
                            ' With UseBorderAsZero, a zero cell is painted entirely in the stroke
                            ' colour, in the grid and in the icon, so it shows as a solid block of
                            ' the border colour.
                            Bit(ib).Fill = New SolidColorBrush(StrokeColour)
                            UpdateIconData(ib, StrokeColour, StrokeColour)
                        Else
                            Bit(ib).Fill = New SolidColorBrush(Options.ZeroFill)
                            UpdateIconData(ib, Options.ZeroFill, StrokeColour)
                        End If
                    Else
                        'The bit is 1, so it is filled as active one
                        Bit(ib).Fill = New SolidColorBrush(FillColour)
                        ' Cell ib is bit 7 - (ib And 7) of byte ib \ 8; in the month example,
                        ' cells 20 and 22 add 8 and 2, so TByte(2) = 10. Adding works like Or
                        ' because groups never overlap within a tick and TByte starts each tick at
                        ' zero.
                        TByte(ib \ 8) += CByte(2 ^ (7 - (ib And 7)))
                        UpdateIconData(ib, FillColour, StrokeColour)
                    End If
                    Bit(ib).Stroke = New SolidColorBrush(StrokeColour)
                End If

            End If
        Next

    End Sub

    ''' <summary>
    ''' Paints the square of cell b in the BGRA32 buffer IconData. Each cell is CxFull = Fill + 2 ×
    ''' Stroke pixels on a side, and the image is 8 × CxFull pixels wide, so one pixel row takes
    ''' Stride = CxFull × 8 × 4 bytes. With the defaults 6 and 1, cells are 8 px, the icon is 64 × 64
    ''' and a row is 256 bytes. Cell 9 starts at (1 × 8 + 0) × 256 + 1 × 8 × 4 = 2080.
    ''' </summary>
    Private Sub UpdateIconData(b As Integer, BitFill As Color, BitStroke As Color)
        'Updates the data of the icon array, calling the legacy format one too
        Dim Stride As Integer
        Dim CxFull, Offset As Integer
        Dim r As Color

        CxFull = Options.IconFillThickness + 2 * Options.IconStrokeThickness
        Stride = CxFull * 32
        ' The legacy buffer gets only the fill colour, at column b And 7 and row 7 - b \ 8, so
        ' grid row 0 becomes legacy row 7.
        UpdateLegacyIconData(b And 7, 7 - b \ 8, BitFill)
        For yy As Integer = 0 To CxFull - 1
            Offset = ((b \ 8) * CxFull + yy) * Stride + (b And 7) * CxFull * 4
            For xx As Integer = 0 To CxFull - 1
                ' The outer IconStrokeThickness pixels on each side take the stroke colour, and
                ' the inner square takes the fill. With stroke 0 the whole cell is fill; with the
                ' defaults, pixels 0 and 7 of each row and column are border.
                If xx < Options.IconStrokeThickness Or xx > CxFull - 1 - Options.IconStrokeThickness Or yy < Options.IconStrokeThickness Or yy > CxFull - 1 - Options.IconStrokeThickness Then
                    r = BitStroke
                Else
                    r = BitFill
                End If
                ' Bytes go in B, G, R, A order to match the PixelFormats.Bgra32 used when the
                ' bitmap is created.
                IconData(Offset) = r.B
                IconData(Offset + 1) = r.G
                IconData(Offset + 2) = r.R
                IconData(Offset + 3) = r.A

                Offset = Offset + 4
            Next
        Next
    End Sub

    ''' <summary>
    ''' Paints one cell into three blocks of LegacyIconData, as squares of 2, 4 and 6 pixels. Each
    ''' pixel takes three bytes in B, G, R order, so the colour's alpha is not written. Row strides
    ''' are 48, 96 and 144 bytes, that is 16, 32 and 48 pixels or eight cells per row. Each block
    ''' starts at its own fixed offset, and coordinates outside 0 to 7 are ignored.
    ''' </summary>
    Private Sub UpdateLegacyIconData(x As Integer, y As Integer, Colour As Color)
        ' Updates the legacy icon data, used by the notification area icon
        If x < 0 Or x > 7 Then Exit Sub
        If y < 0 Or y > 7 Then Exit Sub
        Dim xx As Integer
        Dim yy As Integer
        Dim b As Integer

        For yy = 0 To 1
            For xx = 0 To 1
                ' In the 2-pixel block a cell row is 2 × 48 = 96 bytes and a cell column is 2 × 3
                ' = 6 bytes; cell x 1, y 2 starts at 94 + 192 + 6 = 292.
                b = 94 + 96 * y + 48 * yy + 6 * x + 3 * xx
                LegacyIconData(b) = Colour.B
                LegacyIconData(b + 1) = Colour.G
                LegacyIconData(b + 2) = Colour.R
            Next
        Next

        For yy = 0 To 3
            For xx = 0 To 3
                ' The 4-pixel block uses the same layout: 12 bytes per cell column, 96 per pixel
                ' row and 384 per cell row.
                b = 966 + 384 * y + 96 * yy + 12 * x + 3 * xx
                LegacyIconData(b) = Colour.B
                LegacyIconData(b + 1) = Colour.G
                LegacyIconData(b + 2) = Colour.R
            Next
        Next

        For yy = 0 To 5
            For xx = 0 To 5
                ' The 6-pixel block uses 18 bytes per cell column, 144 per pixel row and 864 per
                ' cell row.
                b = 4206 + 864 * y + 144 * yy + 18 * x + 3 * xx
                LegacyIconData(b) = Colour.B
                LegacyIconData(b + 1) = Colour.G
                LegacyIconData(b + 2) = Colour.R
            Next
        Next

    End Sub

    ''' <summary>
    ''' Runs after the first render, when ActualWidth and ActualHeight are known, and sets things up
    ''' in an order each step relies on. It measures the chrome, picks the icon path, sets the title
    ''' and size, and builds defaults from the measures. It then creates the 64 cells, loads the
    ''' INI, lays out the window, loads the legacy icon bytes and builds the tray. Only then does it
    ''' start the timer, whose first tick needs all of these.
    ''' </summary>
    Private Sub MainWindow_ContentRendered(sender As Object, e As System.EventArgs) Handles Me.ContentRendered
        Dim i As Integer
        HomePath = My.Application.Info.DirectoryPath
        ' Ensures exactly one trailing backslash so that file names can be appended directly.
        If Not HomePath.EndsWith("\") Then HomePath += "\"
        BorderW = (Me.ActualWidth - grdTheGeekClock.ActualWidth) / 2
        TitleH = Me.ActualHeight - grdTheGeekClock.ActualHeight - BorderW
        ' Exactly one command-line argument, at index 1 after the program path, is taken as the
        ' icon path. "clock" becomes "clock.png", and "x.PNG" becomes "x.PNG.png" because the test
        ' is case-sensitive. A bare file name has an empty directory, which Directory.Exists
        ' reports as missing, so it also falls back to the home path.
        If UBound(Environment.GetCommandLineArgs) = 1 Then
            IconPath = Environment.GetCommandLineArgs(1)
            If Not IconPath.EndsWith(".png") Then IconPath += ".png"
            If System.IO.Directory.Exists(System.IO.Path.GetDirectoryName(IconPath)) = False Then       ' If the icon path does not exist, then use the home path, with standard icon file name
                IconPath = HomePath & My.Application.Info.ProductName & ".png"
            End If
        Else
            IconPath = HomePath & My.Application.Info.ProductName & ".png"
        End If
        ' Shows the target file; each changed tick replaces this tooltip with the timestamped name
        ' when that option is on.
        cmdSaveIcon.ToolTip = "In """ & IconPath & """"
        Me.Title = Me.Title.Replace("#.#.#", AppVersion)
        Me.Width = 400 + 2 * BorderW
        Me.Height = 400 + BorderW + TitleH
        ' The minimum height fits the button stack plus the chrome and 2 pixels. The minimum width
        ' fits a 128-pixel grid, 16 pixels per cell.
        Me.MinHeight = stpButtons.ActualHeight + BorderW + TitleH + 2
        Me.MinWidth = 128 + 2 * BorderW

        ' Must come after BorderW and TitleH are measured and before LoadINI, which starts from
        ' these defaults.
        SetDefaultOptions()

        'Draw (only one time) the background rectangles
        For i = 0 To 63
            ' Created once and reused by every tick, which only swaps brushes. ZIndex -1 keeps the
            ' cells behind the grid's other children. The grey matches the colour the tick uses
            ' for cells that no group reaches.
            Bit(i) = New System.Windows.Shapes.Rectangle
            Bit(i).Fill = New SolidColorBrush(Color.FromArgb(255, 192, 192, 192))
            Bit(i).SetValue(Panel.ZIndexProperty, -1)
            Bit(i).SetValue(Grid.ColumnProperty, i And 7)
            Bit(i).SetValue(Grid.RowProperty, i \ 8)
            Bit(i).Stroke = New SolidColorBrush(Color.FromArgb(255, 192, 192, 192))
            grdTheGeekClock.Children.Add(Bit(i))
        Next

        'Load options and previous setting from the INI file (or set it to default)
        LoadINI()

        'Set the correct sizes and positions for the GUI items
        MainWindow_SizeChanged(Me, Nothing)

        'Create the old icon pack
        WindowOptionsChanged = False
        ' Startup resizing fired the size and location handlers, which set WindowOptionsChanged;
        ' it was just cleared so that closing without user changes skips SaveINI. The embedded
        ' icon's bytes are then read into LegacyIconData, which UpdateLegacyIconData repaints in
        ' place and the tray icon is built from.
        Application.GetResourceStream(New Uri("Graphics/TheGeekClock.ico", UriKind.Relative)).Stream.Read(LegacyIconData, 0, UBound(LegacyIconData))

        'Create (only one time) the tray icon
        mnuTrayCopy = New System.Windows.Forms.ToolStripMenuItem(lblCopy.Content.ToString.Replace("_", ""), System.Drawing.Image.FromStream(Application.GetResourceStream(New Uri("Graphics/cmdCopy.png", UriKind.Relative)).Stream), AddressOf mnuTray_Click)
        mnuTraySep1 = New System.Windows.Forms.ToolStripSeparator
        mnuTraySaveIcon = New System.Windows.Forms.ToolStripMenuItem(lblSaveIcon.Content.ToString.Replace("_", ""), System.Drawing.Image.FromStream(Application.GetResourceStream(New Uri("Graphics/TheGeekClock.ico", UriKind.Relative)).Stream), AddressOf mnuTray_Click)
        mnuTraySaveIcon.AutoToolTip = True
        mnuTrayOptions = New System.Windows.Forms.ToolStripMenuItem(lblOptions.Content.ToString.Replace("_", ""), System.Drawing.Image.FromStream(Application.GetResourceStream(New Uri("Graphics/cmdOptions.png", UriKind.Relative)).Stream), AddressOf mnuTray_Click)
        mnuTrayAbout = New System.Windows.Forms.ToolStripMenuItem(lblAbout.Content.ToString.Replace("_", ""), System.Drawing.Image.FromStream(Application.GetResourceStream(New Uri("Graphics/cmdAbout.png", UriKind.Relative)).Stream), AddressOf mnuTray_Click)
        mnuTraySep2 = New System.Windows.Forms.ToolStripSeparator
        mnuTrayToggleVisibility = New System.Windows.Forms.ToolStripMenuItem("Show/hide the main window", System.Drawing.Image.FromStream(Application.GetResourceStream(New Uri("Graphics/mnuTrayToggleVisibility.png", UriKind.Relative)).Stream), AddressOf mnuTray_Click)
        mnuTrayToggleVisibility.Font = New System.Drawing.Font(mnuTrayToggleVisibility.Font.Name, mnuTrayToggleVisibility.Font.Size, System.Drawing.FontStyle.Bold)
        mnuTrayExit = New System.Windows.Forms.ToolStripMenuItem("Close TheGeekClock", System.Drawing.Image.FromStream(Application.GetResourceStream(New Uri("Graphics/mnuTrayExit.png", UriKind.Relative)).Stream), AddressOf mnuTray_Click)
        TrayMenu = New System.Windows.Forms.ContextMenuStrip
        TrayMenu.Items.AddRange(New System.Windows.Forms.ToolStripItem() {mnuTrayCopy, mnuTraySep1, mnuTraySaveIcon, mnuTrayOptions, mnuTrayAbout, mnuTraySep2, mnuTrayToggleVisibility, mnuTrayExit})
        Tray = New System.Windows.Forms.NotifyIcon
        ' Clicks on the icon itself go to the same handler with the NotifyIcon as sender; that
        ' sender matches no item text and reaches Case Else.
        AddHandler Tray.Click, AddressOf mnuTray_Click
        Tray.ContextMenuStrip = TrayMenu
        Tray.Text = Me.Title
        Tray.Visible = WindowOptions.NotificationAreaIcon
        ' The icon starts from the unchanged resource bytes until a tick with a new value rebuilds
        ' it.
        Tray.Icon = New System.Drawing.Icon(New IO.MemoryStream(LegacyIconData))

        'Start the clock
        Dim tmrTheGeekClock As New DispatcherTimer
        AddHandler tmrTheGeekClock.Tick, AddressOf tmrTheGeekClock_Tick
        ' A 1 ms interval makes the timer tick as often as the UI thread allows, and all tick work
        ' runs on that thread.
        tmrTheGeekClock.Interval = New TimeSpan(0, 0, 0, 0, 1)
        tmrTheGeekClock.Start()

    End Sub

    ''' <summary>
    ''' Disposing the NotifyIcon removes it from the notification area. Only WindowOptionsChanged
    ''' decides whether SaveINI runs here.
    ''' </summary>
    Private Sub MainWindow_Closing(sender As Object, e As System.ComponentModel.CancelEventArgs) Handles Me.Closing
        Tray.Dispose()
        If WindowOptionsChanged Then SaveINI()
    End Sub

    ''' <summary>
    ''' F1 opens the manual through the same handler as the About button.
    ''' </summary>
    Private Sub MainWindow_KeyDown(sender As Object, e As System.Windows.Input.KeyEventArgs) Handles Me.KeyDown
        'Keydown event
        If e.Key = Key.F1 Then cmdAbout_Click(Me, Nothing)
    End Sub

    ''' <summary>
    ''' Handles both moves and resizes. With real event arguments it records the state, left and top
    ''' for the INI. When called with Nothing, as cmdOptions_Click does, it only docks the owned
    ''' window. Docking happens only when there is exactly one owned window and the state is Normal.
    ''' </summary>
    Private Sub MainWindow_LocationChanged(sender As Object, e As System.EventArgs) Handles Me.LocationChanged, Me.SizeChanged
        If Not IsNothing(e) Then
            WindowOptionsChanged = True
            WindowOptions.MainWindowState = Me.WindowState
            WindowOptions.MainWindowLeft = Me.Left
            WindowOptions.MainWindowTop = Me.Top
        End If

        ' The owned window goes to the right if it fits in the work area, otherwise to the left if
        ' it stays at or right of 0, otherwise over the grid's top-right corner under the title
        ' bar. For example, with the main window at left 1500 and 416 wide, a 300-wide owned
        ' window and a 1920-wide work area, 1500 + 416 + 300 = 2216 > 1920. Since 1500 - 300 =
        ' 1200 ≥ 0, it goes left at 1200.
        If Me.OwnedWindows.Count = 1 And Me.WindowState = WindowState.Normal Then
            If Me.Left + Me.ActualWidth + Me.OwnedWindows(0).ActualWidth <= SystemParameters.WorkArea.Width Then
                Me.OwnedWindows(0).Left = Me.Left + Me.ActualWidth
                Me.OwnedWindows(0).Top = Me.Top
            ElseIf Me.Left - Me.OwnedWindows(0).ActualWidth >= 0 Then
                Me.OwnedWindows(0).Left = Me.Left - Me.OwnedWindows(0).ActualWidth
                Me.OwnedWindows(0).Top = Me.Top
            Else
                Me.OwnedWindows(0).Left = Me.Left + Me.ActualWidth - Me.OwnedWindows(0).ActualWidth - BorderW
                Me.OwnedWindows(0).Top = Me.Top + TitleH
            End If
        End If
    End Sub

    Private Sub MainWindow_MouseLeave(sender As Object, e As System.Windows.Input.MouseEventArgs) Handles Me.MouseLeave
        ' Hides the button panel's background whenever the pointer leaves the window.
        stpBackground.Visibility = Windows.Visibility.Hidden
    End Sub

    Private Sub MainWindow_MouseMove(sender As Object, e As System.Windows.Input.MouseEventArgs) Handles Me.MouseMove
        ' SizeChanged always sets WindowOptionsChanged, so the flag is saved and restored around
        ' the call. Hovering near the buttons therefore never causes a save on close.
        Dim savedWindowOptionsChanged As Boolean = WindowOptionsChanged
        ' The hot zone is the button stack's bounds widened by 42 pixels on every side, measured
        ' in the stack's own coordinates.
        If e.GetPosition(stpButtons).X > -42 And e.GetPosition(stpButtons).Y > -42 And e.GetPosition(stpButtons).X < stpButtons.RenderSize.Width + 42 And e.GetPosition(stpButtons).Y < stpButtons.RenderSize.Height + 42 Then
            MainWindow_SizeChanged(Me, Nothing)
            WindowOptionsChanged = savedWindowOptionsChanged
            stpBackground.Visibility = Windows.Visibility.Visible
        Else
            stpBackground.Visibility = Windows.Visibility.Hidden
        End If
    End Sub

    ''' <summary>
    ''' Recomputes the cell border width and the copy button's visibility, and records the state,
    ''' width and height for the INI. It does nothing before the 64 cells exist, so size changes
    ''' early in ContentRendered are ignored. It is also called directly with Nothing after loading
    ''' and on mouse moves.
    ''' </summary>
    Public Sub MainWindow_SizeChanged(sender As Object, e As System.Windows.SizeChangedEventArgs) Handles Me.SizeChanged
        'Adjusts the GUI items to the new window size
        Dim b As Double = Math.Min(grdTheGeekClock.ActualHeight, grdTheGeekClock.ActualWidth)
        If Not IsNothing(Bit(0)) Then
            WindowOptionsChanged = True
            WindowOptions.MainWindowState = Me.WindowState
            WindowOptions.MainWindowWidth = Me.Width
            WindowOptions.MainWindowHeight = Me.Height
            ' Centres the button stack vertically inside its background.
            stpButtons.Margin = New Thickness(0, (stpBackground.ActualHeight - stpButtons.ActualHeight) / 2, 0, 0)
            ' The border is the smaller grid side divided by 8 × BitStrokeInverseThickness, so 400
            ' / (16 × 8) = 3.125 pixels. A setting under 2 gives no border at all.
            If Options.BitStrokeInverseThickness < 2 Then
                b = 0
            Else
                b = b / (Options.BitStrokeInverseThickness * 8)
            End If
            For i As Integer = 0 To 63
                Bit(i).StrokeThickness = b
            Next i
            ' cmdCopy shows only when the window is wider than the widest button stack seen, plus
            ' both borders and 16 pixels.
            If Me.ActualWidth > ButtonsWidth + 2 * BorderW + 16 Then
                cmdCopy.Visibility = Windows.Visibility.Visible
            Else
                cmdCopy.Visibility = Windows.Visibility.Collapsed
            End If
        End If
    End Sub

    ''' <summary>
    ''' Opens ReadMe.pdf from the program folder with the shell's associated viewer. Any failure,
    ''' such as a missing file or no viewer, is reported in a warning box instead of being thrown.
    ''' </summary>
    Private Sub cmdAbout_Click(sender As Object, e As Windows.RoutedEventArgs) Handles cmdAbout.Click
        Try
            Process.Start(HomePath & "ReadMe.pdf")
        Catch ex As Exception
            MsgBox("" & My.Application.Info.ProductName & " can not open the user manual " & vbNewLine & """" & HomePath & "ReadMe.pdf"":" & vbNewLine & ex.Message & vbNewLine & vbNewLine & "Restore it from a distribution of """ & Me.Title & """.", MsgBoxStyle.Exclamation, "" & My.Application.Info.ProductName & " - Warning!")
        End Try
    End Sub

    ''' <summary>
    ''' Builds a text report of the pattern last drawn, from T, N, TByte, cmdCopyL1 and
    ''' BitMapLegend, so every section describes the same tick, and puts it on the clipboard.
    ''' </summary>
    Private Sub cmdCopy_Click(sender As Object, e As Windows.RoutedEventArgs) Handles cmdCopy.Click
        Dim Report As String = "[" & Me.Title & "]" & vbNewLine & vbNewLine
        If Options.UTC Then
            ' UTC mode writes a literal Z. Local mode writes the offset, such as +02:00, and a
            ' whole-hour offset then loses its last three characters to become +02.
            Report &= "[ISO8601]" & vbNewLine & Format(T, "yyyy-MM-ddTHH:mm:ss.fffZ")
        Else
            Report &= "ISO 8601: " & Format(T, "yyyy-MM-ddTHH:mm:ss.fffzzz")
        End If
        If Report.EndsWith("00") Then Report = Strings.Left(Report, Len(Report) - 3)
        Report &= vbNewLine & vbNewLine & "[Hex]" & vbNewLine
        Report = Report & cmdCopyL1.Text & vbNewLine & vbNewLine
        Report &= "[Dec]" & vbNewLine
        ' Prints N in at most 20 digits with thousands groups. Then come its high and low 32-bit
        ' halves, from division by 2^32 and a mask of 2^32 - 1. Last come four 16-bit words from
        ' byte pairs with the first byte high, so bytes 1 and 2 give 258.
        Report = Report & "UInt64: " & Format(N, "00,000,000,000,000,000,000") & vbNewLine
        Report = Report & "UInt32: " & Format(N \ 4294967296UL, "0,000,000,000") & vbNewLine & "        " & Format(N And 4294967295UL, "0,000,000,000") & vbNewLine
        Report = Report & "UInt16: " & Format(256 * CInt(TByte(0)) + TByte(1), "00,000") & vbNewLine & "        " & Format(256 * CInt(TByte(2)) + TByte(3), "00,000") & vbNewLine & "        " & Format(256 * CInt(TByte(4)) + TByte(5), "00,000") & vbNewLine & "        " & Format(256 * CInt(TByte(6)) + TByte(7), "00,000") & vbNewLine
        Report &= "  Byte: "
        For i As Integer = 0 To 7
            Report = Report & Format(TByte(i), "000") & " "
        Next
        Report = Trim(Report) & vbNewLine & vbNewLine
        Report &= "[Bin]" & vbNewLine
        ' Each byte is printed most significant bit first, so the eight lines match the eight grid
        ' rows. The bitmap section below cuts BitMapLegend into the same rows.
        For j As Integer = 0 To 7
            For i As Integer = 7 To 0 Step -1
                Report &= Format((TByte(j) And CInt(2 ^ i)) \ CInt(2 ^ i))
            Next
            Report &= vbNewLine
        Next
        Report &= vbNewLine & "[Bitmap]" & vbNewLine
        For j As Integer = 0 To 7
            Report = Report & Mid(BitMapLegend, 1 + j * 8, 8) & vbNewLine
        Next

        Report &= vbNewLine & "[Legend]" & vbNewLine
        Report &= "Y:Year" & vbNewLine
        Report &= "M:Month" & vbNewLine
        Report &= "D:Day" & vbNewLine
        Report &= "p:AM/PM" & vbNewLine
        Report &= "h:Hour" & vbNewLine
        Report &= "m:Minute" & vbNewLine
        Report &= "s:Second" & vbNewLine
        Report &= "f:Fraction" & vbNewLine
        Report &= "W:Week" & vbNewLine
        Report &= "w:DayOfWeek" & vbNewLine
        Report &= "y:DayOfYear" & vbNewLine
        Report &= "U:Unused" & vbNewLine

        Try
            ' Setting the clipboard can throw when another program holds it; the report is then
            ' dropped with a beep.
            Clipboard.SetText(Report)
        Catch ex As Exception 'If the clipboard is occupied by another program, the app could be blocked
            Beep()
        End Try

    End Sub

    ''' <summary>
    ''' Disables the button, which also disables the tray item through IsEnabledChanged. It then
    ''' makes the new window owned by this one so the docking code finds it in OwnedWindows, docks
    ''' it and shows it modeless.
    ''' </summary>
    Private Sub cmdOptions_Click(sender As Object, e As Windows.RoutedEventArgs) Handles cmdOptions.Click
        Dim FO As New frmOptions
        cmdOptions.IsEnabled = False
        FO.Owner = Window.GetWindow(Me)
        MainWindow_LocationChanged(Me, Nothing) 'Move the Options form to a correct place in relation to the MainWindow
        FO.Show()
    End Sub

    Private Sub cmdOptions_IsEnabledChanged(sender As System.Object, e As System.Windows.DependencyPropertyChangedEventArgs) Handles cmdOptions.IsEnabledChanged
        'Synchronize the menu item with the Options command button
        mnuTrayOptions.Enabled = cmdOptions.IsEnabled
    End Sub


    ''' <summary>
    ''' Encodes the current IconData as a square PNG 8 × CxFull pixels wide at 96 dpi. The stride is
    ''' CxFull × 32 bytes, that is 8 cells × 4 bytes per pixel column. FileMode.Create replaces any
    ''' existing file of that name.
    ''' </summary>
    Private Sub cmdSaveIcon_Click(sender As Object, e As System.Windows.RoutedEventArgs) Handles cmdSaveIcon.Click
        Dim bs As BitmapSource = BitmapSource.Create(8 * (Options.IconFillThickness + 2 * Options.IconStrokeThickness), 8 * (Options.IconFillThickness + 2 * Options.IconStrokeThickness), 96, 96, PixelFormats.Bgra32, Nothing, IconData, (Options.IconFillThickness + 2 * Options.IconStrokeThickness) * 32)

        Dim SavePath As String = IconPath
        ' With the timestamp option, the name becomes IconPath without ".png", then " [", then the
        ' time with dots for colons, then "].png". A whole-hour offset first loses its ":00", and
        ' UTC mode ends in Z. Colons cannot appear in Windows file names.
        If WindowOptions.IconTimestamp Then
            If Options.UTC Then
                SavePath = Format(T, "yyyy-MM-ddTHH.mm.ss.fffZ")
            Else
                SavePath = Format(T, "yyyy-MM-ddTHH.mm.ss.fffzzz")
            End If
            If SavePath.EndsWith("00") Then SavePath = Strings.Left(SavePath, Len(SavePath) - 3)
            SavePath = SavePath.Replace(":", ".")
            SavePath = Strings.Left(IconPath, Len(IconPath) - 4) & " [" & SavePath & "].png"
        End If

        Using stream As New IO.FileStream(SavePath, IO.FileMode.Create)
            Dim encoder As New PngBitmapEncoder()
            encoder.Frames.Add(BitmapFrame.Create(bs))
            encoder.Save(stream)
        End Using
    End Sub

    ''' <summary>
    ''' Dispatches on sender.ToString, which for a menu item is its text. Toggling either minimises
    ''' the window and hides its taskbar button, or restores both.
    ''' </summary>
    Private Sub mnuTray_Click(sender As Object, e As EventArgs)
        'Execute the action in response of a tray icon or menu click
        Select Case sender.ToString
            Case mnuTrayCopy.Text
                cmdCopy_Click(Me, Nothing)
            Case mnuTraySaveIcon.Text
                cmdSaveIcon_Click(Me, Nothing)
            Case mnuTrayOptions.Text
                cmdOptions_Click(Me, Nothing)
            Case mnuTrayAbout.Text
                cmdAbout_Click(Me, Nothing)
            Case mnuTrayToggleVisibility.Text
                If Me.WindowState = Windows.WindowState.Minimized Then
                    Me.WindowState = Windows.WindowState.Normal
                    Me.ShowInTaskbar = True
                Else
                    Me.WindowState = Windows.WindowState.Minimized
                    Me.ShowInTaskbar = False
                End If
            Case mnuTrayExit.Text
                Me.Close()
            Case Else
                ' A click on the icon toggles the window the same way, but not while its context
                ' menu is showing.
                If Not Tray.ContextMenuStrip.Visible Then
                    If Me.WindowState = Windows.WindowState.Minimized Then
                        Me.WindowState = Windows.WindowState.Normal
                        Me.ShowInTaskbar = True
                    Else
                        Me.WindowState = Windows.WindowState.Minimized
                        Me.ShowInTaskbar = False
                    End If
                End If
        End Select
    End Sub

    ''' <summary>
    ''' Recomputes the whole pattern from the current time. It clears TByte and the legend, then
    ''' walks positions 0 to 9 in order so each group starts where the previous active one ended. It
    ''' greys the cells left over, then rebuilds N and the hex text. The display, icons and tooltips
    ''' are refreshed only when N differs from the value shown.
    ''' </summary>
    Private Sub tmrTheGeekClock_Tick(sender As System.Object, e As System.EventArgs)
        Dim bActive As Boolean = False         'Determine if the analyzed group of bits is being used or not
        Dim FFBit As Integer = 0               'Stores the number of the "full filled" (zero points zero) bit (as an ordinal. First on the left is 0, second is 1...) stored in the bit pattern
        Dim FillColour As Color = Color.FromArgb(255, 0, 0, 0)      'Stores the bit's fill colour
        Dim LegendChar As Char = Chr(0)         'Associate to the analyzed group its legend character (Hour=h, DayOfWeek=w, DayOfYear=y...)
        Dim Pst As String = ""                  'Pattern Hex code in string form
        Dim StrokeColour As Color = Color.FromArgb(0, 0, 0, 0)      'Stores the bit's perimeter colour for the actual group of bits
        Dim UnusedBits As Integer = -1         'Stores the number of unused bits in the just analyzed group of bits (ordered from the left)
        Dim UsedBits As Integer = -1           'Stores the number of used bits in the just analyzed group of bits (ordered from the left)
        Dim Value As Integer = -1              'Contains the current value of the analyzed group of bits
        Dim i As Integer                'Variable for the for-next cycle

        'Import the time and date in local format. If necessary, adjust it to UTC format
        T = Now()
        ' Now is local time, so ToUniversalTime converts it for UTC mode.
        If Options.UTC Then T = T.ToUniversalTime

        'Mark all the group of bits as unused
        For i = 0 To 7
            ' UpdateBits adds into TByte, so TByte must start each tick at zero.
            TByte(i) = 0
        Next
        BitMapLegend = ""

        'Call for each group of bits (there are 10 groups: Year, Month, Day, Hour, Minute, Second, Fraction, Week, Day of Week, Day of Year) if it's active (Active = True), and if yes then how many unused and used bits it's characterized of, its value and the resceptive fill and perimeter colours
        For i = 0 To 9
            ' FFBit is passed so that the snap padding is computed for where this group will
            ' start.
            BitsValues(i, bActive, UnusedBits, UsedBits, Value, FillColour, StrokeColour, LegendChar, FFBit, T)
            If bActive Then
                ' The normal path draws the value as returned; only the hour in 12-hour mode takes
                ' the split path below.
                If LegendChar <> "h"c Or Options.HourISO Then
                    'If the group of bits is active and if it is not the hour in AMPM and binary coded decimal format, then update its representation in the rectangle as it is
                    UpdateBits(FFBit, UnusedBits, UsedBits, Value, FillColour, StrokeColour)
                    ' The legend gets one U per padding cell, then the group's letter once per
                    ' used cell, such as "UUUUMMMM" for the default month.
                    BitMapLegend &= StrDup(Math.Max(UnusedBits, 0), "U") & StrDup(UsedBits, LegendChar)
                Else
                    'Display the AM/PM hour flag and the binary coded decimal hour
                    If T.Hour < 12 Then
                        UpdateBits(FFBit, UnusedBits, 1, 0, Options.HourAMPMFill, Options.HourAMPMStroke)
                    Else
                        UpdateBits(FFBit, UnusedBits, 1, 1, Options.HourAMPMFill, Options.HourAMPMStroke)
                    End If
                    UpdateBits(FFBit + UnusedBits + 1, 0, 4, CInt(Val(Strings.Left(Format(T, "hh:mm t"), 2))), FillColour, StrokeColour)
                    BitMapLegend &= StrDup(UnusedBits, "U") & "phhhh"
                End If
                ' Inactive groups add nothing, so they take no cells and later groups close up.
                FFBit += UnusedBits + UsedBits
            End If
        Next

        TotalUsedBits = FFBit

        'Mark as unused the eventual empty bits in the bit pattern
        For i = FFBit To 63
            Bit(i).Fill = New SolidColorBrush(Color.FromRgb(192, 192, 192))
            Bit(i).Stroke = New SolidColorBrush(Color.FromRgb(192, 192, 192))
            UpdateIconData(i, Color.FromRgb(192, 192, 192), Color.FromRgb(192, 192, 192))
            BitMapLegend &= "U"
        Next

        'Convert the value in the bit pattern from string to 64 bit integer values
        N = 0
        ' Pst gets two hex digits per byte with a space after every second byte, such as "0A1B
        ' 2C3D 4E5F 6071 " before trimming. N adds each byte times 256^(7 - i), and 256^7 is exact
        ' as a Double.
        For i = 0 To 7
            Pst &= Right("0" & Hex(TByte(i)), 2)
            If (i And 1) = 1 Then Pst &= " "
            N += CULng(256 ^ (7 - i)) * TByte(i)
        Next

        'Updates, if necessary, the bit pattern visual representation, the icon and the tray menu
        If cmdCopyL2.Text <> Format(N, "##,###,###,###,###,###,##0") Then
            cmdCopyL1.Text = Trim(Pst)
            cmdCopyL2.Text = Format(N, "##,###,###,###,###,###,##0")
            If ButtonsWidth < stpButtons.ActualWidth Then ButtonsWidth = stpButtons.ActualWidth

            ' The window icon and the preview image share one bitmap made from IconData, with the
            ' same size and stride cmdSaveIcon_Click uses.
            Me.Icon = BitmapSource.Create(8 * (Options.IconFillThickness + 2 * Options.IconStrokeThickness), 8 * (Options.IconFillThickness + 2 * Options.IconStrokeThickness), 96, 96, PixelFormats.Bgra32, Nothing, IconData, (Options.IconFillThickness + 2 * Options.IconStrokeThickness) * 32)
            imgIcon.Source = Me.Icon
            If WindowOptions.IconTimestamp Then
                If Options.UTC Then
                    Pst = Format(T, "yyyy-MM-ddTHH.mm.ss.fffZ")
                Else
                    Pst = Format(T, "yyyy-MM-ddTHH.mm.ss.fffzzz")
                End If
                ' Drops ":00" from a whole-hour offset, so "+02:00" becomes "+02", and turns the
                ' colon of any other offset into a dot, so "+05:30" becomes "+05.30". In UTC mode
                ' the text ends in "Z" and is kept.
                If Pst.EndsWith("00") Then Pst = Strings.Left(Pst, Len(Pst) - 3)
                Pst = Pst.Replace(":", ".")
                ' The tooltip previews the name cmdSaveIcon_Click would build at this moment.
                cmdSaveIcon.ToolTip = "In """ & Strings.Left(IconPath, Len(IconPath) - 4) & " [" & Pst & "].png"""
            Else
                cmdSaveIcon.ToolTip = "In """ & IconPath & """"
            End If

            If WindowOptions.NotificationAreaIcon Then
                ' Rebuilt from LegacyIconData, which UpdateBits has just updated for this value. The
                ' icon and image they replace are disposed, so their native handles don't pile up.
                Dim OldIcon As System.Drawing.Icon = Tray.Icon, OldImage As System.Drawing.Image = mnuTraySaveIcon.Image
                Tray.Icon = New System.Drawing.Icon(New IO.MemoryStream(LegacyIconData))
                mnuTraySaveIcon.Image = Tray.Icon.ToBitmap()
                ' The old icon and image are disposed only after their replacements are in place.
                OldIcon.Dispose()
                OldImage.Dispose()
                mnuTraySaveIcon.ToolTipText = cmdSaveIcon.ToolTip.ToString
            End If
        End If

    End Sub

End Class
