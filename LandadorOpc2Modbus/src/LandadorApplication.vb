Imports Landador.Extensions

''' <summary>
'''  Class that defines the main methods of the application and its environment.
''' </summary>
Friend Class LandadorApplication
    Inherits LandadorAppBase

    ''' <summary>
    ''' WithEvents lets the FormClosing handler follow whichever client instance is assigned.
    ''' </summary>
    Private WithEvents mClientInstance As Landador.OPCUA.ClientInstance

    ''' <summary>
    ''' Current effective number of points of the application
    ''' </summary>
    ''' <returns>Point numbers of the application.</returns>
    Public Overrides Function PuntiApp() As Integer
        ' Totals the variables in every memory area of every slave. For example, areas of 10 and 5
        ' plus another slave's 3 give 18.
        PuntiApp = 0
        For Each slave In Progetto.Slaves
            For Each memoryArea In slave.MemoryAreas
                PuntiApp += memoryArea.Variables.Count
            Next
        Next
    End Function

    ''' <summary>
    ''' File of log
    ''' </summary>
    Public ReadOnly Property FileLogClientOPC As String
        Get
            ' No separator is added, so CartellaImpostazioni must end with one for the file to
            ' land inside that folder.
            Return Landador.Configurazione.App.CartellaImpostazioni & Configurazione.App.Assembly & ".ClientOPC" & ".log"
        End Get
    End Property
    ''' <summary>
    '''File of log of OPC UA Client.
    ''' </summary>
    Public ReadOnly Property FileLogClientUA As String
        Get
            Return Landador.Configurazione.App.CartellaImpostazioni & Configurazione.App.Assembly & ".ClientUA" & ".log"
        End Get
    End Property

    ''' <summary>
    ''' Gets the file settings of OPC UA Client.
    ''' </summary>
    ''' <value>The file settings of OPC UA Client.</value>
    Public ReadOnly Property FileSettingClientUA As String
        Get
            Return Landador.Configurazione.App.CartellaImpostazioni & Configurazione.App.Assembly & ".ClientUA" & ".ini"
        End Get
    End Property

    ''' <summary>
    ''' Gets the OPC UA Client.
    ''' </summary>
    ''' <value>The OPC UA Client.</value>
    Public ReadOnly Property ClientInstance As OPCUA.ClientInstance
        Get
            Return mClientInstance
        End Get
    End Property

    ''' <summary>
    ''' Creates the OPC UA Client.
    ''' </summary>
    Public Sub createClientInstance()
        'visualizzatore log e configurazione client
        mClientInstance = New Landador.OPCUA.ClientInstance(FileLogClientUA, FileSettingClientUA, True) With {
            .SynchronizingObject = FormMain,
            .Project = Progetto.ProjectUA,
            .NoChanges = False
        }

    End Sub

    ''' <summary>
    ''' Handles the form closing event of the OPC UA Client to update the change of the project and disconnection of the OPC UA Client.
    ''' </summary>
    ''' <param name="sender">Object that sends the event.</param>
    ''' <param name="e">Form closing event.</param>
    Private Sub mClientInstance_FormClosing(sender As Object, e As System.Windows.Forms.FormClosingEventArgs) Handles mClientInstance.FormClosing
        ' Log and window settings are copied into the UA project on every close, so they persist
        ' with the project.
        With mClientInstance.Setting
            Progetto.ProjectUA.SettingsLog = .SettingsLog
            Progetto.ProjectUA.SettingsFinestra = .SettingsFinestra
        End With

        ' Only while the driver is stopped is the UA project disconnected and, after client
        ' changes, the mappings rechecked and grids refreshed.
        If Not DriverAvviato Then
            Progetto.ProjectUA.Disconnect()
            If mClientInstance.Modificato Then
                mProgetto.CheckMappings()
                FormMain.AggiornaGrids(True)
            End If
        End If

        ' The project is marked modified whether or not the driver is running.
        If mClientInstance.Modificato Then Modificato = True
    End Sub

    ''' <summary>
    ''' Initializes the clients OPC and UA.
    ''' </summary>
    ''' <param name="isSoftwareLicense">if set to <c>true</c> [is software license].</param>
    ''' <param name="isHardwareLicense">if set to <c>true</c> [is hardware license].</param>
    Friend Overrides Sub Init(ByVal isSoftwareLicense As Boolean, ByVal isHardwareLicense As Boolean)
        MyBase.Init(isSoftwareLicense, isHardwareLicense)
        ' This client is built with FormMain as its synchronizing object and Progetto.ProjectUA as
        ' its project.
        createClientInstance()
    End Sub

    ''' <summary>
    ''' Creates an instance of the Client OPC UA for the service .
    ''' </summary>
    Private Sub createClientInstanceService()
        ServiceLogger.WriteInfo("Start createClientInstanceService", True)

        ' An existing client is reused. Only its Project is reassigned, so each start points it at
        ' the current ProjectUA.
        If mClientInstance Is Nothing Then
            'visualizzatore log e configurazione client
            mClientInstance = New OPCUA.ClientInstance(Logger)
        End If
        mClientInstance.Project = Progetto.ProjectUA

        ServiceLogger.WriteInfo("End createClientInstanceService", True)
    End Sub

    ''' <summary>
    ''' Starts the application.
    ''' </summary>
    Protected Overrides Sub startApplication()
        ' Order: read the configuration, attach the UA client to the project, then run the base
        ' start.
        LeggiFileConfigurazione()
        createClientInstanceService()
        MyBase.startApplication()
    End Sub

End Class
