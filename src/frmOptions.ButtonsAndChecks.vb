' Handles the options form's preset buttons, field and snap checkboxes, display toggles and
' colour-scheme buttons. Every change to a field checkbox, snap checkbox, the year-bits combo or
' the fraction box goes to chkBits_Changed. That handler copies the whole form into Options,
' counts active fields into TotalActiveFields, and enables or disables the preset and scheme
' controls. The preset handlers raise Updating so their many assignments don't each rerun it, then
' call it once. The two scheme buttons read TotalActiveFields and the active-only, alternate and
' reverse boxes to spread lightness or hue over the ten fields through ApplyColours. OK sets
' ApplyChanges and saves the INI before closing, while Cancel only closes.
Imports System.Windows
Imports System.Windows.Media

Partial Public Class frmOptions
    Inherits Window

    ''' <summary>
    ''' Applies the All preset: all ten fields on and no snapping. Year combo index 4 becomes 14
    ''' year bits under chkBits_Changed's index plus 10 rule. The fraction is 64, and its 6-bit
    ''' label is set here because 64 is 2 to the 6th.
    ''' </summary>
    Private Sub cmdAll_Click(sender As Object, e As RoutedEventArgs) Handles cmdAll.Click
        ' Updating makes chkBits_Changed exit early, so the assignments below fire its handler
        ' without each one rewriting Options; it is cleared before the single call that follows.
        Updating = True
        chkYear.IsChecked = True
        cboYearBits.SelectedIndex = 4
        chkYearSnap.IsChecked = False
        chkMonth.IsChecked = True
        chkMonthSnap.IsChecked = False
        chkDay.IsChecked = True
        chkDaySnap.IsChecked = False
        chkHour.IsChecked = True
        cboHour1224.SelectedIndex = 0
        chkHourSnap.IsChecked = False
        chkMinute.IsChecked = True
        chkMinuteSnap.IsChecked = False
        chkSecond.IsChecked = True
        chkSecondSnap.IsChecked = False
        chkFraction.IsChecked = True
        txtFraction.Text = "64"
        lblBitsFraction.Content = "6"
        chkFractionSnap.IsChecked = False
        chkWeek.IsChecked = True
        chkWeekSnap.IsChecked = False
        chkDayOfWeek.IsChecked = True
        chkDayOfWeekSnap.IsChecked = False
        chkDayOfYear.IsChecked = True
        chkDayOfYearSnap.IsChecked = False
        Updating = False
        chkBits_Changed(Me, Nothing)
        ' Disabled here as well because chkBits_Changed returns before touching the buttons while
        ' Ready is False.
        cmdAll.IsEnabled = False
    End Sub

    ''' <summary>
    ''' Recomputes Options, TotalActiveFields and the dependent controls from the whole form rather
    ''' than from the sender, so sender and e go unused and the presets can call it with Nothing.
    ''' </summary>
    Private Sub chkBits_Changed(sender As Object, e As RoutedEventArgs) Handles chkYear.Checked, chkYear.Unchecked, chkMonth.Checked, chkMonth.Unchecked, chkDay.Checked, chkDay.Unchecked, chkHour.Checked, chkHour.Unchecked, chkMinute.Checked, chkMinute.Unchecked, chkSecond.Checked, chkSecond.Unchecked, chkFraction.Checked, chkFraction.Unchecked, txtFraction.TextChanged, chkWeek.Checked, chkWeek.Unchecked, chkDayOfWeek.Checked, chkDayOfWeek.Unchecked, chkDayOfYear.Checked, chkDayOfYear.Unchecked, cboYearBits.SelectionChanged, chkYearSnap.Checked, chkYearSnap.Unchecked, chkMonthSnap.Checked, chkMonthSnap.Unchecked, chkDaySnap.Checked, chkDaySnap.Unchecked, chkHourSnap.Checked, chkHourSnap.Unchecked, chkMinuteSnap.Checked, chkMinuteSnap.Unchecked, chkSecondSnap.Checked, chkSecondSnap.Unchecked, chkFractionSnap.Checked, chkFractionSnap.Unchecked, chkWeekSnap.Checked, chkWeekSnap.Unchecked, chkDayOfWeekSnap.Checked, chkDayOfWeekSnap.Unchecked, chkDayOfYearSnap.Checked, chkDayOfYearSnap.Unchecked
        'Both the days tab page and these events can Not fire until everything is setup.
        Dim EnableNotAll As Boolean = False
        Dim YearBits As Integer = 0
        ' Set before the guard, so changes made while Ready is False or during a preset still mark
        ' the options as changed.
        OptionsChanged = True
        If Ready = False Or Updating = True Then Exit Sub
        ' A snap value is written only when its field is checked: 0 when snapping, -1 when not.
        ' Unchecking a field leaves its last snap value in Options.
        If chkYear.IsChecked Then
            If chkYearSnap.IsChecked Then
                Options.YearSnap = 0
            Else
                Options.YearSnap = -1
            End If

        End If

        If chkMonth.IsChecked Then
            If chkMonthSnap.IsChecked Then
                Options.MonthSnap = 0
            Else
                Options.MonthSnap = -1
            End If

        End If

        If chkDay.IsChecked Then
            If chkDaySnap.IsChecked Then
                Options.DaySnap = 0
            Else
                Options.DaySnap = -1
            End If

        End If

        If chkHour.IsChecked Then
            If chkHourSnap.IsChecked Then
                Options.HourSnap = 0
            Else
                Options.HourSnap = -1
            End If

        End If

        If chkMinute.IsChecked Then
            If chkMinuteSnap.IsChecked Then
                Options.MinuteSnap = 0
            Else
                Options.MinuteSnap = -1
            End If

        End If

        If chkSecond.IsChecked Then
            If chkSecondSnap.IsChecked Then
                Options.SecondSnap = 0
            Else
                Options.SecondSnap = -1
            End If

        End If

        If chkFraction.IsChecked Then
            If chkFractionSnap.IsChecked Then
                Options.FractionSnap = 0
            Else
                Options.FractionSnap = -1
            End If

        End If

        If chkWeek.IsChecked Then
            If chkWeekSnap.IsChecked Then
                Options.WeekSnap = 0
            Else
                Options.WeekSnap = -1
            End If

        End If

        If chkDayOfWeek.IsChecked Then
            If chkDayOfWeekSnap.IsChecked Then
                Options.DayOfWeekSnap = 0
            Else
                Options.DayOfWeekSnap = -1
            End If

        End If

        If chkDayOfYear.IsChecked Then
            If chkDayOfYearSnap.IsChecked Then
                Options.DayOfYearSnap = 0
            Else
                Options.DayOfYearSnap = -1
            End If

        End If
        Options.Day = chkDay.IsChecked
        Options.DayOfWeek = chkDayOfWeek.IsChecked
        Options.DayOfYear = chkDayOfYear.IsChecked

        ' An empty box leaves Options.Fraction unchanged while the field is checked; unchecking
        ' it always stores 0. Val reads only the leading number, so text with no number gives 0,
        ' and the field then counts as inactive. The number is held to 0..65536 before CInt, so
        ' a long one can't overflow.
        If txtFraction.Text <> "" Or chkFraction.IsChecked = False Then
            If chkFraction.IsChecked Then
                Options.Fraction = CInt(Math.Min(Math.Max(Val(txtFraction.Text), 0), 65536))
            Else
                Options.Fraction = 0
            End If

        End If
        Options.Hour = chkHour.IsChecked
        Options.Minute = chkMinute.IsChecked
        Options.Month = chkMonth.IsChecked
        Options.Second = chkSecond.IsChecked
        Options.Week = chkWeek.IsChecked
        ' Year holds a bit count rather than a flag: combo index plus 10, so index 4 gives 14 and
        ' index 6 gives 16. An unchecked year stays 0 and counts as inactive below.
        If chkYear.IsChecked Then YearBits = cboYearBits.SelectedIndex + 10

        ' Index 0 would give 10, which is replaced by 7.
        If YearBits = 10 Then YearBits = 7

        Options.Year = YearBits   'these are value types, not reference types
        'If changing these from values to references, be sure to decouple it so that frmOptions doesnt show changes
        'immediately, but only when ok is clicked (value types make it much easier to undo a change).

        TotalActiveFields = 0
        ' This counts the active fields, so the result is between 0 and 10.
        If Options.Year > 0 Then TotalActiveFields += 1
        If Options.Month Then TotalActiveFields += 1
        If Options.Day Then TotalActiveFields += 1
        If Options.Hour Then TotalActiveFields += 1
        If Options.Minute Then TotalActiveFields += 1
        If Options.Second Then TotalActiveFields += 1
        If Options.Fraction > 0 Then TotalActiveFields += 1
        If Options.Week Then TotalActiveFields += 1
        If Options.DayOfWeek Then TotalActiveFields += 1
        If Options.DayOfYear Then TotalActiveFields += 1

        ' With all ten fields active, an active-only scheme covers the same fields as a full one,
        ' so both active-only boxes are disabled.
        chkHLSActiveOnly.IsEnabled = TotalActiveFields < 10
        chkMonoActiveOnly.IsEnabled = TotalActiveFields < 10

        ' Locking a box also unchecks it, so a disabled Alternate or Reverse can't stay in effect.
        ' When the count rises again the else branch only re-enables them and leaves them
        ' unchecked.
        If chkHLSActiveOnly.IsChecked AndAlso TotalActiveFields <= 4 Then chkHLSAlternate.IsChecked = False : chkHLSAlternate.IsEnabled = False Else chkHLSAlternate.IsEnabled = True
        If chkHLSActiveOnly.IsChecked AndAlso TotalActiveFields <= 2 Then chkHLSReverse.IsChecked = False : chkHLSReverse.IsEnabled = False Else chkHLSReverse.IsEnabled = True
        ' For Mono, active-only with 2 or 3 fields gives ndx 3 or 4 in cmdMonoColours_Click. There
        ' the alternate step (ndx \ 2 - 1 + ndx Mod 2) / ndx equals the plain 1 / ndx (for ndx 4,
        ' 1/4 either way), so Alternate would change nothing.
        If chkMonoActiveOnly.IsChecked AndAlso TotalActiveFields <= 3 Then chkMonoAlternate.IsChecked = False : chkMonoAlternate.IsEnabled = False Else chkMonoAlternate.IsEnabled = True
        If chkMonoActiveOnly.IsChecked AndAlso TotalActiveFields <= 2 Then chkMonoReverse.IsChecked = False : chkMonoReverse.IsEnabled = False Else chkMonoReverse.IsEnabled = True

        'All button
        If cboYearBits.SelectedIndex <> 4 Then EnableNotAll = True 'not all years selected
        If chkYear.IsChecked = False Then EnableNotAll = True 'not year
        If chkYearSnap.IsChecked Then EnableNotAll = True 'year snap
        If chkMonth.IsChecked = False Then EnableNotAll = True 'not month
        If chkMonthSnap.IsChecked Then EnableNotAll = True 'month snap
        If chkDay.IsChecked = False Then EnableNotAll = True 'not day
        If chkDaySnap.IsChecked Then EnableNotAll = True 'day snap
        If chkHour.IsChecked = False Then EnableNotAll = True 'not hour
        If chkHourSnap.IsChecked Then EnableNotAll = True 'hour snap
        If chkMinute.IsChecked = False Then EnableNotAll = True 'not minute
        If chkMinuteSnap.IsChecked Then EnableNotAll = True 'minute snap
        If chkSecond.IsChecked = False Then EnableNotAll = True 'not second
        If chkSecondSnap.IsChecked Then EnableNotAll = True 'second snap
        If chkFraction.IsChecked = False Then EnableNotAll = True 'not fraction
        ' Math.Round over Val means text such as 64.4 or 64abc still matches the preset, while an
        ' empty box reads 0 and keeps the button enabled.
        If Math.Round(Val(txtFraction.Text)) <> 64 Then EnableNotAll = True 'fraction bits wrong
        If chkFractionSnap.IsChecked Then EnableNotAll = True 'fraction snap
        If chkWeek.IsChecked = False Then EnableNotAll = True 'not week
        If chkWeekSnap.IsChecked Then EnableNotAll = True 'week snap
        If chkDayOfWeek.IsChecked = False Then EnableNotAll = True 'not day of week
        If chkDayOfWeekSnap.IsChecked Then EnableNotAll = True 'day of week snap
        If chkDayOfYear.IsChecked = False Then EnableNotAll = True 'not day of year
        If chkDayOfYearSnap.IsChecked Then EnableNotAll = True 'day of year snap
        ' cmdAll stays enabled until every compared control matches what cmdAll_Click sets;
        ' cboHour1224 is not among them.
        cmdAll.IsEnabled = EnableNotAll

        'Standard button
        EnableNotAll = cboYearBits.SelectedIndex <> 6

        ' The Standard check reuses EnableNotAll, now seeded from the year combo, and compares
        ' against cmdStd_Click's values. It expects snapping on for year through fraction,
        ' fraction 100, and week, day-of-week and day-of-year off.
        If chkYear.IsChecked = False Then EnableNotAll = True
        If chkYearSnap.IsChecked = False Then EnableNotAll = True
        If chkMonth.IsChecked = False Then EnableNotAll = True
        If chkMonthSnap.IsChecked = False Then EnableNotAll = True
        If chkDay.IsChecked = False Then EnableNotAll = True
        If chkDaySnap.IsChecked = False Then EnableNotAll = True
        If chkHour.IsChecked = False Then EnableNotAll = True
        If chkHourSnap.IsChecked = False Then EnableNotAll = True
        If chkMinute.IsChecked = False Then EnableNotAll = True
        If chkMinuteSnap.IsChecked = False Then EnableNotAll = True
        If chkSecond.IsChecked = False Then EnableNotAll = True
        If chkSecondSnap.IsChecked = False Then EnableNotAll = True
        If chkFraction.IsChecked = False Then EnableNotAll = True
        If Math.Round(Val(txtFraction.Text)) <> 100 Then EnableNotAll = True
        If chkFractionSnap.IsChecked = False Then EnableNotAll = True
        If chkWeek.IsChecked = True Then EnableNotAll = True
        If chkWeekSnap.IsChecked = True Then EnableNotAll = True
        If chkDayOfWeek.IsChecked = True Then EnableNotAll = True
        If chkDayOfWeekSnap.IsChecked = True Then EnableNotAll = True
        If chkDayOfYear.IsChecked = True Then EnableNotAll = True
        If chkDayOfYearSnap.IsChecked = True Then EnableNotAll = True
        cmdStd.IsEnabled = EnableNotAll
    End Sub

    ''' <summary>
    ''' Copies all three HLS boxes to WindowOptions whenever any one changes, but only once Ready is
    ''' set; OptionsChanged is set either way.
    ''' </summary>
    Private Sub chkHLS_Changed(sender As Object, e As RoutedEventArgs) Handles chkHLSAlternate.Checked, chkHLSAlternate.Unchecked, chkHLSReverse.Checked, chkHLSReverse.Unchecked, chkHLSActiveOnly.Checked, chkHLSActiveOnly.Unchecked
        OptionsChanged = True
        If Ready Then
            WindowOptions.OptionWindowSetHAlternate = chkHLSAlternate.IsChecked.Value
            WindowOptions.OptionWindowSetHReverse = chkHLSReverse.IsChecked.Value
            WindowOptions.OptionWindowSetHActiveOnly = chkHLSActiveOnly.IsChecked.Value
        End If
    End Sub

    ''' <summary>
    ''' Same as chkHLS_Changed for the three Mono boxes.
    ''' </summary>
    Private Sub chkMono_Changed(sender As Object, e As RoutedEventArgs) Handles chkMonoAlternate.Checked, chkMonoAlternate.Unchecked, chkMonoReverse.Checked, chkMonoReverse.Unchecked, chkMonoActiveOnly.Checked, chkMonoActiveOnly.Unchecked
        OptionsChanged = True
        If Ready Then
            WindowOptions.OptionWindowSetLAlternate = chkMonoAlternate.IsChecked.Value
            WindowOptions.OptionWindowSetLReverse = chkMonoReverse.IsChecked.Value
            WindowOptions.OptionWindowSetLActiveOnly = chkMonoActiveOnly.IsChecked.Value
        End If
    End Sub

    ''' <summary>
    ''' Unlike the HLS and Mono handlers, this writes WindowOptions without waiting for Ready.
    ''' </summary>
    Private Sub chkIconTimestamp_Changed(sender As Object, e As RoutedEventArgs) Handles chkIconTimestamp.Checked, chkIconTimestamp.Unchecked
        OptionsChanged = True
        WindowOptions.IconTimestamp = chkIconTimestamp.IsChecked.Value
    End Sub

    ''' <summary>
    ''' Also shows or hides the tray icon at once, not on OK.
    ''' </summary>
    Private Sub chkNotificationAreaIcon_Changed(sender As Object, e As RoutedEventArgs) Handles chkNotificationAreaIcon.Checked, chkNotificationAreaIcon.Unchecked
        OptionsChanged = True
        WindowOptions.NotificationAreaIcon = chkNotificationAreaIcon.IsChecked.Value
        Tray.Visible = chkNotificationAreaIcon.IsChecked.Value
    End Sub

    ''' <summary>
    ''' The zero-bit label and colour picker are disabled while the border stands for zero, then the
    ''' colour-change handler is rerun with Nothing.
    ''' </summary>
    Private Sub chkUseBorderAsZero_Changed(sender As Object, e As RoutedEventArgs) Handles chkUseBorderAsZero.Checked, chkUseBorderAsZero.Unchecked
        Options.UseBorderAsZero = chkUseBorderAsZero.IsChecked.Value
        lblZeroBit.IsEnabled = Not chkUseBorderAsZero.IsChecked.Value
        wcpZeroFill.IsEnabled = Not chkUseBorderAsZero.IsChecked.Value
        wcpColours_SelectedColorChanged(Me, Nothing)
    End Sub

    ''' <summary>
    ''' Closes without setting ApplyChanges, which in this file only cmdOK_Click sets.
    ''' </summary>
    Private Sub cmdCancel_Click(sender As Object, e As RoutedEventArgs) Handles cmdCancel.Click
        Me.Close()
    End Sub

    Private Sub cmdOK_Click(sender As Object, e As RoutedEventArgs) Handles cmdOK.Click
        ' ApplyChanges is set and the INI written before Close, so both are done by the time the
        ' window's closing handlers run.
        ApplyChanges = True
        frmTheGeekClock.SaveINI()
        Me.Close()
    End Sub

    ''' <summary>
    ''' Resets every colour picker to DefaultOptions, including the unused and zero colours, and the
    ''' background to DefaultWindowOptions.
    ''' </summary>
    Private Sub cmdDefaultColours_Click(sender As Object, e As RoutedEventArgs) Handles cmdDefaultColours.Click
        wcpYearFill.SelectedColor = DefaultOptions.YearFill
        wcpYearStroke.SelectedColor = DefaultOptions.YearStroke
        wcpMonthFill.SelectedColor = DefaultOptions.MonthFill
        wcpMonthStroke.SelectedColor = DefaultOptions.MonthStroke
        wcpDayFill.SelectedColor = DefaultOptions.DayFill
        wcpDayStroke.SelectedColor = DefaultOptions.DayStroke
        wcpHourFill.SelectedColor = DefaultOptions.HourFill
        wcpHourStroke.SelectedColor = DefaultOptions.HourStroke
        wcpHourAMPMFill.SelectedColor = DefaultOptions.HourAMPMFill
        wcpHourAMPMStroke.SelectedColor = DefaultOptions.HourAMPMStroke
        wcpMinuteFill.SelectedColor = DefaultOptions.MinuteFill
        wcpMinuteStroke.SelectedColor = DefaultOptions.MinuteStroke
        wcpSecondFill.SelectedColor = DefaultOptions.SecondFill
        wcpSecondStroke.SelectedColor = DefaultOptions.SecondStroke
        wcpFractionFill.SelectedColor = DefaultOptions.FractionFill
        wcpFractionStroke.SelectedColor = DefaultOptions.FractionStroke
        wcpWeekFill.SelectedColor = DefaultOptions.WeekFill
        wcpWeekStroke.SelectedColor = DefaultOptions.WeekStroke
        wcpDayOfWeekFill.SelectedColor = DefaultOptions.DayOfWeekFill
        wcpDayOfWeekStroke.SelectedColor = DefaultOptions.DayOfWeekStroke
        wcpDayOfYearFill.SelectedColor = DefaultOptions.DayOfYearFill
        wcpDayOfYearStroke.SelectedColor = DefaultOptions.DayOfYearStroke
        wcpUnusedFill.SelectedColor = DefaultOptions.UnusedFill
        wcpUnusedStroke.SelectedColor = DefaultOptions.UnusedStroke
        'no stroke in zero
        wcpZeroFill.SelectedColor = DefaultOptions.ZeroFill

        ' WPF raises Checked or Unchecked only when the value actually changes, so
        ' chkUseBorderAsZero_Changed runs here only if the default differs from the current state.
        chkUseBorderAsZero.IsChecked = DefaultOptions.UseBorderAsZero

        wcpBackground.SelectedColor = DefaultWindowOptions.BackgroundColour

    End Sub

    ''' <summary>
    ''' Same pattern as cmdAll_Click with the Standard values. Year index 6 gives 16 bits, snapping
    ''' is on for year through fraction, and week, day-of-week and day-of-year are off. The fraction
    ''' is 100, labelled 7 bits because 100 needs 2 to the 7th.
    ''' </summary>
    Private Sub cmdStd_Click(sender As Object, e As RoutedEventArgs) Handles cmdStd.Click
        Updating = True
        chkYear.IsChecked = True
        cboYearBits.SelectedIndex = 6
        chkYearSnap.IsChecked = True
        chkMonth.IsChecked = True
        chkMonthSnap.IsChecked = True
        chkDay.IsChecked = True
        chkDaySnap.IsChecked = True
        chkHour.IsChecked = True
        cboHour1224.SelectedIndex = 0
        chkHourSnap.IsChecked = True
        chkMinute.IsChecked = True
        chkMinuteSnap.IsChecked = True
        chkSecond.IsChecked = True
        chkSecondSnap.IsChecked = True
        chkFraction.IsChecked = True
        txtFraction.Text = "100"
        lblBitsFraction.Content = "7"
        chkFractionSnap.IsChecked = True
        chkWeek.IsChecked = False
        chkWeekSnap.IsChecked = False
        chkDayOfWeek.IsChecked = False
        chkDayOfWeekSnap.IsChecked = False
        chkDayOfYear.IsChecked = False
        chkDayOfYearSnap.IsChecked = False
        Updating = False
        chkBits_Changed(Me, Nothing)
        cmdStd.IsEnabled = False
    End Sub

    ''' <summary>
    ''' Builds a single-hue scheme by giving each field a different lightness while keeping the base
    ''' colours' hue and saturation.
    ''' </summary>
    Private Sub cmdMonoColours_Click(sender As Object, e As RoutedEventArgs) Handles cmdMonoColours.Click
        Dim HLS As Double()
        ' 11 is the field count plus one, so ten steps of 1/11 add up to 10/11 rather than a full
        ' 1.
        Dim ndx As Integer = 11
        Dim HLSstroke As Double()
        Dim Lightness As Double = 1
        Dim LightnessStep As Double = -1 / 11

        HLS = RGBToHLS(wcpMonoBaseFill.SelectedColor.Value)
        HLSstroke = RGBToHLS(wcpMonoBaseStroke.SelectedColor.Value)

        If chkMonoActiveOnly.IsChecked Then
            ' With active-only, the divisor becomes the active count plus one, e.g. 5 when four
            ' fields are active.
            ndx = TotalActiveFields + 1
        End If

        If chkMonoAlternate.IsChecked Then
            ' Alternate takes a stride of about half the range: ndx 11 gives -(5 - 1 + 1) / 11 =
            ' -5/11 against -1/11, and ndx 5 gives -2/5 against -1/5.
            LightnessStep = -(ndx \ 2 - 1 + ndx Mod 2) / ndx
        Else
            LightnessStep = -1 / ndx
        End If

        ' Reverse starts from 0 and steps upward instead of down from 1.
        If chkMonoReverse.IsChecked Then
            Lightness = 0
            LightnessStep = -LightnessStep
        End If

        ' Unused fields get alpha 0, so they are fully transparent.
        wcpUnusedFill.SelectedColor = Color.FromArgb(0, &HC0, &HC0, &HC0)
        wcpUnusedStroke.SelectedColor = Color.FromArgb(0, &HC0, &HC0, &HC0)
        ' Zero is black but keeps the base fill's alpha.
        wcpZeroFill.SelectedColor = Color.FromArgb(wcpMonoBaseFill.SelectedColor.Value.A, 0, 0, 0)

        ' ndx is reused here as the field index 0 to 9; its earlier value was only needed for the
        ' step.
        For ndx = 0 To 9
            ' The step is taken before each field, so even the first field differs from the start
            ' value. Fill and stroke share this lightness but keep their own hue and saturation.
            Lightness = AddL(Lightness, LightnessStep)
            If ApplyColours(ndx, chkMonoActiveOnly.IsChecked.Value, HLSToARGB(wcpMonoBaseFill.SelectedColor.Value.A, New Double() {HLS(0), Lightness, HLS(2)}), HLSToARGB(wcpMonoBaseStroke.SelectedColor.Value.A, New Double() {HLSstroke(0), Lightness, HLSstroke(2)})) = False Then
                ' When ApplyColours returns False the step is undone, so a skipped field doesn't
                ' use up a shade.
                Lightness = AddL(Lightness, -LightnessStep)
            End If
        Next
    End Sub

    ''' <summary>
    ''' Builds a multi-hue scheme by stepping hue from the base colours for each field while
    ''' lightness and saturation stay fixed.
    ''' </summary>
    Private Sub cmdHLSColours_Click(sender As Object, e As RoutedEventArgs) Handles cmdHLSColours.Click
        Dim HLS As Double()
        Dim HLSstroke As Double()
        Dim HLSdiffH As Double = 360 / 10
        Dim ndx As Integer = 10

        HLS = RGBToHLS(wcpHLSBaseFill.SelectedColor.Value)
        HLSstroke = RGBToHLS(wcpHLSBaseStroke.SelectedColor.Value)

        If chkHLSActiveOnly.IsChecked Then
            ' Active-only spreads the hue over TotalActiveFields instead of all 10.
            ndx = TotalActiveFields
        End If
        If chkHLSAlternate.IsChecked Then
            ' Ten fields give (5 + 0) * 360 / 9 = 200 degrees a step against 36, and four give 2 *
            ' 360 / 3 = 240 against 90. The divisor ndx + ndx Mod 2 - 1 is -1 for 0 and 1 for 1,
            ' so it is never zero.
            HLSdiffH = (ndx \ 2 + ndx Mod 2) * 360 / (ndx + ndx Mod 2 - 1)
        Else
            ' Math.Max keeps a count of 0 from dividing by zero.
            HLSdiffH = 360 / Math.Max(ndx, 1)
        End If
        ' 360 - d equals -d modulo 360, e.g. 36 becomes 324.
        If chkHLSReverse.IsChecked Then HLSdiffH = 360 - HLSdiffH

        ' Unused colours keep the base lightness but take hue and saturation 0, which is a grey.
        wcpUnusedFill.SelectedColor = HLSToARGB(wcpHLSBaseFill.SelectedColor.Value.A, New Double() {0, HLS(1), 0})
        wcpUnusedStroke.SelectedColor = HLSToARGB(wcpHLSBaseStroke.SelectedColor.Value.A, New Double() {0, HLSstroke(1), 0})
        'no stroke in zero
        wcpZeroFill.SelectedColor = Color.FromArgb(wcpHLSBaseFill.SelectedColor.Value.A, 0, 0, 0)

        For ndx = 0 To 9
            ' AddH is called only after ApplyColours returns True, so skipped fields don't consume
            ' a hue. The next pass converts whatever AddH leaves in HLS and HLSstroke.
            If ApplyColours(ndx, chkHLSActiveOnly.IsChecked.Value, HLSToARGB(wcpHLSBaseFill.SelectedColor.Value.A, HLS), HLSToARGB(wcpHLSBaseStroke.SelectedColor.Value.A, HLSstroke)) Then AddH(HLS, HLSstroke, HLSdiffH)
        Next
    End Sub

    ''' <summary>
    ''' Sets YearPosition to -1 before frmTheGeekClock.CheckPositions runs, then reruns
    ''' cmdUpDown_Click's handler with Nothing.
    ''' </summary>
    Private Sub cmdOrder_Click(sender As Object, e As RoutedEventArgs) Handles cmdOrder.Click
        Options.YearPosition = -1
        frmTheGeekClock.CheckPositions()
        cmdUpDown_Click(Me, Nothing)
    End Sub
End Class
