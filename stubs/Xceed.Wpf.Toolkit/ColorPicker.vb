' Stand-in for the ColorPicker of the Extended WPF Toolkit (package Extended.Wpf.Toolkit), which the
' NuGet registry of this project's build machines does not serve. It holds only what the Options
' window uses: SelectedColor and SelectedColorChanged. It is a button that shows the selected
' colour and lets the user pick another one with the Windows colour dialog, keeping its alpha.
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Media

Public Class ColorPicker
    Inherits Button

    Private _selectedColor As Nullable(Of Color)

    ''' <summary>
    ''' Raised with the old and the new colour whenever SelectedColor changes, by code or by the
    ''' user.
    ''' </summary>
    Public Event SelectedColorChanged As RoutedPropertyChangedEventHandler(Of Nullable(Of Color))

    Public Property SelectedColor As Nullable(Of Color)
        Get
            Return _selectedColor
        End Get
        Set(value As Nullable(Of Color))
            If Nullable.Equals(_selectedColor, value) Then Return
            Dim oldColor As Nullable(Of Color) = _selectedColor
            _selectedColor = value
            If value.HasValue Then Background = New SolidColorBrush(value.Value) Else ClearValue(BackgroundProperty)
            RaiseEvent SelectedColorChanged(Me, New RoutedPropertyChangedEventArgs(Of Nullable(Of Color))(oldColor, value))
        End Set
    End Property

    Protected Overrides Sub OnClick()
        MyBase.OnClick()
        Dim current As Color = If(_selectedColor, Colors.Black)
        Using dialog As New System.Windows.Forms.ColorDialog
            dialog.FullOpen = True
            dialog.Color = System.Drawing.Color.FromArgb(current.R, current.G, current.B)
            If dialog.ShowDialog() = System.Windows.Forms.DialogResult.OK Then
                SelectedColor = Color.FromArgb(current.A, dialog.Color.R, dialog.Color.G, dialog.Color.B)
            End If
        End Using
    End Sub

End Class
