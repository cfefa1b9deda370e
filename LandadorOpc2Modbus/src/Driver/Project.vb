Imports System.Xml.Serialization
Imports Landador.Configurazione
Imports Landador.Extensions

Namespace Driver
''' <summary>
''' Project settings persisted as XML through UserSettingsBase. Live OPC DA/AE server objects are
''' not serialized; Restore rebuilds them from the saved settings lists.
''' </summary>
Public Class Project
	Inherits UserSettingsBase
	Implements ModbusUI.IModbusSlaveProject, IDisposable

#Region "Properties"
	''' <summary>
	''' Nome dell'applicazione
	''' </summary>
	Public Overloads Property AppName As String Implements ModbusUI.IModbusSlaveProject.AppName
		Get
			Return App.Nome
		End Get
		Set(value As String)
		End Set
	End Property
	''' <summary>
	''' Versione dell'applicazione
	''' </summary>
	Public Overloads Property Version As String Implements ModbusUI.IModbusSlaveProject.Version
		Get
			Return App.Versione
		End Get
		Set(value As String)
		End Set
	End Property
	''' <summary>
	''' Data di salvataggio / ottenimento del file XML
	''' </summary>

	Public Overloads Property [DateTime] As String Implements ModbusUI.IModbusSlaveProject.DateTime
		Get
			' This is computed on every read, so saving writes the time of the save. The format
			' follows the current culture's short date and time patterns.
			Return Microsoft.VisualBasic.Now.ToShortDateString() & " " & Microsoft.VisualBasic.Now.ToShortTimeString()
		End Get
		Set(value As String)
		End Set
	End Property
	''' <summary>
	''' Opzioni progetto
	''' </summary>

	Private mOpzioniProgetto As ProjectOptions
	Public Property OpzioniProgetto As ProjectOptions
		Get
			' Parent is set only when the object is created here. An instance assigned through the
			' setter keeps whatever Parent it already has.
			If mOpzioniProgetto Is Nothing Then mOpzioniProgetto = New ProjectOptions() With {.Parent = Me}
			Return mOpzioniProgetto
		End Get
		Set(value As ProjectOptions)
			mOpzioniProgetto = value
		End Set
	End Property
	''' <summary>
	''' Impostazioni generali per i Server OPC DA
	''' </summary>
	Private mSettingsServersDA As List(Of OPC.ImpostazioniServerDA)
	Public ReadOnly Property SettingsServersDA As List(Of OPC.ImpostazioniServerDA)
		Get
			If mSettingsServersDA Is Nothing Then mSettingsServersDA = New List(Of OPC.ImpostazioniServerDA)
			Return mSettingsServersDA
		End Get
	End Property
	''' <summary>
	''' Impostazioni generali per i Server OPC AE
	''' </summary>
	Private mSettingsServersAE As List(Of OPC.ImpostazioniServerAE)
	Public ReadOnly Property SettingsServersAE As List(Of OPC.ImpostazioniServerAE)
		Get
			If mSettingsServersAE Is Nothing Then mSettingsServersAE = New List(Of OPC.ImpostazioniServerAE)
			Return mSettingsServersAE
		End Get
	End Property

	''' <summary>
	''' Modbus Slaves
	''' </summary>
	Private ReadOnly mSlaves As Modbus.ModbusSlaves = New Modbus.ModbusSlaves()
	Public ReadOnly Property Slaves As Modbus.ModbusSlaves
		Get
			Return mSlaves
		End Get
	End Property
	''' <summary>
	''' Mappings
	''' </summary>
	Private ReadOnly mMappings As New List(Of Mapping.Mapping)
	Public ReadOnly Property Mappings As List(Of Mapping.Mapping)
		Get
			Return mMappings
		End Get
	End Property
	''' <summary>
	''' Impostazioni Mapping
	''' </summary>
	Private mMappingSetting As Mapping.MappingSetting = Nothing
	Public Property MappingSetting As Mapping.MappingSetting
		Get
			Return mMappingSetting
		End Get
		Set(value As Mapping.MappingSetting)
			mMappingSetting = value
		End Set
	End Property

	''' <summary>
	''' Dictionary delle variabili
	''' </summary>
	Private ReadOnly mDictionaryVars As New Dictionary(Of Modbus.Variable, Mapping.Mapping)
	<XmlIgnore()>
	Public ReadOnly Property DictionaryVars As Dictionary(Of Modbus.Variable, Mapping.Mapping)
		Get
			Return mDictionaryVars
		End Get
	End Property
	''' <summary>
	''' Server DA
	''' </summary>
	Private ReadOnly mServersDA As New OPC.DA.OPCServerDACollection
	''' <summary>
	''' Not serialized. Restore fills this from SettingsServersDA.
	''' </summary>
	<XmlIgnore()>
	Public ReadOnly Property ServersDA As OPC.DA.OPCServerDACollection
		Get
			Return mServersDA
		End Get
	End Property
	''' <summary>
	''' Server AE
	''' </summary>
	Private ReadOnly mServersAE As New OPC.AE.OPCServerAECollection
	<XmlIgnore()>
	Public ReadOnly Property ServersAE As OPC.AE.OPCServerAECollection
		Get
			Return mServersAE
		End Get
	End Property
	''' <summary>
	''' Impostazioni Log
	''' </summary>
	Private mSettingsLogOPC As McLog.ImpostazioniLog
	Public Property SettingsLogOPC As McLog.ImpostazioniLog
		Get
			Return mSettingsLogOPC
		End Get
		Set(value As McLog.ImpostazioniLog)
			mSettingsLogOPC = value
		End Set
	End Property
	''' <summary>
	''' Impostazioni finestra OPC
	''' </summary>
	Private mSettingsFinestraOPC As OPC.ImpostazioniFinestra
	<XmlElement(Namespace:="Landador.OPC")>
	Public Property SettingsFinestraOPC As OPC.ImpostazioniFinestra
		Get
			Return mSettingsFinestraOPC
		End Get
		Set(value As OPC.ImpostazioniFinestra)
			mSettingsFinestraOPC = value
		End Set
	End Property
	''' <summary>
	''' Impostazioni UA
	''' </summary>
	Private mProjectUA As New OPCUA.Project
	<XmlElement(Namespace:="OPCUA")>
	Public Property ProjectUA As OPCUA.Project
		Get
			Return mProjectUA
		End Get
		Set(value As OPCUA.Project)
			mProjectUA = value
		End Set
	End Property
	''' <summary>
	''' Default array length is 5 unless the project sets another value.
	''' </summary>
	Private mDefaultArrayLength As Integer = 5
	''' <summary>
	''' Lunghezza di default per gli array (maglieditor)
	''' </summary>
	Public Property DefaultArrayLength As Integer
		Get
			Return mDefaultArrayLength
		End Get
		Set(value As Integer)
			mDefaultArrayLength = value
		End Set
	End Property
	''' <summary>
	''' Timer gestione connessione OPC
	''' </summary>
	Private WithEvents mTimerOPC As New Timers.Timer(60000)

#End Region

#Region "IO"
	Public Overloads Shared Function Restore(file As String) As Project
		' Order matters: the DA and AE servers must be loaded before CheckMappings, because the
		' lookups search mServersDA and mServersAE. The UA project is deserialized directly, so it
		' needs no rebuild.
		Dim p = UserSettingsBase.Restore(Of Project)(file)
		With p
			.ServersDA.Clear()
			.ServersDA.AddRange(OPC.OPCClientGUI.LoadServersDA(.SettingsServersDA))
			.ServersAE.Clear()
			.ServersAE.AddRange(OPC.OPCClientGUI.LoadServersAE(.SettingsServersAE))
			.CheckMappings()
		End With
		Return p
	End Function
	Public Overloads Shared Function Restore() As Project
		Return Restore(String.Empty)
	End Function

	Public Sub New()
		MyBase.New(False)
	End Sub
	Public Sub New(file As String)
		MyBase.New(file, False)
	End Sub
#End Region

#Region "Methods"
	''' <summary>
	''' Controlla i Mappings associati a questo Progetto
	''' </summary>
	Public Sub CheckMappings()
		' Invalid mappings are collected and removed only after the loop, because removing from
		' mMappings during For Each would break the enumeration.
		Dim invalid As New List(Of Mapping.Mapping)
		' Cleared so that a repeated call rebuilds the variable index from scratch.
		mDictionaryVars.Clear()
		For Each m In mMappings
			Dim ok = True
			'Cerco il primo item nei server OPCDA
			Dim OPCItem = Me.getDaItem(m.ParametersMap1)
			If Not (OPCItem Is Nothing) Then
				Dim ParProp = Me.getConnectedProperties(m.ParametersMap1)
				m.Map1 = New Mapping.OpcDaMap(OPCItem, ParProp)
			Else
				'Cerco il primo item nei server OPCUA
				Dim ItemUA = Me.getUaItem(m.ParametersMap1)
				If Not (ItemUA Is Nothing) Then
					Dim ParProp = Me.getConnectedProperties(m.ParametersMap1)
					m.Map1 = New Mapping.OpcUaMap(ItemUA, ParProp)
				Else
					' Cerco una sottoscrizione OPC AE e una condizione
					Dim mSubscriptionAE As OPC.AE.Subscription = getAeSubscription(m.ParametersMap1)
					If mSubscriptionAE Is Nothing Then
						invalid.Add(m)
						ok = False
					Else
						Dim mConditionAE As OPC.AE.Condition = getAeCondition(m.ParametersMap1)
						If mConditionAE Is Nothing Then
							invalid.Add(m)
							ok = False
						Else
							Dim ParProp = Me.getConnectedProperties(m.ParametersMap1)
							m.Map1 = New Mapping.OpcAeMap(mSubscriptionAE, mConditionAE, ParProp)
						End If
					End If

				End If
			End If
			' Cerco la variabile MODBUS
			If ok Then
				' The target needs 3 parameters (slave, memory area, variable). The source needs
				' 4.
				Dim slv = getModbusSlaveVar(m.ParametersMap2)
				If slv Is Nothing Then
					' Map1 has already been assigned at this point. It is released together with
					' the mapping by the Dispose call further down.
					invalid.Add(m)
				Else
					m.Map2 = New Mapping.ModbusSlaveMap(slv)
					' Dictionary.Add throws ArgumentException if a second mapping points to the
					' same Modbus variable.
					mDictionaryVars.Add(slv, m)
				End If
			End If
		Next
		' cancello i mapping con variabili OPC inesistenti
		For Each m In invalid
			mMappings.Remove(m)
			m.Dispose()
		Next
		'cancello le variabili modbus che non sono state mappate con le variabili OPC
		Dim unmapped As New List(Of Modbus.Variable)
		For Each s In mSlaves
			For Each a In s.MemoryAreas
				unmapped.Clear()
				For Each v In a.Variables
					If Not mDictionaryVars.ContainsKey(v) Then unmapped.Add(v)
				Next
				For Each v In unmapped
					a.Variables.Remove(v)
				Next
				unmapped.Clear()
			Next
		Next
	End Sub

	''' <summary>
	''' Restituisce l'elemento Modbus specificato.
	''' </summary>
	''' <param name="parameters">Parametri dell'elemento</param>
	''' <returns>Modbus Slave Variable</returns>
	Private Function getModbusSlaveVar(ByVal parameters As List(Of String)) As Modbus.Variable
		' Any failed lookup (unknown slave, area or variable) is reported as Nothing rather than
		' an exception.
		If parameters.Count = 3 Then
			Try
				Return Me.mSlaves(parameters(0)).MemoryAreas(parameters(1)).Variables.GetVariable(parameters(2))
			Catch ex As Exception
				Return Nothing
			End Try
		Else
			Return Nothing
		End If
	End Function
	''' <summary>
	''' Restituisce l'elemento OPCUAitem specificato.
	''' </summary>
	''' <param name="parameters">Parametri dell'elemento</param>
	''' <returns>Opc Ua Item</returns>
	Private Function getUaItem(ByVal parameters As List(Of String)) As [OPCUA].ItemUA
		' Parameters are session, subscription, item and connected property. Index 3 is read only
		' by getConnectedProperties.
		If parameters.Count = 4 Then
			Try
				With Me.mProjectUA
					If .Sessions.Contains(parameters(0)) AndAlso .Sessions(parameters(0)).Subscriptions.Contains(parameters(1)) AndAlso .Sessions(parameters(0)).Subscriptions(parameters(1)).Items.Contains(parameters(2)) Then
						Return .Sessions(parameters(0)).Subscriptions(parameters(1)).Items(parameters(2))
					Else
						Return Nothing
					End If
				End With
			Catch ex As Exception
				Return Nothing
			End Try
		Else
			Return Nothing
		End If
	End Function
	''' <summary>
	''' Restituisce l'elemento OPCDAitem specificato.
	''' </summary>
	''' <param name="parameters">Parametri dell'elemento</param>
	''' <returns>Opc Da Item</returns>
	Private Function getDaItem(ByVal parameters As List(Of String)) As [OPC].DA.OPCItem
		If parameters.Count = 4 Then
			Try
				If Me.mServersDA.Contains(parameters(0)) AndAlso Me.mServersDA(parameters(0)).Groups.Contains(parameters(1)) AndAlso Me.mServersDA(parameters(0)).Groups(parameters(1)).Items.Contains(parameters(2)) Then
					Return Me.mServersDA(parameters(0)).Groups(parameters(1)).Items(parameters(2))
				Else
					Return Nothing
				End If
			Catch ex As Exception
				Return Nothing
			End Try
		Else
			Return Nothing
		End If
	End Function
	''' <summary>
	''' Restituisce l'elemento OPCAEsubscription specificato.
	''' </summary>
	''' <param name="parameters">Parametri dell'elemento</param>
	''' <returns>Opc Subscription</returns>
	Private Function getAeSubscription(ByVal parameters As List(Of String)) As [OPC].AE.Subscription
		If parameters.Count = 4 Then
			Try
				' The AE parameters are server, subscription, condition and property. Index 2 is
				' looked up among the server's conditions, not the subscription's.
				Return Me.mServersAE(parameters(0)).Subscriptions(parameters(1))
			Catch ex As Exception
				Return Nothing
			End Try
		Else
			Return Nothing
		End If
	End Function
	''' <summary>
	''' Restituisce l'elemento OPCAEcondition specificato.
	''' </summary>
	''' <param name="parameters">Parametri dell'elemento</param>
	''' <returns>Opc Condition</returns>
	Private Function getAeCondition(ByVal parameters As List(Of String)) As [OPC].AE.Condition
		If parameters.Count = 4 Then
			Try
				Return Me.mServersAE(parameters(0)).Conditions(parameters(2))
			Catch ex As Exception
				Return Nothing
			End Try
		Else
			Return Nothing
		End If
	End Function
	''' <summary>
	''' Restituisce la proprietà collegata
	''' </summary>
	''' <param name="parameters">Parametri dell'elemento</param>
	''' <returns>Proprietà OPC collegata</returns>
	Private Function getConnectedProperties(ByVal parameters As List(Of String)) As Mapping.ConnectedProperties
		If parameters.Count = 4 Then
			Try
				' Enum.Parse is case-sensitive here. An unknown name falls back to Value, as does
				' a list whose length is not 4.
				Return System.Enum.Parse(GetType(Mapping.ConnectedProperties), parameters(3))
			Catch ex As Exception
				Return Mapping.ConnectedProperties.Value
			End Try
		Else
			Return Mapping.ConnectedProperties.Value
		End If
	End Function

	''' <summary>
	''' Verifica che l'item indicato dai Parameters sia esistente
	''' </summary>
	''' <param name="parameters">Parametri dell'elemento</param>
	''' <returns>True se esiste</returns>
	Public Function DaItemExist(ByVal parameters As List(Of String)) As Boolean
		' Unlike getDaItem, this method has no Try, so an exception raised by the collections
		' reaches the caller.
		If parameters.Count = 4 Then
			If Me.mServersDA.Contains(parameters(0)) Then
				With Me.mServersDA(parameters(0))
					If .Groups.Contains(parameters(1)) Then
						Return .Groups(parameters(1)).Items.Contains(parameters(2))
					End If
				End With
			End If
			Return False
		Else
			Return False
		End If
	End Function
	''' <summary>
	''' Verifica che l'item indicato dai Parameters sia esistente
	''' </summary>
	''' <param name="parameters">Parametri dell'elemento</param>
	''' <returns>True se esiste</returns>
	Public Function UaItemExist(parameters As List(Of String)) As Boolean
		' When the session or subscription is missing, the function ends without an explicit
		' Return and yields False.
		If parameters.Count = 4 Then
			With Me.mProjectUA
				If .Sessions.Contains(parameters(0)) Then
					With .Sessions(parameters(0))
						If .Subscriptions.Contains(parameters(1)) Then Return .Subscriptions(parameters(1)).Items.Contains(parameters(2))
					End With
				End If
			End With
		Else
			Return False
		End If
	End Function
#End Region

#Region " IDisposable Support "
	' Il seguente codice è aggiunto da Visual Basic per implementare in modo corretto il modello Disposable.
	Protected Overridable Overloads Sub Dispose(ByVal disposing As Boolean)
		If Not Me.disposedValue Then
			If disposing Then
				mTimerOPC.Stop()
				mTimerOPC.Dispose()
			End If
		End If
		Me.disposedValue = True
	End Sub

	Private disposedValue As Boolean
	' Questo codice è aggiunto da Visual Basic per implementare in modo corretto il modello Disposable.
	Public Overloads Sub Dispose() Implements IDisposable.Dispose
		' Non modificare questo codice. Inserire il codice di pulitura in Dispose(ByVal disposing As Boolean).
		Me.Dispose(True)
		GC.SuppressFinalize(Me)
	End Sub

#End Region

#Region "Connessione"
	''' <summary>
	''' Connette tutti gli elementi (Device e Client OPC)
	''' </summary>
	Public Sub ConnectAll()
		'Avvia gli server Modbus
		For Each s In Me.mSlaves
			' The Log handler is attached before connecting, so that the slave's listening or its
			' failure is logged, and only once: DisconnectModbus detaches it for every slave;
			' RemoveHandler on an unattached handler does nothing.
			If Not s.IsConnected Then
				RemoveHandler s.Log, AddressOf Me.mSlave_Log
				AddHandler s.Log, AddressOf Me.mSlave_Log
				s.Connect()
			End If
		Next
		'Avvia i Server OPC DA
		For Each s In Me.mServersDA
			' Only disconnected servers are passed on, so the groups of an already connected
			' server are not reactivated by this loop.
			If Not s.Connected Then Me.connectOPCServerDA(s)
		Next
		'Avvia i Server OPC AE
		For Each s In Me.mServersAE
			If Not s.Connected Then Me.connectOPCServerAE(s)
		Next
		'Avvia OPC UA
		Me.mProjectUA.Connect(True)
	End Sub

	Private Sub connectOPCServerDA(server As [OPC].DA.OPCServerDA)
		Try
			If Not server.Connected Then
				' Handlers are attached before Connect so that the connection change raised during
				' Connect is logged.
				RemoveHandler server.ConnectedChanged, AddressOf Me.mServer_ConnectedChanged
				RemoveHandler server.Error, AddressOf Me.mServer_Error
				RemoveHandler server.ShutdownRequested, AddressOf Me.mServer_ShutdownRequested
				RemoveHandler server.Log, AddressOf Me.mServer_Log
				AddHandler server.ConnectedChanged, AddressOf Me.mServer_ConnectedChanged
				AddHandler server.Error, AddressOf Me.mServer_Error
				AddHandler server.ShutdownRequested, AddressOf Me.mServer_ShutdownRequested
				AddHandler server.Log, AddressOf Me.mServer_Log
				server.Connect()
				server.ClientName = My.Application.Info.ProductName
			End If
			For Each g In server.Groups
				Try
					' Each group has its own Try, so one failing group does not stop the remaining
					' groups from being activated.
					If g.Status = [OPC].Common.ConnectionState.Disconnected Then g.SetStatus([OPC].Common.ConnectionState.Started, True)
				Catch ex As Exception
					Me.showOPCError(g.Name, ex)
				End Try
			Next
		Catch ex As Exception
			Me.showOPCError(server.ToString, ex)
			Me.checkTimerOPC()
		End Try
	End Sub
	Private Sub connectOPCServerAE(server As [OPC].AE.OPCServerAE)
		Try
			If Not server.Connected Then
				RemoveHandler server.ConnectedChanged, AddressOf Me.mServer_ConnectedChanged
				RemoveHandler server.Error, AddressOf Me.mServer_Error
				RemoveHandler server.ShutdownRequested, AddressOf Me.mServer_ShutdownRequested
				AddHandler server.ConnectedChanged, AddressOf Me.mServer_ConnectedChanged
				AddHandler server.Error, AddressOf Me.mServer_Error
				AddHandler server.ShutdownRequested, AddressOf Me.mServer_ShutdownRequested
				server.Connect()
				server.ClientName = My.Application.Info.ProductName
			End If
			For Each s In server.Subscriptions
				Try
					If s.Status = [OPC].Common.ConnectionState.Disconnected Then
						s.SetStatus([OPC].Common.ConnectionState.Started)
						' The flag is checked again after each Refresh. Once the server stops
						' reporting the capability, the remaining conditions are skipped.
						If server.GetConditionStateImplemented Then
							For Each c In s.Conditions
								c.Refresh()
								If Not server.GetConditionStateImplemented Then Exit For
							Next
						End If
					End If
				Catch ex As Exception
					Me.showOPCError(s.Name, ex)
				End Try
			Next
		Catch ex As Exception
			Me.showOPCError(server.ToString, ex)
			Me.checkTimerOPC()
		End Try
	End Sub

	''' <summary>
	''' Disconnette Server OPC e Modbus
	''' </summary>
	Public Sub DisconnectAll()
		' OPC DA/AE is closed first, then UA, then Modbus.
		Me.DisconnectOPC()
		Me.mProjectUA.Disconnect()
		Me.DisconnectModbus()
	End Sub
	Private Sub disconnectOPCServerDA(server As OPC.DA.OPCServerDA)
		Try
			For Each g In server.Groups
				Try
					g.SetStatus(OPC.Common.ConnectionState.Disconnected)
				Catch ex As Exception
					Me.showOPCError(g.Name, ex)
				End Try
			Next
			' Handlers are removed only after Disconnect, so that disconnection is still logged
			' and checkTimerOPC still runs. While the driver is started, this can schedule a
			' reconnect.
			server.Disconnect()
			RemoveHandler server.ConnectedChanged, AddressOf Me.mServer_ConnectedChanged
			RemoveHandler server.Error, AddressOf Me.mServer_Error
			RemoveHandler server.ShutdownRequested, AddressOf Me.mServer_ShutdownRequested
			RemoveHandler server.Log, AddressOf Me.mServer_Log
		Catch ex As Exception
			Me.showOPCError(server.ServerName, ex)
		End Try
	End Sub
	Private Sub disconnectOPCServerAE(server As OPC.AE.OPCServerAE)
		Try
			For Each s In server.Subscriptions
				Try
					s.SetStatus(OPC.Common.ConnectionState.Disconnected)
				Catch ex As Exception
					Me.showOPCError(s.Name, ex)
				End Try
			Next
			server.Disconnect()
			RemoveHandler server.ConnectedChanged, AddressOf Me.mServer_ConnectedChanged
			RemoveHandler server.Error, AddressOf Me.mServer_Error
			RemoveHandler server.ShutdownRequested, AddressOf Me.mServer_ShutdownRequested
		Catch ex As Exception
			Me.showOPCError(server.ServerName, ex)
		End Try
	End Sub

	''' <summary>
	''' Disconnette tutti i Server OPC alla quale il Client è connesso
	''' </summary>
	Public Sub DisconnectOPC()
		' Chiude chiunque sia connesso
		For Each server In Me.mServersDA
			If server.Connected Then
				Me.disconnectOPCServerDA(server)
			End If
		Next
		For Each server In Me.mServersAE
			If server.Connected Then
				Me.disconnectOPCServerAE(server)
			End If
		Next
	End Sub
	''' <summary>
	''' Disconnette tutti i Slave dalla quale il Master è connesso
	''' </summary>
	Public Sub DisconnectModbus()
		For Each m As Modbus.ModbusSlave In Me.mSlaves
			RemoveHandler m.Log, AddressOf Me.mSlave_Log
			m.Disconnect()
		Next
	End Sub

	''' <summary>
	''' Ottiene il nome del server
	''' </summary>
	''' <param name="sender">Sender degli eventi dei server</param>
	Private Function getServerName(ByVal sender As Object) As String
		If TypeOf sender Is [OPC].DA.OPCServerDA Then
			Return DirectCast(sender, [OPC].DA.OPCServerDA).ServerName
		Else
			' Any sender that is not DA is cast to AE. Any other type makes DirectCast throw
			' InvalidCastException.
			Return DirectCast(sender, [OPC].AE.OPCServerAE).ServerName
		End If
	End Function
	''' <summary>
	''' Gestione connessione e riconnessione Server OPC
	''' </summary>
	Private Sub checkTimerOPC()
		' Reconnection runs only while the driver is started. AutoReset False makes the timer
		' one-shot: the first Disconnected or Error event schedules ConnectAll 60000 ms (one
		' minute) later, and further events before then do not push it back.
		If modMain.LandadorApplication.DriverAvviato Then
			' se il driver è avviato, se non è già stato lanciato faccio partire il timer
			If Not mTimerOPC.Enabled Then
				mTimerOPC.AutoReset = False
				mTimerOPC.Start()
			End If
		Else
			' altrimenti lo fermo
			mTimerOPC.Stop()
		End If
	End Sub

	''' <summary>
	''' Scrive un messaggio d'errore corredato dell'errore OPC
	''' </summary>
	Private Sub showOPCError(ByVal msg As String, ByVal ex As Exception)
		With modMain.LandadorApplication.Logger
			' An empty msg gets no ": " prefix.
			If msg <> String.Empty Then msg += ": "
			' The match is on the exact type, so subclasses of OPCException or COMException are
			' logged without the error code.
			If ex.GetType Is GetType(OPC.OPCException) Then
				.WriteError(msg & "(" & OPC.UtilityOPC.IntegerToHex(DirectCast(ex, OPC.OPCException).ErrorCode) & ") - " & ex.Message, True)
			ElseIf ex.GetType Is GetType(Runtime.InteropServices.COMException) Then
				.WriteError(msg & "(" & OPC.UtilityOPC.IntegerToHex(DirectCast(ex, Runtime.InteropServices.COMException).ErrorCode) & ") - " & ex.Message, True)
			Else
				.WriteError(msg & ex.Message, True)
			End If
		End With
	End Sub
#End Region

#Region "Event Handlers"

	''' <summary>
	''' Gestione evento di connessione e disconnessione dai Server OPC
	''' </summary>
	Private Sub mServer_ConnectedChanged(ByVal sender As Object, ByVal e As [OPC].Common.ConnectedChangedEventArgs)
		With modMain.LandadorApplication
			Dim name = Me.getServerName(sender)
			If e.Connected Then
				.Logger.WriteInfo(Risorse.TestiLoc.Connesso.FormatWith(name), True)
			Else
				.Logger.WriteInfo(Risorse.TestiLoc.Disconnesso.FormatWith(name), True)
				Me.checkTimerOPC()
			End If
		End With
	End Sub
	Private Sub mServer_Error(ByVal sender As Object, ByVal e As IO.ErrorEventArgs)
		Dim name = Me.getServerName(sender)
		Me.showOPCError(name, e.GetException)
		Me.checkTimerOPC()
	End Sub
	Private Sub mServer_ShutdownRequested(ByVal sender As Object, ByVal e As [OPC].Common.ShutdownRequestEventArgs)
		If TypeOf sender Is [OPC].DA.OPCServerDA Then
			Dim s As [OPC].DA.OPCServerDA = sender
			modMain.LandadorApplication.Logger.WriteInfo("Shutdown Request: " & s.ServerName & " - " & e.ShutdownReason, True)
			Me.disconnectOPCServerDA(s)
		Else
			Dim s As [OPC].AE.OPCServerAE = sender
			modMain.LandadorApplication.Logger.WriteInfo("Shutdown Request: " & s.ServerName & " - " & e.ShutdownReason, True)
			Me.disconnectOPCServerAE(s)
		End If
	End Sub

	''' <summary>
	''' Gestione log dai Server OPC DA e dai Modbus Slave
	''' </summary>
	Private Sub mServer_Log(ByVal sender As Object, ByVal e As [OPC].Common.LogEventArgs)
		With modMain.LandadorApplication
			' If Logger is Nothing, the message is silently dropped.
			.Logger?.Write(e.Message, e.Type, True)
		End With
	End Sub
	Private Sub mSlave_Log(ByVal sender As Object, ByVal e As Log.LogEventArgs)
		With modMain.LandadorApplication
			.Logger?.Write(e.Message, e.Type, True)
		End With
	End Sub

	''' <summary>
	''' System.Timers.Timer raises Elapsed on a thread-pool thread, so ConnectAll runs off the UI
	''' thread.
	''' </summary>
	Private Sub mTimerOPC_Elapsed(ByVal sender As Object, ByVal e As Timers.ElapsedEventArgs) Handles mTimerOPC.Elapsed
		' This Stop runs before ConnectAll, so a start that checkTimerOPC makes while ConnectAll
		' runs schedules the next one-minute wait.
		Me.mTimerOPC.Stop()
		If modMain.LandadorApplication.DriverAvviato Then
			Me.ConnectAll()
		End If
	End Sub

#End Region
End Class
End Namespace
