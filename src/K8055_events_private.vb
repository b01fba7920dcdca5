Partial Public Class K8055
   ''' <summary>
   ''' Runs on the UI thread as a Windows Forms timer tick. It reads the inputs of every connected
   ''' card allowed by the event configuration, updates the caches, then raises the change events.
   ''' </summary>
   Private Sub readTimer_Cacher(ByVal sender As Object, ByVal e As System.EventArgs) Handles readTimer.Tick
      If _timerEnabled And countConnectedCards() > 0 Then
         ' Cleared on every active tick, even when no card may be polled, so later reads can come
         ' from the cache.
         _initState = False
         ' Fresh on each tick, so a change is reported in exactly one tick.
         Dim digital_input_changed(0 To 19) As Boolean
         Dim analog_input_changed(0 To 7) As Boolean

         For card As Integer = 1 To MAX_NUMBER_OF_CARDS
            If connected_cards_array(card - 1) Then
               ' A card that cannot be selected is skipped with a debug message, or throws out of
               ' the tick when throwExceptionOnMissingCard is set.
               If (activateCard(card - 1)) Then
                  If (isOperationAllowed(card - 1, True)) Then
                     Dim newValue = ReadAllDigital()
                     increaseIoOperations ' Digital read is done.

                     For j As Integer = 1 To MAX_DIGITAL_INPUTS
                        ' Bit j - 1 of the reading is input j, so a reading of 6 sets inputs 2 and
                        ' 3.
                        Dim isOpen As Boolean = (newValue And CInt(Math.Pow(2, j - 1))) > 0
                        ' Example: card 2 (card index 1), input 3 gives 1 * 5 + 2 = 7.
                        Dim absolute_digital_id As Integer = ((card - 1) * MAX_DIGITAL_INPUTS) + (j - 1)
                        digital_input_changed(absolute_digital_id) = (digitalInputChannels(absolute_digital_id) <> isOpen)
                        ' The cache is updated before any event is raised, so handlers that read
                        ' inputs see the new values.
                        digitalInputChannels(absolute_digital_id) = isOpen
                     Next
                  End If
                  If (isOperationAllowed(card - 1, False)) Then
                     Dim newValues(0 To 1) As Integer
                     ReadAllAnalog(newValues(0), newValues(1))
                     increaseIoOperations ' Analog read is done

                     For j As Integer = 1 To MAX_ANALOG_INPUTS
                        ' Determine absolute channel number
                        Dim absolute_channel_id As Integer = (card - 1) * MAX_ANALOG_INPUTS + (j - 1)
                        ' Any difference, even a single step, counts as a change.
                        analog_input_changed(absolute_channel_id) = (newValues(j - 1) <> analogInputChannels(absolute_channel_id))
                        analogInputChannels(absolute_channel_id) = newValues(j - 1) ' Cache the value, so it is set as the current state.
                     Next
                  End If
               Else
                  Debug.Print(String.Format("The card {0} seems to be disconnected from the computer", card))
               End If
            End If
         Next

         ' Events are raised only after all cards are read, in ascending absolute channel order.
         For I As Integer = 1 To MAX_DIGITAL_INPUTS * MAX_NUMBER_OF_CARDS
            ' Example: I = 7 gives card 1, channel 2.
            Dim card_index As Integer = ((I - 1) \ MAX_DIGITAL_INPUTS)
            Dim channel_of_Card As Integer = 1 + ((I - 1) Mod MAX_DIGITAL_INPUTS)
            If digital_input_changed(I - 1) Then
               RaiseEvent digitalInputChanged(card_index, channel_of_Card, I, digitalInputChannels(I - 1))
               If digitalInputChannels(I - 1) Then
                  ' The On or Off event follows the general digitalInputChanged for the same
                  ' channel.
                  RaiseEvent digitalInputChangedOn(card_index, channel_of_Card, I, digitalInputChannels(I - 1))
               Else
                  RaiseEvent digitalInputChangedOff(card_index, channel_of_Card, I, digitalInputChannels(I - 1))
               End If
            End If
         Next

         ' Finally, if any of the analog inputs changed, trigger the related event.
         For II As Integer = 1 To MAX_ANALOG_INPUTS * MAX_NUMBER_OF_CARDS
            ' Example: II = 5 gives card 2, channel 1.
            Dim card_index As Integer = ((II - 1) \ MAX_ANALOG_INPUTS)
            Dim channel_of_card As Integer = 1 + ((II - 1) Mod MAX_ANALOG_INPUTS)
            If (analog_input_changed(II - 1)) Then
               RaiseEvent AnalogInputChanged(card_index, channel_of_card, II, analogInputChannels(II - 1))
            End If
         Next

         RaiseEvent readCycleCompleted()
      End If
   End Sub


   Private Function isBetween(ByVal value As Integer, ByVal min As Integer, ByVal max As Integer) As Boolean
      ' Inclusive at both ends.
      Return (value >= min And value <= max)

   End Function

   Private Sub increaseIoOperations()
      ' Counts DLL calls, one per call, whatever their size.
      counted_IO_operations += 1
   End Sub

   ' Clears all outputs and resizes the digital output array: with DAC emulation every card has 10 digital outputs, else 8.
   Private Sub convertDigitalOutputArray()
      ' Clearing runs before the resize, so the boards are switched off while the cache is
      ' replaced.
      clearAllAnalogOutputs()
      clearAllDigitalOutputs()
      If _use_DAC_emulation Then
         ' ReDim without Preserve makes every cached output False. 40 is four cards of 10 outputs.
         ReDim digitalOutputChannels(0 To 39)
      Else
         ReDim digitalOutputChannels(0 To 31)
      End If
   End Sub

   ' The number of digital outputs of every card: 10 with DAC emulation, else 8.
   Private Function digitalOutputsPerCard() As Integer
      Return digitalOutputChannels.Length \ MAX_NUMBER_OF_CARDS
   End Function

   ' Sets the digital channel _channel_ of the active card. _channel_ can range from 1 to 10.
   ' Channels 9 and 10 are the analog outputs 1 and 2, used as digital outputs.
   Private Sub setDigitalChannelWrapper(ByVal channel As Integer)
      increaseIoOperations()
      ' Channels 1 to 8 are digital outputs; 9 and 10 become analog outputs 1 and 2.
      If channel <= MAX_DIGITAL_OUTPUTS Then
         SetDigitalChannel(channel)
      Else
         SetAnalogChannel(channel - MAX_DIGITAL_OUTPUTS)
      End If
   End Sub

   ' See comments for the setDigitalChannelWrapper() function
   Private Sub clearDigitalChannelWrapper(ByVal channel As Integer)
      increaseIoOperations()
      If channel <= MAX_DIGITAL_OUTPUTS Then
         ClearDigitalChannel(channel)
      Else
         ClearAnalogChannel(channel - MAX_DIGITAL_OUTPUTS)
      End If
   End Sub

#Region "Private functions and methods - Event configuration"
   ' isOptionEnabled(option: eventconfiguration): boolean;
   '   Returns true if the K8055 instance has the requested configuration option enabled.

   Private Function isOptionEnabled(ByVal [option] As EventConfiguration) As Boolean
      ' True when any bit of option is set in the configuration.
      Return (currentEventConfiguration And [option]) > 0
   End Function

   ' isOperationAllowed(card: int; const is_digital:boolean): boolean;
   '   Returns true if the inputs of the given type on card _card_ must be polled.
   Private Function isOperationAllowed(ByVal card As Integer, ByVal isDigital As Boolean) As Boolean
      ' The ALL flags apply to every card and take precedence over the per-card flags.
      If isDigital And isOptionEnabled(EventConfiguration.ALL_DIGITAL) Then
         Return True
      ElseIf Not isDigital And isOptionEnabled(EventConfiguration.ALL_ANALOG) Then
         Return True
      Else
         Select Case card
            Case 0 : Return If(isDigital, isOptionEnabled(EventConfiguration.CARD_0_DIGITAL), isOptionEnabled(EventConfiguration.CARD_0_ANALOG))
            Case 1 : Return If(isDigital, isOptionEnabled(EventConfiguration.CARD_1_DIGITAL), isOptionEnabled(EventConfiguration.CARD_1_ANALOG))
            Case 2 : Return If(isDigital, isOptionEnabled(EventConfiguration.CARD_2_DIGITAL), isOptionEnabled(EventConfiguration.CARD_2_ANALOG))
            Case 3 : Return If(isDigital, isOptionEnabled(EventConfiguration.CARD_3_DIGITAL), isOptionEnabled(EventConfiguration.CARD_3_ANALOG))
            ' Card numbers outside 0 to 3 are never polled.
            Case Else : Return False
         End Select
      End If
   End Function

   ' The event configuration flags; they can be combined with Or.
   Public Enum EventConfiguration
      ''' <summary>
      ''' Flags combine with Or, e.g. ALL_DIGITAL Or CARD_2_ANALOG is 1 + 64 = 65.
      ''' </summary>
      ALL_DIGITAL = 1 << 0
      ALL_ANALOG = 1 << 1
      CARD_0_ANALOG = 1 << 2
      CARD_0_DIGITAL = 1 << 3
      CARD_1_ANALOG = 1 << 4
      CARD_1_DIGITAL = 1 << 5
      CARD_2_ANALOG = 1 << 6
      CARD_2_DIGITAL = 1 << 7
      CARD_3_ANALOG = 1 << 8
      CARD_3_DIGITAL = 1 << 9
   End Enum
#End Region

End Class
