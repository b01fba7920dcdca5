' Tests of the K8055 class on the stand-in boards of stubs/k8055d.c: board N is the file cardN.in
' (its inputs) and cardN.out (its outputs) in a temporary folder named by K8055_BOARDS.
Public Class K8055Tests
   Implements IDisposable

   ''' <summary>
   ''' Initialised once, before the first test object is built, so K8055_BOARDS names the folder
   ''' before any board is connected. Every test of the run shares this folder.
   ''' </summary>
   Private Shared ReadOnly boardsFolder As String = createBoardsFolder()
   ' The one K8055 object of the process, shared by all tests.
   Private WithEvents board As K8055
   ''' <summary>
   ''' Each raised input event as text, in the order raised: kind, card, channel on the card,
   ''' channel across cards, then state or value.
   ''' </summary>
   Private ReadOnly events As New List(Of String)
   ''' <summary>
   ''' Counted up by readCycleCompleted. waitForReadCycle waits for it to pass its value at the
   ''' call.
   ''' </summary>
   Private cycles As Integer

   Private Shared Function createBoardsFolder() As String
      ' The N format gives 32 hex digits without hyphens, so each run gets a folder of its own.
      Dim folder = Path.Combine(Path.GetTempPath(), "k8055-tests-" & Guid.NewGuid().ToString("N"))
      Directory.CreateDirectory(folder)
      Environment.SetEnvironmentVariable("K8055_BOARDS", folder)
      Return folder
   End Function

   ''' <summary>
   ''' xUnit builds a new object for every test, so deleting the files here starts each test with no
   ''' board plugged in and no outputs written.
   ''' </summary>
   Public Sub New()
      For Each boardFile In Directory.GetFiles(boardsFolder)
         File.Delete(boardFile)
      Next
      ' A second New throws, so only the first test to run constructs the object. Every later one
      ' takes it back from getInstance.
      board = If(K8055.getInstance(), New K8055())
   End Sub

   ' Leaves the object as the test found it: boards disconnected, polling off, default options.
   Public Sub Dispose() Implements IDisposable.Dispose
      board.setupEvents(False, 100, 0)
      board.throwExceptionOnMissingCard = False
      board.remap_single_card_as_first = True
      board.emulate_DAC_as_digital_outputs = False
      board.multiCardMode = False
      board.cacheEnabled = True
      board.disconnectAll()
      ' Assigning Nothing to the WithEvents field detaches this object's handlers, so events of
      ' later tests don't reach this test's list.
      board = Nothing
   End Sub

   ' Plugs board _card_ in with the five numbers of _inputs_, or sets its inputs anew.
   Private Shared Sub plug(ByVal card As Integer, Optional ByVal inputs As String = "0 0 0 0 0")
      ' Numbers in the order the tests use them: the digital inputs as a bit mask, analog inputs 1
      ' and 2, then counters 1 and 2.
      File.WriteAllText(Path.Combine(boardsFolder, "card" & card & ".in"), inputs)
   End Sub

   ' The five numbers that board _card_ last wrote: digital outputs, analog outputs 1 and 2, debounce times 1 and 2.
   Private Shared Function outputs(ByVal card As Integer) As Integer()
      ' Numbers are separated by single spaces. If cardN.out doesn't exist, File.ReadAllText
      ' throws.
      Return File.ReadAllText(Path.Combine(boardsFolder, "card" & card & ".out")).Split(" "c).Select(AddressOf Integer.Parse).ToArray()
   End Function

   ' Plugs in boards 0 and 1 and connects both in multiCardMode.
   Private Sub connectTwoBoards()
      ' Must precede the second connect, since without multiCardMode connecting another board
      ' throws.
      board.multiCardMode = True
      plug(0) : plug(1)
      board.connect(0)
      board.connect(1)
   End Sub

   ' Runs the message loop until the polling timer has completed a read cycle.
   Private Sub waitForReadCycle()
      ' Any cycle completing after this point counts, even one that began earlier. After 5 seconds
      ' the assertion below fails the test.
      Dim target = cycles + 1
      Dim watch = Stopwatch.StartNew()
      Do While cycles < target And watch.ElapsedMilliseconds < 5000
         ' Pumps this thread's messages so that events delivered through the message loop, such as
         ' timer ticks, run while waiting.
         Application.DoEvents()
         Threading.Thread.Sleep(1)
      Loop
      Assert.True(cycles >= target, "no read cycle completed")
   End Sub

   ' Turns polling on for _mode_ and forgets the events of the first read cycle.
   Private Sub startPolling(ByVal mode As K8055.EventConfiguration)
      ' The 10 ms interval keeps waits short. Clearing after one cycle leaves only events from
      ' changes the test makes afterwards.
      board.setupEvents(True, 10, mode)
      waitForReadCycle()
      events.Clear()
   End Sub

   Private Sub board_digitalInputChanged(ByVal cardid As Integer, ByVal channel_of_card As Integer, ByVal channel As Integer, ByVal state As Boolean) Handles board.digitalInputChanged
      events.Add(String.Format("changed {0} {1} {2} {3}", cardid, channel_of_card, channel, state))
   End Sub

   Private Sub board_digitalInputChangedOn(ByVal cardid As Integer, ByVal channel_of_card As Integer, ByVal channel As Integer, ByVal state As Boolean) Handles board.digitalInputChangedOn
      events.Add(String.Format("on {0} {1} {2} {3}", cardid, channel_of_card, channel, state))
   End Sub

   Private Sub board_digitalInputChangedOff(ByVal cardid As Integer, ByVal channel_of_card As Integer, ByVal channel As Integer, ByVal state As Boolean) Handles board.digitalInputChangedOff
      events.Add(String.Format("off {0} {1} {2} {3}", cardid, channel_of_card, channel, state))
   End Sub

   Private Sub board_AnalogInputChanged(ByVal cardid As Integer, ByVal channel_of_card As Integer, ByVal channel As Integer, ByVal value As Integer) Handles board.AnalogInputChanged
      events.Add(String.Format("analog {0} {1} {2} {3}", cardid, channel_of_card, channel, value))
   End Sub

   Private Sub board_readCycleCompleted() Handles board.readCycleCompleted
      cycles += 1
   End Sub

   <Fact>
   Public Sub theOneObject_isSharedAndASecondOneIsRefused()
      Assert.Same(board, K8055.getInstance())
      ' xUnit's Assert.Throws requires exactly the given type, so these tests also fix that a
      ' plain Exception, not a subclass, is thrown.
      Assert.Throws(Of Exception)(Sub()
                                     Dim second As New K8055()
                                  End Sub)
   End Sub

   <Fact>
   Public Sub connect_opensAPluggedInBoardWithItsOutputsCleared()
      ' Board 1 isn't plugged in, and with throwExceptionOnMissingCard at its default False,
      ' connect returns False instead of throwing.
      Assert.False(board.connect(1))
      Assert.False(board.isConnected)
      board.throwExceptionOnMissingCard = True
      plug(2)
      Assert.True(board.connect(2))
      board.setDigitalOutput(1)
      board.setAnalogOutputToValue(1, 9)
      board.disconnect(2)

      ' Reconnecting clears what was written before the disconnect: digital output 1 and analog
      ' value 9 read back as 0.
      Assert.True(board.connect(2))
      Assert.Equal({0, 0, 0}, outputs(2).Take(3))
      Assert.True(board.isConnected)
      Assert.True(board.isConnected(2))
      Assert.Equal(1, board.countConnectedCards())

      ' A second board is cleared, and the first keeps its outputs.
      board.setDigitalOutput(1)
      board.multiCardMode = True
      plug(0)
      board.connect(0)
      Assert.Equal({1, 0}, {outputs(2)(0), outputs(0)(0)})
   End Sub

   <Fact>
   Public Sub connect_mapsTheJumpersToTheAddress()
      board.multiCardMode = True
      plug(0) : plug(1) : plug(2)
      ' Each set jumper subtracts from address 3, the first by 1 and the second by 2. So (True,
      ' False) is 2, (False, True) is 1, (True, True) is 0 and (False, False) is 3, which isn't
      ' plugged in.
      Assert.True(board.connect(True, False))
      Assert.True(board.isConnected(2))
      Assert.True(board.connect(False, True))
      Assert.True(board.isConnected(1))
      Assert.True(board.connect(True, True))
      Assert.True(board.isConnected(0))
      Assert.False(board.connect(False, False))
      Assert.Equal(3, board.countConnectedCards())
   End Sub

   <Fact>
   Public Sub connect_refusesASecondBoardWithoutMultiCardModeAndAnInvalidAddress()
      plug(0) : plug(1)
      board.connect(0)
      Assert.Throws(Of Exception)(Function() board.connect(1))
      ' Connecting the board that is already connected is allowed and returns True.
      Assert.True(board.connect(0))
      Assert.Throws(Of ArgumentOutOfRangeException)(Function() board.connect(4))
      ' An invalid address throws ArgumentOutOfRangeException from connect but a plain Exception
      ' from isConnected.
      Assert.Throws(Of Exception)(Function() board.isConnected(4))
   End Sub

   <Fact>
   Public Sub disconnect_closesOneBoardAndTheNextWriteSelectsItsBoardAgain()
      connectTwoBoards()
      ' Without DAC emulation each card has 8 outputs, so channels 9 and 10 are board 1's outputs
      ' 1 and 2. The byte 3 shows both writes reached board 1 after board 0 closed.
      board.setDigitalOutput(9)
      board.disconnect(0)
      board.setDigitalOutput(10)

      Assert.False(board.isConnected(0))
      Assert.Equal(1, board.countConnectedCards())
      Assert.Equal(3, outputs(1)(0))
      ' disconnect refuses address 4 with exactly ArgumentException, where connect uses
      ' ArgumentOutOfRangeException.
      Assert.Throws(Of ArgumentException)(Sub() board.disconnect(4))
   End Sub

   <Fact>
   Public Sub disconnectAll_closesEveryBoardAndTheNextConnectionSelectsItsBoardAgain()
      connectTwoBoards()
      board.setDigitalOutput(1)
      board.disconnectAll()
      Assert.False(board.isConnected)

      board.connect(0)
      board.setDigitalOutput(2)
      ' The result is 2 and not 3 because reconnecting board 0 cleared the output 1 written before
      ' disconnectAll.
      Assert.Equal(2, outputs(0)(0))
   End Sub

   <Fact>
   Public Sub activateCard_sendsEveryCardToASingleBoardAndRefusesMissingOnes()
      plug(1)
      board.connect(1)
      ' With remap_single_card_as_first on, card 3 selects the single connected board 1.
      Assert.True(board.activateCard(3))
      board.setDigitalOutput(1)
      Assert.Equal(1, outputs(1)(0))

      board.remap_single_card_as_first = False
      Assert.False(board.activateCard(3))
      ' Channel 2 belongs to card 0, which isn't connected, so board 1 keeps 1 and the channel
      ' isn't recorded as set.
      board.setDigitalOutput(2)
      Assert.Equal(1, outputs(1)(0))
      Assert.False(board.getDigitalOutput(2))
      board.throwExceptionOnMissingCard = True
      Assert.Throws(Of Exception)(Function() board.activateCard(3))
   End Sub

   <Fact>
   Public Sub digitalOutput_setsClearsAndTogglesOneChannel()
      plug(0)
      board.connect(0)
      board.setDigitalOutput(3)
      ' Output 3 is bit 2 of the byte: 2^2 = 4.
      Assert.Equal(4, outputs(0)(0))
      Assert.True(board.getDigitalOutput(3))
      board.toggleDigitalOutput(3)
      Assert.Equal(0, outputs(0)(0))
      board.toggleDigitalOutput(3)
      Assert.Equal(4, outputs(0)(0))
      board.clearDigitalOutput(3)
      Assert.Equal(0, outputs(0)(0))
      Assert.False(board.getDigitalOutput(3))

      ' Channels run from 1 to 32 here (four cards of 8 outputs), so 33 and 0 are refused.
      Assert.Throws(Of ArgumentOutOfRangeException)(Sub() board.setDigitalOutput(33))
      Assert.Throws(Of ArgumentOutOfRangeException)(Sub() board.clearDigitalOutput(0))
   End Sub

   <Fact>
   Public Sub allDigitalOutputs_ofAllBoardsAndOfOneCard()
      connectTwoBoards()
      board.setAllDigitalOutputs()
      Assert.Equal({255, 255}, {outputs(0)(0), outputs(1)(0)})
      board.toggleAllDigitalOutputs(1)
      Assert.Equal({255, 0}, {outputs(0)(0), outputs(1)(0)})
      board.setAllDigitalOutputs(1)
      Assert.Equal({255, 255}, {outputs(0)(0), outputs(1)(0)})
      board.clearAllDigitalOutputs(1)
      Assert.Equal({255, 0}, {outputs(0)(0), outputs(1)(0)})
      ' With no card given, toggling flips every connected board: 255 and 0 become 0 and 255. So
      ' channel 8 (board 0) reads False and channel 9 (board 1) reads True.
      board.toggleAllDigitalOutputs()
      Assert.Equal({0, 255}, {outputs(0)(0), outputs(1)(0)})
      Assert.False(board.getDigitalOutput(8))
      Assert.True(board.getDigitalOutput(9))
      board.clearAllDigitalOutputs()
      Assert.Equal({0, 0}, {outputs(0)(0), outputs(1)(0)})
   End Sub

   <Fact>
   Public Sub setDigitalEffect_writesTheLowByteAndInDacEmulationBits8And9()
      plug(0)
      board.connect(0)
      ' Only the low byte &HA5 reaches the digital outputs. Without emulation bits 8 and 9 are
      ' dropped, and both analog outputs stay 0. &HA5 has bit 2 set, so output 3 reads True.
      board.setDigitalEffect(0, &H2A5)
      Assert.Equal({&HA5, 0, 0}, outputs(0).Take(3))
      Assert.True(board.getDigitalOutput(3))
      board.toggleDigitalOutput(1)
      Assert.Equal(&HA4, outputs(0)(0))

      board.emulate_DAC_as_digital_outputs = True
      ' Card 3 reaches board 0 through the remap. Bit 8 of &H1F0 is set, so analog output 1 goes
      ' to 255, and bit 9 is clear, so analog output 2 stays 0.
      board.setDigitalEffect(3, &H1F0)
      Assert.Equal({&HF0, 255, 0}, outputs(0).Take(3))
      Assert.True(board.getDigitalOutput(9))

      ' A card that can't be selected gets nothing, and neither does the card selected before.
      board.remap_single_card_as_first = False
      board.setDigitalEffect(2, &HFF)
      Assert.Equal(&HF0, outputs(0)(0))
   End Sub

   <Fact>
   Public Sub dacEmulation_makesTheAnalogOutputsChannels9And10()
      board.multiCardMode = True
      plug(0) : plug(3)
      board.connect(0)
      board.connect(3)
      board.setAnalogOutputToValue(1, 100)
      board.emulate_DAC_as_digital_outputs = True
      ' Turning emulation on set both analog outputs to 0, clearing the 100 written just before.
      Assert.Equal({0, 0, 0}, outputs(0).Take(3))

      ' With emulation each card has 10 outputs, and 9 and 10 are analog outputs 1 and 2 at 0 or
      ' 255. So channel 10 sets analog output 2 to 255.
      board.setDigitalOutput(10)
      Assert.Equal({0, 0, 255}, outputs(0).Take(3))
      Assert.True(board.getDigitalOutput(10))
      board.setAllDigitalOutputs()
      Assert.Equal({255, 255, 255}, outputs(0).Take(3))
      Assert.True(board.getDigitalOutput(40))
      board.clearDigitalOutput(9)
      Assert.Equal({255, 0, 255}, outputs(0).Take(3))
      board.clearAllDigitalOutputs()
      Assert.Equal({0, 0, 0}, outputs(0).Take(3))
      Assert.False(board.getDigitalOutput(40))

      ' Ten outputs a card: outputs 31 to 40 are board 3's.
      board.setAllDigitalOutputs(3)
      Assert.Equal({0, 0, 0, 255, 255, 255}, outputs(0).Take(3).Concat(outputs(3).Take(3)))
      ' Card 3 goes from 255 to 0, and toggling all then brings both boards to 255.
      board.toggleAllDigitalOutputs(3)
      board.toggleAllDigitalOutputs()
      Assert.Equal({255, 255, 255, 255, 255, 255}, outputs(0).Take(3).Concat(outputs(3).Take(3)))
      board.clearAllDigitalOutputs(3)
      Assert.Equal({255, 255, 255, 0, 0, 0}, outputs(0).Take(3).Concat(outputs(3).Take(3)))
      board.clearAllDigitalOutputs()

      board.setAnalogOutputToValue(2, 255)
      ' Analog outputs now accept 255 but refuse 100, whether given as a number or as text, for
      ' one channel or all. The check below shows the refused calls wrote nothing.
      Assert.Throws(Of Exception)(Sub() board.setAnalogOutputToValue(1, 100))
      Assert.Throws(Of Exception)(Sub() board.setAnalogOutputToValue(1, "100"))
      Assert.Throws(Of Exception)(Sub() board.setAllAnalogOutputsToValue(100))
      Assert.Equal({0, 0, 255}, outputs(0).Take(3))
   End Sub

   <Fact>
   Public Sub digitalInputs_areReadFromTheBoards()
      connectTwoBoards()
      ' Board 0 has inputs 1 and 3 on (5 = binary 101), and board 1 has input 2 on (2 = binary
      ' 10).
      plug(0, "5 0 0 0 0") : plug(1, "2 0 0 0 0")
      Assert.True(board.getDigitalInput(1))
      Assert.False(board.getDigitalInput(2))
      Assert.Equal(5, board.getAllDigitalInputs())
      Dim inputs = board.getAllDigitalInputsAsArray()
      ' The array is indexed by channel, with index 0 unused and five inputs per card. Indexes 1
      ' to 5 are board 0's and 6 to 10 board 1's, so 1, 3 and 7 are True.
      Assert.Equal({False, True, False, True, False, False, False, True, False, False, False}, inputs.Take(11))
      startPolling(K8055.EventConfiguration.ALL_DIGITAL)
      Assert.Equal(inputs, board.getAllDigitalInputsAsArray())

      ' getDigitalInput takes only channels 1 to 5, though the array numbers inputs across cards.
      Assert.Throws(Of ArgumentOutOfRangeException)(Function() board.getDigitalInput(6))
      Assert.Throws(Of ArgumentOutOfRangeException)(Function() board.getDigitalInput(0))
   End Sub

   <Fact>
   Public Sub analogOutputs_areSetClearedAndCached()
      plug(0)
      board.connect(0)
      board.setAnalogOutputToValue(2, 100)
      board.setAnalogOutputToValue(1, "50")
      Assert.Equal({50, 100}, outputs(0).Skip(1).Take(2))
      Assert.Equal(100, board.getAnalogOutput(2))
      board.setAnalogOutputToMax(1)
      board.clearAnalogOutput(2)
      Assert.Equal({255, 0}, outputs(0).Skip(1).Take(2))
      board.setAllAnalogOutputsToMax()
      Assert.Equal({255, 255}, outputs(0).Skip(1).Take(2))
      board.clearAllAnalogOutputs()
      Assert.Equal({0, 0}, outputs(0).Skip(1).Take(2))
      Assert.Equal(0, board.getAnalogOutput(1))
      board.setAllAnalogOutputsToValue(7)
      Assert.Equal({7, 7}, outputs(0).Skip(1).Take(2))
      ' Channel 8 also reads 7 though only board 0 is connected, so all eight analog channels
      ' record the value.
      Assert.Equal(7, board.getAnalogOutput(8))
      board.setAllAnalogOutputsToValue("8")
      Assert.Equal({8, 8}, outputs(0).Skip(1).Take(2))
   End Sub

   <Fact>
   Public Sub analogOutputs_refuseValuesAndChannelsOutOfRange()
      plug(0)
      board.connect(0)
      Assert.Throws(Of ArgumentOutOfRangeException)(Sub() board.setAnalogOutputToValue(1, 256))
      ' Empty text is refused as out of range, like a number outside 0 to 255.
      Assert.Throws(Of ArgumentOutOfRangeException)(Sub() board.setAnalogOutputToValue(1, ""))
      Assert.Throws(Of ArgumentOutOfRangeException)(Sub() board.setAllAnalogOutputsToValue(-1))
      Assert.Throws(Of ArgumentOutOfRangeException)(Sub() board.setAllAnalogOutputsToValue(""))
      Assert.Throws(Of ArgumentOutOfRangeException)(Sub() board.setAnalogOutputToMax(9))
      ' getAnalogOutput refuses channel 9 with exactly ArgumentException, while
      ' setAnalogOutputToMax throws ArgumentOutOfRangeException.
      Assert.Throws(Of ArgumentException)(Function() board.getAnalogOutput(9))
      Assert.Equal({0, 0}, outputs(0).Skip(1).Take(2))
   End Sub

   <Fact>
   Public Sub readAnalogInput_readsTheBoard()
      plug(0, "0 10 20 0 0")
      board.connect(0)
      Assert.Equal(10, board.readAnalogInput(1))
      Assert.Equal(20, board.readAnalogInput(2))
      Assert.Throws(Of ArgumentOutOfRangeException)(Function() board.readAnalogInput(3))
   End Sub

   <Fact>
   Public Sub counters_areReadResetAndDebounced()
      plug(0, "0 0 0 7 3")
      board.connect(0)
      Assert.Equal(7, board.readCounter_(1))
      board.resetCounter_(1)
      plug(0, "0 0 0 9 4")
      ' The board now counts 9, but counter 1 reports 2, the 9 - 7 counted since the reset.
      ' Counter 2, never reset, reports its 4.
      Assert.Equal(2, board.readCounter_(1))
      Assert.Equal(4, board.readCounter_(2))
      board.setCounterDebounceTime_(2, 50)
      Assert.Equal(50, outputs(0)(4))

      Assert.Throws(Of Exception)(Function() board.readCounter_(3))
      Assert.Throws(Of Exception)(Sub() board.resetCounter_(0))
      Assert.Throws(Of Exception)(Sub() board.setCounterDebounceTime_(3, 1))
   End Sub

   <Fact>
   Public Sub getVersion_returnsTheDriverVersion()
      Assert.Equal(1, board.getVersion())
   End Sub

   <Fact>
   Public Sub polling_raisesTheChangeEventsOfTheInputs()
      plug(0)
      board.connect(0)
      startPolling(K8055.EventConfiguration.ALL_DIGITAL Or K8055.EventConfiguration.ALL_ANALOG)
      ' Input 2 turns on (mask 2) and analog input 2 moves to 30. Digital events come before the
      ' analog one.
      plug(0, "2 0 30 0 0")
      waitForReadCycle()
      ' A digital change raises digitalInputChanged first, then the On or Off event for the new
      ' state.
      Assert.Equal({"changed 0 2 2 True", "on 0 2 2 True", "analog 0 2 2 30"}, events)

      events.Clear()
      ' Only input 2 changes. Analog input 2 stays 30, so no analog event follows.
      plug(0, "0 0 30 0 0")
      waitForReadCycle()
      Assert.Equal({"changed 0 2 2 False", "off 0 2 2 False"}, events)
   End Sub

   <Fact>
   Public Sub polling_readsOnlyTheConfiguredCardsAndKinds()
      connectTwoBoards()
      ' Only board 0's analog and board 1's digital inputs are polled, so board 0's input 1 and
      ' board 1's analog 40 raise nothing.
      startPolling(K8055.EventConfiguration.CARD_0_ANALOG Or K8055.EventConfiguration.CARD_1_DIGITAL)
      plug(0, "1 20 0 0 0") : plug(1, "4 40 0 0 0")
      waitForReadCycle()
      ' Board 1's input 3 (mask 4) is channel 8 across cards: board 0's 5 inputs plus 3.
      Assert.Equal({"changed 1 3 8 True", "on 1 3 8 True", "analog 0 1 1 20"}, events)

      ' Intervals of 0 and 60001 ms are refused with exactly ArgumentException.
      Assert.Throws(Of ArgumentException)(Sub() board.setupEvents(True, 0, 0))
      Assert.Throws(Of ArgumentException)(Sub() board.setupEvents(True, 60001, 0))
   End Sub

   <Fact>
   Public Sub polling_answersInputReadsFromTheCacheOnceACycleRan()
      plug(0)
      board.connect(0)
      startPolling(K8055.EventConfiguration.ALL_DIGITAL Or K8055.EventConfiguration.ALL_ANALOG)
      board.disconnect(0)
      plug(0, "1 10 0 0 0")
      board.connect(0)
      Assert.True(board.getDigitalInput(1))

      waitForReadCycle()
      ' The inputs go back to 0, yet the reads still give the last polled values and the operation
      ' count stays put, so no driver call was made.
      plug(0)
      Dim operations = board.counted_Hardware_Operations
      Assert.True(board.getDigitalInput(1))
      Assert.Equal(1, board.getAllDigitalInputs())
      Assert.Equal(10, board.readAnalogInput(1))
      Assert.Equal(operations, board.counted_Hardware_Operations)

      board.cacheEnabled = False
      ' With the cache off, the reads reach the board and see the zeros.
      Assert.False(board.getDigitalInput(1))
      Assert.Equal(0, board.readAnalogInput(1))

      ' A single board at another address answers for board 0, from its own cached inputs.
      board.cacheEnabled = True
      board.disconnect(0)
      plug(2, "2 0 30 0 0")
      board.connect(2)
      waitForReadCycle()
      Assert.True(board.getDigitalInput(2))
      Assert.Equal(30, board.readAnalogInput(2))
   End Sub

   <Fact>
   Public Sub countedHardwareOperations_growsByTheDriverCalls()
      connectTwoBoards()
      board.activateCard(0)
      ' Board 0 is already active, so channel 1 costs one driver call. Channel 9 is on board 1,
      ' which must be selected first, so it costs two.
      Dim operations = board.counted_Hardware_Operations
      board.setDigitalOutput(1)
      Assert.Equal(operations + 1UL, board.counted_Hardware_Operations)
      board.setDigitalOutput(9)
      Assert.Equal(operations + 3UL, board.counted_Hardware_Operations)
   End Sub

End Class
