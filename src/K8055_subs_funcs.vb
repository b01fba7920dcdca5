Partial Public Class K8055

   ' Summary: setDigitalOutput() sets the digital output channel _channel_ (numbered over all cards) equal to 1 (=closed).
   ' First, the card of the channel is activated, then the channel is set.
   ' Remark: This method is inefficient. Whenever a digital output is changed, a separate write to the card is made.
   Public Sub setDigitalOutput(ByVal channel As Integer)
      Dim card, channel_of_card As Integer
      ' Throws ArgumentOutOfRangeException for a channel outside 1 to 32 (1 to 40 with DAC
      ' emulation) before anything is written.
      getChannelInformation(channel, channelType.DIGITAL_OUTPUT, card, channel_of_card)
      If activateCard(card) Then
         ' The cache is updated only after the card was selected. When activateCard returns False,
         ' neither the cache nor the board changes.
         digitalOutputChannels(channel - 1) = True
         ' On-card channels 9 and 10 only occur in DAC emulation; the wrapper routes them to the
         ' analog outputs.
         setDigitalChannelWrapper(channel_of_card)
      Else
         ' No need to throw exception: activateCard() does this in case of an invalid card number.
      End If
   End Sub

   Public Sub clearDigitalOutput(ByVal channel As Integer)
      Dim card, channel_of_card As Integer
      getChannelInformation(channel, channelType.DIGITAL_OUTPUT, card, channel_of_card)

      If activateCard(card) Then
         digitalOutputChannels(channel - 1) = False
         clearDigitalChannelWrapper(channel_of_card)
      Else
         ' No need to throw exception: activateCard() does this in case of an invalid card number.
      End If
   End Sub

   ' This function returns the cached state of the requested output channel.
   Public Function getDigitalOutput(ByVal channel As Integer) As Boolean
      Dim card, channel_of_card As Integer
      ' Called only to check the channel range. The result comes from the cache with no I/O.
      getChannelInformation(channel, channelType.DIGITAL_OUTPUT, card, channel_of_card)
      Return digitalOutputChannels(channel - 1)
   End Function

   ' Sets the digital outputs of _destination_card_ to low ( = switched open ) and high ( = closed) according to the lowest 8 bits of _effect_ in one cycle.
   ' If DAC emulation is enabled, bits 8 and 9 of _effect_ switch the two analog outputs fully on or off.
   Public Sub setDigitalEffect(ByVal destination_card As Integer, ByVal effect As Integer)

      ' Same remapping as activateCard. With exactly one connected card, the loop leaves
      ' destination_card at that card's address.
      If remap_single_card_as_first AndAlso countConnectedCards() = 1 Then
         For i = 0 To connected_cards_array.Count() - 1
            If connected_cards_array(i) Then
               destination_card = i
            End If
         Next
      End If

      Dim writeByte As Integer
      Dim bits_8_and_9 As Integer ' Bits 8 and 9 of _effect_, shifted to the right
      Dim analogValue1, analogValue2 As Integer ' values to write to the two analog outputs

      If (activeCard <> destination_card) AndAlso Not activateCard(destination_card) Then
         ' No need to throw exception: activateCard() does this in case of an invalid card number.
         Return
      End If

      ' Example: effect &H2A5 writes &HA5 to the digital outputs. Bits 8 and 9 give 2, so only the
      ' second analog output is switched on.
      writeByte = effect And &HFF ' Set the lower 8 bits equal to the I/O byte.

      increaseIoOperations()
      WriteAllDigital(writeByte)

      If emulate_DAC_as_digital_outputs Then ' When emulate_DAC is active, the analog outputs are switched as digital outputs 9 and 10
         ' &H300 keeps bits 8 and 9. Shifting by MAX_DIGITAL_OUTPUTS (8) moves them to bits 0 and
         ' 1.
         bits_8_and_9 = (effect And &H300) >> MAX_DIGITAL_OUTPUTS ' Extract bit 8 and 9 by zeroing all other elements, 
         ' Then shift right by the number of bits of MAX_DIGITAL_OUTPUTS.

         ' If bit 0 is set in the section, set the first analog output on
         If (bits_8_and_9 And 1) > 0 Then
            analogValue1 = MAX_DAC_STEPS
         End If

         ' If bit 1 in the same section is set, set the second analog output on
         If (bits_8_and_9 And 2) > 0 Then
            analogValue2 = MAX_DAC_STEPS
         End If

         increaseIoOperations()
         ' analogValue1 and analogValue2 start at 0, so a clear bit switches its analog output off
         ' in the same call.
         OutputAllAnalog(analogValue1, analogValue2)
      End If

      ' In the cache too, bit i - 1 of _effect_ is output i of the card (outputs 9 and 10 only in DAC
      ' emulation).
      For i As Integer = 1 To digitalOutputsPerCard()
         digitalOutputChannels(destination_card * digitalOutputsPerCard() + i - 1) = (effect And (1 << (i - 1))) > 0
      Next
   End Sub

   Public Sub setAllDigitalOutputs()
      Dim currentCard, current_channel_on_card As Integer
      ' We make the loop first, then test if the current card is connected.
      For currentCard = 1 To MAX_NUMBER_OF_CARDS
         ' All four addresses are tried. An address that cannot be selected is skipped, or throws
         ' when throwExceptionOnMissingCard is set.
         If activateCard(currentCard - 1) Then
            increaseIoOperations()
            SetAllDigital()
            If _use_DAC_emulation Then
               For current_channel_on_card = 1 To MAX_ANALOG_OUTPUTS
                  increaseIoOperations()
                  ' In DAC emulation both analog outputs go to their maximum, standing for digital
                  ' outputs 9 and 10.
                  SetAnalogChannel(current_channel_on_card)
               Next
            End If
            For current_channel_on_card = 1 To digitalOutputsPerCard()
               ' Absolute index example: card 2 (currentCard 3), channel 1 gives 2 * 8 + 0 = 16, or
               ' 2 * 10 + 0 = 20 in DAC emulation.
               digitalOutputChannels((currentCard - 1) * digitalOutputsPerCard() + current_channel_on_card - 1) = True
            Next
         End If
      Next
   End Sub


   Public Sub setAllDigitalOutputs(ByVal card As Integer)
      If isBetween(card, 0, MAX_NUMBER_OF_CARDS - 1) Then
         For channel_of_card = 1 To digitalOutputsPerCard()
            ' The absolute channel is card * 8 (10 in DAC emulation) + channel_of_card, e.g. card 1,
            ' channel 3 is 11 (13). An invalid card number is ignored without an exception.
            setDigitalOutput((card * digitalOutputsPerCard()) + channel_of_card)
         Next
      End If
   End Sub

   Public Sub clearAllDigitalOutputs(ByVal card As Integer)
      If isBetween(card, 0, MAX_NUMBER_OF_CARDS - 1) Then
         For channel_of_card = 1 To digitalOutputsPerCard()
            clearDigitalOutput((card * digitalOutputsPerCard()) + channel_of_card)
         Next
      End If
   End Sub

   Public Sub toggleAllDigitalOutputs(ByVal card As Integer)
      If isBetween(card, 0, MAX_NUMBER_OF_CARDS - 1) Then
         For channel_of_card = 1 To digitalOutputsPerCard()
            toggleDigitalOutput((card * digitalOutputsPerCard()) + channel_of_card)
         Next
      End If
   End Sub


   Public Sub clearAllDigitalOutputs()
      Dim currentCard, current_channel_on_card As Integer
      ' We make the loop first, then test if the current card is connected.
      For currentCard = 1 To MAX_NUMBER_OF_CARDS
         If activateCard(currentCard - 1) Then
            increaseIoOperations()
            ClearAllDigital()
            If _use_DAC_emulation Then
               increaseIoOperations()
               ' In DAC emulation the analog outputs stand for digital outputs 9 and 10 and are
               ' cleared with them.
               OutputAllAnalog(0, 0)
            End If

            For current_channel_on_card = 1 To digitalOutputsPerCard()
               digitalOutputChannels((currentCard - 1) * digitalOutputsPerCard() + current_channel_on_card - 1) = False
            Next
         End If
      Next
   End Sub

   Public Sub toggleAllDigitalOutputs()
      ' One write per channel over the 32 absolute channels of four cards (40 in DAC emulation).
      For i As Integer = 1 To MAX_NUMBER_OF_CARDS * digitalOutputsPerCard()
         toggleDigitalOutput(i)
      Next
   End Sub

   Public Sub toggleDigitalOutput(ByVal channel As Integer)
      ' Decides from the cache, not from a board read.
      If getDigitalOutput(channel) = True Then ' channel is closed / channel is High
         clearDigitalOutput(channel) ' Toggle output and write the new value to the K8055 DLL and card
      Else
         setDigitalOutput(channel)
      End If
   End Sub

   ' getDigitalInput (Integer channel)
   '   Returns the cached state, or triggers an I/O operation on channel _channel_
   Public Function getDigitalInput(ByVal channel As Integer) As Boolean
      ' Only channels 1 to MAX_DIGITAL_INPUTS pass this check.
      If Me.isBetween(channel, 1, MAX_DIGITAL_INPUTS) Then
         ' The cache answers only when polling is enabled, the cache is on, and at least one tick
         ' has run since the last connection. Otherwise the board is read.
         If (_timerEnabled And _cacheEnabled And Not _initState) Then
            ' A single remapped card answers for card 0 from its own slots, as activateCard selects
            ' it.
            If remap_single_card_as_first AndAlso countConnectedCards() = 1 Then
               Return digitalInputChannels(Array.IndexOf(connected_cards_array, True) * MAX_DIGITAL_INPUTS + channel - 1)
            End If
            Return digitalInputChannels(channel - 1)
         Else
            Dim card, channel_of_card As Integer
            getChannelInformation(channel, channelType.DIGITAL_INPUT, card, channel_of_card)
            If Me.activateCard(card) Then
               increaseIoOperations()
               Return ReadDigitalChannel(channel_of_card)
            End If
         End If
      Else
         Throw New ArgumentOutOfRangeException(String.Format("Incorrect digital channel specified: Specify a channel between 1 and {0}", MAX_DIGITAL_INPUTS))
      End If
      ' Reached when the card cannot be selected and throwExceptionOnMissingCard is off.
      Return False
   End Function


   ' getallDigitalInputs returns the value of the complete block of 5 channels on the selected card.
   '  Here we check if we can save an actual data read
   '  If not, we actually perform a readAllDigital() action. 
   Public Function getAllDigitalInputs() As Integer
      ' Same condition as in getDigitalInput. The uncached path reads the currently selected card.
      If (_timerEnabled And _cacheEnabled And Not _initState) Then
         Dim result As Integer
         ' The selected card's slots; card 0's while no card is selected.
         Dim first_slot As Integer = Math.Max(activeCard, 0) * MAX_DIGITAL_INPUTS

         For i As Integer = 1 To MAX_DIGITAL_INPUTS
            ' If the channel is set in the cache, we shift the bit into the result integer.
            If (digitalInputChannels(first_slot + i - 1)) Then
               ' Bit i - 1 holds channel i, so channels 1 and 3 closed give 1 + 4 = 5.
               result += CInt(Math.Pow(2, (i - 1)))
            End If
         Next
         Return result
      Else
         increaseIoOperations()
         Return ReadAllDigital()
      End If
   End Function

   ' Function name: getAllDigitalInputsAsArray() As Boolean()
   ' Comment: returns all digital inputs of all connected cards as an array of booleans.
   Public Function getAllDigitalInputsAsArray() As Boolean()

      ' Size 21, and index 0 stays False. Card i, input j is at i * 5 + j, so card 1, input 2 is
      ' index 7.
      Dim result() As Boolean = New Boolean(MAX_NUMBER_OF_CARDS * MAX_DIGITAL_INPUTS) {} ' Channels are stored from index 1 up to 20.
      Dim cardInputs As Integer

      For i As Integer = 0 To MAX_NUMBER_OF_CARDS - 1
         If connected_cards_array(i) Then
            ' Selects the card so that an uncached getAllDigitalInputs reads this card.
            activateCard(i)
            cardInputs = getAllDigitalInputs()
            For j As Integer = 1 To MAX_DIGITAL_INPUTS
               result((i * MAX_DIGITAL_INPUTS) + j) = ((cardInputs And CInt(Math.Pow(2, j - 1))) > 0)
            Next
         End If
      Next
      Return result
   End Function


   ' Returns the value of the counter with index _number_. Throws an exception if this number does not exist.
   Public Function readCounter_(ByVal number As Integer) As Integer
      If isBetween(number, 1, MAX_NUMBER_OF_COUNTERS) Then
         ' ReadCounter takes no card number, so it reads the counter of the card the DLL last
         ' selected. This read is never cached and not counted in counted_Hardware_Operations.
         Return ReadCounter(number)
      Else
         Throw New Exception("You specified an non-existing counter number")
      End If
   End Function

   ' Resets the state of a counter
   Public Sub resetCounter_(ByVal number As Integer)
      If isBetween(number, 1, MAX_NUMBER_OF_COUNTERS) Then
         ResetCounter(number)
      Else
         Throw New Exception("You specified an non-existing counter number")
      End If
   End Sub

   ' Sets the debounce time of counter _number_ (a number between 1 and 2) to _debounceTime_ milliseconds. 
   Public Sub setCounterDebounceTime_(ByVal number As Integer, ByVal debounceTime As Integer)
      If isBetween(number, 1, MAX_NUMBER_OF_COUNTERS) Then
         ' debounceTime is passed to the DLL as given.
         SetCounterDebounceTime(number, debounceTime)
      Else
         Throw New Exception("You specified an non-existing counter number")
      End If
   End Sub

   Private Sub initializeConnection(ByVal card As Integer)
      ' Drives the outputs of the card to zero so the board matches its zeroed output caches.
      clearAnalogOutput(card * MAX_ANALOG_OUTPUTS + 1)
      clearAnalogOutput(card * MAX_ANALOG_OUTPUTS + 2)
      clearAllDigitalOutputs(card)
      ' Forces direct input reads until the next tick refreshes the cache.
      _initState = True
   End Sub
   Public Function connect(ByVal cardAddress As Integer) As Boolean
      If isBetween(cardAddress, 0, MAX_NUMBER_OF_CARDS - 1) Then
         Return connectDevice(cardAddress)
      Else
         Throw New ArgumentOutOfRangeException("Incorrect card address specified: Specify an adress between 0 and 3.")
      End If
   End Function


   ' Connects the K8055 card whose address is set by the SK5 and SK6 jumpers.
   Public Function connect(ByVal SK5 As Boolean, ByVal SK6 As Boolean) As Boolean
      ' Jumper mapping: none set gives 3, SK5 gives 2, SK6 gives 1, both give 0.
      Dim cardNumber = MAX_NUMBER_OF_CARDS - 1
      If SK5 Then
         cardNumber -= 1
      End If

      If SK6 Then
         cardNumber -= 2
      End If
      Return connectDevice(cardNumber)
   End Function
#Region "Properties of the channels"
   ' Maps an absolute channel number to a card (0 to 3) and a channel number on that card.
   ' Digital inputs have 5 channels on every card, digital outputs 8 (10 in DAC emulation mode) and analog channels 2.
   Private Sub getChannelInformation(ByVal channel As Integer, ByVal typeOfChannel As channelType, ByRef card As Integer, ByRef channel_of_card As Integer)
      ' Example: digital output channel 11 is card 1, channel 3 with 8 outputs per card, and card
      ' 1, channel 1 with 10.
      Dim channel_offset As Integer
      Select Case typeOfChannel
         Case channelType.ANALOG_INPUT, _
              channelType.ANALOG_OUTPUT
            ' Both types of analog channels are equally large in total (2 channels on every card).
            channel_offset = MAX_ANALOG_OUTPUTS
         Case channelType.DIGITAL_INPUT
            channel_offset = MAX_DIGITAL_INPUTS
         Case channelType.DIGITAL_OUTPUT
            If _use_DAC_emulation Then
               channel_offset = 10
            Else
               channel_offset = MAX_DIGITAL_OUTPUTS
            End If
      End Select

      ' Upper bounds are 8 for analog, 20 for digital inputs, and 32 or 40 for digital outputs.
      If isBetween(channel, 1, channel_offset * MAX_NUMBER_OF_CARDS) Then
         ' Integer division and Mod on channel - 1 keep the card 0-based and the on-card channel
         ' 1-based.
         card = (channel - 1) \ channel_offset
         channel_of_card = 1 + (channel - 1) Mod channel_offset
      Else
         ' If a channel outside the range is requested, turn that into an exception.
         Throw New ArgumentOutOfRangeException(String.Format("The specified channel does not exist! Selct a channel between 1 and {0}", channel_offset * MAX_NUMBER_OF_CARDS))
      End If
   End Sub

   Public Function activateCard(ByVal number As Integer) As Boolean

      If remap_single_card_as_first Then
         If (countConnectedCards() = 1) Then
            ' With a single connected card, every request goes to that card.
            For i As Integer = 0 To MAX_NUMBER_OF_CARDS - 1
               If connected_cards_array(i) Then
                  number = i
               End If
            Next
         End If
      End If

      ' The DLL is called only when the number differs from activeCard, so activeCard has to match
      ' the card the DLL has selected.
      If number <> activeCard Then
         ' Changes the activeCard to the requested one.
         increaseIoOperations()
         Dim result As Integer = SetCurrentDevice(number)
         ' On failure, activeCard keeps the previous card.
         If result > -1 Then
            activeCard = number
            Return True
         Else
            If throwExceptionOnMissingCard Then
               Throw New Exception(String.Format("The K8055 with number {0} is currently not connected", number))
            Else
               Return False
            End If
         End If
      Else
         ' no need to do anything. The targeted card is already selected.
         Return True
      End If
   End Function

   ' Returns the number of all connected K8055 cards as a cardinal number.
   Public Function countConnectedCards() As Integer
      Dim result As Integer
      For i As Integer = 0 To UBound(connected_cards_array)
         If connected_cards_array(i) Then
            result += 1
         End If
      Next
      Return result
   End Function

   ' Connects the device mapped at CardAddress. Throws an exception if another card is already connected without multiCardMode enabled.
   Private Function connectDevice(ByVal CardAddress As Integer) As Boolean
      ' And evaluates every operand, so CardAddress must already be within 0 to 3 here. Both
      ' connect overloads guarantee that.
      If Not multiCardMode And countConnectedCards() > 0 And Not connected_cards_array(CardAddress) Then
         Throw New Exception("There is already a K8055 card connected. Please enable MULTICARDMODE if you want to control multiple cards")
      Else
         increaseIoOperations()
         Dim result As Integer = OpenDevice(CardAddress)
         ' The card is recorded under the address the DLL returns.
         If isBetween(result, 0, MAX_NUMBER_OF_CARDS - 1) Then
            ' Set first, so remapping sends the clears of initializeConnection to this card alone.
            connected_cards_array(result) = True
            activateCard(result)
            initializeConnection(result)
            Return True
         Else
            Return False
         End If
      End If
   End Function


   Public Sub disconnect(ByVal cardNumber As Integer)

      If cardNumber > -1 And cardNumber < MAX_NUMBER_OF_CARDS Then
         ' CloseDevice takes no card number, so the card to close is selected first.
         SetCurrentDevice(cardNumber)
         ' The driver's selection has changed, so the next activateCard selects its card again.
         activeCard = -1
         connected_cards_array(cardNumber) = False
         increaseIoOperations()
         CloseDevice()
      Else
         Throw New ArgumentException("You have specified an invalid card number!")
      End If
   End Sub

   Public Sub disconnectAll()
      Dim i As Integer
      ' Closes all four addresses, whether or not they were connected.
      For i = 0 To UBound(connected_cards_array)
         SetCurrentDevice(i)
         increaseIoOperations()
         connected_cards_array(i) = False
         CloseDevice()
      Next
      activeCard = -1
   End Sub

   ' Returns an integer which equals the version number of the DLL.
   Public Function getVersion() As Integer
      Return Version()
   End Function

   ' Sets the analog output channels 1 and 2 to their maximum value.
   Public Sub setAllAnalogOutputsToMax()
      ' Absolute channels 1 and 2 are the analog outputs of card 0, or of the single card when
      ' remapping applies.
      For i As Integer = 1 To MAX_ANALOG_OUTPUTS
         setAnalogOutputToMax(i)
      Next
   End Sub

   Public Sub clearAllAnalogOutputs()
      For i As Integer = 1 To MAX_ANALOG_OUTPUTS
         clearAnalogOutput(i)
      Next
   End Sub

   ' Sets the analog output channel _channel_ to its maximum value

   Public Sub setAnalogOutputToMax(ByVal channel As Integer)
      Dim card, channel_of_card As Integer
      getChannelInformation(channel, channelType.ANALOG_OUTPUT, card, channel_of_card)
      If (activateCard(card)) Then
         increaseIoOperations()
         SetAnalogChannel(channel_of_card)
         analogOutputChannels(channel - 1) = MAX_DAC_STEPS
      Else
         ' No need to throw exception: activateCard() does this in case of an invalid card number.
      End If
   End Sub

   Public Sub clearAnalogOutput(ByVal channel As Integer)
      Dim card, channel_of_card As Integer
      getChannelInformation(channel, channelType.ANALOG_OUTPUT, card, channel_of_card)
      If (activateCard(card)) Then
         increaseIoOperations()
         ClearAnalogChannel(channel_of_card)
         analogOutputChannels(channel - 1) = 0
      Else
         ' No need to throw exception: activateCard() does this in case of an invalid card number.
      End If
   End Sub


   ' setAnalogOutputToValue(channel, value)
   '   channel ranges from 1 to 8
   '   value ranges from 0 to 255
   '
   ' The analog output is set to the value _value_
   ' If the EMULATED_DAC mode is set to _true_, the value may only be set to 255 for _High_ and 0 for _Low_.
   Public Sub setAnalogOutputToValue(ByVal channel As Integer, ByVal value As Integer)

      If Not isBetween(value, 0, MAX_ADC_STEPS) Then
         Throw New ArgumentOutOfRangeException(String.Format("Incorrect analog value specified: Specify a value between 1 and {0}", MAX_ADC_STEPS))
      End If

      ' In DAC emulation the analog outputs stand for digital outputs 9 and 10, so only 0 and 255
      ' are accepted.
      If _use_DAC_emulation And Not (value = 0 Or value = MAX_ADC_STEPS) Then
         Throw New Exception("You have enabled EMULATE_DAC mode: you can only set the DAC outputs to the minimum or maxium values")
      End If

      Dim card, channel_of_card As Integer
      getChannelInformation(channel, channelType.ANALOG_OUTPUT, card, channel_of_card)
      If activateCard(card) Then
         increaseIoOperations()
         OutputAnalogChannel(channel_of_card, value)
         analogOutputChannels(channel - 1) = value
      Else
         ' No need to throw exception: activateCard() does this in case of an invalid card number.
      End If
   End Sub

   ' setAnalogOutputToValue(channel, value)
   '   channel ranges from 1 to 8
   '   value is a text holding a number from 0 to 255
   '
   ' The analog output is set to the value _value_
   ' If the EMULATED_DAC mode is set to _true_, the value may only be set to 255 for _High_ and 0 for _Low_.
   Public Sub setAnalogOutputToValue(ByVal channel As Integer, ByVal value As String)
      Dim card, channel_of_card As Integer
      Dim number As Integer

      ' TryParse fails on Nothing, an empty string or non-numeric text, and each of these throws
      ' ArgumentOutOfRangeException here.
      If Not Integer.TryParse(value, number) OrElse number < 0 OrElse number > MAX_ADC_STEPS Then
         Throw New ArgumentOutOfRangeException(String.Format("Incorrect analog value specified: Specify a value between 1 and {0}", MAX_ADC_STEPS))
      End If

      If _use_DAC_emulation And Not (number = 0 Or number = MAX_ADC_STEPS) Then
         Throw New Exception("You have enabled EMULATE_DAC mode: you can only set the DAC outputs to the minimum or maxium values")
      End If

      getChannelInformation(channel, channelType.ANALOG_OUTPUT, card, channel_of_card)
      If activateCard(card) Then
         increaseIoOperations()
         OutputAnalogChannel(channel_of_card, number)
         analogOutputChannels(channel - 1) = number
      Else
         ' No need to throw exception: activateCard() does this in case of an invalid card number.
      End If
   End Sub


   ' Function name: setAllAnalogOutputsToValue(value)
   ' Comment: Sets all analog output channels to the value _value_. All remarks about setAnalogOutputToValue apply to this function.
   Public Sub setAllAnalogOutputsToValue(ByVal value As Integer)
      If Not isBetween(value, 0, MAX_ADC_STEPS) Then
         Throw New ArgumentOutOfRangeException(String.Format("Incorrect analog value specified: Specify a value between 0 and {0}", MAX_ADC_STEPS))
      End If

      If _use_DAC_emulation And Not (value = 0 Or value = MAX_ADC_STEPS) Then
         Throw New Exception("You have enabled EMULATE_DAC mode: you can only set the DAC outputs to the minimum or maxium values")
      End If

      ' Absolute channels 1 to 8 cover the analog outputs of all four cards, and each card is
      ' selected in turn.
      For i As Integer = 1 To 8
         setAnalogOutputToValue(i, value)
      Next
   End Sub

   Public Sub setAllAnalogOutputsToValue(ByVal value As String)
      Dim number As Integer

      ' The parsed number is passed on, so the range check of the Integer overload applies.
      If Integer.TryParse(value, number) AndAlso number >= 0 AndAlso number <= MAX_ADC_STEPS Then
         setAllAnalogOutputsToValue(number)
      Else
         If _use_DAC_emulation And Not (number = 0 Or number = MAX_ADC_STEPS) Then
            Throw New Exception("You have enabled EMULATE_DAC mode: you can only set the DAC outputs to the minimum or maxium values")
         End If
         Throw New ArgumentOutOfRangeException("Incorrect analog value specified: Specify a value between 0 and 255")
      End If
   End Sub

   ' getAnalogOutput([1,8]) As Integer
   ' Returns the current state of the analog output channel _channel_ .
   ' Caching: Does not trigger an analog I/O operation.
   Function getAnalogOutput(ByVal channel As Integer) As Integer
      ' analogOutputChannels has 8 entries, so channels 1 to 8 are accepted. No I/O is done.
      If channel > 0 And channel <= analogOutputChannels.Count Then
         Return analogOutputChannels(channel - 1)
      Else
         Throw New ArgumentException(String.Format("You specified an invalid analog channel number. Specify a channel between 1 and {0}", MAX_ANALOG_OUTPUTS))
      End If
   End Function


   ' Function name: readAnalogInput(channel As Integer) As Integer
   ' Comment: returns the current value of the analog channel _channel_.

   Function readAnalogInput(ByVal channel As Integer) As Integer
      If isBetween(channel, 1, MAX_ANALOG_INPUTS) Then
         ' Same condition as in getDigitalInput: until the first tick after connecting, the board is
         ' read.
         If _timerEnabled And _cacheEnabled And Not _initState Then
            ' A single remapped card answers for card 0 from its own slots, as activateCard selects
            ' it.
            If remap_single_card_as_first AndAlso countConnectedCards() = 1 Then
               Return analogInputChannels(Array.IndexOf(connected_cards_array, True) * MAX_ANALOG_INPUTS + channel - 1)
            End If
            Return analogInputChannels(channel - 1)
         Else
            ' Determine what card the channel is on.
            Dim card, channel_of_card As Integer
            getChannelInformation(channel, channelType.ANALOG_INPUT, card, channel_of_card)
            If activateCard(card) Then
               increaseIoOperations()
               Return ReadAnalogChannel(channel_of_card)
            End If
         End If
      Else
         Throw New ArgumentOutOfRangeException(String.Format("Incorrect analog channel specified: Specify a channel between 1 and {0}", MAX_ANALOG_INPUTS))
      End If
      ' Reached when the card cannot be selected and throwExceptionOnMissingCard is off.
      Return 0
   End Function
#End Region

End Class
