Imports System.Xml.Serialization

Namespace Mapping
''' <summary>
''' Joins an OPC side (Map1: OpcDaMap, OpcAeMap or OpcUaMap) to a Modbus variable (Map2:
''' ModbusSlaveMap) both ways. Only the parameters are saved; the project builds the maps again
''' from them after loading (Project.CheckMappings).
''' </summary>
Public Class Mapping
    Implements IDisposable

    Private mMap1 As Map
    Private mMap2 As Map
    Private mParametersMap1 As New List(Of String)
    Private mParametersMap2 As New List(Of String)

    Public Sub New()
    End Sub

    Public Sub New(map1 As Map, map2 As Map)
        Me.Map1 = map1
        Me.Map2 = map2
    End Sub

    ''' <summary>The OPC side. Setting it links it with Map2, if there is one.</summary>
    <XmlIgnore>
    Public Property Map1 As Map
        Get
            Return mMap1
        End Get
        Set(value As Map)
            mMap1 = value
            link()
        End Set
    End Property

    ''' <summary>The Modbus side. Setting it links it with Map1, if there is one.</summary>
    <XmlIgnore>
    Public Property Map2 As Map
        Get
            Return mMap2
        End Get
        Set(value As Map)
            mMap2 = value
            link()
        End Set
    End Property

    ''' <summary>
    ''' The OPC side's parameters (server or session, group or subscription, item or condition,
    ''' property): those of Map1 once it is set, otherwise the ones loaded from the project file.
    ''' </summary>
    Public Property ParametersMap1 As List(Of String)
        Get
            Return If(mMap1 Is Nothing, mParametersMap1, mMap1.Parameters)
        End Get
        Set(value As List(Of String))
            mParametersMap1 = value
        End Set
    End Property

    ''' <summary>The Modbus side's parameters (slave, memory area, variable), as for ParametersMap1.</summary>
    Public Property ParametersMap2 As List(Of String)
        Get
            Return If(mMap2 Is Nothing, mParametersMap2, mMap2.Parameters)
        End Get
        Set(value As List(Of String))
            mParametersMap2 = value
        End Set
    End Property

    Private Sub link()
        If mMap1 Is Nothing OrElse mMap2 Is Nothing Then Return
        mMap1.MappedVar = mMap2
        mMap2.MappedVar = mMap1
    End Sub

    ''' <summary>Unlinks both sides, so that neither passes values on any more.</summary>
    Public Sub Dispose() Implements IDisposable.Dispose
        mMap1?.Dispose()
        mMap2?.Dispose()
    End Sub

End Class
End Namespace
