Imports System

Namespace OPC.AE
''' <summary>
''' EventChangedEventHandler takes a collection of events
''' and an indication of whether the refresh is complete or not.
''' </summary>
Public Delegate Sub EventChangedEventHandler(ByVal sender As Object, ByVal e As EventChangedEventArgs)
End Namespace
