Partial Public Class K8055
#Region "Properties"
   ' When enabled, the analog outputs of every card are handled as its digital outputs 9 and 10.
   Public Property emulate_DAC_as_digital_outputs() As Boolean
      Get
         Return _use_DAC_emulation
      End Get
      Set(ByVal value As Boolean)
         _use_DAC_emulation = value
         ' Clears the outputs of the boards and replaces the output cache, so all cached output
         ' states are False after a mode change.
         convertDigitalOutputArray()
      End Set
   End Property

   ' ENABLE_EVENTS:
   ' If enable is _false_, all events stop to fire. 
   ' Currently only guaranteed to work as expected for digital inputs 
   ' If enable is _true_, all events defined in EventConfiguration will fire.
   Private Property enable_events() As Boolean
      Get
         Return _timerEnabled
      End Get
      Set(ByVal value As Boolean)
         _timerEnabled = value
         ' Disabling polling also disables the cache. Enabling polling again leaves the cache off
         ' until cacheEnabled is set.
         If _timerEnabled = False Then
            _cacheEnabled = False
         End If
      End Set
   End Property

   Private Property events_polling_interval() As Integer
      Get
         Return _timerInterval
      End Get
      Set(ByVal value As Integer)
         ' An out-of-range value throws and leaves both the stored interval and the timer
         ' unchanged.
         If isBetween(value, MIN_POLLING_INTERVAL, MAX_POLLING_INTERVAL) Then
            _timerInterval = value
            readTimer.Interval = _timerInterval
         Else
            Throw New ArgumentException(String.Format("The interval for the event polling timer must be between {0} and {1} ms", MIN_POLLING_INTERVAL, MAX_POLLING_INTERVAL))
         End If
      End Set
   End Property

   ' Property: isConnected (Boolean)
   ' Summary: Returns the computed boolean value isConnected = countConnectedCards() > 0
   ' Property: isConnected (Integer as index) (Boolean)
   ' Summary: Returns the boolean value at array index _card_
   Public ReadOnly Property isConnected() As Boolean
      Get
         Return countConnectedCards() > 0
      End Get
   End Property
   Public ReadOnly Property isConnected(ByVal card As Integer) As Boolean
      Get
         If isBetween(card, 0, MAX_NUMBER_OF_CARDS - 1) Then
            Return connected_cards_array(card)
         Else
            Throw New Exception("The specified card number is invalid")
         End If
      End Get
   End Property


   ' When CACHE_ENABLED is set to _true_ and event polling is enabled, input reads are answered from the values cached by the polling timer.
   ' When CACHE_ENABLED is set to _false_, every input read triggers an I/O operation.
   Property cacheEnabled() As Boolean
      Get
         Return _cacheEnabled
      End Get
      Set(ByVal value As Boolean)
         _cacheEnabled = value
      End Set
   End Property

   ' Counts the number of I/O operations that were performed on the K8055 devices.
   Public ReadOnly Property counted_Hardware_Operations() As UInt64
      Get
         Return counted_IO_operations
      End Get
   End Property
#End Region


   Public Sub setupEvents(ByVal enable As Boolean, ByVal polling_interval As Integer, ByVal mode As EventConfiguration)
      ' The interval is set first, so an invalid interval throws before polling or the event flags
      ' change.
      events_polling_interval = polling_interval
      enable_events = enable
      currentEventConfiguration = mode
   End Sub

End Class
