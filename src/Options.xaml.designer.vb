Option Strict Off
Option Explicit On

Partial Class frmOptions
    Inherits Global.System.Windows.Window

    Friend WithEvents chkDay As Global.System.Windows.Controls.CheckBox
    Friend WithEvents stpHour As Global.System.Windows.Controls.StackPanel
    Friend WithEvents chkHour As Global.System.Windows.Controls.CheckBox
    Friend WithEvents cboHour1224 As Global.System.Windows.Controls.ComboBox
    Friend WithEvents chkMinute As Global.System.Windows.Controls.CheckBox
    Friend WithEvents chkSecond As Global.System.Windows.Controls.CheckBox
    Friend WithEvents stpFraction As Global.System.Windows.Controls.StackPanel
    Friend WithEvents chkFraction As Global.System.Windows.Controls.CheckBox
    Friend WithEvents txtFraction As Global.System.Windows.Controls.TextBox
    Friend WithEvents chkWeek As Global.System.Windows.Controls.CheckBox
    Friend WithEvents chkDayOfWeek As Global.System.Windows.Controls.CheckBox
    Friend WithEvents chkDayOfYear As Global.System.Windows.Controls.CheckBox
    Friend WithEvents cboYearBits As Global.System.Windows.Controls.ComboBox
    Friend WithEvents lblBitsMonth As Global.System.Windows.Controls.Label
    Friend WithEvents lblBitsDay As Global.System.Windows.Controls.Label
    Friend WithEvents lblBitsHour As Global.System.Windows.Controls.Label
    Friend WithEvents lblBitsMinute As Global.System.Windows.Controls.Label
    Friend WithEvents lblBitsSecond As Global.System.Windows.Controls.Label
    Friend WithEvents lblBitsFraction As Global.System.Windows.Controls.Label
    Friend WithEvents lblBitsWeek As Global.System.Windows.Controls.Label
    Friend WithEvents lblBitsDayOfWeek As Global.System.Windows.Controls.Label
    Friend WithEvents lblBitsDayOfYear As Global.System.Windows.Controls.Label
    Friend WithEvents lblTotalBits As Global.System.Windows.Controls.Label
    Friend WithEvents chkYearSnap As Global.System.Windows.Controls.CheckBox
    Friend WithEvents chkMonthSnap As Global.System.Windows.Controls.CheckBox
    Friend WithEvents chkDaySnap As Global.System.Windows.Controls.CheckBox
    Friend WithEvents chkHourSnap As Global.System.Windows.Controls.CheckBox
    Friend WithEvents chkMinuteSnap As Global.System.Windows.Controls.CheckBox
    Friend WithEvents chkSecondSnap As Global.System.Windows.Controls.CheckBox
    Friend WithEvents chkFractionSnap As Global.System.Windows.Controls.CheckBox
    Friend WithEvents chkWeekSnap As Global.System.Windows.Controls.CheckBox
    Friend WithEvents chkDayOfWeekSnap As Global.System.Windows.Controls.CheckBox
    Friend WithEvents chkDayOfYearSnap As Global.System.Windows.Controls.CheckBox
    Friend WithEvents cmdYearUp As Global.System.Windows.Controls.Button
    Friend WithEvents cmdYearDown As Global.System.Windows.Controls.Button
    Friend WithEvents cmdMonthUp As Global.System.Windows.Controls.Button
    Friend WithEvents cmdMonthDown As Global.System.Windows.Controls.Button
    Friend WithEvents cmdDayUp As Global.System.Windows.Controls.Button
    Friend WithEvents cmdDayDown As Global.System.Windows.Controls.Button
    Friend WithEvents cmdHourUp As Global.System.Windows.Controls.Button
    Friend WithEvents cmdHourDown As Global.System.Windows.Controls.Button
End Class
