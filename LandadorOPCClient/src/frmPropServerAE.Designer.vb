<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmPropServerAE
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
    Friend WithEvents lblProgID As System.Windows.Forms.Label
    Friend WithEvents lblDescrizioneLbl As System.Windows.Forms.Label
    Friend WithEvents lblDescrizione As System.Windows.Forms.Label
    Friend WithEvents lblGUID As System.Windows.Forms.Label
    Friend WithEvents lblNode As System.Windows.Forms.Label
    Friend WithEvents lblCurrentTime As System.Windows.Forms.Label
    Friend WithEvents lblStartTime As System.Windows.Forms.Label
    Friend WithEvents Label7 As System.Windows.Forms.Label
    Friend WithEvents Label8 As System.Windows.Forms.Label
    Friend WithEvents lblLastUpdateTime As System.Windows.Forms.Label
    Friend WithEvents Label5 As System.Windows.Forms.Label
    Friend WithEvents lblStatoServer As System.Windows.Forms.Label
    Friend WithEvents lblStatoServerLbl As System.Windows.Forms.Label
    Friend WithEvents txtNode As Controlli.RegExTextBox2
    Friend WithEvents lblID As System.Windows.Forms.Label
    Friend WithEvents Label9 As System.Windows.Forms.Label
    Friend WithEvents txtGUID As Controlli.RegExTextBox2
    Friend WithEvents lblVersione As System.Windows.Forms.Label
    Friend WithEvents lblVersioneLbl As System.Windows.Forms.Label
    Friend WithEvents lblVendorInfo As System.Windows.Forms.Label
    Friend WithEvents lblVendorInfoLbl As System.Windows.Forms.Label
    Friend WithEvents gbFiltri As Controlli.GroupBoxEx
    Friend WithEvents ctlFiltri As OPC.Controlli.ctlBitMask
    Friend WithEvents txtProgID As Controlli.RegExTextBox2

    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmPropServerAE))
        Me.gbServer = New Controlli.GroupBoxEx()
        Me.lblVendorInfo = New System.Windows.Forms.Label()
        Me.lblVendorInfoLbl = New System.Windows.Forms.Label()
        Me.lblVersione = New System.Windows.Forms.Label()
        Me.lblVersioneLbl = New System.Windows.Forms.Label()
        Me.txtGUID = New Controlli.RegExTextBox2()
        Me.txtProgID = New Controlli.RegExTextBox2()
        Me.txtNode = New Controlli.RegExTextBox2()
        Me.lblNode = New System.Windows.Forms.Label()
        Me.lblDescrizione = New System.Windows.Forms.Label()
        Me.lblGUID = New System.Windows.Forms.Label()
        Me.lblDescrizioneLbl = New System.Windows.Forms.Label()
        Me.lblProgID = New System.Windows.Forms.Label()
        Me.gbStato = New Controlli.GroupBoxEx()
        Me.lblStatoServer = New System.Windows.Forms.Label()
        Me.lblStatoServerLbl = New System.Windows.Forms.Label()
        Me.lblLastUpdateTime = New System.Windows.Forms.Label()
        Me.Label5 = New System.Windows.Forms.Label()
        Me.lblCurrentTime = New System.Windows.Forms.Label()
        Me.lblStartTime = New System.Windows.Forms.Label()
        Me.Label7 = New System.Windows.Forms.Label()
        Me.Label8 = New System.Windows.Forms.Label()
        Me.lblID = New System.Windows.Forms.Label()
        Me.Label9 = New System.Windows.Forms.Label()
        Me.gbFiltri = New Controlli.GroupBoxEx()
        Me.ctlFiltri = New OPC.Controlli.ctlBitMask()
        Me.NavigationBar = New Controlli.NavigationBar()
        Me.gbServer.SuspendLayout()
        Me.gbStato.SuspendLayout()
        Me.gbFiltri.SuspendLayout()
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
        Me.txtGUID.Pattern = "^(\{{0,1}([0-9a-fA-F]){8}-([0-9a-fA-F]){4}-([0-9a-fA-F]){4}-([0-9a-fA-F]){4}-([0-9a-fA-F]){12}\}{0,1})?$"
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
        Me.txtNode.Pattern = "^((((25[0-5]|2[0-4][0-9]|1[0-9][0-9]|[1-9][0-9]|[0-9])\.){3}(25[0-5]|2[0-4][0-9]|1[0-9][0-9]|[1-9][0-9]|[0-9]))|(\\\\[a-zA-Z]\w*\\[a-zA-Z]\w*|[a-zA-Z]\w*))?$"
        Me.txtNode.RegExMsgType = Landador.RegularExpressions.RegExp.Patterns.Node
        Me.txtNode.RegExType = Landador.RegularExpressions.RegExp.Patterns.Node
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
        Me.gbStato.Controls.Add(Me.Label5)
        Me.gbStato.Controls.Add(Me.lblCurrentTime)
        Me.gbStato.Controls.Add(Me.lblStartTime)
        Me.gbStato.Controls.Add(Me.Label7)
        Me.gbStato.Controls.Add(Me.Label8)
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
        'Label5
        '
        resources.ApplyResources(Me.Label5, "Label5")
        Me.Label5.Name = "Label5"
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
        'Label7
        '
        resources.ApplyResources(Me.Label7, "Label7")
        Me.Label7.Name = "Label7"
        '
        'Label8
        '
        resources.ApplyResources(Me.Label8, "Label8")
        Me.Label8.Name = "Label8"
        '
        'lblID
        '
        resources.ApplyResources(Me.lblID, "lblID")
        Me.lblID.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.lblID.Name = "lblID"
        '
        'Label9
        '
        resources.ApplyResources(Me.Label9, "Label9")
        Me.Label9.Name = "Label9"
        '
        'gbFiltri
        '
        Me.gbFiltri.Controls.Add(Me.ctlFiltri)
        resources.ApplyResources(Me.gbFiltri, "gbFiltri")
        Me.gbFiltri.Name = "gbFiltri"
        Me.gbFiltri.TabStop = False
        '
        'ctlFiltri
        '
        resources.ApplyResources(Me.ctlFiltri, "ctlFiltri")
        Me.ctlFiltri.Name = "ctlFiltri"
        Me.ctlFiltri.ReadOnly = False
        Me.ctlFiltri.Type = Nothing
        Me.ctlFiltri.Value = 0
        '
        'NavigationBar
        '
        resources.ApplyResources(Me.NavigationBar, "NavigationBar")
        Me.NavigationBar.HelpButtonVisible = False
        Me.NavigationBar.Name = "NavigationBar"
        Me.NavigationBar.NavigationBarVisible = False
        '
        'frmPropServerAE
        '
        resources.ApplyResources(Me, "$this")
        Me.Controls.Add(Me.gbFiltri)
        Me.Controls.Add(Me.lblID)
        Me.Controls.Add(Me.Label9)
        Me.Controls.Add(Me.gbStato)
        Me.Controls.Add(Me.gbServer)
        Me.Controls.Add(Me.NavigationBar)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmPropServerAE"
        Me.ShowInTaskbar = False
        Me.gbServer.ResumeLayout(False)
        Me.gbServer.PerformLayout()
        Me.gbStato.ResumeLayout(False)
        Me.gbFiltri.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents NavigationBar As Controlli.NavigationBar
End Class
