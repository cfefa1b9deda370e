Imports System.IO

Namespace Finestre

    ''' <summary>
    ''' The programs' About box: logo, name, version, company, copyright, web site and e-mail, and the
    ''' licence terms read from FileInfo (RTF or plain text).
    ''' </summary>
    Public Class frmAbout
        Inherits Form

        ''' <summary>
        ''' Zoom fits any logo inside the 128 by 128 box and keeps its proportions, so images of
        ''' other sizes or shapes need no resizing.
        ''' </summary>
        Private ReadOnly picLogo As New PictureBox With {.Location = New Point(12, 12), .Size = New Size(128, 128), .SizeMode = PictureBoxSizeMode.Zoom}
        Private ReadOnly lblApplicationName As New Label With {.Location = New Point(150, 12), .AutoSize = True, .Font = New Font(SystemFonts.DefaultFont.FontFamily, 12, FontStyle.Bold)}
        Private ReadOnly lblVersion As New Label With {.Location = New Point(150, 40), .AutoSize = True}
        Private ReadOnly lblCompany As New Label With {.Location = New Point(150, 60), .AutoSize = True}
        Private ReadOnly lblCopyright As New Label With {.Location = New Point(150, 80), .AutoSize = True}
        Private ReadOnly lnkWeb As New LinkLabel With {.Location = New Point(150, 100), .AutoSize = True}
        Private ReadOnly lnkEmail As New LinkLabel With {.Location = New Point(150, 120), .AutoSize = True}
        ''' <summary>
        ''' Hidden at first; only the ByLandador setter shows it.
        ''' </summary>
        Private ReadOnly lblBy As New Label With {.Location = New Point(150, 140), .AutoSize = True, .Text = "by Landador", .Visible = False}
        Private ReadOnly rtbInfo As New RichTextBox With {.Location = New Point(12, 165), .Size = New Size(456, 170), .ReadOnly = True,
            .Anchor = AnchorStyles.Top Or AnchorStyles.Bottom Or AnchorStyles.Left Or AnchorStyles.Right}
        Private ReadOnly btnOK As New Button With {.Text = "OK", .Location = New Point(393, 345), .DialogResult = DialogResult.OK,
            .Anchor = AnchorStyles.Bottom Or AnchorStyles.Right}
        ''' <summary>
        ''' Never Nothing, because the FileInfo setter turns Nothing into an empty string.
        ''' </summary>
        Private mFileInfo As String = String.Empty

        ''' <summary>
        ''' Builds the whole layout in code. The default constructor leaves every text empty, so
        ''' callers set the properties afterwards or use the full constructor.
        ''' </summary>
        Public Sub New()
            FormBorderStyle = FormBorderStyle.FixedDialog
            MaximizeBox = False
            MinimizeBox = False
            ShowInTaskbar = False
            StartPosition = FormStartPosition.CenterParent
            ClientSize = New Size(480, 380)
            Controls.AddRange(New Control() {picLogo, lblApplicationName, lblVersion, lblCompany, lblCopyright, lnkWeb, lnkEmail, lblBy, rtbInfo, btnOK})
            AcceptButton = btnOK
            ' Both Enter and Esc press the single button, and its DialogResult closes the dialog
            ' with OK either way.
            CancelButton = btnOK
            ' The lambda reads Web when the link is clicked, not when the handler is added, so a
            ' later change of Web is still followed.
            AddHandler lnkWeb.LinkClicked, Sub() openLink(Web)
            ' The mailto: prefix makes the shell open the mail program with the address shown in
            ' the link.
            AddHandler lnkEmail.LinkClicked, Sub() openLink("mailto:" & Email)
        End Sub

        ''' <summary>
        ''' Fills every field in one call, the same way as setting each property on a form made with
        ''' the default constructor.
        ''' </summary>
        Public Sub New(logo As Image, web As String, email As String, company As String, copyright As String,
                       applicationName As String, version As String, byLandador As Boolean, fileInfo As String)
            ' Must run first: the property setters below write into the child controls, which are
            ' created and added there.
            Me.New()
            Me.LogoImage = logo
            Me.Web = web
            Me.Email = email
            Me.Company = company
            Me.Copyright = copyright
            Me.ApplicationName = applicationName
            Me.Version = version
            Me.ByLandador = byLandador
            Me.FileInfo = fileInfo
        End Sub

        Public Property LogoImage As Image
            Get
                Return picLogo.Image
            End Get
            Set(value As Image)
                picLogo.Image = value
            End Set
        End Property

        Public Property Web As String
            Get
                Return lnkWeb.Text
            End Get
            Set(value As String)
                lnkWeb.Text = value
            End Set
        End Property

        Public Property Email As String
            Get
                Return lnkEmail.Text
            End Get
            Set(value As String)
                lnkEmail.Text = value
            End Set
        End Property

        ''' <summary>Shown in bold and, with "About", as the window title.</summary>
        Public Property ApplicationName As String
            Get
                Return lblApplicationName.Text
            End Get
            Set(value As String)
                lblApplicationName.Text = value
                ' The window title follows the application name. For example, "Backup" gives the
                ' title "About Backup".
                Text = "About " & value
            End Set
        End Property

        Public Property Version As String
            Get
                Return lblVersion.Text
            End Get
            Set(value As String)
                lblVersion.Text = value
            End Set
        End Property

        Public Property Company As String
            Get
                Return lblCompany.Text
            End Get
            Set(value As String)
                lblCompany.Text = value
            End Set
        End Property

        Public Property Copyright As String
            Get
                Return lblCopyright.Text
            End Get
            Set(value As String)
                lblCopyright.Text = value
            End Set
        End Property

        ''' <summary>Shows the "by Landador" line.</summary>
        Public Property ByLandador As Boolean
            Get
                Return lblBy.Visible
            End Get
            Set(value As Boolean)
                lblBy.Visible = value
            End Set
        End Property

        ''' <summary>File of the licence terms shown in the box; a missing file leaves the box empty.</summary>
        Public Property FileInfo As String
            Get
                Return mFileInfo
            End Get
            Set(value As String)
                ' Nothing becomes an empty string, so the getter and File.Exists below always get
                ' a string.
                mFileInfo = If(value, String.Empty)
                ' Cleared before the existence check, so a new path that is missing or empty also
                ' removes the terms of an earlier file.
                rtbInfo.Clear()
                If Not File.Exists(mFileInfo) Then Return
                ' The check ignores case, so "Licenza.RTF" loads as rich text. Any other
                ' extension, or none, is shown as plain text.
                If Path.GetExtension(mFileInfo).Equals(".rtf", StringComparison.OrdinalIgnoreCase) Then
                    rtbInfo.LoadFile(mFileInfo, RichTextBoxStreamType.RichText)
                Else
                    ' Plain text replaces the box content as a whole, so no rich text formatting
                    ' is left over from an earlier RTF file.
                    rtbInfo.Text = File.ReadAllText(mFileInfo)
                End If
            End Set
        End Property

        ''' <summary>
        ''' Modal over the owner; it returns only when the OK button, Enter or Esc closes the box.
        ''' </summary>
        Public Sub ShowAbout(owner As IWin32Window)
            ShowDialog(owner)
        End Sub

        ''' <summary>
        ''' Hands the target to the shell, which opens the web address or the mailto: link in its
        ''' associated program.
        ''' </summary>
        Private Shared Sub openLink(target As String)
            Try
                ' Only these two kinds of failure are ignored, so a click never stops the About
                ' box; any other exception still reaches the caller.
                Process.Start(target)
            Catch ex As Exception When TypeOf ex Is ComponentModel.Win32Exception OrElse TypeOf ex Is InvalidOperationException
                ' No program here opens links.
            End Try
        End Sub

    End Class

End Namespace
