Namespace Controls

    ''' <summary>A form whose texts come from its resources (Italian neutral, English satellite).</summary>
    Public Class CultureTestForm
        Inherits Form

        ''' <summary>
        ''' Created at its declaration, so it exists before ApplyResources runs in the constructor.
        ''' </summary>
        Friend WithEvents lblSaluto As New Label
        Friend WithEvents CultureManager1 As Landador.Utils.CultureManager

        Public Sub New()
            Dim resources As New ComponentModel.ComponentResourceManager(GetType(CultureTestForm))
            ' ManagedControl ties the manager to this form, so an application culture change
            ' reapplies this form's resources.
            CultureManager1 = New Landador.Utils.CultureManager With {.ManagedControl = Me}
            ' The test checks that this property is left untouched after a culture switch.
            CultureManager1.ExcludeProperties.Add("AccessibleName")
            resources.ApplyResources(lblSaluto, "lblSaluto")
            Controls.Add(lblSaluto)
            ' "$this" is the resource key prefix for the form itself; applied after the label is
            ' added.
            resources.ApplyResources(Me, "$this")
        End Sub

    End Class

End Namespace
