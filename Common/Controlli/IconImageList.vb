Imports System.ComponentModel

Namespace Controlli

    ''' <summary>
    ''' Image list of icons under string keys. As an extender it gives the controls of a form its
    ''' ImageList (SetImageList) and the tool strip items their image by key (SetImageKeyTSI).
    ''' Subclasses add their icons in Initialize.
    ''' </summary>
    <ProvideProperty("ImageList", GetType(Object)), ProvideProperty("ImageKeyTSI", GetType(ToolStripItem))>
    Public Class IconImageList
        Inherits Component
        Implements IExtenderProvider

        Private ReadOnly mImageList As New System.Windows.Forms.ImageList With {.ColorDepth = ColorDepth.Depth32Bit, .ImageSize = New Size(16, 16)}
        Private ReadOnly mUsers As New Dictionary(Of Object, Boolean)
        Private ReadOnly mKeys As New Dictionary(Of ToolStripItem, String)

        Public Sub New()
            Initialize()
        End Sub

        Public Sub New(container As IContainer)
            Me.New()
            container?.Add(Me)
        End Sub

        ''' <summary>Fills the list; the base class adds nothing.</summary>
        Protected Overridable Sub Initialize()
        End Sub

        Protected Sub AddIcon(key As String, icon As Icon)
            If icon IsNot Nothing Then mImageList.Images.Add(key, icon)
        End Sub

        Public ReadOnly Property ImageList As System.Windows.Forms.ImageList
            Get
                Return mImageList
            End Get
        End Property

        Public Function CanExtend(extendee As Object) As Boolean Implements IExtenderProvider.CanExtend
            Return TypeOf extendee Is Control OrElse TypeOf extendee Is ToolStripItem
        End Function

        Public Function GetImageList(ctl As Object) As Boolean
            Dim v As Boolean
            Return mUsers.TryGetValue(ctl, v) AndAlso v
        End Function

        ''' <summary>True gives the control (tree, list view, tab control, tool strip, button, label) this image list.</summary>
        Public Sub SetImageList(ctl As Object, value As Boolean)
            mUsers(ctl) = value
            Dim il As System.Windows.Forms.ImageList = If(value, mImageList, Nothing)
            If TypeOf ctl Is TreeView Then
                CType(ctl, TreeView).ImageList = il
            ElseIf TypeOf ctl Is ListView Then
                CType(ctl, ListView).SmallImageList = il
            ElseIf TypeOf ctl Is TabControl Then
                CType(ctl, TabControl).ImageList = il
            ElseIf TypeOf ctl Is ToolStrip Then
                CType(ctl, ToolStrip).ImageList = il
            ElseIf TypeOf ctl Is ButtonBase Then
                CType(ctl, ButtonBase).ImageList = il
            ElseIf TypeOf ctl Is Label Then
                CType(ctl, Label).ImageList = il
            End If
        End Sub

        Public Function GetImageKeyTSI(item As ToolStripItem) As String
            Dim key As String = Nothing
            mKeys.TryGetValue(item, key)
            Return If(key, String.Empty)
        End Function

        ''' <summary>Gives the item the image of that key (none for an empty or unknown key).</summary>
        Public Sub SetImageKeyTSI(item As ToolStripItem, key As String)
            mKeys(item) = key
            item.Image = If(String.IsNullOrEmpty(key) OrElse Not mImageList.Images.ContainsKey(key), Nothing, mImageList.Images(key))
        End Sub

        Protected Overrides Sub Dispose(disposing As Boolean)
            If disposing Then mImageList.Dispose()
            MyBase.Dispose(disposing)
        End Sub

    End Class

End Namespace
