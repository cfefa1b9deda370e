Imports Landador.Extensions
Imports Landador.Risorse
Imports Landador.Utils

Namespace Mapping
''' <summary>
''' Class to manage mapping between a variables and an OPC item.
''' </summary>
Public Class OpcUaMap
    Inherits Map

    ''' <summary>
    ''' WithEvents means assigning a new item through the Item setter moves the Updated and
    ''' StatusChanged handlers to that item.
    ''' </summary>
    Private WithEvents mItem As Landador.OPCUA.ItemUA

    Private mConnectedProperty As ConnectedProperties
    ''' <summary>
    ''' Set by Write so that the next Updated event is not copied back into the mapped variable. It
    ''' is cleared after one Updated event.
    ''' </summary>
    Private mNoUpdate As Boolean

    ''' <summary>
    ''' Initializes a new instance of the <see cref="OpcUaMap"/> class.
    ''' </summary>
    ''' <param name="item">OPC Item</param>
    ''' <param name="prop">Connected property.</param>
    Public Sub New(item As Landador.OPCUA.ItemUA, prop As ConnectedProperties)
        mItem = item
        mConnectedProperty = prop
    End Sub

    ''' <summary>
    ''' Gets the list of parameters to manage the mapping with the OPC Item.
    ''' </summary>
    ''' <value>
    ''' List of parameters.
    ''' </value>
    Public Overrides ReadOnly Property Parameters As List(Of String)
        Get
            Dim paras As New List(Of String)
            If mItem IsNot Nothing Then
                With paras
                    ' Unlike the DA map, Parent and Parent.Parent are read without a check, so any
                    ' item that is set must have both.
                    .Add(mItem.Parent.Parent.Name)
                    .Add(mItem.Parent.Name)
                    .Add(mItem.ID.ToString)
                    .Add(mConnectedProperty.ToString)
                End With
            End If
            Return paras
        End Get
    End Property

    ''' <summary>
    ''' Gets or sets the connected property.
    ''' </summary>
    ''' <value>The connected property.</value>
    <Xml.Serialization.XmlIgnore>
    Public Property ConnectedProperty() As ConnectedProperties
        Get
            Return mConnectedProperty
        End Get
        Set(value As ConnectedProperties)
            mConnectedProperty = value
        End Set
    End Property

    ''' <summary>
    ''' Gets or sets the OPC Item.
    ''' </summary>
    ''' <value>The OPC Item.</value>
    <Xml.Serialization.XmlIgnore>
    Public Property Item() As Landador.OPCUA.ItemUA
        Get
            Return mItem
        End Get
        Set(value As Landador.OPCUA.ItemUA)
            mItem = value
        End Set
    End Property

    ''' <summary>
    ''' Called when the status is changed.
    ''' </summary>
    ''' <param name="sender">The source of the event.</param>
    ''' <param name="e">The <see cref="System.EventArgs" /> instance containing the event data.</param>
    Private Sub mItem_StatusChanged(sender As Object, e As System.EventArgs) Handles mItem.StatusChanged
    End Sub

    ''' <summary>
    ''' Handles the Updated event of the mItem control.
    ''' </summary>
    ''' <param name="sender">The source of the event.</param>
    ''' <param name="e">The <see cref="Landador.OPCUA.ItemUpdatedEventArgs" /> instance containing the event data.</param>
    Private Sub mItem_Updated(sender As Object, e As Landador.OPCUA.ItemUpdatedEventArgs) Handles mItem.Updated
        ' The skip is used up by the first Updated event after a write, whatever its origin.
        If Not mNoUpdate Then updateVarMap()
        mNoUpdate = False
    End Sub

    ''' <summary>
    ''' Updates the variable map.
    ''' </summary>
    Private Sub updateVarMap()
        If (MappedVar IsNot Nothing) Then
            ' Failures here, such as a missing Value, are logged instead of leaving the event
            ' handler.
            Try
                Dim value As Object = Nothing

                ' Converted to local time once and shared by Timestamp and every date part.
                Dim tst As Date = mItem.Value.SourceTimestamp.ToLocalTime

                Select Case mConnectedProperty
                    Case ConnectedProperties.Value
                        value = mItem.Value.Value

                    Case ConnectedProperties.Quality
                        ' The raw numeric status code is written, not the Quality enum returned by
                        ' GetQuality.
                        value = mItem.Value.StatusCode.Code

                    Case ConnectedProperties.Timestamp
                        ' A source timestamp earlier than 2000 is sent as 0 instead of a date. The
                        ' date parts below get no such filter.
                        If tst.Year < 2000 Then value = CInt(0) Else value = tst

                    Case ConnectedProperties.Year
                        value = CShort(tst.Year)
                    Case ConnectedProperties.Month
                        value = CShort(tst.Month)
                    Case ConnectedProperties.Day
                        value = CShort(tst.Day)
                    Case ConnectedProperties.Hour
                        value = CShort(tst.Hour)
                    Case ConnectedProperties.Minute
                        value = CShort(tst.Minute)
                    Case ConnectedProperties.Second
                        value = CShort(tst.Second)
                    Case ConnectedProperties.Millisecond
                        value = CShort(tst.Millisecond)
                End Select

                If value IsNot Nothing Then
                    ' The mapped variable is written only when its string form differs from the
                    ' new one.
                    Dim v As String = If(mConnectedProperty = ConnectedProperties.Value, mItem.ValueToString, value.ToString)
                    If v <> MappedVar.GetValueToString Then
                        MappedVar.Write(value)
                    End If
                End If

            Catch ex As Exception
                LandadorApplication.Logger.WriteError(ex.ToString, True)
            End Try
        End If
    End Sub

    ''' <summary>
    ''' Writes the specified value to the OPC Item.
    ''' </summary>
    ''' <param name="o">Value of the item to write.</param>
    Public Overrides Sub Write(o As Object)
        ' Writes are dropped silently unless this is a Value map and the item exists, has a value
        ' and is Connected (the state of a monitored item).
        If IsWritable AndAlso (mItem IsNot Nothing) AndAlso (mItem.Value IsNot Nothing) _
                AndAlso (mItem.State = Landador.OPCUA.ConnectionState.Connected) Then

            ' No write when the item's current string form already equals the new value's.
            If mItem.Value.ToString <> o.ToString Then
                ' Set only when a write is actually attempted.
                mNoUpdate = True
                LandadorApplication.Logger.WriteTrace(TestiLoc.ScritturaVariabileOPC.FormatWith(mItem.FullName, Converter.AllToString(o)), True)
                Try
                    mItem.Write(o)
                Catch ex As Exception
                    mNoUpdate = False
                    LandadorApplication.Logger.WriteError(ex.ToString, True)
                End Try
            End If
        End If
    End Sub

    ''' <summary>
    ''' Gets a value indicating whether the OPC Item is writable.
    ''' </summary>
    ''' <value>
    ''' <c>true</c> if this instance is writable; otherwise, <c>false</c>.
    ''' </value>
    Public Overrides ReadOnly Property IsWritable As Boolean
        Get
            Select Case mConnectedProperty
                Case ConnectedProperties.Value
                    ' Every Value map reports as writable, whatever the server's access rights.
                    ' Write applies the further checks.
                    Return True
                Case Else
                    Return False
            End Select
        End Get
    End Property

    ''' <summary>
    ''' Get the value of the Item OPC to map.
    ''' </summary>
    ''' <returns>Value of the OPC Item.</returns>
    Public Overrides Function GetValue() As Object
        If mItem IsNot Nothing Then
            ' Returns the item's Value object, which carries a status code and timestamps, not the
            ' inner value that updateVarMap writes.
            Return mItem.Value
        Else
            Return Nothing
        End If
    End Function

    ''' <summary>
    ''' Get the value of the OPC Item to map as string.
    ''' </summary>
    ''' <returns>Value of the OPC Item to map as string.</returns>
    Public Overrides Function GetValueToString() As String
        If mItem Is Nothing Then
            Return String.Empty
        Else
            Return mItem.ValueToString
        End If
    End Function

    ''' <summary>
    ''' Gets the quality of the OPC Item.
    ''' </summary>
    ''' <returns>Quality of the OPC Item.</returns>
    Public Overrides Function GetQuality() As Quality
        If (mItem IsNot Nothing) AndAlso (mItem.Value IsNot Nothing) Then
            ' Good and Bad follow the status code severity. Every other case, including a missing
            ' value, is Uncertain.
            If Global.Opc.Ua.StatusCode.IsGood(mItem.Value.StatusCode) Then
                Return Quality.Good
            ElseIf Global.Opc.Ua.StatusCode.IsBad(mItem.Value.StatusCode) Then
                Return Quality.Bad
            Else
                Return Quality.Uncertain
            End If
        Else
            Return Quality.Uncertain
        End If
    End Function

    ''' <summary>
    ''' Gets the parameters to string of the map with OPC Item.
    ''' </summary>
    ''' <value>
    ''' Parameters to string of the map with OPC Item.
    ''' </value>
    Public Overrides ReadOnly Property ParametersToString As String
        Get
            If Parameters.Count = 0 Then
                Return String.Empty
            Else
                ' Same layout as the DA map, but uses the item's FullName.
                Return Item.Parent.Parent.Name & "|" _
                     & Item.Parent.Name & "|" _
                     & Item.FullName & "|" _
                     & ConnectedProperty.ToString
            End If
        End Get
    End Property

End Class
End Namespace
