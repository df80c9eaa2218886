Option Strict Off
Option Explicit On

''' <summary>
''' The context bar's event state kept for a pane: level, text, tooltip and help id.
''' </summary>
Public Class EventState
    Public Description As String = ""
    Public Tooltip As String = ""
    Public Level As Interop.AgtUIFramework.AgtEventLevel = Interop.AgtUIFramework.AgtEventLevel.AGTEV_NOLEVEL
    Public HelpId As Integer
End Class
