Namespace OPC.Controlli

    ''' <summary>
    ''' Shows an integer bit mask as one check box per single-bit member of a Flags enum (Type).
    ''' Checking a box sets its bit in Value; ReadOnly keeps the boxes as they are.
    ''' </summary>
    Public Class ctlBitMask
        Inherits UserControl

        Private WithEvents lst As New CheckedListBox With {.Dock = DockStyle.Fill, .CheckOnClick = True, .IntegralHeight = False}
        Private mType As System.Type
        Private mValue As Integer
        Private mReadOnly As Boolean
        Private mFilling As Boolean

        Public Sub New()
            Controls.Add(lst)
        End Sub

        Public Property [ReadOnly] As Boolean
            Get
                Return mReadOnly
            End Get
            Set(value As Boolean)
                mReadOnly = value
            End Set
        End Property

        ''' <summary>
        ''' The enum whose members name the bits; Nothing leaves the list empty.
        ''' </summary>
        Public Property Type As System.Type
            Get
                Return mType
            End Get
            Set(value As System.Type)
                mType = value
                fill()
            End Set
        End Property

        Public Property Value As Integer
            Get
                Return mValue
            End Get
            Set(value As Integer)
                mValue = value
                fill()
            End Set
        End Property

        Private Sub fill()
            mFilling = True
            lst.Items.Clear()
            If mType IsNot Nothing Then
                For Each name As String In [Enum].GetNames(mType)
                    Dim bit As Integer = Convert.ToInt32([Enum].Parse(mType, name))
                    ' Only single bits get a box: 0 and unions such as All are left out.
                    If bit <> 0 AndAlso (bit And (bit - 1)) = 0 Then
                        lst.Items.Add(name, (mValue And bit) = bit)
                    End If
                Next
            End If
            mFilling = False
        End Sub

        Private Sub lst_ItemCheck(sender As Object, e As ItemCheckEventArgs) Handles lst.ItemCheck
            If mFilling Then Exit Sub
            If mReadOnly Then
                e.NewValue = e.CurrentValue
                Exit Sub
            End If
            Dim bit As Integer = Convert.ToInt32([Enum].Parse(mType, lst.Items(e.Index).ToString))
            If e.NewValue = CheckState.Checked Then mValue = mValue Or bit Else mValue = mValue And Not bit
        End Sub

    End Class

End Namespace
