Namespace Controlli.Renderer

    ''' <summary>Colours of the tool strip background (top and bottom of the gradient).</summary>
    Public Class ToolstripColors
        ''' <summary>
        ''' The top colour fills the flat parts and starts every gradient; the bottom colour only
        ''' ends the tool strip, status strip and pressed-menu gradients.
        ''' </summary>
        Public Property BackgroundTop As Color
        Public Property BackgroundBottom As Color
        Public Property Border As Color
    End Class

    ''' <summary>Tool strip renderer in the blue Office 2007 colours.</summary>
    Public Class Office2007Renderer
        Inherits ToolStripProfessionalRenderer

        ''' <summary>
        ''' The colour table keeps this same instance and reads it on every get, so later changes to
        ''' its properties show in later reads.
        ''' </summary>
        Private ReadOnly mToolstrip As ToolstripColors

        ''' <summary>
        ''' Default light-blue palette; SetManagerRenderer passes a deeper blue for Office2007_Blue.
        ''' </summary>
        Public Sub New()
            Me.New(New ToolstripColors With {.BackgroundTop = Color.FromArgb(227, 239, 255), .BackgroundBottom = Color.FromArgb(175, 210, 255), .Border = Color.FromArgb(111, 157, 217)})
        End Sub

        Public Sub New(colors As ToolstripColors)
            ' The colour table is built from the same colours and handed to the base renderer,
            ' which takes all its colours from it.
            MyBase.New(New Office2007ColorTable(colors))
            mToolstrip = colors
            ' Rounds the corners of the tool strips this renderer draws.
            RoundedEdges = True
        End Sub

        Public ReadOnly Property Toolstrip As ToolstripColors
            Get
                Return mToolstrip
            End Get
        End Property

        ''' <summary>
        ''' Maps the three strip colours and a fixed orange selection palette onto the professional
        ''' colour table.
        ''' </summary>
        Private Class Office2007ColorTable
            Inherits ProfessionalColorTable

            Private ReadOnly c As ToolstripColors
            ''' <summary>
            ''' Hover and pressed colours, shared by menu items and buttons; they do not depend on
            ''' the strip colours.
            ''' </summary>
            Private ReadOnly mSelTop As Color = Color.FromArgb(255, 244, 204)
            Private ReadOnly mSelBottom As Color = Color.FromArgb(255, 208, 145)

            Public Sub New(colors As ToolstripColors)
                c = colors
                ' The colours this table does not override then come from the professional palette
                ' instead of the system colours.
                UseSystemColors = False
            End Sub

            Public Overrides ReadOnly Property ToolStripGradientBegin As Color
                Get
                    Return c.BackgroundTop
                End Get
            End Property
            ''' <summary>
            ''' Begin and Middle share the top colour, so the tool strip blends to the bottom colour
            ''' only between middle and end.
            ''' </summary>
            Public Overrides ReadOnly Property ToolStripGradientMiddle As Color
                Get
                    Return c.BackgroundTop
                End Get
            End Property
            Public Overrides ReadOnly Property ToolStripGradientEnd As Color
                Get
                    Return c.BackgroundBottom
                End Get
            End Property
            Public Overrides ReadOnly Property ToolStripBorder As Color
                Get
                    Return c.Border
                End Get
            End Property
            Public Overrides ReadOnly Property MenuStripGradientBegin As Color
                Get
                    Return c.BackgroundTop
                End Get
            End Property
            Public Overrides ReadOnly Property MenuStripGradientEnd As Color
                Get
                    ' Begin and End are both the top colour, so the menu strip is flat.
                    Return c.BackgroundTop
                End Get
            End Property
            Public Overrides ReadOnly Property StatusStripGradientBegin As Color
                Get
                    Return c.BackgroundTop
                End Get
            End Property
            Public Overrides ReadOnly Property StatusStripGradientEnd As Color
                Get
                    ' Unlike the menu strip, the status strip blends from top to bottom.
                    Return c.BackgroundBottom
                End Get
            End Property
            Public Overrides ReadOnly Property ToolStripDropDownBackground As Color
                Get
                    ' Drop-downs are near white whatever strip colours are given.
                    Return Color.FromArgb(250, 250, 250)
                End Get
            End Property
            Public Overrides ReadOnly Property ImageMarginGradientBegin As Color
                Get
                    Return c.BackgroundTop
                End Get
            End Property
            Public Overrides ReadOnly Property ImageMarginGradientMiddle As Color
                Get
                    Return c.BackgroundTop
                End Get
            End Property
            Public Overrides ReadOnly Property ImageMarginGradientEnd As Color
                Get
                    ' All three stops share the top colour, so the image margin of drop-downs is
                    ' flat.
                    Return c.BackgroundTop
                End Get
            End Property
            Public Overrides ReadOnly Property MenuBorder As Color
                Get
                    Return c.Border
                End Get
            End Property
            Public Overrides ReadOnly Property MenuItemBorder As Color
                Get
                    ' Same fixed orange as ButtonSelectedBorder, so hovered menu items and buttons
                    ' get the same frame.
                    Return Color.FromArgb(255, 189, 105)
                End Get
            End Property
            Public Overrides ReadOnly Property MenuItemSelected As Color
                Get
                    Return mSelTop
                End Get
            End Property
            Public Overrides ReadOnly Property MenuItemSelectedGradientBegin As Color
                Get
                    Return mSelTop
                End Get
            End Property
            Public Overrides ReadOnly Property MenuItemSelectedGradientEnd As Color
                Get
                    Return mSelBottom
                End Get
            End Property
            Public Overrides ReadOnly Property MenuItemPressedGradientBegin As Color
                Get
                    ' An open top-level menu item takes the strip's own gradient, not the orange
                    ' one.
                    Return c.BackgroundTop
                End Get
            End Property
            Public Overrides ReadOnly Property MenuItemPressedGradientEnd As Color
                Get
                    Return c.BackgroundBottom
                End Get
            End Property
            Public Overrides ReadOnly Property ButtonSelectedGradientBegin As Color
                Get
                    Return mSelTop
                End Get
            End Property
            Public Overrides ReadOnly Property ButtonSelectedGradientEnd As Color
                Get
                    Return mSelBottom
                End Get
            End Property
            Public Overrides ReadOnly Property ButtonSelectedBorder As Color
                Get
                    Return Color.FromArgb(255, 189, 105)
                End Get
            End Property
            Public Overrides ReadOnly Property ButtonPressedGradientBegin As Color
                Get
                    ' The pressed gradient runs from bottom to top, the reverse of the selected
                    ' one, so a pressed button looks pushed in.
                    Return mSelBottom
                End Get
            End Property
            Public Overrides ReadOnly Property ButtonPressedGradientEnd As Color
                Get
                    Return mSelTop
                End Get
            End Property
        End Class

    End Class

    ''' <summary>Sets the renderer that every tool strip of the program uses.</summary>
    Public NotInheritable Class Utils

        Public Enum RendererType
            Office2007
            Office2007_Blue
            ''' <summary>
            ''' An alias with the same value as Office2007, so both take the default branch.
            ''' </summary>
            Office_2007 = Office2007
        End Enum

        Private Sub New()
        End Sub

        ''' <summary>Office2007 (alias Office_2007) is the light blue of Office 2007, Office2007_Blue a deeper blue.</summary>
        Public Shared Sub SetManagerRenderer(type As RendererType)
            ' Only Office2007_Blue gets the deeper colours; every other value, an undefined one
            ' included, gives the default palette.
            If type = RendererType.Office2007_Blue Then
                ' Sets the shared renderer, which tool strips in ManagerRenderMode draw with.
                ToolStripManager.Renderer = New Office2007Renderer(New ToolstripColors With {.BackgroundTop = Color.FromArgb(191, 219, 255), .BackgroundBottom = Color.FromArgb(152, 186, 230), .Border = Color.FromArgb(101, 147, 207)})
            Else
                ToolStripManager.Renderer = New Office2007Renderer()
            End If
        End Sub

    End Class

End Namespace

Namespace Utils

    ''' <summary>The renderer switch also reached as Landador.Utils (LandadorOPCClient writes Utils.SetManagerRenderer).</summary>
    Public Module RendererManager

        Public Enum RendererType
            ''' <summary>
            ''' The values copy those of Controlli.Renderer.Utils.RendererType, so the cast in
            ''' SetManagerRenderer keeps each meaning.
            ''' </summary>
            Office2007 = Controlli.Renderer.Utils.RendererType.Office2007
            Office2007_Blue = Controlli.Renderer.Utils.RendererType.Office2007_Blue
            Office_2007 = Controlli.Renderer.Utils.RendererType.Office_2007
        End Enum

        Public Sub SetManagerRenderer(type As RendererType)
            ' Casts by numeric value and hands over to the class version.
            Controlli.Renderer.Utils.SetManagerRenderer(CType(type, Controlli.Renderer.Utils.RendererType))
        End Sub

    End Module

End Namespace
