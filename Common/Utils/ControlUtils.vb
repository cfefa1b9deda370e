Namespace Utils

    Public NotInheritable Class ControlUtils

        Private Sub New()
        End Sub

        ''' <summary>
        ''' Shows the items of a list in a combo box (bound as its data source).
        ''' </summary>
        Public Shared Sub SetDataSourceCombo(combo As ComboBox, list As IList)
            combo.DataSource = Nothing
            combo.DataSource = list
        End Sub

        ''' <summary>
        ''' Fills a combo box with the given texts, in order.
        ''' </summary>
        Public Shared Sub LoadComboBox(combo As ComboBox, items As String())
            combo.Items.Clear()
            combo.Items.AddRange(items)
        End Sub

    End Class

End Namespace
