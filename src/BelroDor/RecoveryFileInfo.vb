' Holds one recovered run's data file, serial number, port, connection handle and last run state.
Option Strict On
Option Explicit On

Imports Interop.DataAcqServer

Friend Class RecoveryFileInfo
    Public DataFileName As String
    Public SerialNumber As String
    Public Port As Integer
    Public ConnectionHandle As Integer
    Public RunState As DAQS_RUN_STATE
End Class
