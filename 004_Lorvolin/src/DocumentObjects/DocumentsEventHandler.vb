' Declares an event handler shape taking a sender and DocumentEventArgs.
Option Strict On
Option Explicit On

Namespace DocumentObjects
Public Delegate Sub DocumentsEventHandler(ByVal sender As Object, ByVal e As DocumentEventArgs)

End Namespace
