' Handlers for the options window's numeric text boxes and colour pickers, which push edits into
' Options and WindowOptions as the user works and keep the dialog's buttons in step. Each
' thickness or fraction box has two handlers. Its TextChanged handler stores a value only when it
' already passes the range rules, so half-typed text leaves the last good value in place. Its
' LostFocus handler rewrites the box with a clamped value. On each tick of the options timer the
' total bit count is shown, and OK is enabled only when something changed and the total fits in 64
' bits. Ready holds back the TextChanged and shared colour checks while the form is set up.
Imports System.Windows
Imports System.Windows.Controls

Partial Public Class frmOptions
    Inherits System.Windows.Window

    ''' <summary>
    ''' Styles the total so that the limit is easy to see: exactly 64 is bold, and anything above 64
    ''' is bold yellow on red. Val reads the leading number of the label text, so an empty label
    ''' counts as 0 and gets the normal style. It runs on every layout pass, so it follows whatever
    ''' the timer tick last wrote.
    ''' </summary>
    Private Sub lblTotalBits_LayoutUpdated(sender As Object, e As EventArgs) Handles lblTotalBits.LayoutUpdated

        If CInt(Val(lblTotalBits.Content)) >= 64 Then
            lblTotalBits.FontWeight = FontWeights.Bold
        Else
            lblTotalBits.FontWeight = FontWeights.Normal
        End If

        If CInt(Val(lblTotalBits.Content)) > 64 Then
            lblTotalBits.Foreground = Media.Brushes.Yellow
            lblTotalBits.Background = Media.Brushes.Red
        Else
            ' The system control text brush puts the label back to the theme colour instead of a
            ' fixed colour.
            lblTotalBits.Foreground = System.Windows.SystemColors.ControlTextBrush
            lblTotalBits.Background = Media.Brushes.Transparent
        End If

    End Sub

    Private Sub tmrOptions_Tick(sender As Object, e As EventArgs)

        ' Format with an empty format string gives the plain general string of the number.
        lblTotalBits.Content = Format(frmTheGeekClock.TotalUsedBits, "")
        ' Both conditions are needed: an unchanged dialog and an over-limit layout (for example 65
        ' bits) each keep OK disabled. Before Ready, the button's state is left as it was.
        If Ready Then cmdOK.IsEnabled = (OptionsChanged And frmTheGeekClock.TotalUsedBits <= 64)

    End Sub

    ''' <summary>
    ''' Val only accepts '.' as a decimal point, so a comma is turned into a dot first. The result
    ''' keeps the rule that the txtOptions_TextChanged handler checks: 0, or 2 and above. For
    ''' example, "1,5" becomes 1.5 and is raised to 2, and "-3" becomes 0.
    ''' </summary>
    Private Sub txtBitStrokeInverseThickness_LostFocus(sender As Object, e As RoutedEventArgs) Handles txtBitStrokeInverseThickness.LostFocus

        Dim s As Double = 0

        s = Val(txtBitStrokeInverseThickness.Text.Replace(",", "."))
        If s < 0 Then s = 0
        If s > 0 And s < 2 Then s = 2

        txtBitStrokeInverseThickness.Text = Format(s, "")

    End Sub

    ''' <summary>
    ''' For example, "3.9" is truncated to 3 and stays, "1" is raised to 2, and "abc" gives 0 from
    ''' Val and so becomes 2.
    ''' </summary>
    Private Sub txtFraction_LostFocus(sender As Object, e As RoutedEventArgs) Handles txtFraction.LostFocus

        Dim s As Double = 0

        ' Int truncates, and the result is held to 2 to 65536, the same range the TextChanged
        ' handler enforces. s is a Double, so a number past the Integer range is clamped, not an
        ' overflow.
        s = Int(Val(txtFraction.Text))
        If s < 2 Then s = 2
        If s > 65536 Then s = 65536

        txtFraction.Text = Format(s, "")

    End Sub

    ''' <summary>
    ''' Val runs before the early exit, but nothing is stored when the box is empty or the form is
    ''' not Ready. This lets the user clear the box while typing without Options.Fraction changing.
    ''' </summary>
    Private Sub txtFraction_TextChanged(sender As Object, e As TextChangedEventArgs) Handles txtFraction.TextChanged

        Dim s As Double = 0

        s = Int(Val(txtFraction.Text))
        If txtFraction.Text = "" Or Not Ready Then Exit Sub

        If s < 2 Then s = 2
        If s > 65536 Then s = 65536

        ' The bit label shows how many bits the fraction needs, which is ceiling(log2 s). For
        ' example, 1000 gives log2 ≈ 9.97, shown as 10. The upper clamp of 65536 gives 16.
        lblBitsFraction.Content = Format(Math.Ceiling(Math.Log(s) / Math.Log(2)), "")

        ' IsChecked is a nullable Boolean, and a Nothing value takes the Else branch. Fraction is
        ' set to 0 when the box is unchecked, even though the text box still holds a number.
        If chkFraction.IsChecked Then
            Options.Fraction = s
        Else
            Options.Fraction = 0
        End If

    End Sub

    ''' <summary>
    ''' Stroke is counted twice because it surrounds the fill on both sides, so fill plus twice the
    ''' stroke is the full side and must not pass 512. For example, with stroke 10 a fill of 500
    ''' gives 520, so the fill drops to 492.
    ''' </summary>
    Private Sub txtIconFillThickness_LostFocus(sender As Object, e As RoutedEventArgs) Handles txtIconFillThickness.LostFocus

        Dim fillThickness As Double = 0

        ' The Double from Val is rounded to a whole number, and stays a Double until it is clamped.
        fillThickness = Math.Round(Val(txtIconFillThickness.Text))
        If fillThickness < 1 Then
            fillThickness = 1
        End If
        If fillThickness + (2 * CInt(Val(txtIconStrokeThickness.Text))) > 512 Then
            fillThickness = 512 - (2 * CInt(Val(txtIconStrokeThickness.Text)))
        End If

        txtIconFillThickness.Text = Format(fillThickness, "")

    End Sub

    ''' <summary>
    ''' Stroke may be 0 but not negative, and the same 512 side limit applies. The result uses
    ''' integer division, so an odd remainder is rounded down. For example, with fill 101 and stroke
    ''' 300 the side is 701, so the stroke becomes (512 − 101) \ 2 = 205, giving a side of 511.
    ''' </summary>
    Private Sub txtIconStrokeThickness_LostFocus(sender As Object, e As RoutedEventArgs) Handles txtIconStrokeThickness.LostFocus

        Dim strokeThickness As Double = 0

        strokeThickness = Math.Round(Val(txtIconStrokeThickness.Text))
        If strokeThickness < 0 Then
            strokeThickness = 0
        End If

        If CInt(Val(txtIconFillThickness.Text)) + (2 * strokeThickness) > 512 Then
            strokeThickness = (512 - CInt(Val(txtIconFillThickness.Text))) \ 2
        End If

        txtIconStrokeThickness.Text = Format(strokeThickness, "")

    End Sub

    Private Sub txtOptions_GotFocus(sender As Object, e As RoutedEventArgs) Handles txtFraction.GotFocus, txtBitStrokeInverseThickness.GotFocus,
                                                                                    txtIconFillThickness.GotFocus, txtIconStrokeThickness.GotFocus

        ' Selecting all text on focus means typing replaces the whole value instead of adding to
        ' it.
        DirectCast(sender, Controls.TextBox).SelectAll()

    End Sub

    ''' <summary>
    ''' Every change marks the options as changed. Each value is copied into Options only when it
    ''' passes the same rules the LostFocus handlers enforce. The main window is then redrawn so the
    ''' user sees the result at once.
    ''' </summary>
    Private Sub txtOptions_TextChanged(sender As Object, e As TextChangedEventArgs) Handles txtBitStrokeInverseThickness.TextChanged, txtIconFillThickness.TextChanged,
                                                                                            txtIconStrokeThickness.TextChanged

        Dim tempIFT As Double
        Dim tempIST As Double
        ' The flag is saved here and put back at the end. Whatever the MainWindow_SizeChanged call
        ' below does to it does not last beyond this handler.
        Dim savedWindowOptionsChanged As Boolean = frmTheGeekClock.WindowOptionsChanged

        OptionsChanged = True

        ' An empty box is skipped, and so is any value between 0 and 2, leaving the previous
        ' BitStrokeInverseThickness in Options.
        If Not txtBitStrokeInverseThickness.Text = "" Then
            Dim tempBSIT As Double = Val(txtBitStrokeInverseThickness.Text.Replace(",", "."))
            If (tempBSIT = 0 Or tempBSIT >= 2) Then Options.BitStrokeInverseThickness = tempBSIT
        End If

        ' Both boxes must hold text, because each check needs the other value to test the 512 side
        ' limit.
        If Not txtIconFillThickness.Text = "" And Not txtIconStrokeThickness.Text = "" Then
            tempIFT = Math.Round(Val(txtIconFillThickness.Text))
            tempIST = Math.Round(Val(txtIconStrokeThickness.Text))
            ' The checks use the rounded values from both boxes. If their combined side passes
            ' 512, neither value is stored, even when the value just typed is fine on its own.
            If tempIFT >= 1 And tempIFT + (2 * tempIST) <= 512 Then Options.IconFillThickness = tempIFT
            If tempIST >= 0 And tempIFT + (2 * tempIST) <= 512 Then Options.IconStrokeThickness = tempIST
            ' The warning depends on the values in the boxes, not on the stored ones. For example,
            ' fill 20 with stroke 7 gives a side of 34, which is more than 32, so the warning
            ' shows.
            If tempIFT + (2 * tempIST) > 32 Then
                stpWarning.Visibility = System.Windows.Visibility.Visible
            Else
                stpWarning.Visibility = System.Windows.Visibility.Collapsed
            End If
            ' The array is sized from the stored Options values, so it keeps the last valid size
            ' when the typed values were rejected. For fill 8 and stroke 2 the side is 12, giving
            ' 12 × 12 × 256 = 36864 elements, so the upper bound is 36863. ReDim without Preserve
            ' throws away the old contents.
            ReDim frmTheGeekClock.IconData((((Options.IconFillThickness + (2 * Options.IconStrokeThickness)) *
                           (Options.IconFillThickness + (2 * Options.IconStrokeThickness))) * 256) - 1)
        End If

        ' The main window's size handler is called directly with this form as sender and no event
        ' arguments, so it lays out again using the new thickness values.
        frmTheGeekClock.MainWindow_SizeChanged(Me, Nothing)

        frmTheGeekClock.WindowOptionsChanged = savedWindowOptionsChanged

    End Sub

    ''' <summary>
    ''' The background colour is stored and painted on the main window straight away. Because the
    ''' picker is also in the shared handler's list, that handler also runs for each change.
    ''' </summary>
    Private Sub wcpBackground_SelectedColorChanged(sender As Object, e As RoutedPropertyChangedEventArgs(Of System.Nullable(Of System.Windows.Media.Color))) Handles wcpBackground.SelectedColorChanged

        WindowOptions.BackgroundColour = wcpBackground.SelectedColor.Value
        frmTheGeekClock.Background = New Media.SolidColorBrush(wcpBackground.SelectedColor.Value)

    End Sub

    ''' <summary>
    ''' One handler serves all the bit colour pickers plus the background. OptionsChanged is set
    ''' even before Ready, but the comparison with the defaults is skipped until the form is Ready.
    ''' The restore-defaults button is enabled when any picker, or the border-as-zero checkbox,
    ''' differs from DefaultOptions or DefaultWindowOptions.
    ''' </summary>
    Private Sub wcpColours_SelectedColorChanged(sender As Object, e As RoutedPropertyChangedEventArgs(Of System.Nullable(Of System.Windows.Media.Color))) _
        Handles wcpBackground.SelectedColorChanged, wcpYearFill.SelectedColorChanged, wcpYearStroke.SelectedColorChanged,
                wcpMonthFill.SelectedColorChanged, wcpMonthStroke.SelectedColorChanged,
                wcpDayFill.SelectedColorChanged, wcpDayStroke.SelectedColorChanged,
                wcpHourFill.SelectedColorChanged, wcpHourStroke.SelectedColorChanged,
                wcpHourAMPMFill.SelectedColorChanged, wcpHourAMPMStroke.SelectedColorChanged,
                wcpMinuteFill.SelectedColorChanged, wcpMinuteStroke.SelectedColorChanged,
                wcpSecondFill.SelectedColorChanged, wcpSecondStroke.SelectedColorChanged,
                wcpFractionFill.SelectedColorChanged, wcpFractionStroke.SelectedColorChanged,
                wcpWeekFill.SelectedColorChanged, wcpWeekStroke.SelectedColorChanged,
                wcpDayOfWeekFill.SelectedColorChanged, wcpDayOfWeekStroke.SelectedColorChanged,
                wcpDayOfYearFill.SelectedColorChanged, wcpDayOfYearStroke.SelectedColorChanged,
                wcpUnusedFill.SelectedColorChanged, wcpUnusedStroke.SelectedColorChanged,
                wcpZeroFill.SelectedColorChanged

        Dim isDefaultState As Boolean = True

        OptionsChanged = True
        If Not Ready Then Exit Sub
        If Not wcpYearFill.SelectedColor.Value = DefaultOptions.YearFill Then isDefaultState = False
        If Not wcpYearStroke.SelectedColor.Value = DefaultOptions.YearStroke Then isDefaultState = False
        If Not wcpMonthFill.SelectedColor.Value = DefaultOptions.MonthFill Then isDefaultState = False
        If Not wcpMonthStroke.SelectedColor.Value = DefaultOptions.MonthStroke Then isDefaultState = False
        If Not wcpDayFill.SelectedColor.Value = DefaultOptions.DayFill Then isDefaultState = False
        If Not wcpDayStroke.SelectedColor.Value = DefaultOptions.DayStroke Then isDefaultState = False
        If Not wcpHourFill.SelectedColor.Value = DefaultOptions.HourFill Then isDefaultState = False
        If Not wcpHourStroke.SelectedColor.Value = DefaultOptions.HourStroke Then isDefaultState = False
        If Not wcpHourAMPMFill.SelectedColor.Value = DefaultOptions.HourAMPMFill Then isDefaultState = False
        If Not wcpHourAMPMStroke.SelectedColor.Value = DefaultOptions.HourAMPMStroke Then isDefaultState = False
        If Not wcpMinuteFill.SelectedColor.Value = DefaultOptions.MinuteFill Then isDefaultState = False
        If Not wcpMinuteStroke.SelectedColor.Value = DefaultOptions.MinuteStroke Then isDefaultState = False
        If Not wcpSecondFill.SelectedColor.Value = DefaultOptions.SecondFill Then isDefaultState = False
        If Not wcpSecondStroke.SelectedColor.Value = DefaultOptions.SecondStroke Then isDefaultState = False
        If Not wcpFractionFill.SelectedColor.Value = DefaultOptions.FractionFill Then isDefaultState = False
        If Not wcpFractionStroke.SelectedColor.Value = DefaultOptions.FractionStroke Then isDefaultState = False
        If Not wcpWeekFill.SelectedColor.Value = DefaultOptions.WeekFill Then isDefaultState = False
        If Not wcpWeekStroke.SelectedColor.Value = DefaultOptions.WeekStroke Then isDefaultState = False
        If Not wcpDayOfWeekFill.SelectedColor.Value = DefaultOptions.DayOfWeekFill Then isDefaultState = False
        If Not wcpDayOfWeekStroke.SelectedColor.Value = DefaultOptions.DayOfWeekStroke Then isDefaultState = False
        If Not wcpDayOfYearFill.SelectedColor.Value = DefaultOptions.DayOfYearFill Then isDefaultState = False
        If Not wcpDayOfYearStroke.SelectedColor.Value = DefaultOptions.DayOfYearStroke Then isDefaultState = False
        If Not wcpUnusedFill.SelectedColor.Value = DefaultOptions.UnusedFill Then isDefaultState = False
        If Not wcpUnusedStroke.SelectedColor.Value = DefaultOptions.UnusedStroke Then isDefaultState = False
        If Not wcpZeroFill.SelectedColor.Value = DefaultOptions.ZeroFill Then isDefaultState = False
        ' The checkbox is compared along with the colours, so the defaults button also reflects
        ' the border-as-zero setting.
        If Not chkUseBorderAsZero.IsChecked = DefaultOptions.UseBorderAsZero Then isDefaultState = False
        If Not wcpBackground.SelectedColor.Value = DefaultWindowOptions.BackgroundColour Then isDefaultState = False

        cmdDefaultColours.IsEnabled = Not isDefaultState

    End Sub

    ''' <summary>
    ''' Each picker of this kind copies its nullable colour into the matching Options field. These
    ''' handlers do not set OptionsChanged or check the defaults, because the shared wcpColours
    ''' handler does that for the same event.
    ''' </summary>
    Private Sub wcpDayFill_SelectedColorChanged(sender As Object, e As RoutedPropertyChangedEventArgs(Of System.Nullable(Of System.Windows.Media.Color))) Handles wcpDayFill.SelectedColorChanged

        Options.DayFill = wcpDayFill.SelectedColor

    End Sub

    Private Sub wcpDayOfWeekFill_SelectedColorChanged(sender As Object, e As RoutedPropertyChangedEventArgs(Of System.Nullable(Of System.Windows.Media.Color))) Handles wcpDayOfWeekFill.SelectedColorChanged

        Options.DayOfWeekFill = wcpDayOfWeekFill.SelectedColor

    End Sub


    Private Sub wcpDayOfWeekStroke_SelectedColorChanged(sender As Object, e As RoutedPropertyChangedEventArgs(Of System.Nullable(Of System.Windows.Media.Color))) Handles wcpDayOfWeekStroke.SelectedColorChanged

        Options.DayOfWeekStroke = wcpDayOfWeekStroke.SelectedColor

    End Sub

    Private Sub wcpDayOfYearFill_SelectedColorChanged(sender As Object, e As RoutedPropertyChangedEventArgs(Of System.Nullable(Of System.Windows.Media.Color))) Handles wcpDayOfYearFill.SelectedColorChanged

        Options.DayOfYearFill = wcpDayOfYearFill.SelectedColor

    End Sub

    Private Sub wcpDayOfYearStroke_SelectedColorChanged(sender As Object, e As RoutedPropertyChangedEventArgs(Of System.Nullable(Of System.Windows.Media.Color))) Handles wcpDayOfYearStroke.SelectedColorChanged

        Options.DayOfYearStroke = wcpDayOfYearStroke.SelectedColor

    End Sub

    Private Sub wcpDayStroke_SelectedColorChanged(sender As Object, e As RoutedPropertyChangedEventArgs(Of System.Nullable(Of System.Windows.Media.Color))) Handles wcpDayStroke.SelectedColorChanged

        Options.DayStroke = wcpDayStroke.SelectedColor

    End Sub

    Private Sub wcpFractionFill_SelectedColorChanged(sender As Object, e As RoutedPropertyChangedEventArgs(Of System.Nullable(Of System.Windows.Media.Color))) Handles wcpFractionFill.SelectedColorChanged

        Options.FractionFill = wcpFractionFill.SelectedColor

    End Sub

    Private Sub wcpFractionStroke_SelectedColorChanged(sender As Object, e As RoutedPropertyChangedEventArgs(Of System.Nullable(Of System.Windows.Media.Color))) Handles wcpFractionStroke.SelectedColorChanged

        Options.FractionStroke = wcpFractionStroke.SelectedColor

    End Sub

    ''' <summary>
    ''' This picker is not in the shared handler's list. It therefore marks the options as changed
    ''' itself, and it stores into WindowOptions instead of Options, without re-checking the
    ''' defaults button.
    ''' </summary>
    Private Sub wcpHLSBaseFill_SelectedColorChanged(sender As Object, e As RoutedPropertyChangedEventArgs(Of System.Nullable(Of System.Windows.Media.Color))) Handles wcpHLSBaseFill.SelectedColorChanged

        OptionsChanged = True
        WindowOptions.OptionWindowSetHFill = wcpHLSBaseFill.SelectedColor

    End Sub

    Private Sub wcpHLSBaseStroke_SelectedColorChanged(sender As Object, e As RoutedPropertyChangedEventArgs(Of System.Nullable(Of System.Windows.Media.Color))) Handles wcpHLSBaseStroke.SelectedColorChanged

        OptionsChanged = True
        WindowOptions.OptionWindowSetHStroke = wcpHLSBaseStroke.SelectedColor

    End Sub

    Private Sub wcpHourAMPMFill_SelectedColorChanged(sender As Object, e As RoutedPropertyChangedEventArgs(Of System.Nullable(Of System.Windows.Media.Color))) Handles wcpHourAMPMFill.SelectedColorChanged

        Options.HourAMPMFill = wcpHourAMPMFill.SelectedColor

    End Sub

    Private Sub wcpHourAMPMStroke_SelectedColorChanged(sender As Object, e As RoutedPropertyChangedEventArgs(Of System.Nullable(Of System.Windows.Media.Color))) Handles wcpHourAMPMStroke.SelectedColorChanged

        Options.HourAMPMStroke = wcpHourAMPMStroke.SelectedColor

    End Sub

    Private Sub wcpHourFill_SelectedColorChanged(sender As Object, e As RoutedPropertyChangedEventArgs(Of System.Nullable(Of System.Windows.Media.Color))) Handles wcpHourFill.SelectedColorChanged

        Options.HourFill = wcpHourFill.SelectedColor

    End Sub

    Private Sub wcpHourStroke_SelectedColorChanged(sender As Object, e As RoutedPropertyChangedEventArgs(Of System.Nullable(Of System.Windows.Media.Color))) Handles wcpHourStroke.SelectedColorChanged

        Options.HourStroke = wcpHourStroke.SelectedColor

    End Sub

    Private Sub wcpMinuteFill_SelectedColorChanged(sender As Object, e As RoutedPropertyChangedEventArgs(Of System.Nullable(Of System.Windows.Media.Color))) Handles wcpMinuteFill.SelectedColorChanged

        Options.MinuteFill = wcpMinuteFill.SelectedColor

    End Sub

    Private Sub wcpMinuteStroke_SelectedColorChanged(sender As Object, e As RoutedPropertyChangedEventArgs(Of System.Nullable(Of System.Windows.Media.Color))) Handles wcpMinuteStroke.SelectedColorChanged

        Options.MinuteStroke = wcpMinuteStroke.SelectedColor

    End Sub

    ''' <summary>
    ''' This follows the same pattern as the HLS base pickers, storing into OptionWindowSetLFill on
    ''' WindowOptions and setting OptionsChanged itself.
    ''' </summary>
    Private Sub wcpMonoBaseFill_SelectedColorChanged(sender As Object, e As RoutedPropertyChangedEventArgs(Of System.Nullable(Of System.Windows.Media.Color))) Handles wcpMonoBaseFill.SelectedColorChanged

        OptionsChanged = True
        WindowOptions.OptionWindowSetLFill = wcpMonoBaseFill.SelectedColor

    End Sub

    Private Sub wcpMonoBaseStroke_SelectedColorChanged(sender As Object, e As RoutedPropertyChangedEventArgs(Of System.Nullable(Of System.Windows.Media.Color))) Handles wcpMonoBaseStroke.SelectedColorChanged

        OptionsChanged = True
        WindowOptions.OptionWindowSetLStroke = wcpMonoBaseStroke.SelectedColor

    End Sub

    Private Sub wcpMonthFill_SelectedColorChanged(sender As Object, e As RoutedPropertyChangedEventArgs(Of System.Nullable(Of System.Windows.Media.Color))) Handles wcpMonthFill.SelectedColorChanged

        Options.MonthFill = wcpMonthFill.SelectedColor

    End Sub

    Private Sub wcpMonthStroke_SelectedColorChanged(sender As Object, e As RoutedPropertyChangedEventArgs(Of System.Nullable(Of System.Windows.Media.Color))) Handles wcpMonthStroke.SelectedColorChanged

        Options.MonthStroke = wcpMonthStroke.SelectedColor

    End Sub

    Private Sub wcpSecondFill_SelectedColorChanged(sender As Object, e As RoutedPropertyChangedEventArgs(Of System.Nullable(Of System.Windows.Media.Color))) Handles wcpSecondFill.SelectedColorChanged

        Options.SecondFill = wcpSecondFill.SelectedColor

    End Sub

    Private Sub wcpSecondStroke_SelectedColorChanged(sender As Object, e As RoutedPropertyChangedEventArgs(Of System.Nullable(Of System.Windows.Media.Color))) Handles wcpSecondStroke.SelectedColorChanged

        Options.SecondStroke = wcpSecondStroke.SelectedColor

    End Sub

    Private Sub wcpUnusedFill_SelectedColorChanged(sender As Object, e As RoutedPropertyChangedEventArgs(Of System.Nullable(Of System.Windows.Media.Color))) Handles wcpUnusedFill.SelectedColorChanged

        Options.UnusedFill = wcpUnusedFill.SelectedColor

    End Sub

    Private Sub wcpUnusedStroke_SelectedColorChanged(sender As Object, e As RoutedPropertyChangedEventArgs(Of System.Nullable(Of System.Windows.Media.Color))) Handles wcpUnusedStroke.SelectedColorChanged

        Options.UnusedStroke = wcpUnusedStroke.SelectedColor

    End Sub

    Private Sub wcpWeekFill_SelectedColorChanged(sender As Object, e As RoutedPropertyChangedEventArgs(Of System.Nullable(Of System.Windows.Media.Color))) Handles wcpWeekFill.SelectedColorChanged

        Options.WeekFill = wcpWeekFill.SelectedColor

    End Sub

    Private Sub wcpWeekStroke_SelectedColorChanged(sender As Object, e As RoutedPropertyChangedEventArgs(Of System.Nullable(Of System.Windows.Media.Color))) Handles wcpWeekStroke.SelectedColorChanged

        Options.WeekStroke = wcpWeekStroke.SelectedColor

    End Sub

    Private Sub wcpYearFill_SelectedColorChanged(sender As Object, e As RoutedPropertyChangedEventArgs(Of System.Nullable(Of System.Windows.Media.Color))) Handles wcpYearFill.SelectedColorChanged

        Options.YearFill = wcpYearFill.SelectedColor

    End Sub

    Private Sub wcpYearStroke_SelectedColorChanged(sender As Object, e As RoutedPropertyChangedEventArgs(Of System.Nullable(Of System.Windows.Media.Color))) Handles wcpYearStroke.SelectedColorChanged

        Options.YearStroke = wcpYearStroke.SelectedColor

    End Sub

    ''' <summary>
    ''' ZeroFill has no matching stroke picker. The shared handler compares it with the defaults
    ''' together with chkUseBorderAsZero.
    ''' </summary>
    Private Sub wcpZeroFill_SelectedColorChanged(sender As Object, e As RoutedPropertyChangedEventArgs(Of System.Nullable(Of System.Windows.Media.Color))) Handles wcpZeroFill.SelectedColorChanged

        Options.ZeroFill = wcpZeroFill.SelectedColor

    End Sub
End Class
