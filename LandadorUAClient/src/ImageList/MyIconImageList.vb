Namespace ImageList

    ''' <summary>
    ''' Icons of the program's forms: the address space icons under the IconKey names, and the menu
    ''' and tool bar icons under the keys the forms' resources give (ImageKeyTSI).
    ''' </summary>
    Public Class MyIconImageList
        Inherits Landador.Controlli.IconImageList

        ''' <summary>
        ''' Forwards to the base constructor and adds nothing itself; the icons are registered by
        ''' the Initialize override below.
        ''' </summary>
        Public Sub New()
            MyBase.New()
        End Sub

        ''' <summary>
        ''' Forwards the container to the base constructor, the same as the parameterless overload,
        ''' so both ways of creating the list end up with the same icon set from Initialize.
        ''' </summary>
        Public Sub New(container As System.ComponentModel.IContainer)
            MyBase.New(container)
        End Sub

        ''' <summary>
        ''' Runs the base Initialize before any AddIcon call, so the icons added here come after
        ''' whatever the base sets up.
        ''' </summary>
        Protected Overrides Sub Initialize()
            MyBase.Initialize()

            ' Each key is the IconKey member's name taken through ToString, so IconKey.OpcVariable
            ' is stored as "OpcVariable". Code that looks an icon up must use that same string
            ' form and not the enum's numeric value.
            MyBase.AddIcon(OPCUA.IconKey.OpcAttribute.ToString, Risorse.IconsLocali.Attribute)
            MyBase.AddIcon(OPCUA.IconKey.OpcProperty.ToString, Risorse.IconsLocali.Property_)
            MyBase.AddIcon(OPCUA.IconKey.OpcVariable.ToString, Risorse.IconsLocali.Variable)
            MyBase.AddIcon(OPCUA.IconKey.OpcMethod.ToString, Risorse.IconsLocali.Method)
            MyBase.AddIcon(OPCUA.IconKey.OpcObject.ToString, Risorse.IconsLocali.Object_)
            MyBase.AddIcon(OPCUA.IconKey.OpcOpenFolder.ToString, Risorse.IconsLocali.OpenFolder)
            MyBase.AddIcon(OPCUA.IconKey.OpcClosedFolder.ToString, Risorse.IconsLocali.ClosedFolder)
            MyBase.AddIcon(OPCUA.IconKey.OpcObjectType.ToString, Risorse.IconsLocali.ObjectType)
            MyBase.AddIcon(OPCUA.IconKey.OpcView.ToString, Risorse.IconsLocali.View)
            MyBase.AddIcon(OPCUA.IconKey.OpcReference.ToString, Risorse.IconsLocali.Reference)
            MyBase.AddIcon(OPCUA.IconKey.OpcNumber.ToString, Risorse.IconsLocali.Number)
            MyBase.AddIcon(OPCUA.IconKey.OpcString.ToString, Risorse.IconsLocali.String_)
            MyBase.AddIcon(OPCUA.IconKey.OpcByteString.ToString, Risorse.IconsLocali.ByteString)
            MyBase.AddIcon(OPCUA.IconKey.OpcStructure.ToString, Risorse.IconsLocali.Structure_)
            MyBase.AddIcon(OPCUA.IconKey.OpcArray.ToString, Risorse.IconsLocali.Array)
            MyBase.AddIcon(OPCUA.IconKey.OpcInputArgument.ToString, Risorse.IconsLocali.InputArgument)
            MyBase.AddIcon(OPCUA.IconKey.OpcOutputArgument.ToString, Risorse.IconsLocali.OutputArgument)

            ' Menu and tool bar keys: their own icons were not shipped, so they share the placeholder.
            For Each key As String In {"AppIcon", "Nuovo", "Apri", "Salva", "SalvaConNome", "Esci", "AddServer", "AddSubscription",
                                       "AddItem", "Elimina", "EliminaTutti", "Proprieta", "Avvia", "Avvia2", "Ferma", "Logger",
                                       "Configurazione", "TopMost", "Italiano", "Inglese", "Guida", "Update", "Aggiorna"}
                ' Every key in the array is paired with the same TBD image. Each key therefore
                ' resolves to an icon, but all of these menu and tool bar entries show an
                ' identical picture until a key gets its own AddIcon call.
                MyBase.AddIcon(key, Risorse.IconsLocali.TBD)
            Next
        End Sub

    End Class

    ''' <summary>
    ''' Icons of the network browser, in the order of BrowseNet's Icona values (the tree uses
    ''' them by index).
    ''' </summary>
    Public Class IconImageListNet
        Inherits Landador.Controlli.IconImageList

        ''' <summary>
        ''' The order of the AddIcon calls is the contract here, because the tree picks images by
        ''' index. Inserting an entry in the middle shifts every later icon onto the wrong node
        ''' kind, so new icons belong at the end, matching the order of the Icona values.
        ''' </summary>
        Protected Overrides Sub Initialize()
            MyBase.Initialize()

            MyBase.AddIcon("PC", Risorse.IconsNet.Pc_17)
            MyBase.AddIcon("Network", Risorse.IconsNet.Network_04)
            MyBase.AddIcon("Domain", Risorse.IconsNet.Network_05)
            MyBase.AddIcon("PallinoBlu", Risorse.IconsNet.Quadrato_Blu)
            MyBase.AddIcon("ServerOPC", Risorse.IconsNet.Device_01)
            MyBase.AddIcon("ManualNetwork", Risorse.IconsNet.Conn_05)
            MyBase.AddIcon("Info", Risorse.IconsNet.Search_01)
            ' Sits after Info and apart from ServerOPC because its position follows the Icona
            ' value order, not the grouping by meaning.
            MyBase.AddIcon("ServerOPC2", Risorse.IconsNet.Device_02)
            MyBase.AddIcon("LockOpen", Risorse.IconsNet.LockOpen)
            MyBase.AddIcon("LockClose", Risorse.IconsNet.LockClose)
        End Sub

    End Class

End Namespace
