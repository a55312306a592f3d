Imports Xceed.Wpf.Toolkit

Partial Public Class frmOptions
    Inherits System.Windows.Window

End Class
