Imports System.Windows
Imports System.Windows.Controls
Imports Xceed.Wpf.Toolkit
Imports System.Windows.Media.Animation

Partial Public Class frmOptions
    Inherits System.Windows.Window

End Class
