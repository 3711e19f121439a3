' Adds an event-capable system timer field to the main form's partial class.
Imports System.IO.Ports
Imports System.Timers
Partial Public Class FormMain

    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' WithEvents lets Handles clauses bind this timer's events; it stays Nothing until assigned.
    ''' </summary>
    Public WithEvents TimerGPSLock As System.Timers.Timer
End Class
