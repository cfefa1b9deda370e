Imports Landador.Extensions
Imports Landador.Risorse
Imports Landador.Utils

Namespace Mapping
''' <summary>
''' Class to manage the mapping with an OPC DA item.
''' </summary>
Public Class OpcDaMap
    Inherits Map

    ''' <summary>
    ''' WithEvents means assigning a new item through the Item setter moves the StatusChanged and
    ''' Updated handlers to that item.
    ''' </summary>
    Private WithEvents mItem As Landador.OPC.DA.OPCItem

    Private mConnectedProperty As ConnectedProperties
    ''' <summary>
    ''' Set by Write so that the next Updated event is not copied back into the mapped variable. It
    ''' is cleared after one Updated event, whatever caused that event.
    ''' </summary>
    Private mNoUpdate As Boolean

    ''' <summary>
    ''' Initializes a new instance of the <see cref="OpcDaMap"/> class.
    ''' </summary>
    ''' <param name="item">OPC Item</param>
    ''' <param name="prop">Property</param>
    Public Sub New(item As Landador.OPC.DA.OPCItem, prop As ConnectedProperties)
        mItem = item
        mConnectedProperty = prop
    End Sub

    ''' <summary>
    ''' List of string descriptorvariable of the map with Item OPC
    ''' </summary>
    Public Overrides ReadOnly Property Parameters As List(Of String)
        Get
            Dim paras As New List(Of String)
            If mItem IsNot Nothing Then
                With paras
                    ' Stays empty unless the item has a group and a server. ParametersToString
                    ' treats an empty list as meaning the parents are missing. Order: server ID,
                    ' group handle, item handle, property name.
                    If (mItem.Parent IsNot Nothing) AndAlso (mItem.Parent.Parent IsNot Nothing) Then
                        .Add(mItem.Parent.Parent.ID.ToString)
                        .Add(mItem.Parent.ClientHandle.ToString)
                        .Add(mItem.ClientHandle.ToString)
                        .Add(mConnectedProperty.ToString)
                    End If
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
    ''' Gets or sets the item.
    ''' </summary>
    ''' <value>The item.</value>
    <Xml.Serialization.XmlIgnore>
    Public Property Item() As Landador.OPC.DA.OPCItem
        Get
            Return mItem
        End Get
        Set(value As Landador.OPC.DA.OPCItem)
            mItem = value
        End Set
    End Property

    ''' <summary>
    ''' Handles the StatusChanged event of the mItem control.
    ''' </summary>
    ''' <param name="sender">The source of the event.</param>
    ''' <param name="e">The <see cref="Landador.OPC.DA.StatusChangedEventArgs"/> instance containing the event data.</param>
    Private Sub mItem_StatusChanged(sender As Object, e As Landador.OPC.DA.StatusChangedEventArgs) Handles mItem.StatusChanged
        updateVarMap()
    End Sub

    ''' <summary>
    ''' Handles the Updated event of the mItem control.
    ''' </summary>
    ''' <param name="sender">The source of the event.</param>
    ''' <param name="e">The <see cref="Landador.OPC.DA.UpdatedEventArgs" /> instance containing the event data.</param>
    Private Sub mItem_Updated(sender As Object, e As Landador.OPC.DA.UpdatedEventArgs) Handles mItem.Updated
        ' The skip is used up by the first Updated event after a write, even if that event carries
        ' a new value from the server.
        If Not mNoUpdate Then updateVarMap()
        mNoUpdate = False
    End Sub

    ''' <summary>
    ''' Updates the variable map.
    ''' </summary>
    Private Sub updateVarMap()
        Dim value As Object = Nothing

        If (MappedVar IsNot Nothing) Then

            ' A property not listed here leaves value as Nothing, so nothing is written.
            Select Case mConnectedProperty
                Case ConnectedProperties.Value
                    value = mItem.Value

                Case ConnectedProperties.Quality
                    value = mItem.Quality

                Case ConnectedProperties.Timestamp
                    value = mItem.TimeStamp

                Case ConnectedProperties.Year
                    ' Date parts are written as Short so each fits one 16-bit register. Year up to
                    ' 9999 and milliseconds up to 999 both fit.
                    value = CShort(mItem.TimeStamp.Year)
                Case ConnectedProperties.Month
                    value = CShort(mItem.TimeStamp.Month)
                Case ConnectedProperties.Day
                    value = CShort(mItem.TimeStamp.Day)
                Case ConnectedProperties.Hour
                    value = CShort(mItem.TimeStamp.Hour)
                Case ConnectedProperties.Minute
                    value = CShort(mItem.TimeStamp.Minute)
                Case ConnectedProperties.Second
                    value = CShort(mItem.TimeStamp.Second)
                Case ConnectedProperties.Millisecond
                    value = CShort(mItem.TimeStamp.Millisecond)
            End Select

            If value IsNot Nothing Then
                ' The mapped variable is written only when its string form differs. For example, a
                ' Minute of 5 gives "5", and no write happens if the variable already reads "5".
                Dim v As String = If(mConnectedProperty = ConnectedProperties.Value, mItem.ValueToString, value.ToString)
                If v <> MappedVar.GetValueToString Then
                    MappedVar.Write(value)
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Writes the specified variable.
    ''' </summary>
    ''' <param name="o">Value to write.</param>
    Public Overrides Sub Write(ByVal o As Object)
        If IsWritable Then
            ' Set before AsyncWrite so that the update caused by this write is not mirrored
            ' back. It is cleared again if AsyncWrite throws.
            mNoUpdate = True
            LandadorApplication.Logger.WriteTrace(TestiLoc.ScritturaVariabileOPC.FormatWith(mItem.ItemID, Converter.AllToString(o)), True)
            Try
                mItem.AsyncWrite(o)
            Catch ex As Exception
                mNoUpdate = False
                LandadorApplication.Logger.WriteError(ex.ToString, True)
            End Try
        End If
    End Sub


    ''' <summary>
    ''' Gets a value indicating whether this instance is writable.
    ''' </summary>
    ''' <value>
    ''' <c>true</c> if this instance is writable; otherwise, <c>false</c>.
    ''' </value>
    Public Overrides ReadOnly Property IsWritable As Boolean
        Get
            ' Quality, Timestamp and the date parts are never writable, so Write does nothing for
            ' them.
            Select Case mConnectedProperty
                Case ConnectedProperties.Value
                    Return mItem IsNot Nothing AndAlso mItem.AccessRights > 1
                Case Else
                    Return False
            End Select
        End Get
    End Property

    ''' <summary>
    ''' Gets the value of the item OPC.
    ''' </summary>
    ''' <returns>Value of the item OPC.</returns>
    Public Overrides Function GetValue() As Object
        If mItem IsNot Nothing Then
            Return mItem.Value
        Else
            Return Nothing
        End If
    End Function

    ''' <summary>
    ''' Gest the value of the item to string.
    ''' </summary>
    ''' <returns>Value of the item in string.</returns>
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
        Dim res As Quality = Quality.Uncertain
        If mItem IsNot Nothing Then
            ' Masking keeps only the major quality bits, so substatus and limit bits do not change
            ' the result. Unknown values, or a missing item, give Uncertain.
            Select Case (mItem.Quality And Landador.OPC.DA.OPC_QUALITY_MASTER.QUALITY_MASTER_MASK)
                Case Landador.OPC.DA.OPC_QUALITY_MASTER.QUALITY_BAD : res = Quality.Bad
                Case Landador.OPC.DA.OPC_QUALITY_MASTER.QUALITY_GOOD : res = Quality.Good
                Case Landador.OPC.DA.OPC_QUALITY_MASTER.QUALITY_UNCERTAIN : res = Quality.Uncertain
                Case Else : res = Quality.Uncertain
            End Select
        End If
        Return res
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
                ' Example result: "Srv|G1|Tag.A|Value". This needs the same parents that
                ' Parameters checked.
                Return Item.Parent.Parent.ServerName & "|" _
                     & Item.Parent.Name & "|" _
                     & Item.ItemID & "|" _
                     & ConnectedProperty.ToString
            End If
        End Get
    End Property

End Class
End Namespace
