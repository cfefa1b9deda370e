Imports System.Runtime.InteropServices
Imports Landador.OPC.AE

Namespace Opc

    ''' <summary>
    ''' Tests of a subscription's condition bookkeeping, fed by hand without a server connection,
    ''' and of the native condition-state layout.
    ''' </summary>
    Public Class SubscriptionTests

        <Fact>
        Public Sub UpdateConditions_KeepsTheConditionsOfTheSelectedAreas()
            Dim server As New OPCServerAE("Test.AE")
            Dim inArea As Condition = server.Conditions.Add(New Condition With {.Source = "Plant.Line1.Pump", .Name = "Hi"})
            server.Conditions.Add(New Condition With {.Source = "Office.Door", .Name = "Open"})
            Dim s As Subscription = server.Subscriptions.Add("S")
            ' The area filter keeps only conditions whose source lies under "Plant", so the
            ' "Office" condition drops out of the subscription's list.
            s.Filters.Areas = {"Plant"}
            s.UpdateConditions()
            Assert.Equal({inArea}, s.Conditions.ToArray)
        End Sub

        <Fact>
        Public Sub OnEvent_UpdatesTheConditionAndRaisesEventChanged()
            Dim server As New OPCServerAE("Test.AE")
            Dim cond As Condition = server.Conditions.Add(New Condition With {.Source = "Plant.Pump", .Name = "Hi"})
            Dim s As Subscription = server.Subscriptions.Add("S")
            Dim received As EventChangedEventArgs = Nothing
            AddHandler s.EventChanged, Sub(sender, e) received = e
            ' With the OPC AE state bits, 3 is enabled plus active without acknowledged; the
            ' change mask says only the active state changed.
            Dim ev As New ONEVENTSTRUCT With {
                .szSource = "Plant.Pump", .szConditionName = "Hi", .szSubconditionName = "HiHi",
                .dwEventType = EventType.Condition, .wNewState = 3, .wChangeMask = ChangeMask.ActiveState,
                .bAckRequired = True, .dwCookie = 9, .wQuality = &HC0S, .ftTime = New DateTime(2024, 5, 1).ToFileTime}
            ' Calls the event sink callback directly as the server would, passing the
            ' subscription's own client handle and a count that matches the one-element array.
            DirectCast(s, IOPCEventSink).OnEvent(s.ClientHandle, False, False, 1, {ev})
            Assert.Equal("HiHi", received.Notifications(0).SubConditionName)
            Assert.Same(received.Notifications(0), s.Notifications(0))
            Assert.True(cond.Active AndAlso cond.AckRequired)
            Assert.Equal(9, cond.Cookie)
            ' ftTime was built with ToFileTime from local time, so converting it back gives the
            ' same DateTime.
            Assert.Equal(New DateTime(2024, 5, 1), cond.CondLastActive)
            Assert.Contains(cond, s.Conditions)
        End Sub

        <Fact>
        Public Sub ConditionState_HasTheNativeLayout()
            ' IntPtr.Size picks the process bitness; the larger offset on 64-bit comes from the
            ' pointer-sized fields before ftLastAckTime doubling in size and from the padding that
            ' aligns them.
            If IntPtr.Size = 8 Then
                Assert.Equal(160, Marshal.SizeOf(GetType(OPC_CONDITION_STATE_64)))
                Assert.Equal(44, Marshal.OffsetOf(GetType(OPC_CONDITION_STATE_64), "ftLastAckTime").ToInt32)
            Else
                Assert.Equal(96, Marshal.SizeOf(GetType(OPC_CONDITION_STATE_32)))
                Assert.Equal(24, Marshal.OffsetOf(GetType(OPC_CONDITION_STATE_32), "ftLastAckTime").ToInt32)
            End If
        End Sub

    End Class

End Namespace
