' Delegate signature for item-update events, passing the sender and ItemUpdatedEventArgs.
Namespace OPCUA


Public Delegate Sub ItemUpdatedEventHandler(ByVal sender As Object, ByVal e As ItemUpdatedEventArgs)


End Namespace 'Landador.OPCUA
