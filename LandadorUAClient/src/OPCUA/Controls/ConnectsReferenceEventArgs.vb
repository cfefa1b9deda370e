' Event data holding a list of OPC UA reference descriptions and a list of strings, set once by
' the constructor and exposed read-only.
Imports Opc.Ua

Namespace OPCUA.Controls

    Public Class ConnectsReferenceEventArgs : Inherits System.EventArgs

        Private mReferences As List(Of ReferenceDescription)
        Private mSelezioni As List(Of String)

        Public ReadOnly Property References() As List(Of ReferenceDescription)
            Get
                Return mReferences
            End Get
        End Property

        Public ReadOnly Property Selezioni() As List(Of String)
            Get
                Return mSelezioni
            End Get
        End Property

        ''' <summary>
        ''' Both lists are kept by reference with no null check, so Nothing is accepted and later
        ''' caller changes show through the properties.
        ''' </summary>
        Public Sub New(references As List(Of ReferenceDescription), selezioni As List(Of String))
            mReferences = references
            mSelezioni = selezioni
        End Sub

    End Class

End Namespace
