Imports System.Collections.ObjectModel
Imports System.Xml.Serialization

Namespace Modbus
''' <summary>
''' Area di memoria di uno slave: one Modbus table (Type) of Length registers or bits, addresses
''' 1 to Length, and the variables laid on it.
''' </summary>
Public Class MemoryArea

    Private mName As String
    Private mType As DataModel = DataModel.HoldingRegister
    Private mLength As Integer
    Private mRegisters As UShort() = New UShort() {}
    Private mBits As Boolean() = New Boolean() {}
    Private ReadOnly mVariables As VariableCollection

    ''' <summary>Guards the registers, the bits and the variables' values.</summary>
    Friend ReadOnly SyncRoot As New Object

    Public Sub New()
        mVariables = New VariableCollection(Me)
    End Sub

    ''' <summary>Nome dell'area (by default its type's name); the key in MemoryAreas.</summary>
    Public Property Name As String
        Get
            Return If(String.IsNullOrEmpty(mName), mType.ToString, mName)
        End Get
        Set(value As String)
            mName = value
        End Set
    End Property

    Public Property Type As DataModel
        Get
            Return mType
        End Get
        Set(value As DataModel)
            mType = value
        End Set
    End Property

    ''' <summary>Registers or bits in the area.</summary>
    Public Property Length As Integer
        Get
            Return mLength
        End Get
        Set(value As Integer)
            SyncLock SyncRoot
                mLength = value
                Array.Resize(mRegisters, value)
                Array.Resize(mBits, value)
            End SyncLock
        End Set
    End Property

    Public ReadOnly Property IsRegisterArea As Boolean
        Get
            Return mType = DataModel.HoldingRegister OrElse mType = DataModel.InputRegister
        End Get
    End Property

    Public ReadOnly Property Variables As VariableCollection
        Get
            Return mVariables
        End Get
    End Property

    <XmlIgnore>
    Public Property ModbusSlave As ModbusSlave

    Friend Function Contains(first As Integer, count As Integer) As Boolean
        Return first >= 0 AndAlso first + count <= mLength
    End Function

#Region "Storage (callers hold SyncRoot)"
    Friend Function GetRegisters(first As Integer, count As Integer) As UShort()
        Dim r(count - 1) As UShort
        For i = 0 To count - 1
            If first + i < mRegisters.Length Then r(i) = mRegisters(first + i)
        Next
        Return r
    End Function

    Friend Sub SetRegisters(first As Integer, values As UShort())
        For i = 0 To values.Length - 1
            If first + i < mRegisters.Length Then mRegisters(first + i) = values(i)
        Next
    End Sub

    ''' <summary>
    ''' Bits from index first: in a register area bit index Mod 16 of register index \ 16.
    ''' </summary>
    Friend Function GetBits(first As Integer, count As Integer) As Boolean()
        Dim r(count - 1) As Boolean
        For i = 0 To count - 1
            Dim n = first + i
            If IsRegisterArea Then
                If n \ 16 < mRegisters.Length Then r(i) = (mRegisters(n \ 16) And (1 << (n Mod 16))) <> 0
            ElseIf n < mBits.Length Then
                r(i) = mBits(n)
            End If
        Next
        Return r
    End Function

    Friend Sub SetBits(first As Integer, values As Boolean())
        For i = 0 To values.Length - 1
            Dim n = first + i
            If IsRegisterArea Then
                If n \ 16 < mRegisters.Length Then
                    Dim mask = 1 << (n Mod 16)
                    mRegisters(n \ 16) = CUShort(If(values(i), mRegisters(n \ 16) Or mask, mRegisters(n \ 16) And Not mask))
                End If
            ElseIf n < mBits.Length Then
                mBits(n) = values(i)
            End If
        Next
    End Sub
#End Region

#Region "Master access"
    Friend Function ReadRegisters(first As Integer, count As Integer) As UShort()
        SyncLock SyncRoot
            Return GetRegisters(first, count)
        End SyncLock
    End Function

    Friend Function ReadBits(first As Integer, count As Integer) As Boolean()
        SyncLock SyncRoot
            Return GetBits(first, count)
        End SyncLock
    End Function

    ''' <summary>A master's write: stores the registers and updates the variables on them.</summary>
    Friend Sub WriteRegisters(first As Integer, values As UShort())
        Dim changed As List(Of Variable)
        SyncLock SyncRoot
            SetRegisters(first, values)
            changed = refresh(first, values.Length)
        End SyncLock
        raiseUpdated(changed)
    End Sub

    Friend Sub WriteBits(first As Integer, values As Boolean())
        Dim changed As List(Of Variable)
        SyncLock SyncRoot
            SetBits(first, values)
            changed = refresh(first, values.Length)
        End SyncLock
        raiseUpdated(changed)
    End Sub

    Private Function refresh(first As Integer, count As Integer) As List(Of Variable)
        Dim changed As New List(Of Variable)
        For Each v In mVariables
            If v.Overlaps(first, count) AndAlso v.Refresh() Then changed.Add(v)
        Next
        Return changed
    End Function

    ''' <summary>
    ''' Raises Updated for each changed variable; a failing handler is logged and does not stop
    ''' the others nor the master's answer.
    ''' </summary>
    Private Sub raiseUpdated(changed As List(Of Variable))
        For Each v In changed
            Try
                v.RaiseUpdated()
            Catch ex As Exception
                ModbusSlave?.WriteLog(v.Name & ": " & ex.Message, McLog.TipoLog.Errore)
            End Try
        Next
        If changed.Count > 0 Then ModbusSlave?.OnValuesChanged()
    End Sub
#End Region

End Class

''' <summary>
''' Variabili di un'area, keyed by Name. Adding sets each variable's MemoryArea. Names are looked
''' up without a dictionary, so a variable may be renamed while in the collection.
''' </summary>
Public Class VariableCollection
    Inherits KeyedCollection(Of String, Variable)

    Private ReadOnly mArea As MemoryArea

    Friend Sub New(area As MemoryArea)
        MyBase.New(Nothing, -1)
        mArea = area
    End Sub

    ''' <summary>The variable with that name, or Nothing.</summary>
    Public Function GetVariable(name As String) As Variable
        Return If(Contains(name), Item(name), Nothing)
    End Function

    Protected Overrides Function GetKeyForItem(item As Variable) As String
        Return item.Name
    End Function

    Protected Overrides Sub InsertItem(index As Integer, item As Variable)
        MyBase.InsertItem(index, item)
        item.MemoryArea = mArea
    End Sub

    Protected Overrides Sub SetItem(index As Integer, item As Variable)
        MyBase.SetItem(index, item)
        item.MemoryArea = mArea
    End Sub
End Class
End Namespace
