Imports Landador.OPC.AE
Imports Landador.OPC.DA

Namespace Opc

    Public Class CollectionsTests

        <Fact>
        Public Sub Items_AreFoundByClientHandleAndByItemID()
            Dim group As OPCGroup = New OPCServerDA("Test.Server").Groups.Add("G")
            Dim first As OPCItem = group.Items.Add("Tag.A", 500)
            Dim second As OPCItem = group.Items.Add("Tag.B", 600)
            ' A string index finds the item by client handle, here 600, while an integer index is
            ' by position, so the first item added sits at 0.
            Assert.Same(second, group.Items("600"))
            Assert.Same(first, group.Items(0))
            Assert.Same(second, group.Items.ItemByItemID("Tag.B"))
        End Sub

        <Fact>
        Public Sub Groups_FollowAChangedClientHandle()
            Dim server As New OPCServerDA("Test.Server")
            Dim group As OPCGroup = server.Groups.Add("G")
            group.ClientHandle = 4711
            ' The lookup uses the new handle, so assigning ClientHandle after the group was added
            ' has to move the group to the new key in its collection.
            Assert.Same(group, server.Groups("4711"))
        End Sub

        <Fact>
        Public Sub Groups_GetValidName_SkipsTakenNames()
            Dim server As New OPCServerDA("Test.Server")
            server.Groups.Add(server.Groups.GetValidName)
            ' The name returned before the Add is now taken, so GetValidName has to step past it
            ' to the next free one.
            Assert.Equal("Gruppo2", server.Groups.GetValidName)
        End Sub

        <Fact>
        Public Sub Servers_AreRekeyedWhenTheirIDChanges()
            Dim servers As New OPCServerDACollection
            Dim server As New OPCServerDA("Test.Server")
            servers.Add(server)
            server.ID = 90210
            ' Servers are keyed by their ID as a string, and the key follows an ID set after the
            ' server was added.
            Assert.Same(server, servers("90210"))
        End Sub

        <Fact>
        Public Sub Conditions_OneSourceCanCarrySeveral()
            Dim server As New OPCServerAE("Test.AE")
            server.Conditions.Add(New Condition With {.Source = "Plant.Pump", .Name = "HighLevel"})
            Dim low As Condition = server.Conditions.Add(New Condition With {.Source = "Plant.Pump", .Name = "LowLevel"})
            ' The key combines source and condition name, so a second condition on the same source
            ' gets its own entry instead of replacing the first.
            Assert.Same(low, server.Conditions(Condition.GetUniqueName("Plant.Pump", "LowLevel")))
        End Sub

    End Class

End Namespace
