' Holds the program's shared configuration and notification-area state in one module, so any part
' of the program can reach them without passing them around. The two option structures, one for
' the clock's per-unit drawing settings and one for window and tray settings, each have a default
' instance and a current instance. The module also owns the tray icon and the context-menu items
' declared WithEvents, plus a fixed-size byte buffer. It contains only declarations; whatever
' fills the buffer, builds the menu or applies the options lives outside this module.
Imports System.Windows
Imports System.Windows.Media
Imports System.Windows.Controls
Imports System.Windows.Threading
Imports System.Windows.Forms
Imports System.Reflection

Module modTheGeekClock

#Region "Configuration"

    ''' <summary>
    ''' Every member is a value type, so assigning one instance to another copies all fields, and
    ''' changing the copy leaves the source untouched. Color resolves to the WPF
    ''' System.Windows.Media.Color through the imports, not to a Windows Forms or GDI colour.
    ''' </summary>
    Structure TheGeekClockOptions

        Public UTC As Boolean

        ''' <summary>
        ''' Year is typed Integer, as is Fraction below, while the other units use a Boolean toggle,
        ''' so code reading it gets a number rather than an on/off flag.
        ''' </summary>
        Public Year As Integer
        Public YearSnap As Integer
        Public YearFill As Color
        Public YearStroke As Color
        Public YearPosition As Integer

        Public Month As Boolean
        Public MonthSnap As Integer
        Public MonthFill As Color
        Public MonthStroke As Color
        Public MonthPosition As Integer

        Public Day As Boolean
        Public DaySnap As Integer
        Public DayFill As Color
        Public DayStroke As Color
        Public DayPosition As Integer

        Public Hour As Boolean
        Public HourISO As Boolean
        Public HourSnap As Integer
        Public HourFill As Color
        Public HourStroke As Color
        Public HourAMPMFill As Color
        Public HourAMPMStroke As Color
        Public HourPosition As Integer

        Public Minute As Boolean
        Public MinuteSnap As Integer
        Public MinuteFill As Color
        Public MinuteStroke As Color
        Public MinutePosition As Integer

        Public Second As Boolean
        Public SecondSnap As Integer
        Public SecondFill As Color
        Public SecondStroke As Color
        Public SecondPosition As Integer

        Public Fraction As Integer
        Public FractionSnap As Integer
        Public FractionFill As Color
        Public FractionStroke As Color
        Public FractionPosition As Integer

        Public Week As Boolean
        Public WeekSnap As Integer
        Public WeekFill As Color
        Public WeekStroke As Color
        Public WeekPosition As Integer

        Public DayOfWeek As Boolean
        Public DayOfWeekSnap As Integer
        Public DayOfWeekFill As Color
        Public DayOfWeekStroke As Color
        Public DayOfWeekPosition As Integer

        Public DayOfYear As Boolean
        Public DayOfYearSnap As Integer
        Public DayOfYearFill As Color
        Public DayOfYearStroke As Color
        Public DayOfYearPosition As Integer

        Public UnusedFill As Color
        Public UnusedStroke As Color
        Public ZeroFill As Color
        Public UseBorderAsZero As Boolean
        Public BitStrokeInverseThickness As Double
        Public IconFillThickness As Integer
        Public IconStrokeThickness As Integer

    End Structure

    ''' <summary>
    ''' WindowState here is the WPF enum from System.Windows, and the Double geometry fields match
    ''' WPF's device-independent window coordinates.
    ''' </summary>
    Structure GeneralOptions

        Public AlwaysOnTop As Boolean
        Public BackgroundColour As Color
        Public IconTimestamp As Boolean
        Public MainWindowState As WindowState
        Public MainWindowWidth As Double
        Public MainWindowHeight As Double
        Public MainWindowLeft As Double
        Public MainWindowTop As Double
        Public NotificationAreaIcon As Boolean
        Public OptionWindowSetHFill As Color
        Public OptionWindowSetHStroke As Color
        Public OptionWindowSetHAlternate As Boolean
        Public OptionWindowSetHReverse As Boolean
        Public OptionWindowSetHActiveOnly As Boolean
        Public OptionWindowSetLFill As Color
        Public OptionWindowSetLStroke As Color
        Public OptionWindowSetLAlternate As Boolean
        Public OptionWindowSetLReverse As Boolean
        Public OptionWindowSetLActiveOnly As Boolean

    End Structure

    ''' <summary>
    ''' Defaults and current values are separate instances, so assigning DefaultOptions to Options
    ''' restores the defaults without later edits changing DefaultOptions.
    ''' </summary>
    Public DefaultOptions As TheGeekClockOptions
    Public DefaultWindowOptions As GeneralOptions
    ''' <summary>
    ''' VB array bounds are inclusive, so this buffer holds 11502 bytes, all zero until something
    ''' writes to it.
    ''' </summary>
    Public LegacyIconData(11501) As Byte
    Public Options As TheGeekClockOptions
    Public WindowOptions As GeneralOptions
    ''' <summary>
    ''' Only Tray is created when the module initialises; the menu and its items stay Nothing until
    ''' assigned. Their Handles clauses attach only once they are set.
    ''' </summary>
    Public WithEvents Tray As New NotifyIcon
    Public WithEvents TrayMenu As ContextMenuStrip
    Public WithEvents mnuTrayCopy As ToolStripMenuItem
    Public WithEvents mnuTraySep1 As ToolStripSeparator
    Public WithEvents mnuTraySaveIcon As ToolStripMenuItem
    Public WithEvents mnuTrayOptions As ToolStripMenuItem
    Public WithEvents mnuTrayAbout As ToolStripMenuItem
    Public WithEvents mnuTraySep2 As ToolStripSeparator
    Public WithEvents mnuTrayToggleVisibility As ToolStripMenuItem
    Public WithEvents mnuTrayExit As ToolStripMenuItem

#End Region

End Module
