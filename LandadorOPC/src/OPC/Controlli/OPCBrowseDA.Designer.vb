Namespace OPC.Controlli
Partial Public Class OPCBrowseDA
    Inherits System.Windows.Forms.UserControl

    Public Sub New()
        InitializeComponent()
    End Sub

    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not components Is Nothing Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub

    Friend WithEvents tv As System.Windows.Forms.TreeView
    Friend WithEvents mIcone As System.Windows.Forms.ImageList
    Private components As System.ComponentModel.IContainer

    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(OPCBrowseDA))
        Me.tv = New System.Windows.Forms.TreeView
        Me.mIcone = New System.Windows.Forms.ImageList(Me.components)
        Me.SuspendLayout()
        '
        'tv
        '
        resources.ApplyResources(Me.tv, "tv")
        Me.tv.ImageList = Me.mIcone
        Me.tv.ItemHeight = 16
        Me.tv.Name = "tv"
        '
        'mIcone
        '
        Me.mIcone.ImageStream = CType(resources.GetObject("mIcone.ImageStream"), System.Windows.Forms.ImageListStreamer)
        Me.mIcone.TransparentColor = System.Drawing.Color.Transparent
        Me.mIcone.Images.SetKeyName(0, "")
        Me.mIcone.Images.SetKeyName(1, "")
        Me.mIcone.Images.SetKeyName(2, "")
        Me.mIcone.Images.SetKeyName(3, "Quadrato Blu2.ico")
        Me.mIcone.Images.SetKeyName(4, "Closed 01.ico")
        Me.mIcone.Images.SetKeyName(5, "Quadrato Blu.ico")
        '
        'OPCBrowse
        '
        Me.Controls.Add(Me.tv)
        Me.Name = "OPCBrowse"
        resources.ApplyResources(Me, "$this")
        Me.ResumeLayout(False)

    End Sub

End Class
End Namespace
