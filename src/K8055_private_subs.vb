' Creates the polling timer, which starts at once but polls only while events are enabled.
Partial Public Class K8055
   Private Sub initializeTimer()
      ' Initializes the polling timer
      readTimer = New System.Windows.Forms.Timer
      readTimer.Enabled = True
      readTimer.Interval = _timerInterval
   End Sub
End Class
