' Handles the up and down arrow buttons that reorder the clock's ten time fields on the options
' form, then lays out the form again to match. The order is a ten-character string from
' frmTheGeekClock.CheckPositions. It holds one digit per field, in the fixed sequence year, month,
' day, hour, minute, second, fraction, week, day of week and day of year, and each digit is that
' field's row. A click swaps the clicked field's digit with its neighbour's. The string is then
' read back into the Options position properties, which set the tab order, the grid row of each
' field's controls and the rows of the colour pickers. With a null event argument no swap is made,
' and the existing order is simply applied again.
Imports System.Drawing.Text
Imports System.Media
Imports System.Windows
Imports System.Windows.Controls

Partial Public Class frmOptions
    Inherits Window

    ''' <summary>
    ''' All twenty arrow buttons share this handler. The button's name, not the sender instance,
    ''' picks both the field and the direction, so a button whose name is not in the Select Case
    ''' never moves anything.
    ''' </summary>
    Private Sub cmdUpDown_Click(sender As Object, e As RoutedEventArgs) Handles cmdSecondUp.Click, cmdMonthUp.Click, cmdMonthDown.Click, cmdSecondDown.Click, cmdMinuteUp.Click, cmdMinuteDown.Click, cmdHourUp.Click, cmdHourDown.Click, cmdFractionUp.Click, cmdFractionDown.Click, cmdDayUp.Click, cmdDayDown.Click, cmdDayOfYearUp.Click, cmdDayOfYearDown.Click, cmdDayOfWeekUp.Click, cmdDayOfWeekDown.Click, cmdYearUp.Click, cmdYearDown.Click, cmdWeekUp.Click, cmdWeekDown.Click

        ' validate arrow press direction and position change

        Dim intCurrentPosition As Integer = -1
        Dim intNewPosition As Integer = -1
        ' This is the order before any move. If it comes back empty, the code below falls back to
        ' frmTheGeekClock.DefaultOrder before reading any digits.
        Dim strOrder As String = frmTheGeekClock.CheckPositions()

        ' This is set on every call, including a call with a null event argument that makes no
        ' swap, so a refresh alone also marks the options as changed.
        OptionsChanged = True

        ' on initial form load we may need to
        ' initialise the new order to the default one.
        If strOrder = "" Then strOrder = frmTheGeekClock.DefaultOrder

        ' we clicked a button so get it initial values
        If Not IsNothing(e) Then
            ' This maps the button to its field's stored position. A name not listed leaves the
            ' position at -1, and the range test further down then skips the swap.
            Select Case DirectCast(sender, Button).Name

                Case "cmdYearUp",
                 "cmdYearDown"
                    intCurrentPosition = Options.YearPosition

                Case "cmdMonthUp",
                    "cmdMonthDown"
                    intCurrentPosition = Options.MonthPosition

                Case "cmdDayUp",
                    "cmdDayDown"
                    intCurrentPosition = Options.DayPosition

                Case "cmdHourUp",
                    "cmdHourDown"
                    intCurrentPosition = Options.HourPosition

                Case "cmdMinuteUp",
                    "cmdMinuteDown"
                    intCurrentPosition = Options.MinutePosition

                Case "cmdSecondUp",
                    "cmdSecondDown"
                    intCurrentPosition = Options.SecondPosition

                Case "cmdFractionUp",
                    "cmdFractionDown"
                    intCurrentPosition = Options.FractionPosition

                Case "cmdWeekUp",
                    "cmdWeekDown"
                    intCurrentPosition = Options.WeekPosition

                Case "cmdDayOfWeekUp",
                "cmdDayOfWeekDown"
                    intCurrentPosition = Options.DayOfWeekPosition

                Case "cmdDayOfYearUp",
                    "cmdDayOfYearDown"
                    intCurrentPosition = Options.DayOfYearPosition

            End Select

            ' check direction
            If intCurrentPosition > 0 And (DirectCast(sender, Button).Name).EndsWith("Up") Then
                ' Up moves the field one row toward the top. A field already in row 0 gets no new
                ' position, so the range test below rejects the move.
                intNewPosition = intCurrentPosition - 1
            End If

            ' check direction
            If intCurrentPosition >= 0 And intCurrentPosition < 9 And (DirectCast(sender, Button).Name).EndsWith("Down") Then
                ' Down moves the field one row toward the bottom. It is allowed only up to row 8,
                ' so the new row stays inside 0 to 9.
                intNewPosition = intCurrentPosition + 1
            End If

        End If

        ' if we have a valid reording then make the change
        If ((intCurrentPosition >= 0) And (intCurrentPosition <= 9) And (intNewPosition >= 0) And (intNewPosition <= 9)) Then
            ' This swaps two digits through an underscore placeholder. With order 0123456789 and
            ' month (digit 1) moving down to 2, the string becomes 0_23456789, then 0_13456789,
            ' then 0213456789, so month now reads 2 and day reads 1. Replace changes every
            ' occurrence, so the swap only works while each digit appears once and the underscore
            ' appears nowhere else.
            strOrder = strOrder.Replace(Format(intCurrentPosition, ""), "_").Replace(Format(intNewPosition, ""), Format(intCurrentPosition, "")).Replace("_", Format(intNewPosition, ""))
        End If

        ' if we have changed the order then allow reset
        cmdOrder.IsEnabled = (strOrder <> frmTheGeekClock.DefaultOrder)

        ' year
        Options.YearPosition = CInt(Val(Mid(strOrder, 1, 1)))
        ' Each position was just read from its own character: character 1 for year, 2 for month,
        ' up to 10 for day of year. Every control of a field takes that position as its tab index,
        ' so tabbing moves through fields in their displayed order rather than their declared
        ' order.
        chkYear.TabIndex = Options.YearPosition
        cboYearBits.TabIndex = Options.YearPosition
        chkYearSnap.TabIndex = Options.YearPosition
        cmdYearUp.TabIndex = Options.YearPosition
        cmdYearDown.TabIndex = Options.YearPosition
        wcpYearFill.TabIndex = Options.YearPosition
        wcpYearStroke.TabIndex = Options.YearPosition

        ' month
        Options.MonthPosition = CInt(Val(Mid(strOrder, 2, 1)))
        ' Month has no bits selector among its tab-ordered controls, unlike year's cboYearBits.
        chkMonth.TabIndex = Options.MonthPosition
        chkMonthSnap.TabIndex = Options.MonthPosition
        cmdMonthUp.TabIndex = Options.MonthPosition
        cmdMonthDown.TabIndex = Options.MonthPosition
        wcpMonthFill.TabIndex = Options.MonthPosition
        wcpMonthStroke.TabIndex = Options.MonthPosition

        ' day
        Options.DayPosition = CInt(Val(Mid(strOrder, 3, 1)))
        chkDay.TabIndex = Options.DayPosition
        chkDaySnap.TabIndex = Options.DayPosition
        cmdDayUp.TabIndex = Options.DayPosition
        cmdDayDown.TabIndex = Options.DayPosition
        wcpDayFill.TabIndex = Options.DayPosition
        wcpDayStroke.TabIndex = Options.DayPosition

        ' hour
        Options.HourPosition = CInt(Val(Mid(strOrder, 4, 1)))
        ' Hour brings extra controls along: the 12/24 box and both AM/PM colour pickers share the
        ' hour's tab index.
        chkHour.TabIndex = Options.HourPosition
        cboHour1224.TabIndex = Options.HourPosition
        chkHourSnap.TabIndex = Options.HourPosition
        cmdHourUp.TabIndex = Options.HourPosition
        cmdHourDown.TabIndex = Options.HourPosition
        wcpHourFill.TabIndex = Options.HourPosition
        wcpHourStroke.TabIndex = Options.HourPosition
        wcpHourAMPMFill.TabIndex = Options.HourPosition
        wcpHourAMPMStroke.TabIndex = Options.HourPosition

        ' minute
        Options.MinutePosition = CInt(Val(Mid(strOrder, 5, 1)))
        chkMinute.TabIndex = Options.MinutePosition
        chkMinuteSnap.TabIndex = Options.MinutePosition
        cmdMinuteUp.TabIndex = Options.MinutePosition
        cmdMinuteDown.TabIndex = Options.MinutePosition
        wcpMinuteFill.TabIndex = Options.MinutePosition
        wcpMinuteStroke.TabIndex = Options.MinutePosition

        ' second
        Options.SecondPosition = CInt(Val(Mid(strOrder, 6, 1)))
        chkSecond.TabIndex = Options.SecondPosition
        chkSecondSnap.TabIndex = Options.SecondPosition
        cmdSecondUp.TabIndex = Options.SecondPosition
        cmdSecondDown.TabIndex = Options.SecondPosition
        wcpSecondFill.TabIndex = Options.SecondPosition
        wcpSecondStroke.TabIndex = Options.SecondPosition

        ' fraction
        Options.FractionPosition = CInt(Val(Mid(strOrder, 7, 1)))
        chkFraction.TabIndex = Options.FractionPosition
        ' The fraction text box joins the fraction's tab group, next to its checkbox and snap box.
        txtFraction.TabIndex = Options.FractionPosition
        chkFractionSnap.TabIndex = Options.FractionPosition
        cmdFractionUp.TabIndex = Options.FractionPosition
        cmdFractionDown.TabIndex = Options.FractionPosition
        wcpFractionFill.TabIndex = Options.FractionPosition
        wcpFractionStroke.TabIndex = Options.FractionPosition

        ' week
        Options.WeekPosition = CInt(Val(Mid(strOrder, 8, 1)))
        chkWeek.TabIndex = Options.WeekPosition
        chkWeekSnap.TabIndex = Options.WeekPosition
        cmdWeekUp.TabIndex = Options.WeekPosition
        cmdWeekDown.TabIndex = Options.WeekPosition
        wcpWeekFill.TabIndex = Options.WeekPosition
        wcpWeekStroke.TabIndex = Options.WeekPosition

        ' day of week
        Options.DayOfWeekPosition = CInt(Val(Mid(strOrder, 9, 1)))
        chkDayOfWeek.TabIndex = Options.DayOfWeekPosition
        chkDayOfWeekSnap.TabIndex = Options.DayOfWeekPosition
        cmdDayOfWeekUp.TabIndex = Options.DayOfWeekPosition
        cmdDayOfWeekDown.TabIndex = Options.DayOfWeekPosition
        wcpDayOfWeekFill.TabIndex = Options.DayOfWeekPosition
        wcpDayOfWeekStroke.TabIndex = Options.DayOfWeekPosition

        ' day of year
        Options.DayOfYearPosition = CInt(Val(Mid(strOrder, 10, 1)))
        ' Day of year is the tenth and last character read from the order string. No character
        ' past this index is used.
        chkDayOfYear.TabIndex = Options.DayOfYearPosition
        chkDayOfYearSnap.TabIndex = Options.DayOfYearPosition
        cmdDayOfYearUp.TabIndex = Options.DayOfYearPosition
        cmdDayOfYearDown.TabIndex = Options.DayOfYearPosition
        wcpDayOfYearFill.TabIndex = Options.DayOfYearPosition
        wcpDayOfYearStroke.TabIndex = Options.DayOfYearPosition

        ' enable disable arrows
        ArrowEnabler()

        ' ok so we have our mappings so lets move the elements
        ' around the clock face

        ' set position on clock face
        ' year grid
        chkYear.SetValue(Grid.RowProperty, Options.YearPosition)
        ' ArrowEnabler has already run on the new positions. From here, each field's checkbox or
        ' panel, bits label or selector, snap box and both arrows move to the grid row equal to
        ' the field's position, so the field's whole row of widgets moves together.
        cboYearBits.SetValue(Grid.RowProperty, Options.YearPosition)
        chkYearSnap.SetValue(Grid.RowProperty, Options.YearPosition)
        cmdYearUp.SetValue(Grid.RowProperty, Options.YearPosition)
        cmdYearDown.SetValue(Grid.RowProperty, Options.YearPosition)

        ' month grid
        chkMonth.SetValue(Grid.RowProperty, Options.MonthPosition)
        ' For month and the fields after it, a bits label sits in the row where year has its
        ' cboYearBits selector.
        lblBitsMonth.SetValue(Grid.RowProperty, Options.MonthPosition)
        chkMonthSnap.SetValue(Grid.RowProperty, Options.MonthPosition)
        cmdMonthUp.SetValue(Grid.RowProperty, Options.MonthPosition)
        cmdMonthDown.SetValue(Grid.RowProperty, Options.MonthPosition)

        ' day grid
        chkDay.SetValue(Grid.RowProperty, Options.DayPosition)
        lblBitsDay.SetValue(Grid.RowProperty, Options.DayPosition)
        chkDaySnap.SetValue(Grid.RowProperty, Options.DayPosition)
        cmdDayUp.SetValue(Grid.RowProperty, Options.DayPosition)
        cmdDayDown.SetValue(Grid.RowProperty, Options.DayPosition)

        ' hour grid
        stpHour.SetValue(Grid.RowProperty, Options.HourPosition)
        ' For hour, the panel stpHour moves in place of chkHour, and the 12/24 box goes with it.
        cboHour1224.SetValue(Grid.RowProperty, Options.HourPosition)
        lblBitsHour.SetValue(Grid.RowProperty, Options.HourPosition)
        chkHourSnap.SetValue(Grid.RowProperty, Options.HourPosition)
        cmdHourUp.SetValue(Grid.RowProperty, Options.HourPosition)
        cmdHourDown.SetValue(Grid.RowProperty, Options.HourPosition)

        ' minute grid
        chkMinute.SetValue(Grid.RowProperty, Options.MinutePosition)
        lblBitsMinute.SetValue(Grid.RowProperty, Options.MinutePosition)
        chkMinuteSnap.SetValue(Grid.RowProperty, Options.MinutePosition)
        cmdMinuteUp.SetValue(Grid.RowProperty, Options.MinutePosition)
        cmdMinuteDown.SetValue(Grid.RowProperty, Options.MinutePosition)

        ' second grid
        chkSecond.SetValue(Grid.RowProperty, Options.SecondPosition)
        lblBitsSecond.SetValue(Grid.RowProperty, Options.SecondPosition)
        chkSecondSnap.SetValue(Grid.RowProperty, Options.SecondPosition)
        cmdSecondUp.SetValue(Grid.RowProperty, Options.SecondPosition)
        cmdSecondDown.SetValue(Grid.RowProperty, Options.SecondPosition)

        ' fraction grid
        stpFraction.SetValue(Grid.RowProperty, Options.FractionPosition)
        ' Fraction likewise moves its panel stpFraction, along with its text box.
        txtFraction.SetValue(Grid.RowProperty, Options.FractionPosition)
        lblBitsFraction.SetValue(Grid.RowProperty, Options.FractionPosition)
        chkFractionSnap.SetValue(Grid.RowProperty, Options.FractionPosition)
        cmdFractionUp.SetValue(Grid.RowProperty, Options.FractionPosition)
        cmdFractionDown.SetValue(Grid.RowProperty, Options.FractionPosition)

        ' week grid
        chkWeek.SetValue(Grid.RowProperty, Options.WeekPosition)
        lblBitsWeek.SetValue(Grid.RowProperty, Options.WeekPosition)
        chkWeekSnap.SetValue(Grid.RowProperty, Options.WeekPosition)
        cmdWeekUp.SetValue(Grid.RowProperty, Options.WeekPosition)
        cmdWeekDown.SetValue(Grid.RowProperty, Options.WeekPosition)

        ' dayofweek grid
        chkDayOfWeek.SetValue(Grid.RowProperty, Options.DayOfWeekPosition)
        lblBitsDayOfWeek.SetValue(Grid.RowProperty, Options.DayOfWeekPosition)
        chkDayOfWeekSnap.SetValue(Grid.RowProperty, Options.DayOfWeekPosition)
        cmdDayOfWeekUp.SetValue(Grid.RowProperty, Options.DayOfWeekPosition)
        cmdDayOfWeekDown.SetValue(Grid.RowProperty, Options.DayOfWeekPosition)

        ' dayofyear grid
        chkDayOfYear.SetValue(Grid.RowProperty, Options.DayOfYearPosition)
        lblBitsDayOfYear.SetValue(Grid.RowProperty, Options.DayOfYearPosition)
        chkDayOfYearSnap.SetValue(Grid.RowProperty, Options.DayOfYearPosition)
        cmdDayOfYearUp.SetValue(Grid.RowProperty, Options.DayOfYearPosition)
        cmdDayOfYearDown.SetValue(Grid.RowProperty, Options.DayOfYearPosition)

        ' colour picker positions
        lblColourYear.SetValue(Grid.RowProperty, Options.YearPosition + ((Math.Sign(Options.YearPosition - Options.HourPosition) + 3) \ 2))
        ' The colour label row is offset from the field's position because hour takes two colour
        ' rows. With integer division, (Sign(pos - hour) + 3) \ 2 gives 1 for a field above the
        ' hour and 2 for one below it. With hour at 3, year at 0 goes to row 1 and minute at 4
        ' goes to row 6, past the hour's rows 4 and 5. The fill and stroke pickers copy the
        ' label's row so all three stay in line.
        wcpYearFill.SetValue(Grid.RowProperty, lblColourYear.GetValue(Grid.RowProperty))
        wcpYearStroke.SetValue(Grid.RowProperty, lblColourYear.GetValue(Grid.RowProperty))

        lblColourMonth.SetValue(Grid.RowProperty, Options.MonthPosition + ((Math.Sign(Options.MonthPosition - Options.HourPosition) + 3) \ 2))
        ' This uses the same offset rule as year. Month in position 1 with hour at 3 lands in
        ' colour row 2.
        wcpMonthFill.SetValue(Grid.RowProperty, lblColourMonth.GetValue(Grid.RowProperty))
        wcpMonthStroke.SetValue(Grid.RowProperty, lblColourMonth.GetValue(Grid.RowProperty))

        lblColourDay.SetValue(Grid.RowProperty, Options.DayPosition + ((Math.Sign(Options.DayPosition - Options.HourPosition) + 3) \ 2))
        wcpDayFill.SetValue(Grid.RowProperty, lblColourDay.GetValue(Grid.RowProperty))
        wcpDayStroke.SetValue(Grid.RowProperty, lblColourDay.GetValue(Grid.RowProperty))

        ' Hour's fill and stroke go one row below its position, the same +1 offset given to fields
        ' above it.
        lblColourHour.SetValue(Grid.RowProperty, Options.HourPosition + 1)
        wcpHourFill.SetValue(Grid.RowProperty, lblColourHour.GetValue(Grid.RowProperty))
        wcpHourStroke.SetValue(Grid.RowProperty, lblColourHour.GetValue(Grid.RowProperty))

        ' The AM/PM pickers take the next row down. That extra row is why fields below the hour
        ' are pushed down by 2 instead of 1.
        lblColourHourAMPM.SetValue(Grid.RowProperty, Options.HourPosition + 2)
        wcpHourAMPMFill.SetValue(Grid.RowProperty, lblColourHourAMPM.GetValue(Grid.RowProperty))
        wcpHourAMPMStroke.SetValue(Grid.RowProperty, lblColourHourAMPM.GetValue(Grid.RowProperty))

        ' Minute, like every field after hour in the default order, gets the +2 offset whenever
        ' its position is greater than the hour's.
        lblColourMinute.SetValue(Grid.RowProperty, Options.MinutePosition + ((Math.Sign(Options.MinutePosition - Options.HourPosition) + 3) \ 2))
        wcpMinuteFill.SetValue(Grid.RowProperty, lblColourMinute.GetValue(Grid.RowProperty))
        wcpMinuteStroke.SetValue(Grid.RowProperty, lblColourMinute.GetValue(Grid.RowProperty))

        lblColourSecond.SetValue(Grid.RowProperty, Options.SecondPosition + ((Math.Sign(Options.SecondPosition - Options.HourPosition) + 3) \ 2))
        wcpSecondFill.SetValue(Grid.RowProperty, lblColourSecond.GetValue(Grid.RowProperty))
        wcpSecondStroke.SetValue(Grid.RowProperty, lblColourSecond.GetValue(Grid.RowProperty))

        lblColourFraction.SetValue(Grid.RowProperty, Options.FractionPosition + ((Math.Sign(Options.FractionPosition - Options.HourPosition) + 3) \ 2))
        wcpFractionFill.SetValue(Grid.RowProperty, lblColourFraction.GetValue(Grid.RowProperty))
        wcpFractionStroke.SetValue(Grid.RowProperty, lblColourFraction.GetValue(Grid.RowProperty))

        lblColourWeek.SetValue(Grid.RowProperty, Options.WeekPosition + ((Math.Sign(Options.WeekPosition - Options.HourPosition) + 3) \ 2))
        wcpWeekFill.SetValue(Grid.RowProperty, lblColourWeek.GetValue(Grid.RowProperty))
        wcpWeekStroke.SetValue(Grid.RowProperty, lblColourWeek.GetValue(Grid.RowProperty))

        lblColourDayOfWeek.SetValue(Grid.RowProperty, Options.DayOfWeekPosition + ((Math.Sign(Options.DayOfWeekPosition - Options.HourPosition) + 3) \ 2))
        wcpDayOfWeekFill.SetValue(Grid.RowProperty, lblColourDayOfWeek.GetValue(Grid.RowProperty))
        wcpDayOfWeekStroke.SetValue(Grid.RowProperty, lblColourDayOfWeek.GetValue(Grid.RowProperty))

        ' Day of year can be in position 9 at most. It therefore reaches colour row 11 at the
        ' highest, when it sits below the hour.
        lblColourDayOfYear.SetValue(Grid.RowProperty, Options.DayOfYearPosition + ((Math.Sign(Options.DayOfYearPosition - Options.HourPosition) + 3) \ 2))
        wcpDayOfYearFill.SetValue(Grid.RowProperty, lblColourDayOfYear.GetValue(Grid.RowProperty))
        wcpDayOfYearStroke.SetValue(Grid.RowProperty, lblColourDayOfYear.GetValue(Grid.RowProperty))

    End Sub

End Class
