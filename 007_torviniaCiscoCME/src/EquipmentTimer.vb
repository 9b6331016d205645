' Declares the timer that Connect starts and Timer60_Timer reschedules.
Imports System.Threading

Partial Public Class Equipment
    Private WithEvents Timer60 As System.Threading.Timer
End Class
