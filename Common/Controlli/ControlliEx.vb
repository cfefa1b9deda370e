Namespace Controlli

    ''' <summary>The suite's button; kept as its own type so the forms share one look.</summary>
    Public Class ButtonEx2
        Inherits Button
    End Class

    Public Class ComboBoxEx2
        Inherits ComboBox
    End Class

    Public Class GroupBoxEx
        Inherits GroupBox
    End Class

    Public Class LabelEx
        Inherits Label
    End Class

    Public Class TreeViewEx
        Inherits TreeView
    End Class

    Public Class NumericUpDownEx
        Inherits NumericUpDown
    End Class

    ''' <summary>
    ''' List view whose forms set OwnerDraw: headers, items and sub-items are drawn the standard way
    ''' unless a handler of the Draw events draws them itself.
    ''' </summary>
    Public Class ListViewEx
        Inherits ListView

        Protected Overrides Sub OnDrawColumnHeader(e As DrawListViewColumnHeaderEventArgs)
            e.DrawDefault = True
            MyBase.OnDrawColumnHeader(e)
        End Sub

        Protected Overrides Sub OnDrawItem(e As DrawListViewItemEventArgs)
            e.DrawDefault = True
            MyBase.OnDrawItem(e)
        End Sub

        Protected Overrides Sub OnDrawSubItem(e As DrawListViewSubItemEventArgs)
            e.DrawDefault = True
            MyBase.OnDrawSubItem(e)
        End Sub
    End Class

End Namespace
