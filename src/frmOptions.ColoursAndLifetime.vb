' Loads, edits and restores the settings shown in the Options window, and holds the colour maths
' used to build colour sets. When the window first renders, ContentRendered saves the owner window
' and a snapshot of Options and WindowOptions. It then fills every control, runs the change
' handlers once, and starts a 42 ms dispatcher timer. Handlers such as the combo and check box
' ones write straight into Options or WindowOptions, so the main window can show changes while
' this window is still open. On closing without ApplyChanges, the snapshot is put back and the
' main window is redrawn. RGBToHLS and HLSToARGB convert a colour to and from an {H, L, S} array,
' and ApplyColours writes a fill and stroke pair into the pickers of whichever field sits at a
' given position.
Imports System.ComponentModel
Imports System.Windows.Controls.Primitives
Imports System.Windows.Media
Imports Xceed.Wpf.Toolkit

Partial Public Class frmOptions
    Inherits System.Windows.Window

    ''' <summary>
    ''' Finds the field whose position equals n and sets its fill and stroke pickers. When
    ''' ActiveOnly is set and that field is switched off, it gives the field the unused colours
    ''' instead and returns False. If no position matches n, nothing is changed and the result stays
    ''' True. Select Case stops at the first match, so only one field is set per call.
    ''' </summary>
    Private Function ApplyColours(ByVal n As Integer, ByVal ActiveOnly As Boolean, ByVal Fill As Color, ByVal Stroke As Color) As Boolean

        ApplyColours = True

        Select Case n

            ' Year and Fraction are numbers and count as off when they are 0 or below. The other
            ' fields are Booleans.
            Case Options.YearPosition
                If ActiveOnly And Options.Year <= 0 Then
                    ApplyColours = False
                    wcpYearFill.SelectedColor = wcpUnusedFill.SelectedColor
                    wcpYearStroke.SelectedColor = wcpUnusedStroke.SelectedColor
                Else
                    wcpYearFill.SelectedColor = Fill
                    wcpYearStroke.SelectedColor = Stroke
                End If

            Case Options.MonthPosition
                If ActiveOnly And Options.Month = False Then
                    ApplyColours = False
                    wcpMonthFill.SelectedColor = wcpUnusedFill.SelectedColor
                    wcpMonthStroke.SelectedColor = wcpUnusedStroke.SelectedColor
                Else
                    wcpMonthFill.SelectedColor = Fill
                    wcpMonthStroke.SelectedColor = Stroke
                End If

            Case Options.DayPosition
                If ActiveOnly And Options.Day = False Then
                    ApplyColours = False
                    wcpDayFill.SelectedColor = wcpUnusedFill.SelectedColor
                    wcpDayStroke.SelectedColor = wcpUnusedStroke.SelectedColor
                Else
                    wcpDayFill.SelectedColor = Fill
                    wcpDayStroke.SelectedColor = Stroke
                End If

            Case Options.HourPosition
                If ActiveOnly And Options.Hour = False Then
                    ApplyColours = False
                    wcpHourFill.SelectedColor = wcpUnusedFill.SelectedColor
                    wcpHourStroke.SelectedColor = wcpUnusedStroke.SelectedColor

                    ' The AM/PM pickers take the pair crossed over (fill from stroke, stroke from
                    ' fill). In the unused case they likewise get the unused stroke as fill and
                    ' the unused fill as stroke.
                    wcpHourAMPMFill.SelectedColor = wcpUnusedStroke.SelectedColor
                    wcpHourAMPMStroke.SelectedColor = wcpUnusedFill.SelectedColor
                Else
                    wcpHourFill.SelectedColor = Fill
                    wcpHourStroke.SelectedColor = Stroke

                    wcpHourAMPMFill.SelectedColor = Stroke
                    wcpHourAMPMStroke.SelectedColor = Fill
                End If

            Case Options.MinutePosition
                If ActiveOnly And Options.Minute = False Then
                    ApplyColours = False
                    wcpMinuteFill.SelectedColor = wcpUnusedFill.SelectedColor
                    wcpMinuteStroke.SelectedColor = wcpUnusedStroke.SelectedColor
                Else
                    wcpMinuteFill.SelectedColor = Fill
                    wcpMinuteStroke.SelectedColor = Stroke
                End If

            Case Options.SecondPosition
                If ActiveOnly And Options.Second = False Then
                    ApplyColours = False
                    wcpSecondFill.SelectedColor = wcpUnusedFill.SelectedColor
                    wcpSecondStroke.SelectedColor = wcpUnusedStroke.SelectedColor
                Else
                    wcpSecondFill.SelectedColor = Fill
                    wcpSecondStroke.SelectedColor = Stroke
                End If

            Case Options.FractionPosition
                If ActiveOnly And Options.Fraction <= 0 Then
                    ApplyColours = False
                    wcpFractionFill.SelectedColor = wcpUnusedFill.SelectedColor
                    wcpFractionStroke.SelectedColor = wcpUnusedStroke.SelectedColor
                Else
                    wcpFractionFill.SelectedColor = Fill
                    wcpFractionStroke.SelectedColor = Stroke
                End If

            Case Options.WeekPosition
                If ActiveOnly And Options.Week = False Then
                    ApplyColours = False
                    wcpWeekFill.SelectedColor = wcpUnusedFill.SelectedColor
                    wcpWeekStroke.SelectedColor = wcpUnusedStroke.SelectedColor
                Else
                    wcpWeekFill.SelectedColor = Fill
                    wcpWeekStroke.SelectedColor = Stroke
                End If

            Case Options.DayOfWeekPosition
                If ActiveOnly And Options.DayOfWeek = False Then
                    ApplyColours = False
                    wcpDayOfWeekFill.SelectedColor = wcpUnusedFill.SelectedColor
                    wcpDayOfWeekStroke.SelectedColor = wcpUnusedStroke.SelectedColor
                Else
                    wcpDayOfWeekFill.SelectedColor = Fill
                    wcpDayOfWeekStroke.SelectedColor = Stroke
                End If

            Case Options.DayOfYearPosition
                If ActiveOnly And Options.DayOfYear = False Then
                    ApplyColours = False
                    wcpDayOfYearFill.SelectedColor = wcpUnusedFill.SelectedColor
                    wcpDayOfYearStroke.SelectedColor = wcpUnusedStroke.SelectedColor
                Else
                    wcpDayOfYearFill.SelectedColor = Fill
                    wcpDayOfYearStroke.SelectedColor = Stroke
                End If

        End Select

    End Function

    ''' <summary>
    ''' Field positions run from 0 to 9, one for each of the ten fields. Up is disabled at position
    ''' 0 and Down at position 9, so a field can't be moved past either end.
    ''' </summary>
    Private Sub ArrowEnabler()

        cmdYearUp.IsEnabled = Options.YearPosition > 0
        cmdYearDown.IsEnabled = Options.YearPosition < 9

        cmdMonthUp.IsEnabled = Options.MonthPosition > 0
        cmdMonthDown.IsEnabled = Options.MonthPosition < 9

        cmdDayUp.IsEnabled = Options.DayPosition > 0
        cmdDayDown.IsEnabled = Options.DayPosition < 9

        cmdHourUp.IsEnabled = Options.HourPosition > 0
        cmdHourDown.IsEnabled = Options.HourPosition < 9

        cmdMinuteUp.IsEnabled = Options.MinutePosition > 0
        cmdMinuteDown.IsEnabled = Options.MinutePosition < 9

        cmdSecondUp.IsEnabled = Options.SecondPosition > 0
        cmdSecondDown.IsEnabled = Options.SecondPosition < 9

        cmdFractionUp.IsEnabled = Options.FractionPosition > 0
        cmdFractionDown.IsEnabled = Options.FractionPosition < 9

        cmdWeekUp.IsEnabled = Options.WeekPosition > 0
        cmdWeekDown.IsEnabled = Options.WeekPosition < 9

        cmdDayOfWeekUp.IsEnabled = Options.DayOfWeekPosition > 0
        cmdDayOfWeekDown.IsEnabled = Options.DayOfWeekPosition < 9

        cmdDayOfYearUp.IsEnabled = Options.DayOfYearPosition > 0
        cmdDayOfYearDown.IsEnabled = Options.DayOfYearPosition < 9

    End Sub

    ''' <summary>
    ''' HLS holds {H in degrees, L, S} in the order RGBToHLS returns, with L and S between 0 and 1.
    ''' A is copied through unchanged.
    ''' </summary>
    Private Function HLSToARGB(ByVal A As Byte, ByVal HLS As Double()) As Color

        Dim m1 As Double
        Dim m2 As Double

        ' m2 is the top of the channel range and m1 = 2L - m2 is the bottom. For L = 0.5, S = 1
        ' this gives m2 = 1 and m1 = 0.
        If HLS(1) <= 0.5 Then
            m2 = HLS(1) * (1 + HLS(2))
        Else
            m2 = HLS(1) + HLS(2) - HLS(1) * HLS(2)
        End If

        m1 = 2 * HLS(1) - m2
        HLSToARGB.A = A

        ' With no saturation the colour is grey and every channel is L*255. For example, L = 0.5
        ' gives 128, since CByte rounds.
        If HLS(2) = 0 Then
            HLSToARGB.R = CByte(HLS(1) * 255)
            HLSToARGB.G = CByte(HLS(1) * 255)
            HLSToARGB.B = CByte(HLS(1) * 255)
        Else
            ' Red, green and blue read the hue shifted by +120, 0 and -120 degrees. Tracing H = 0,
            ' L = 0.5, S = 1: red reads hue 120, which gives m2 = 1, so 255. Green reads hue 0,
            ' which gives m1 = 0. Blue reads -120, wrapped to 240, which gives m1 = 0. The result
            ' is pure red.
            HLSToARGB.R = CByte(QQHToRGB(m1, m2, HLS(0) + 120) * 255)
            HLSToARGB.G = CByte(QQHToRGB(m1, m2, HLS(0)) * 255)
            HLSToARGB.B = CByte(QQHToRGB(m1, m2, HLS(0) - 120) * 255)
        End If

    End Function

    ''' <summary>
    ''' Returns one channel between q1 and q2 for a hue. The value rises over 0 to 60 degrees, stays
    ''' at q2 up to 180, falls over 180 to 240, and stays at q1 from 240 up.
    ''' </summary>
    Private Function QQHToRGB(ByVal q1 As Double, ByVal q2 As Double, ByVal hue As Double) As Double

        ' Only one wrap is done. That is enough for hues from 0 to 360 shifted by 120 either way,
        ' as HLSToARGB passes. A hue of exactly 360 is left as it is and gives q1, the same as hue
        ' 0.
        If hue > 360 Then
            hue -= 360
        ElseIf hue < 0 Then
            hue += 360
        End If

        If hue < 60 Then
            QQHToRGB = q1 + (q2 - q1) * hue / 60
        ElseIf hue < 180 Then
            QQHToRGB = q2
        ElseIf hue < 240 Then
            QQHToRGB = q1 + (q2 - q1) * (240 - hue) / 60
        Else
            QQHToRGB = q1
        End If

    End Function

    ''' <summary>
    ''' Scales each channel to between 0 and 1 and takes their max and min. L is their mean and S is
    ''' their spread relative to L. H is the degree angle from whichever channel is largest. Alpha
    ''' is ignored.
    ''' </summary>
    Private Function RGBToHLS(ByVal ARGBColour As Color) As Double()

        Dim Delta As Double
        Dim H As Double
        Dim L As Double
        Dim S As Double
        Dim Max As Double
        Dim Min As Double
        Dim RC As Double
        Dim GC As Double
        Dim BC As Double

        Dim ColourRed As Double = ARGBColour.R / 255
        Dim ColourGreen As Double = ARGBColour.G / 255
        Dim ColourBlue As Double = ARGBColour.B / 255

        Max = ColourRed
        If Max < ColourGreen Then
            Max = ColourGreen
        End If
        If Max < ColourBlue Then
            Max = ColourBlue
        End If

        Min = ColourRed
        If Min > ColourGreen Then
            Min = ColourGreen
        End If
        If Min > ColourBlue Then
            Min = ColourBlue
        End If

        Delta = Max - Min
        L = (Max + Min) / 2

        ' Near-equal channels are treated as grey. This keeps the division by Delta below from
        ' running on zero.
        If Math.Abs(Delta) < 0.00001 Then
            S = 0
            H = 0
        Else
            ' The divisor is taken from whichever side of L = 0.5 the colour lies on, so S stays
            ' between 0 and 1. For pure red, Max + Min = 1 and Delta = 1, so S = 1.
            If L <= 0.5 Then
                S = Delta / (Max + Min)
            Else
                S = Delta / (2 - Max - Min)
            End If

            RC = (Max - ColourRed) / Delta
            GC = (Max - ColourGreen) / Delta
            BC = (Max - ColourBlue) / Delta

            ' The hue sector starts at 0, 2 or 4 for a largest channel of red, green or blue. For
            ' example, blue (0, 0, 255) gives RC = 1, GC = 1 and BC = 0, so H = 4 + 1 - 1 = 4,
            ' which is 240 degrees.
            If ColourRed = Max Then
                H = BC - GC
            ElseIf ColourGreen = Max Then
                H = 2 + RC - BC
            Else
                H = 4 + GC - RC
            End If

            ' Only the red sector can go negative, when blue is above green. For example, (255, 0,
            ' 128) gives H = -0.502 * 60, about -30.1, which becomes about 329.9.
            H *= 60
            If H < 0 Then
                H += 360
            End If

        End If

        ' The order H, L, S matches the indices HLSToARGB reads.
        RGBToHLS = {H, L, S}

    End Function

    ''' <summary>
    ''' Runs however the window is closed. When ApplyChanges is not set, the settings snapshot from
    ''' ContentRendered is put back and the main window is updated to match it.
    ''' </summary>
    Private Sub frmOptions_Closing(ByVal sender As Object, ByVal e As CancelEventArgs) Handles Me.Closing
        If Not ApplyChanges Then
            Options = InitialOptions
            ' The icon buffer may have been sized for thicknesses typed meanwhile, so it is sized
            ' again for the restored ones, as LoadINI does.
            ReDim frmTheGeekClock.IconData(256 * (Options.IconFillThickness + 2 * Options.IconStrokeThickness) * (Options.IconFillThickness + 2 * Options.IconStrokeThickness) - 1)
            WindowOptions = InitialWindowOptions
            Tray.Visible = InitialWindowOptions.NotificationAreaIcon
            frmTheGeekClock.Topmost = InitialWindowOptions.AlwaysOnTop
            frmTheGeekClock.Background = New SolidColorBrush(InitialWindowOptions.BackgroundColour)
            ' After the restore, the main window's geometry is read back from the window itself. A
            ' move or resize made while Options was open is therefore kept, not undone along with
            ' the settings.
            WindowOptions.MainWindowState = frmTheGeekClock.WindowState
            WindowOptions.MainWindowWidth = frmTheGeekClock.Width
            WindowOptions.MainWindowHeight = frmTheGeekClock.Height
            WindowOptions.MainWindowLeft = frmTheGeekClock.Left
            WindowOptions.MainWindowTop = frmTheGeekClock.Top
            ' Redraws the cell strokes with the restored BitStrokeInverseThickness.
            frmTheGeekClock.MainWindow_SizeChanged(Me, Nothing)
        End If
        ' The main window's Options button is enabled again on every close, whether or not changes
        ' were applied.
        frmTheGeekClock.cmdOptions.IsEnabled = True
    End Sub

    ''' <summary>
    ''' Fills every control from Options and WindowOptions, then runs the change handlers once so
    ''' that dependent controls match.
    ''' </summary>
    Private Sub frmOptions_ContentRendered(ByVal sender As Object, ByVal e As EventArgs) Handles Me.ContentRendered

        ' Only a real event (e not Nothing) saves the owner and takes the snapshot. A call with no
        ' event arguments refills the controls but keeps the earlier snapshot.
        If Not IsNothing(e) Then
            frmTheGeekClock = Owner
            InitialOptions = Options
            InitialWindowOptions = WindowOptions
        End If

        txtBitStrokeInverseThickness.Text = Format(Options.BitStrokeInverseThickness)
        txtIconFillThickness.Text = Format(Options.IconFillThickness)
        txtIconStrokeThickness.Text = Format(Options.IconStrokeThickness)
        chkIconTimestamp.IsChecked = WindowOptions.IconTimestamp
        chkAlwaysOnTop.IsChecked = frmTheGeekClock.Topmost
        chkNotificationAreaIcon.IsChecked = WindowOptions.NotificationAreaIcon

        cmdUpDown_Click(Me, Nothing)
        ArrowEnabler()

        chkYear.IsChecked = (Options.Year > 0)
        ' Year values of 10 or less map to index 0, and higher values map to Year - 10. For
        ' example, Year 12 gives index 2.
        cboYearBits.SelectedIndex = Math.Max(0, Options.Year - 10)
        ' A Snap value below 0 means snapping is off for that field.
        chkYearSnap.IsChecked = (Options.YearSnap >= 0)
        chkMonth.IsChecked = Options.Month
        chkMonthSnap.IsChecked = (Options.MonthSnap >= 0)
        chkDay.IsChecked = Options.Day
        chkDaySnap.IsChecked = (Options.DaySnap >= 0)
        chkHour.IsChecked = Options.Hour
        If Options.HourISO Then
            cboHour1224.SelectedIndex = 0
        Else
            cboHour1224.SelectedIndex = 1
        End If
        chkHourSnap.IsChecked = (Options.HourSnap >= 0)
        chkMinute.IsChecked = Options.Minute
        chkMinuteSnap.IsChecked = (Options.MinuteSnap >= 0)
        chkSecond.IsChecked = Options.Second
        chkSecondSnap.IsChecked = (Options.SecondSnap >= 0)
        chkFraction.IsChecked = (Options.Fraction > 0)
        ' The box always shows a value between 2 and 65536, even when Fraction is 0 because the
        ' field is off.
        txtFraction.Text = Format(Math.Min(Math.Max(2, Options.Fraction), 65536))
        chkFractionSnap.IsChecked = (Options.FractionSnap >= 0)
        ' Shows the bits needed for Fraction, which is ceil(log2), limited to 1 through 16. For
        ' example, 100 gives 6.64, rounded up to 7. A Fraction of 0 gives a log of minus infinity
        ' and so shows 1.
        lblBitsFraction.Content = Format(Math.Max(1, Math.Min(Math.Ceiling(Math.Log(Options.Fraction) / Math.Log(2)), 16)))
        chkWeek.IsChecked = Options.Week
        chkWeekSnap.IsChecked = (Options.WeekSnap >= 0)
        chkDayOfWeek.IsChecked = Options.DayOfWeek
        chkDayOfWeekSnap.IsChecked = (Options.DayOfWeekSnap >= 0)
        chkDayOfYear.IsChecked = Options.DayOfYear
        chkDayOfYearSnap.IsChecked = (Options.DayOfYearSnap >= 0)
        If Options.UTC Then
            cboTime.SelectedIndex = 1
        Else
            cboTime.SelectedIndex = 0
        End If

        wcpYearFill.SelectedColor = Options.YearFill
        wcpYearStroke.SelectedColor = Options.YearStroke
        wcpMonthFill.SelectedColor = Options.MonthFill
        wcpMonthStroke.SelectedColor = Options.MonthStroke
        wcpDayFill.SelectedColor = Options.DayFill
        wcpDayStroke.SelectedColor = Options.DayStroke
        wcpHourFill.SelectedColor = Options.HourFill
        wcpHourStroke.SelectedColor = Options.HourStroke
        wcpHourAMPMFill.SelectedColor = Options.HourAMPMFill
        wcpHourAMPMStroke.SelectedColor = Options.HourAMPMStroke
        wcpMinuteFill.SelectedColor = Options.MinuteFill
        wcpMinuteStroke.SelectedColor = Options.MinuteStroke
        wcpSecondFill.SelectedColor = Options.SecondFill
        wcpSecondStroke.SelectedColor = Options.SecondStroke
        wcpFractionFill.SelectedColor = Options.FractionFill
        wcpFractionStroke.SelectedColor = Options.FractionStroke
        wcpWeekFill.SelectedColor = Options.WeekFill
        wcpWeekStroke.SelectedColor = Options.WeekStroke
        wcpDayOfWeekFill.SelectedColor = Options.DayOfWeekFill
        wcpDayOfWeekStroke.SelectedColor = Options.DayOfWeekStroke
        wcpDayOfYearFill.SelectedColor = Options.DayOfYearFill
        wcpDayOfYearStroke.SelectedColor = Options.DayOfYearStroke
        wcpUnusedFill.SelectedColor = Options.UnusedFill
        wcpUnusedStroke.SelectedColor = Options.UnusedStroke
        wcpZeroFill.SelectedColor = Options.ZeroFill
        chkUseBorderAsZero.IsChecked = Options.UseBorderAsZero

        ' Reads the alpha, red, green and blue hex pairs from the brush's "#AARRGGBB" text. A
        ' SolidColorBrush gives its text in that form, and Closing only ever sets one.
        wcpBackground.SelectedColor = Color.FromArgb( _
            Convert.ToByte(Mid(frmTheGeekClock.Background.ToString, 2, 2), 16), _
            Convert.ToByte(Mid(frmTheGeekClock.Background.ToString, 4, 2), 16), _
            Convert.ToByte(Mid(frmTheGeekClock.Background.ToString, 6, 2), 16), _
            Convert.ToByte(Mid(frmTheGeekClock.Background.ToString, 8, 2), 16))
        wcpHLSBaseFill.SelectedColor = WindowOptions.OptionWindowSetHFill
        wcpHLSBaseStroke.SelectedColor = WindowOptions.OptionWindowSetHStroke
        chkHLSAlternate.IsChecked = WindowOptions.OptionWindowSetHAlternate
        chkHLSReverse.IsChecked = WindowOptions.OptionWindowSetHReverse
        chkHLSActiveOnly.IsChecked = WindowOptions.OptionWindowSetHActiveOnly
        wcpMonoBaseFill.SelectedColor = WindowOptions.OptionWindowSetLFill
        wcpMonoBaseStroke.SelectedColor = WindowOptions.OptionWindowSetLStroke
        chkMonoAlternate.IsChecked = WindowOptions.OptionWindowSetLAlternate
        chkMonoReverse.IsChecked = WindowOptions.OptionWindowSetLReverse
        chkMonoActiveOnly.IsChecked = WindowOptions.OptionWindowSetLActiveOnly

        ' Ready is set only once every control holds its loaded value, just before the two
        ' handlers are run by hand.
        Ready = True

        chkBits_Changed(Me, Nothing)
        wcpColours_SelectedColorChanged(Me, Nothing)

        If Not IsNothing(e) Then
            ' OK starts disabled only on the first real render, not on a refill without event
            ' arguments.
            cmdOK.IsEnabled = False
        End If

        ' Filling the controls fires their change handlers, which set OptionsChanged. It is reset
        ' here so that loading does not count as an edit.
        OptionsChanged = False

        Dim tmrOptions As New System.Windows.Threading.DispatcherTimer
        AddHandler tmrOptions.Tick, AddressOf tmrOptions_Tick
        tmrOptions.Interval = New TimeSpan(0, 0, 0, 0, 42)
        tmrOptions.Start()
        ' The timer is held only here, so it is stopped when the window closes; else it would go
        ' on ticking for a closed window, one more for each time Options is opened.
        AddHandler Closed, Sub() tmrOptions.Stop()

    End Sub

    ''' <summary>
    ''' Index 0 is HourISO, matching how ContentRendered selects it.
    ''' </summary>
    Private Sub cboHour1224_SelectionChanged(ByVal sender As System.Object, ByVal e As System.Windows.Controls.SelectionChangedEventArgs) Handles cboHour1224.SelectionChanged
        OptionsChanged = True
        Options.HourISO = (cboHour1224.SelectedIndex = 0)
    End Sub

    ''' <summary>
    ''' Index 1 is UTC, matching how ContentRendered selects it.
    ''' </summary>
    Private Sub cboTime_SelectionChanged(ByVal sender As System.Object, ByVal e As System.Windows.Controls.SelectionChangedEventArgs) Handles cboTime.SelectionChanged
        OptionsChanged = True
        Options.UTC = (cboTime.SelectedIndex = 1)
    End Sub

    ''' <summary>
    ''' Only the check box label changes here. Index 0 is the one labelled for two digits.
    ''' </summary>
    Private Sub cboYearBits_SelectionChanged(ByVal sender As System.Object, ByVal e As System.Windows.Controls.SelectionChangedEventArgs) Handles cboYearBits.SelectionChanged
        If cboYearBits.SelectedIndex = 0 Then
            chkYear.Content = "Year (2 digits)"
        Else
            chkYear.Content = "Year (full)"
        End If
    End Sub

    ''' <summary>
    ''' Applies Topmost to the main window at once. Closing puts back the snapshot value unless
    ''' ApplyChanges is set.
    ''' </summary>
    Private Sub chkAlwaysOnTop_Changed(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles chkAlwaysOnTop.Checked, chkAlwaysOnTop.Unchecked
        OptionsChanged = True
        WindowOptions.AlwaysOnTop = chkAlwaysOnTop.IsChecked.Value
        frmTheGeekClock.Topmost = chkAlwaysOnTop.IsChecked.Value
    End Sub

End Class
