Imports System.IO
Imports System.Reflection
Imports Landador.Finestre
Imports Landador.Mapping
Imports Landador.Modbus
Imports Landador.OPC.DA

Namespace Gateway

    ''' <summary>
    ''' The gateway's window jobs, through LandadorApplication and its main form as the program joins
    ''' them (needs a display: xvfb-run), on an OPC DA item of the stand-in server.
    ''' </summary>
    Public Class GatewayProjectTests
        Implements IDisposable

        ''' <summary>
        ''' A new application, form, server and area are built for each test, so no test sees
        ''' another's project.
        ''' </summary>
        Private ReadOnly mApp As New LandadorApplication
        Private ReadOnly mForm As frmMain
        Private ReadOnly mServer As New OPCServerDA("Landador.SimulationDA.1") With {.ID = 1}
        Private ReadOnly mItem As OPCItem
        ''' <summary>
        ''' 100 holding registers; several tests shrink Length before mapping to test the area's
        ''' end.
        ''' </summary>
        Private ReadOnly mArea As New MemoryArea With {.Type = DataModel.HoldingRegister, .Length = 100}

        Public Sub New()
            mApp.Init(True, True)
            mForm = mApp.FormMain
            mForm.Show()
            ' Showing and pumping messages lets the form finish its setup before the project is
            ' filled and the tree rebuilt.
            Application.DoEvents()
            mApp.Progetto.ServersDA.Add(mServer)
            mServer.Connect()
            ' mItem, Memory.Int16, is first in group G; the tests expect the variable window to
            ' map this first item by default.
            mItem = mServer.Groups.Add("G", 100, 0, 0, 0, -1).Items.Add("Memory.Int16", -1)
            mServer.Groups(0).Items.Add("Memory.Boolean", -1)
            mServer.Groups(0).Items.Add("Memory.Int32", -1)
            ' Starting the group makes the server report types and values, which waitTypes then
            ' waits for.
            mServer.Groups(0).SetStatus(Landador.OPC.Common.ConnectionState.Started, True)
            waitTypes()
            ' Fixed port 15020; the coil area is added first, so under the slave node Nodes(0) is
            ' the coil area and Nodes(1) the register area, as the tests index them.
            Dim slave As New ModbusSlave With {.Name = "S1", .Port = 15020}
            slave.MemoryAreas.Add(New MemoryArea With {.Type = DataModel.Coils, .Length = 10})
            slave.MemoryAreas.Add(mArea)
            mApp.Progetto.Slaves.Add(slave)
            ' Rebuilds the tree from the project so that TV.Nodes(0) is the slave S1.
            invoke("updateTV")
        End Sub

        Public Sub Dispose() Implements IDisposable.Dispose
            ' Cleared before Close so the form does not see the project as changed.
            mApp.Modificato = False
            mForm.Close()
            ' The server is disposed after the form is closed.
            mServer.Dispose()
        End Sub

        ''' <summary>Waits for the server to give the items their types and first values, as LandadorOPCClient's window leaves them.</summary>
        Private Sub waitTypes()
            Dim t = Now
            ' Polls up to 10 seconds while any item still has an empty type or a MinValue time
            ' stamp, pumping messages so updates on the UI thread can arrive; on timeout it
            ' returns quietly and later asserts fail instead.
            Do While mServer.Groups(0).Items.Cast(Of OPCItem).Any(Function(i) i.CanonicalDataType = Runtime.InteropServices.VarEnum.VT_EMPTY OrElse i.TimeStamp = Date.MinValue) AndAlso (Now - t).TotalSeconds < 10
                Application.DoEvents()
            Loop
        End Sub

        Private Function invoke(name As String, ParamArray args() As Object) As Object
            ' Matches on name and parameter count only, so among overloads with the same count the
            ' first listed is taken; property getters such as get_mOPCClientGUI are reachable too.
            Dim m = mForm.GetType().GetMethods(BindingFlags.Instance Or BindingFlags.NonPublic Or BindingFlags.Public).First(Function(x) x.Name = name AndAlso x.GetParameters().Length = args.Length)
            Return m.Invoke(mForm, args)
        End Function

        ''' <summary>Adds a variable on the item as frmVariabili does, at the first free address.</summary>
        Private Function addVariable() As Variable
            Using f As New frmVariabili(mApp, mArea, Landador.Finestre.OpcType.DA)
                f.Show(mForm)
                ' Runs the private applica directly, with the window shown so its controls are set
                ' up; the added variable is then taken as the area's last.
                f.GetType().GetMethod("applica", BindingFlags.Instance Or BindingFlags.NonPublic).Invoke(f, Nothing)
                f.Close()
            End Using
            Return mArea.Variables.Last()
        End Function

        ''' <summary>The mapping window of the register area, as the tree's command opens it.</summary>
        Private Function mapping() As frmMapping
            ' Nodes(0) is slave S1 and its Nodes(1) the holding register area, the second area
            ' added.
            Dim f As New frmMapping(mApp, CType(mForm.TV.Nodes(0), ModbusUI.NodoSlave), CType(mForm.TV.Nodes(0).Nodes(1), ModbusUI.NodoMemoryArea))
            f.Show(mForm)
            Application.DoEvents()
            Return f
        End Function

        ''' <summary>Drops the selected rows of grdOPC ("OPC") or of grd itself (any other payload) on a row of grd, as a drag does.</summary>
        Private Shared Sub drop(f As frmMapping, row As Integer, payload As String)
            ' Scans grd from y = 0 for the first pixel that hits the requested row at x = 5, then
            ' converts it to screen coordinates, which DragEventArgs carries; First throws if the
            ' row is not visible.
            Dim p = f.grd.PointToScreen(New Point(5, Enumerable.Range(0, f.grd.Height).First(Function(y) f.grd.HitTest(5, y).Row = row)))
            Dim e As New DragEventArgs(New DataObject(payload), 0, p.X, p.Y, DragDropEffects.Move, DragDropEffects.Move)
            ' A drag-over is raised before the drop, as in a real drag, and the drop handler then
            ' gets the same event arguments.
            f.grd.GetType().GetMethod("OnDragOver", BindingFlags.Instance Or BindingFlags.NonPublic).Invoke(f.grd, {e})
            f.GetType().GetMethod("grd_DragDrop", BindingFlags.Instance Or BindingFlags.NonPublic).Invoke(f, {f.grd, e})
        End Sub

        ''' <summary>Selects the rows of grdOPC whose item is one of the given ones.</summary>
        Private Shared Sub selectItems(f As frmMapping, ParamArray itemIDs As String())
            ' Starts after the fixed header rows; rows whose UserData is not an OPCItem are
            ' deselected.
            For r = f.grdOPC.Rows.Fixed To f.grdOPC.Rows.Count - 1
                Dim item = TryCast(f.grdOPC.Rows(r).UserData, OPCItem)
                f.grdOPC.Rows(r).Selected = item IsNot Nothing AndAlso itemIDs.Contains(item.ItemID)
            Next
        End Sub

        <Fact>
        Public Sub VariablesGridShowsAddressAndDataType()
            addVariable()
            mForm.TV.SelectedNode = mForm.TV.Nodes(0).Nodes(1)
            invoke("AggiornaGrids", True)
            ' One INT variable at register 1 of a holding register area shows as 4x00001.
            Assert.Equal("4x00001", mForm.grdVariabili.GetDataDisplay(1, 1))
            Assert.Equal("INT", mForm.grdVariabili.GetDataDisplay(1, 2))
        End Sub

        <Fact>
        Public Sub VariableWindowAddsNothingOnAGroupWithoutItems()
            ' An empty group added after G; picking the combo's last entry selects it.
            mServer.Groups.Add("Vuoto", 100, 0, 0, 0, -1)
            Using f As New frmVariabili(mApp, mArea, Landador.Finestre.OpcType.DA)
                f.Show(mForm)
                Dim groups = CType(f.Controls.Find("cmbOPCGroup", True)(0), ComboBox)
                groups.SelectedIndex = groups.Items.Count - 1
                CType(f.Controls.Find("NavigationBar", True)(0), Controlli.NavigationBar).btnOK.PerformClick()
            End Using
            ' OK with a group that has no items must add no variable.
            Assert.Empty(mArea.Variables)
        End Sub

        <Fact>
        Public Sub VariablesGridIsRefreshedWhenAValueChanges()
            Dim v = addVariable()
            mForm.TV.SelectedNode = mForm.TV.Nodes(0).Nodes(1)
            invoke("AggiornaGrids", True)
            Threading.Thread.Sleep(500)
            Dim reset As Boolean
            ' reset latches True on the first Reset-type change and stays True.
            AddHandler mForm.bsVariable.ListChanged, Sub(s, e) reset = reset OrElse e.ListChangedType = ComponentModel.ListChangedType.Reset
            ' The value is set on a thread-pool thread, so the refresh has to reach the UI thread;
            ' the loop below pumps messages for up to 5 seconds to let it run.
            Threading.Tasks.Task.Run(Sub() v.Value = 1234S).Wait()
            Dim t = Now
            Do Until reset OrElse (Now - t).TotalSeconds > 5
                Application.DoEvents()
            Loop
            Assert.True(reset)
            ' Column 3 of the first data row shows the new value 1234.
            Assert.Equal("1234", mForm.grdVariabili.GetDataDisplay(1, 3))
        End Sub

        <Fact>
        Public Sub OpcWindowShowsTheProjectsItemsWithTheirTimeStamp()
            ' The test ties index 2 to the format "yyyy-MM-dd HH:mm:ss.fff", which the OPC
            ' window's logger must take over.
            mApp.Progetto.OpzioniProgetto.DateTimeFormat.Index = 2
            invoke("msAddOPC_DA_Click", Nothing, EventArgs.Empty)
            ' Calls the getter of the property mOPCClientGUI by name; the Client helpers apply
            ' since the result is an OPCClientGUI.
            Dim gui = CType(invoke("get_mOPCClientGUI"), Landador.OPC.OPCClientGUI)
            Assert.Equal("yyyy-MM-dd HH:mm:ss.fff", CType(Client.ClientProjectTests.member(gui, "ctlLogger"), McLog.LoggerControl).Log.DateTimeFormat)
            Dim tree = Client.ClientProjectTests.tree(gui)
            ' The first group of the first DA server, which is mServer's group G.
            tree.SelectedNode = tree.Nodes(0).Nodes(0)
            Application.DoEvents()
            Dim grid = CType(Client.ClientProjectTests.member(gui, "gridItemDA"), C1.Win.C1FlexGrid.C1FlexGrid)
            ' One header row plus the three items of G.
            Assert.Equal(4, grid.Rows.Count)
            ' Column 5 holds the time stamp, already filled because waitTypes waited for every
            ' item's time stamp.
            Assert.NotEqual("", CStr(grid.GetData(1, 5)))
            Client.ClientProjectTests.form(gui).Close()
        End Sub

        <Fact>
        Public Sub UaSessionStaysInTheProjectWhenTheUaWindowCloses()
            invoke("msAddOPC_UA_Click", Nothing, EventArgs.Empty)
            ' Reads ClientInstance's FormMain property by reflection, whatever its access.
            Dim ua = mApp.ClientInstance.GetType().GetProperty("FormMain", BindingFlags.Instance Or BindingFlags.NonPublic Or BindingFlags.Public).GetValue(mApp.ClientInstance)
            ' Adds a session with an endpoint URL and Nothing, as the UA window's own command
            ' would.
            ua.GetType().GetMethod("aggiungiSessione", BindingFlags.Instance Or BindingFlags.NonPublic).Invoke(ua, New Object() {"opc.tcp://localhost:48400/OpcUaStub/Demo", Nothing})
            mApp.ClientInstance.HideForm()
            ' The session must stay in ProjectUA after the window is hidden.
            Assert.Equal(1, mApp.Progetto.ProjectUA.Sessions.Count)
        End Sub

        <Fact>
        Public Sub NewProjectEmptiesTreeAndGrid()
            addVariable()
            mForm.TV.SelectedNode = mForm.TV.Nodes(0).Nodes(1)
            invoke("AggiornaGrids", True)
            ' Cleared so fileNuovo does not treat the project as unsaved.
            mApp.Modificato = False
            invoke("fileNuovo")
            Assert.Equal(0, mForm.TV.Nodes.Count)
            ' Only the header row is left.
            Assert.Equal(1, mForm.grdVariabili.Rows.Count)
            Assert.Empty(mApp.Progetto.Slaves)
        End Sub

        <Fact>
        Public Sub SavedProjectReloadsWithSlavesAreasAndMappings()
            Dim v = addVariable()
            ' A unique temp file with the o2m extension, deleted in Finally.
            Dim file = Path.Combine(Path.GetTempPath(), "gateway-" & Guid.NewGuid().ToString("N") & ".o2m")
            Try
                Assert.True(CBool(invoke("fileSalva", file)))
                ' Reopened in the same form, replacing the project, so the area is then looked up
                ' again by name in the reloaded S1.
                invoke("fileApri", file)
                Dim area = mApp.Progetto.Slaves("S1").MemoryAreas(mArea.Name)
                Assert.Equal(2, mApp.Progetto.Slaves("S1").MemoryAreas.Count)
                ' The reloaded variable is found by name and its mapping through DictionaryVars;
                ' Map1 is the OPC DA side.
                Dim m = mApp.Progetto.DictionaryVars(area.Variables.GetVariable(v.Name))
                Assert.Equal("Memory.Int16", CType(m.Map1, OpcDaMap).Item.ItemID)
                ' Opening the file puts it first in the recent files.
                Assert.Equal(file, mForm.FileRecenti(0))
            Finally
                IO.File.Delete(file)
            End Try
        End Sub

        <Theory>
        <InlineData(ModbusSlaveDataType._INT, 1, 2US)>
        <InlineData(ModbusSlaveDataType._ARRAY_OF_INT, 5, 6US)>
        Public Sub VariableIsDuplicatedOnTheNextAddress(type As ModbusSlaveDataType, length As Integer, address As UShort)
            Dim v = addVariable()
            v.DataType = type
            v.Length = length
            Using f As New frmVariabili(mApp, mArea, v, Landador.Finestre.OpcType.DA)
                f.Show(mForm)
                f.btnDuplica.PerformClick()
                f.Close()
            End Using
            Assert.Equal(2, mArea.Variables.Count)
            ' An INT of length 1 at 1 is duplicated at 2; an ARRAY_OF_INT of length 5 fills
            ' registers 1 to 5, so its copy starts at 6.
            Assert.Equal(address, mArea.Variables(1).AddressBase1)
            Assert.Equal(length, mArea.Variables(1).Length)
            ' The copy keeps the original's length and maps the very same OPC item object.
            Assert.Same(mItem, CType(mApp.Progetto.DictionaryVars(mArea.Variables(1)).Map1, OpcDaMap).Item)
        End Sub

        <Fact>
        Public Sub DeletingASlaveRemovesItsAreasAndMappings()
            addVariable()
            ' Deleting the slave node must also remove its areas, their mappings and its tree
            ' node.
            invoke("eliminaSlave", mForm.TV.Nodes(0))
            Assert.Empty(mApp.Progetto.Slaves)
            Assert.Empty(mApp.Progetto.Mappings)
            Assert.Equal(0, mForm.TV.Nodes.Count)
        End Sub

        <Fact>
        Public Sub DroppedWordAfterBitsGoesOnTheNextRegister()
            Using f = mapping()
                ' Int16, Boolean and Int32, dropped on the area's first register.
                selectItems(f, "Memory.Int16", "Memory.Boolean", "Memory.Int32")
                drop(f, 1, "OPC")
                f.Close()
            End Using
            ' The test expects the Int16 on register 1, the Boolean as a Bit on register 2 and the
            ' Int32 as a DINT from 3, not sharing the bit's register.
            Dim bit = mArea.Variables.Single(Function(x) x.DataType = ModbusSlaveDataType.Bit)
            Dim dword = mArea.Variables.Single(Function(x) x.DataType = ModbusSlaveDataType._DINT)
            Assert.Equal(2US, bit.AddressBase1)
            Assert.Equal(3US, dword.AddressBase1)
        End Sub

        <Fact>
        Public Sub DroppedItemsFitUpToTheAreasLastRegister()
            mArea.Length = 11
            ' The project's default array length is 3, which the asserts below show the drop does
            ' not use.
            mApp.Progetto.DefaultArrayLength = 3
            mServer.Groups(0).Items.Add("Memory.Arrays.Int32", -1)
            ' Restarting the group lets the new item receive its type and value before waitTypes
            ' returns.
            mServer.Groups(0).SetStatus(Landador.OPC.Common.ConnectionState.Started, True)
            waitTypes()
            Using f = mapping()
                selectItems(f, "Memory.Int16")
                ' Row 11 is the area's last register; a one-register Int16 still fits there.
                drop(f, 11, "OPC")
                ' An array takes the length of its value, not the project's default: five elements of two registers.
                selectItems(f, "Memory.Arrays.Int32")
                drop(f, 1, "OPC")
                f.Close()
            End Using
            Assert.Equal(11US, mArea.Variables.Single(Function(x) x.DataType = ModbusSlaveDataType._INT).AddressBase1)
            ' Five DINTs take 10 registers, 1 to 10, ending just before the INT at 11.
            Assert.Equal(5, mArea.Variables.Single(Function(x) x.DataType = ModbusSlaveDataType._ARRAY_OF_DINT).Length)
        End Sub

        <Fact>
        Public Sub VariableMovedWithAllItsRowsLandsOnceOnTheDropRow()
            mArea.Length = 5
            Dim v = addVariable()
            ' As a DINT at register 1 the variable covers rows 1 and 2, both selected below.
            v.DataType = ModbusSlaveDataType._DINT
            Using f = mapping()
                f.grd.Rows(1).Selected = True
                f.grd.Rows(2).Selected = True
                drop(f, 4, "VAR")
                f.Close()
            End Using
            Assert.Equal(4US, v.AddressBase1)
            ' Dropped on row 4 it covers 4 and 5, the area's last two registers, and is moved
            ' once, not copied.
            Assert.Same(v, mArea.Variables.Single())
        End Sub

        <Fact>
        Public Sub MappingWindowShowsVariablesReachingPastTheAreasEnd()
            mArea.Length = 3
            Dim v = addVariable()
            Dim past = addVariable()
            Using f = mapping()
                ' A DINT at 3 reaches register 4, past the 3-register area, and past starts at 4
                ' outside it.
                v.AddressBase1 = 3
                v.DataType = ModbusSlaveDataType._DINT
                past.AddressBase1 = 4
                ' As the window refreshes after a change.
                f.GetType().GetMethod("memoryAreaToFrm", BindingFlags.Instance Or BindingFlags.NonPublic).Invoke(f, Nothing)
                ' Row 3 must still show v, though it reaches past the area's end.
                Assert.Same(v, f.grd.Rows(3).UserData)
                f.Close()
            End Using
        End Sub

        <Fact>
        Public Sub VariablesGridSortsByTheClickedColumn()
            For Each n In {"B", "A", "C"}
                Dim v = addVariable()
                v.Name = n
                ' Addresses follow the count after each add, so B gets 1, A gets 2 and C gets 3.
                v.AddressBase1 = CUShort(mArea.Variables.Count)
            Next
            mForm.TV.SelectedNode = mForm.TV.Nodes(0).Nodes(1)
            invoke("AggiornaGrids", True)
            ' By address first, so that the name is another key than the one chosen before.
            invoke("grdVariabili_BeforeSort", mForm.grdVariabili, New C1.Win.C1FlexGrid.SortColEventArgs(1, C1.Win.C1FlexGrid.SortFlags.Ascending))
            invoke("grdVariabili_BeforeSort", mForm.grdVariabili, New C1.Win.C1FlexGrid.SortColEventArgs(0, C1.Win.C1FlexGrid.SortFlags.Ascending))
            ' Sorted by name, A comes first.
            Assert.Equal("A", mForm.grdVariabili.GetDataDisplay(1, 0))
        End Sub

        <Fact>
        Public Sub MappingWindowShowsACoilAreaAs0x()
            ' Nodes(0) under the slave is the coil area, added first.
            Using f As New frmMapping(mApp, CType(mForm.TV.Nodes(0), ModbusUI.NodoSlave), CType(mForm.TV.Nodes(0).Nodes(0), ModbusUI.NodoMemoryArea))
                f.Show(mForm)
                ' The first coil shows as 0x00001.
                Assert.Equal("0x00001", CStr(f.grd.GetData(1, 0)))
                f.Close()
            End Using
        End Sub

        <Fact>
        Public Sub ChoosingTheSameLanguageKeepsOneAppNameInAbout()
            invoke("setLanguage", Landador.Languages.EN)
            ' Choosing the same language twice must not add the app name to the About text a
            ' second time.
            invoke("setLanguage", Landador.Languages.EN)
            Dim n = Landador.Configurazione.App.Descrizione
            ' Counts occurrences of n by the length lost on removing it: an 8-character name
            ' present twice loses 16 characters, and 16 \ 8 = 2.
            Assert.Equal(1, (mForm.msAiutoAbout.Text.Length - mForm.msAiutoAbout.Text.Replace(n, "").Length) \ n.Length)
            Assert.True(mForm.msStrumentiInglese.Checked)
        End Sub

        <Fact>
        Public Sub VersionLabelKeepsItsTextAcrossALanguageSwitch()
            Dim ver = mForm.slVer.Text
            ' The version label starts as App.VersioneFormattata and must survive a switch to
            ' English and back.
            Assert.Equal(Landador.Configurazione.App.VersioneFormattata, ver)
            invoke("setLanguage", Landador.Languages.EN)
            Assert.Equal(ver, mForm.slVer.Text)
            invoke("setLanguage", Landador.Languages.Italiano)
            Assert.Equal(ver, mForm.slVer.Text)
        End Sub

        <Fact>
        Public Sub TopMostPreferenceIsKeptForTheNextStart()
            ' The click toggles TopMost; closing the form and starting a new application checks
            ' that the choice was stored.
            mForm.msStrumentiTopMost.PerformClick()
            mApp.Modificato = False
            mForm.Close()
            Dim app2 As New LandadorApplication
            app2.Init(True, True)
            app2.FormMain.Show()
            Try
                Assert.True(app2.FormMain.TopMost)
            Finally
                ' Clicking again toggles the stored preference back, so later runs do not start as
                ' topmost.
                app2.FormMain.msStrumentiTopMost.PerformClick()
                app2.FormMain.Close()
            End Try
        End Sub

    End Class

End Namespace
