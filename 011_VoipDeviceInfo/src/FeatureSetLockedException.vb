''' <summary>
''' Thrown when a locked FeatureSet is asked to add, clear or remove.
''' </summary>
Public Class FeatureSetLockedException
   Inherits Exception
End Class
