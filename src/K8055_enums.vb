' Names the channel kinds getChannelInformation maps to per-card channel counts.
Partial Public Class K8055
   Private Enum channelType
      DIGITAL_INPUT
      DIGITAL_OUTPUT
      ANALOG_INPUT
      ANALOG_OUTPUT
   End Enum

End Class
