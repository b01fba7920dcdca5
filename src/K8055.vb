Public Class K8055

   Public Const MAX_ANALOG_OUTPUTS As Integer = 2
   Public Const MAX_ANALOG_INPUTS As Integer = 2
   Public Const MAX_DIGITAL_OUTPUTS As Integer = 8
   Public Const MAX_DIGITAL_INPUTS As Integer = 5
   Public Const MAX_NUMBER_OF_CARDS As Integer = 4
   Public Const MAX_NUMBER_OF_COUNTERS As Integer = 2
   ''' <summary>
   ''' Upper bound for values accepted by setAnalogOutputToValue. In DAC emulation it is also the
   ''' only allowed "on" value.
   ''' </summary>
   Public Const MAX_ADC_STEPS As Integer = 255
   Public Const MAX_DAC_STEPS As Integer = 255

#Region "VARIABLES"
   ' Here you declare the private variables that you are going to use internally.
   ' These variables define the current state of the K8055 API object.
   Private digitalOutputChannels(0 To 31) As Boolean ' They specify the current state of the digital output channels
   ''' <summary>
   ''' Four cards with five inputs each. Card c (0 to 3), input j (1 to 5) sits at index c * 5 + j -
   ''' 1, so card 2, input 3 is index 12.
   ''' </summary>
   Private digitalInputChannels(0 To 19) As Boolean  ' The cached state of the digital input channels.
   ''' <summary>
   ''' Indexed by absolute analog channel minus one, with two channels per card over four cards.
   ''' </summary>
   Private analogOutputChannels(0 To 7) As Integer ' The value that was set last on each analog output channel.
   Private analogInputChannels(0 To 7) As Integer  ' The same for the analog inputs
   ''' <summary>
   ''' Indexed by card address. Set only by connectDevice after OpenDevice succeeds; cleared by
   ''' disconnect and disconnectAll.
   ''' </summary>
   Private connected_cards_array(0 To 3) As Boolean ' Stores the connected boards. Cards are stored on index 0 up to 3.
   ''' <summary>
   ''' WithEvents keeps readTimer_Cacher attached to Tick when initializeTimer assigns a new Timer.
   ''' </summary>
   Private WithEvents readTimer As New System.Windows.Forms.Timer
   Private _timerEnabled As Boolean = False ' store this state independent of the Timer.Enabled state.
   Private _timerInterval As Integer = 100  ' store this state independent of the Timer.Interval state.
   Private _cacheEnabled As Boolean = True  ' When enabled while polling, input reads are answered from the cache.
   ''' <summary>
   ''' While True, getDigitalInput and getAllDigitalInputs read the hardware, because the cache has
   ''' not been refreshed since the connection.
   ''' </summary>
   Private _initState As Boolean = False   ' This value is true when the connection to a K8055 card has JUST been established (between connectDevice() and the first following read cycle.)
   ''' <summary>
   ''' -1 matches no card, so the first activateCard call always calls SetCurrentDevice.
   ''' </summary>
   Private activeCard As Integer = -1 ' Stores at each moment the currently active card number
   Private _use_DAC_emulation As Boolean ' When this option is set to _true_, the two analog outputs of every card are handled as the digital outputs 9 and 10 of that card.

#End Region

   ' There can only be one K8055 object in the computer's working memory at every moment.
   Private Shared Property currentInstance As K8055

#Region "Counter variables"

   Private counted_IO_operations As UInt64  ' counts the total number of I/O reads/writes.
   ''' <summary>
   ''' System.Windows.Forms.Timer rejects an Interval below 1, so the setter enforces the same lower
   ''' bound.
   ''' </summary>
   Private Const MIN_POLLING_INTERVAL As Integer = 1
   ' MAX_POLLING_INTERVAL defines the maximum value for the readtimer in ms
   Private Const MAX_POLLING_INTERVAL As Integer = 60000
#End Region

#Region "Config variables"
   ''' <summary>
   ''' Starts at 0, so isOperationAllowed returns False for every card and a tick reads nothing
   ''' until setupEvents sets flags.
   ''' </summary>
   Private currentEventConfiguration As EventConfiguration ' This enumeration (see below for all values) defines which K8055 events will be caught or not.

   ' If throwExceptionOnMissingCard is enabled, selecting a card that is not connected throws an exception.
   Public Property throwExceptionOnMissingCard() As Boolean
   ''' <summary>
   ''' When False, connectDevice throws for a second card address. Reconnecting an address that is
   ''' already connected is still accepted.
   ''' </summary>
   Public Property multiCardMode() As Boolean
   ''' <summary>
   ''' When exactly one card is connected, activateCard and setDigitalEffect send every card number
   ''' to that card.
   ''' </summary>
   Public Property remap_single_card_as_first() As Boolean = True
#End Region

#Region "DLL import"
   'DLL import functions
   ' Opens the computer's communication channel with the K8055 card at CardAddress.
   ' CloseDevice() SHOULD be called when the K8055 card returns to disconnected state.
   Private Declare Function OpenDevice Lib "k8055d.dll" (ByVal CardAddress As Integer) As Integer

   ' Closes the communication channel
   ' See OpenDevice(int) for more information
   Private Declare Sub CloseDevice Lib "k8055d.dll" ()

   '  Gets the version number of the DLL
   Private Declare Function Version Lib "k8055d.dll" () As Integer

   ' Searches all the ports for devices.
   Private Declare Function SearchDevices Lib "k8055d.dll" () As Integer

   ' Sets the current active device to work with. Returns -1 on failure.
   Private Declare Function SetCurrentDevice Lib "k8055d.dll" (ByVal CardAddress As Integer) As Integer

   ' Analog channels
   Private Declare Function ReadAnalogChannel Lib "k8055d.dll" (ByVal Channel As Integer) As Integer
   Private Declare Sub ReadAllAnalog Lib "k8055d.dll" (ByRef Data1 As Integer, ByRef Data2 As Integer)
   Private Declare Sub OutputAnalogChannel Lib "k8055d.dll" (ByVal Channel As Integer, ByVal Data As Integer)
   Private Declare Sub OutputAllAnalog Lib "k8055d.dll" (ByVal Data1 As Integer, ByVal Data2 As Integer)
   Private Declare Sub ClearAnalogChannel Lib "k8055d.dll" (ByVal Channel As Integer)
   Private Declare Sub SetAllAnalog Lib "k8055d.dll" ()
   Private Declare Sub ClearAllAnalog Lib "k8055d.dll" ()
   Private Declare Sub SetAnalogChannel Lib "k8055d.dll" (ByVal Channel As Integer)

   ' Digital channels
   Private Declare Sub WriteAllDigital Lib "k8055d.dll" (ByVal Data As Integer)
   Private Declare Sub ClearDigitalChannel Lib "k8055d.dll" (ByVal Channel As Integer)
   Private Declare Sub ClearAllDigital Lib "k8055d.dll" ()
   Private Declare Sub SetDigitalChannel Lib "k8055d.dll" (ByVal Channel As Integer)
   Private Declare Sub SetAllDigital Lib "k8055d.dll" ()
   Private Declare Function ReadDigitalChannel Lib "k8055d.dll" (ByVal Channel As Integer) As Boolean
   Private Declare Function ReadAllDigital Lib "k8055d.dll" () As Integer

   ' Counters
   Private Declare Function ReadCounter Lib "k8055d.dll" (ByVal CounterNr As Integer) As Integer
   Private Declare Sub ResetCounter Lib "k8055d.dll" (ByVal CounterNr As Integer)
   Private Declare Sub SetCounterDebounceTime Lib "k8055d.dll" (ByVal CounterNr As Integer, ByVal DebounceTime As Integer)
#End Region

End Class
