' Carries the DataValue that an item publishes through its Updated event; the value is stored once
' at construction and only read.
Imports Opc.Ua

Namespace OPCUA
Public Class ItemUpdatedEventArgs
    Inherits EventArgs

#Region " PROPERTY "
    Private ReadOnly mValue As DataValue
#End Region

#Region " PROPERTY PUBBLICHE "
    Public ReadOnly Property Value() As DataValue
        Get
            Return mValue
        End Get
    End Property
#End Region

#Region " METODI PUBBLICI "
    Public Sub New(ByVal value As DataValue)
        MyBase.New()

        mValue = value
    End Sub
#End Region


End Class
End Namespace
