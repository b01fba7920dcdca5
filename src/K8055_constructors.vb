' Allows only one K8055 object: the first constructor call registers itself as the shared instance
' and creates the polling timer, and any later call throws.
Partial Public Class K8055
#Region "constructors"
   Public Sub New()
      If currentInstance Is Nothing Then
         currentInstance = Me
         _timerEnabled = False
         initializeTimer()
      Else
         Throw New Exception("You are not allowed to create multiple objects of the K8055 class: object already exists. Obtain the current Object with the static K8055.getInstance() method")
      End If
   End Sub
#End Region
End Class
