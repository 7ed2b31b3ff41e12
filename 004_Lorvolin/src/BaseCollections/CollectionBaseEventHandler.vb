' Declares an event handler shape taking a sender and plain EventArgs.
Namespace BaseCollections
Public Delegate Sub CollectionBaseEventHandler(ByVal sender As Object, ByVal e As System.EventArgs)
End Namespace
