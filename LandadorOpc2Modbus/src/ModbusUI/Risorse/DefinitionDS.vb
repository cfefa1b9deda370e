Namespace ModbusUI.Risorse
''' <summary>
''' Definitions of the Modbus slave, read from Definition.xml (embedded as
''' "Landador.Modbus.Definition.xml"): the area kinds (ElencoArea), the data types (ElencoTipoDati)
''' and the data types each area takes with their address range (TipoDati).
''' </summary>
Public Class DefinitionDS

    Public ReadOnly Property ElencoArea As New ElencoAreaDataTable
    Public ReadOnly Property ElencoTipoDati As New ElencoTipoDatiDataTable
    Public ReadOnly Property TipoDati As New TipoDatiDataTable

    Friend Shared Function Load() As DefinitionDS
        Dim ds As New DefinitionDS
        Dim x As XElement
        Using s = GetType(DefinitionDS).Assembly.GetManifestResourceStream("Landador.Modbus.Definition.xml")
            x = XElement.Load(s)
        End Using
        For Each e In x.<ElencoArea>
            ds.ElencoArea.Add(New ElencoAreaRow With {.ID = CInt(e.<ID>.Value), .Nome = e.<Nome>.Value})
        Next
        For Each e In x.<ElencoTipoDati>
            ds.ElencoTipoDati.Add(New ElencoTipoDatiRow With {.ID = CInt(e.<ID>.Value), .Nome = e.<Nome>.Value, .NumElem = CInt(e.<NumElem>.Value)})
        Next
        For Each e In x.<TipoDati>
            ds.TipoDati.Add(New TipoDatiRow(ds) With {
                .IDTipoDati = CInt(e.<IDTipoDati>.Value), .IDArea = CInt(e.<IDArea>.Value), .IDTipoPLC = CInt(e.<IDTipoPLC>.Value),
                .MinAddress = CInt(e.<MinAddress>.Value), .MaxAddress = CInt(e.<MaxAddress>.Value), .Bit = CBool(e.<Bit>.Value)})
        Next
        Return ds
    End Function

    ''' <summary>Area kind; ID is the Modbus.DataModel value.</summary>
    Public Class ElencoAreaRow
        Public Property ID As Integer
        Public Property Nome As String
    End Class

    Public Class ElencoAreaDataTable
        Inherits List(Of ElencoAreaRow)

        Public Function FindByID(id As Integer) As ElencoAreaRow
            Return Find(Function(r) r.ID = id)
        End Function
    End Class

    ''' <summary>Data type; ID is the Modbus.ModbusSlaveDataType value, NumElem its registers per element.</summary>
    Public Class ElencoTipoDatiRow
        Public Property ID As Integer
        Public Property Nome As String
        Public Property NumElem As Integer
    End Class

    Public Class ElencoTipoDatiDataTable
        Inherits List(Of ElencoTipoDatiRow)

        Public Function FindByID(id As Integer) As ElencoTipoDatiRow
            Return Find(Function(r) r.ID = id)
        End Function
    End Class

    ''' <summary>
    ''' A data type an area takes, with its 1-based address range; Bit: the type may sit on a bit of
    ''' a register.
    ''' </summary>
    Public Class TipoDatiRow
        Private ReadOnly mDS As DefinitionDS

        Friend Sub New(ds As DefinitionDS)
            mDS = ds
        End Sub

        Public Property IDTipoDati As Integer
        Public Property IDArea As Integer
        Public Property IDTipoPLC As Integer
        Public Property MinAddress As Integer
        Public Property MaxAddress As Integer
        Public Property Bit As Boolean

        Public ReadOnly Property ElencoAreaRow As ElencoAreaRow
            Get
                Return mDS.ElencoArea.FindByID(IDArea)
            End Get
        End Property

        Public ReadOnly Property ElencoTipoDatiRow As ElencoTipoDatiRow
            Get
                Return mDS.ElencoTipoDati.FindByID(IDTipoDati)
            End Get
        End Property
    End Class

    Public Class TipoDatiDataTable
        Inherits List(Of TipoDatiRow)

        Public Function FindByIDTipoDatiIDAreaIDTipoPLC(idTipoDati As Integer, idArea As Integer, idTipoPLC As Integer) As TipoDatiRow
            Return Find(Function(r) r.IDTipoDati = idTipoDati AndAlso r.IDArea = idArea AndAlso r.IDTipoPLC = idTipoPLC)
        End Function
    End Class

End Class
End Namespace
