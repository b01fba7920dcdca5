' Returns the shared instance the constructor registers, or Nothing before any exists.
Partial Public Class K8055

#Region "static"
   Public Shared Function getInstance() As K8055
      Return currentInstance
   End Function
#End Region

End Class
