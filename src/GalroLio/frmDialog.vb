Option Strict Off
Option Explicit On
Partial Friend Class frmDialog
End Class
