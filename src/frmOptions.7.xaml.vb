Imports System.Windows
Imports Microsoft.Win32
Imports System
Imports Xceed.Wpf.Toolkit

Partial Public Class frmOptions
    Inherits System.Windows.Window

End Class
