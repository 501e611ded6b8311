' The Tag of a VM node in the tree
Public Class VMListObj
    Public Ref As ManagedObjectReference
    Public ResPool As ManagedObjectReference
End Class
