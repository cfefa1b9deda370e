Namespace OPC.Controlli
    Partial Class OPCBrowseAE
        ''' <summary> 
        ''' Required designer variable.
        ''' </summary>
        Private components As System.ComponentModel.IContainer

        Public Sub New()
            InitializeComponent()
        End Sub

        ''' <summary> 
        ''' Clean up any resources being used.
        ''' </summary>
        Protected Overrides Sub Dispose(disposing As Boolean)
            If disposing Then
                If components IsNot Nothing Then
                    components.Dispose()
                End If
            End If
            MyBase.Dispose(disposing)
        End Sub

#Region " Component Designer generated code "

        <System.Diagnostics.DebuggerStepThrough()> _
        Private Sub InitializeComponent()
            Me.components = New System.ComponentModel.Container()
            Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(OPCBrowseAE))
            Me.tv = New System.Windows.Forms.TreeView()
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
            'OPCBrowseAE
            '
            Me.Controls.Add(Me.tv)
            Me.Name = "OPCBrowse"
            resources.ApplyResources(Me, "$this")
            Me.ResumeLayout(False)

        End Sub

#End Region
        Friend WithEvents tv As System.Windows.Forms.TreeView
        Friend WithEvents mIcone As System.Windows.Forms.ImageList

    End Class
End Namespace
