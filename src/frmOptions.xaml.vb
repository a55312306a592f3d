Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Media.Animation
Imports System.Windows.Threading
Imports Xceed.Wpf.Toolkit
Imports Microsoft.Win32
Imports System


Partial Public Class frmOptions
    Inherits Window

    Private ApplyChanges As Boolean = False
    Private frmTheGeekClock As MainWindow
    Private InitialOptions As modTheGeekClock.TheGeekClockOptions
    Private InitialWindowOptions As modTheGeekClock.GeneralOptions
    Private OptionsChanged As Boolean = False
    Private Ready As Boolean = False
    Private TotalActiveFields As Integer
    Private Updating As Boolean = False

    ''' <summary>
    ''' Builds the controls defined in the XAML and links the fields named there to them. Nothing on
    ''' the form can be read or set until this has run.
    ''' </summary>
    Public Sub New()
        InitializeComponent()
    End Sub

    ''' <summary>
    ''' Shifts the hue of a fill/stroke pair by the same amount so the two keep their hue gap.
    ''' Element 0 of each array is the hue in degrees, and it is changed in the caller's array.
    ''' </summary>
    Private Sub AddH(ByRef Fill() As Double, ByRef Stroke() As Double, ByVal DeltaH As Double)
        Fill(0) += DeltaH
        ' Wraps back into 0-360 by a single subtraction, e.g. 350 + 30 = 380 becomes 20. This only
        ' holds while DeltaH is at most 360. A result of exactly 360 is left as is.
        If Fill(0) > 360 Then Fill(0) -= 360

        Stroke(0) += DeltaH
        If Stroke(0) > 360 Then Stroke(0) -= 360
    End Sub

    ''' <summary>
    ''' Steps a lightness value in the range 0 to 1, wrapping around instead of clamping. The result
    ''' is kept off the near-black and near-white ends.
    ''' </summary>
    Private Function AddL(ByVal L As Double, ByVal DeltaL As Double) As Double
        L += DeltaL
        ' One wrap each way is enough only while the size of DeltaL is at most 1.
        If L < 0 Then L += 1
        If L > 1 Then L -= 1
        ' A result within 0.01 of either end gets one more step. For example, L = 0.9 with DeltaL
        ' = 0.1 lands on 1.0, steps to 1.1 and wraps to 0.1. With L = 0.05 and DeltaL = -0.05 it
        ' lands on 0, steps to -0.05 and wraps to 0.95.
        If L <= 0.01 Or L > 0.99 Then L += DeltaL
        ' The extra step can leave the range again, so it is wrapped a second time. No third check
        ' is made, so a large DeltaL could still end near 0 or 1.
        If L < 0 Then L += 1
        If L > 1 Then L -= 1
        Return L
    End Function

End Class
