Namespace OPCUA.Controls

''' <summary>
''' An event handler to receive events for connects reference change events.
''' </summary>
Public Delegate Sub ConnectsReferenceEventHandler(ByVal sender As Object, ByVal e As ConnectsReferenceEventArgs)

End Namespace
