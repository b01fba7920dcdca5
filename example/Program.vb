' Drives one board through the K8055 class as a Windows Forms program would.
' Arguments: the board's address (0 to 3) and the number of seconds to watch its inputs.
Module Program
   ''' <summary>
   ''' Declared WithEvents so the two Handles clauses at the end receive this object's events.
   ''' </summary>
   Private WithEvents board As K8055

   Function Main(ByVal args As String()) As Integer
      Dim address = Integer.Parse(args(0))
      Dim seconds = Integer.Parse(args(1))
      board = New K8055()
      ' connect returns False when no board answers at the address, and the program then ends with
      ' exit code 1.
      If Not board.connect(address) Then
         Console.WriteLine("No board is plugged in at address {0}.", address)
         Return 1
      End If
      Console.WriteLine("Driver version: {0}", board.getVersion())

      board.setDigitalOutput(1)
      board.setDigitalOutput(2)
      board.setDigitalOutput(3)
      ' Outputs 1 and 3 stay set, and connecting cleared the rest, so the next line prints 1 0 1 0
      ' 0 0 0 0.
      board.clearDigitalOutput(2)
      board.setAnalogOutputToValue(1, 128)
      Console.WriteLine("Digital outputs 1 to 8: {0}", String.Join(" ", Enumerable.Range(1, 8).Select(Function(channel) If(board.getDigitalOutput(channel), 1, 0))))
      Console.WriteLine("Analog outputs: {0} {1}", board.getAnalogOutput(1), board.getAnalogOutput(2))

      Console.WriteLine("Digital inputs: {0}", board.getAllDigitalInputs())
      Console.WriteLine("Analog inputs: {0} {1}", board.readAnalogInput(1), board.readAnalogInput(2))
      Console.WriteLine("Counters: {0} {1}", board.readCounter_(1), board.readCounter_(2))

      ' Polls the digital and analog inputs every 100 ms. The handlers below run while
      ' Application.Run pumps messages, and the stop timer ends that loop after the given seconds.
      board.setupEvents(True, 100, K8055.EventConfiguration.ALL_DIGITAL Or K8055.EventConfiguration.ALL_ANALOG)
      Dim stopTimer As New Timer With {.Interval = seconds * 1000}
      AddHandler stopTimer.Tick, Sub() Application.ExitThread()
      stopTimer.Start()
      Application.Run()

      board.disconnect(address)
      Return 0
   End Function

   ''' <summary>
   ''' Prints channel_of_card rather than channel, which numbers the inputs across all cards.
   ''' </summary>
   Private Sub board_digitalInputChanged(ByVal cardid As Integer, ByVal channel_of_card As Integer, ByVal channel As Integer, ByVal state As Boolean) Handles board.digitalInputChanged
      Console.WriteLine("Card {0}, digital input {1}: {2}", cardid, channel_of_card, state)
   End Sub

   Private Sub board_AnalogInputChanged(ByVal cardid As Integer, ByVal channel_of_card As Integer, ByVal channel As Integer, ByVal value As Integer) Handles board.AnalogInputChanged
      Console.WriteLine("Card {0}, analog input {1}: {2}", cardid, channel_of_card, value)
   End Sub
End Module
