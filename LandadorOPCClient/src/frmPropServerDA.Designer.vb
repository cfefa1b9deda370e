<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmPropServerDA
    Inherits System.Windows.Forms.Form

    'Form esegue l'override del metodo Dispose per pulire l'elenco dei componenti.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Richiesto da Progettazione Windows Form
    Private components As System.ComponentModel.IContainer

    Friend WithEvents gbServer As Controlli.GroupBoxEx

    Friend WithEvents gbStato As Controlli.GroupBoxEx
    Friend WithEvents lblProgID As Label
    Friend WithEvents lblDescrizioneLbl As Label
    Friend WithEvents lblDescrizione As Label
    Friend WithEvents lblGUID As Label
    Friend WithEvents lblNode As Label
    Friend WithEvents lblCurrentTime As Label
    Friend WithEvents lblStartTime As Label
    Friend WithEvents lblCurrentTimeLbl As Label
    Friend WithEvents lblStartTimeLbl As Label
    Friend WithEvents lblLastUpdateTime As Label
    Friend WithEvents lblLastUpdateTimeLbl As Label
    Friend WithEvents lblStatoServer As Label
    Friend WithEvents lblStatoServerLbl As Label
    Friend WithEvents txtNode As Landador.Controlli.RegExTextBox2
    Friend WithEvents lblID As Label
    Friend WithEvents lblIDLbl As Label
    Friend WithEvents txtGUID As Landador.Controlli.RegExTextBox2
    Friend WithEvents lblVersione As Label
    Friend WithEvents lblVersioneLbl As Label
    Friend WithEvents lblVendorInfo As Label
    Friend WithEvents lblVendorInfoLbl As Label
    Friend WithEvents txtProgID As Landador.Controlli.RegExTextBox2

    'NOTA: la procedura che segue è richiesta da Progettazione Windows Form
    'Può essere modificata in Progettazione Windows Form.  
    'Non modificarla maniera dell'editor del codice
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmPropServerDA))
        Me.gbServer = New Controlli.GroupBoxEx()
        Me.lblVendorInfo = New System.Windows.Forms.Label()
        Me.lblVendorInfoLbl = New System.Windows.Forms.Label()
        Me.lblVersione = New System.Windows.Forms.Label()
        Me.lblVersioneLbl = New System.Windows.Forms.Label()
        Me.txtGUID = New Landador.Controlli.RegExTextBox2()
        Me.txtProgID = New Landador.Controlli.RegExTextBox2()
        Me.txtNode = New Landador.Controlli.RegExTextBox2()
        Me.lblNode = New System.Windows.Forms.Label()
        Me.lblDescrizione = New System.Windows.Forms.Label()
        Me.lblGUID = New System.Windows.Forms.Label()
        Me.lblDescrizioneLbl = New System.Windows.Forms.Label()
        Me.lblProgID = New System.Windows.Forms.Label()
        Me.gbStato = New Controlli.GroupBoxEx()
        Me.lblStatoServer = New System.Windows.Forms.Label()
        Me.lblStatoServerLbl = New System.Windows.Forms.Label()
        Me.lblLastUpdateTime = New System.Windows.Forms.Label()
        Me.lblLastUpdateTimeLbl = New System.Windows.Forms.Label()
        Me.lblCurrentTime = New System.Windows.Forms.Label()
        Me.lblStartTime = New System.Windows.Forms.Label()
        Me.lblCurrentTimeLbl = New System.Windows.Forms.Label()
        Me.lblStartTimeLbl = New System.Windows.Forms.Label()
        Me.lblID = New System.Windows.Forms.Label()
        Me.lblIDLbl = New System.Windows.Forms.Label()
        Me.NavigationBar = New Controlli.NavigationBar()
        Me.gbServer.SuspendLayout()
        Me.gbStato.SuspendLayout()
        Me.SuspendLayout()
        '
        'gbServer
        '
        Me.gbServer.Controls.Add(Me.lblVendorInfo)
        Me.gbServer.Controls.Add(Me.lblVendorInfoLbl)
        Me.gbServer.Controls.Add(Me.lblVersione)
        Me.gbServer.Controls.Add(Me.lblVersioneLbl)
        Me.gbServer.Controls.Add(Me.txtGUID)
        Me.gbServer.Controls.Add(Me.txtProgID)
        Me.gbServer.Controls.Add(Me.txtNode)
        Me.gbServer.Controls.Add(Me.lblNode)
        Me.gbServer.Controls.Add(Me.lblDescrizione)
        Me.gbServer.Controls.Add(Me.lblGUID)
        Me.gbServer.Controls.Add(Me.lblDescrizioneLbl)
        Me.gbServer.Controls.Add(Me.lblProgID)
        resources.ApplyResources(Me.gbServer, "gbServer")
        Me.gbServer.Name = "gbServer"
        Me.gbServer.TabStop = False
        '
        'lblVendorInfo
        '
        Me.lblVendorInfo.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        resources.ApplyResources(Me.lblVendorInfo, "lblVendorInfo")
        Me.lblVendorInfo.Name = "lblVendorInfo"
        '
        'lblVendorInfoLbl
        '
        resources.ApplyResources(Me.lblVendorInfoLbl, "lblVendorInfoLbl")
        Me.lblVendorInfoLbl.Name = "lblVendorInfoLbl"
        '
        'lblVersione
        '
        Me.lblVersione.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        resources.ApplyResources(Me.lblVersione, "lblVersione")
        Me.lblVersione.Name = "lblVersione"
        '
        'lblVersioneLbl
        '
        resources.ApplyResources(Me.lblVersioneLbl, "lblVersioneLbl")
        Me.lblVersioneLbl.Name = "lblVersioneLbl"
        '
        'txtGUID
        '
        Me.txtGUID.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        resources.ApplyResources(Me.txtGUID, "txtGUID")
        Me.txtGUID.Name = "txtGUID"
        Me.txtGUID.Pattern = "^(\{{0,1}([0-9a-fA-F]){8}-([0-9a-fA-F]){4}-([0-9a-fA-F]){4}-([0-9a-fA-F]){4}-([0-" & _
            "9a-fA-F]){12}\}{0,1})?$"
        '
        'txtProgID
        '
        Me.txtProgID.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        resources.ApplyResources(Me.txtProgID, "txtProgID")
        Me.txtProgID.Name = "txtProgID"
        Me.txtProgID.Pattern = "^(.{1,128})$"
        '
        'txtNode
        '
        Me.txtNode.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        resources.ApplyResources(Me.txtNode, "txtNode")
        Me.txtNode.Name = "txtNode"
        Me.txtNode.Pattern = "^((((25[0-5]|2[0-4][0-9]|1[0-9][0-9]|[1-9][0-9]|[0-9])\.){3}(25[0-5]|2[0-4][0-" & _
            "9]|1[0-9][0-9]|[1-9][0-9]|[0-9]))|(\\\\[a-zA-Z]\w*\\[a-zA-Z]\w*|[a-zA-Z]\w*))?$"
        Me.txtNode.RegExMsgType = Landador.RegularExpressions.RegExp.Patterns.P_MachineName
        Me.txtNode.RegExType = Landador.RegularExpressions.RegExp.Patterns.P_MachineName
        Me.txtNode.ZeroOrOne = True
        '
        'lblNode
        '
        resources.ApplyResources(Me.lblNode, "lblNode")
        Me.lblNode.Name = "lblNode"
        '
        'lblDescrizione
        '
        Me.lblDescrizione.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        resources.ApplyResources(Me.lblDescrizione, "lblDescrizione")
        Me.lblDescrizione.Name = "lblDescrizione"
        '
        'lblGUID
        '
        resources.ApplyResources(Me.lblGUID, "lblGUID")
        Me.lblGUID.Name = "lblGUID"
        '
        'lblDescrizioneLbl
        '
        resources.ApplyResources(Me.lblDescrizioneLbl, "lblDescrizioneLbl")
        Me.lblDescrizioneLbl.Name = "lblDescrizioneLbl"
        '
        'lblProgID
        '
        resources.ApplyResources(Me.lblProgID, "lblProgID")
        Me.lblProgID.Name = "lblProgID"
        '
        'gbStato
        '
        Me.gbStato.Controls.Add(Me.lblStatoServer)
        Me.gbStato.Controls.Add(Me.lblStatoServerLbl)
        Me.gbStato.Controls.Add(Me.lblLastUpdateTime)
        Me.gbStato.Controls.Add(Me.lblLastUpdateTimeLbl)
        Me.gbStato.Controls.Add(Me.lblCurrentTime)
        Me.gbStato.Controls.Add(Me.lblStartTime)
        Me.gbStato.Controls.Add(Me.lblCurrentTimeLbl)
        Me.gbStato.Controls.Add(Me.lblStartTimeLbl)
        resources.ApplyResources(Me.gbStato, "gbStato")
        Me.gbStato.Name = "gbStato"
        Me.gbStato.TabStop = False
        '
        'lblStatoServer
        '
        Me.lblStatoServer.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        resources.ApplyResources(Me.lblStatoServer, "lblStatoServer")
        Me.lblStatoServer.Name = "lblStatoServer"
        '
        'lblStatoServerLbl
        '
        resources.ApplyResources(Me.lblStatoServerLbl, "lblStatoServerLbl")
        Me.lblStatoServerLbl.Name = "lblStatoServerLbl"
        '
        'lblLastUpdateTime
        '
        Me.lblLastUpdateTime.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        resources.ApplyResources(Me.lblLastUpdateTime, "lblLastUpdateTime")
        Me.lblLastUpdateTime.Name = "lblLastUpdateTime"
        '
        'lblLastUpdateTimeLbl
        '
        resources.ApplyResources(Me.lblLastUpdateTimeLbl, "lblLastUpdateTimeLbl")
        Me.lblLastUpdateTimeLbl.Name = "lblLastUpdateTimeLbl"
        '
        'lblCurrentTime
        '
        Me.lblCurrentTime.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        resources.ApplyResources(Me.lblCurrentTime, "lblCurrentTime")
        Me.lblCurrentTime.Name = "lblCurrentTime"
        '
        'lblStartTime
        '
        Me.lblStartTime.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        resources.ApplyResources(Me.lblStartTime, "lblStartTime")
        Me.lblStartTime.Name = "lblStartTime"
        '
        'lblCurrentTimeLbl
        '
        resources.ApplyResources(Me.lblCurrentTimeLbl, "lblCurrentTimeLbl")
        Me.lblCurrentTimeLbl.Name = "lblCurrentTimeLbl"
        '
        'lblStartTimeLbl
        '
        resources.ApplyResources(Me.lblStartTimeLbl, "lblStartTimeLbl")
        Me.lblStartTimeLbl.Name = "lblStartTimeLbl"
        '
        'lblID
        '
        resources.ApplyResources(Me.lblID, "lblID")
        Me.lblID.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.lblID.Name = "lblID"
        '
        'lblIDLbl
        '
        resources.ApplyResources(Me.lblIDLbl, "lblIDLbl")
        Me.lblIDLbl.Name = "lblIDLbl"
        '
        'NavigationBar
        '
        resources.ApplyResources(Me.NavigationBar, "NavigationBar")
        Me.NavigationBar.HelpButtonVisible = False
        Me.NavigationBar.Name = "NavigationBar"
        Me.NavigationBar.NavigationBarVisible = False
        '
        'frmPropServerDA
        '
        resources.ApplyResources(Me, "$this")
        Me.Controls.Add(Me.lblID)
        Me.Controls.Add(Me.lblIDLbl)
        Me.Controls.Add(Me.gbStato)
        Me.Controls.Add(Me.gbServer)
        Me.Controls.Add(Me.NavigationBar)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmPropServerDA"
        Me.ShowInTaskbar = False
        Me.gbServer.ResumeLayout(False)
        Me.gbServer.PerformLayout()
        Me.gbStato.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub

    Friend WithEvents NavigationBar As Controlli.NavigationBar
End Class
