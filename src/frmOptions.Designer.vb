Option Strict Off
Option Explicit On

Partial Class frmOptions
    Inherits Global.System.Windows.Window

End Class
