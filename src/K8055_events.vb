Partial Public Class K8055
   ' Summary: This event is called when the value of an analog input channel has changed.
   Public Event AnalogInputChanged(ByVal cardid As Integer, ByVal channel_of_card As Integer, ByVal channel As Integer, ByVal value As Integer)

   ' Summary: This event is called when the state of a digital input channel has changed.
   ' Specifically: when a digital input channel is open, and has just closed, or vice versa.
   ' If a digital input that is closed STAYS closed, nothing happens.
   Public Event digitalInputChanged(ByVal cardid As Integer, ByVal channel_of_card As Integer, ByVal channel As Integer, ByVal state As Boolean)
   ''' <summary>
   ''' Raised right after digitalInputChanged, and only when the new state is True.
   ''' digitalInputChangedOff covers False.
   ''' </summary>
   Public Event digitalInputChangedOn(ByVal cardid As Integer, ByVal channel_of_card As Integer, ByVal channel As Integer, ByVal state As Boolean)
   Public Event digitalInputChangedOff(ByVal cardid As Integer, ByVal channel_of_card As Integer, ByVal channel As Integer, ByVal state As Boolean)
   ''' <summary>
   ''' Raised at the end of every tick that runs with polling enabled and a card connected, even
   ''' when nothing changed.
   ''' </summary>
   Public Event readCycleCompleted()
End Class
