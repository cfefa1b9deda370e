' Delegate signature for connection-status change events, carrying ConnectedChangedEventArgs.
Namespace OPCUA


Public Delegate Sub ConnectedChangedEventHandler(ByVal sender As Object, ByVal e As ConnectedChangedEventArgs)


End Namespace 'Landador.OPCUA
