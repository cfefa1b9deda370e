Imports C1.Win.C1FlexGrid
Imports Landador.Modbus

Namespace ModbusUI
''' <summary>
''' Views of a memory area in ctlMemoryArea; the order is that of ModbusUIConfig.Config.Views.
''' </summary>
Public Enum ViewsEnum
    ''' <summary>The area's variables with their values by data type.</summary>
    WithEngUnit
    ''' <summary>Every register (or bit) of the area as an unsigned number.</summary>
    [Decimal]
    Hexadecimal
    Binary
End Enum

''' <summary>
''' Shows the memory area of a tree node in the grid grd: its variables and their values, or its
''' registers, kept up to date while the slave's values change (at most twice a second).
''' </summary>
Public Class ctlMemoryArea
    Inherits UserControl

    Private Enum grdCols
        Indirizzo
        Valore
        Nome
        TipoDati
    End Enum

    Friend WithEvents grd As New C1FlexGrid With {.Dock = DockStyle.Fill, .AllowEditing = False, .AllowSorting = AllowSortingEnum.None,
                                                     .SelectionMode = SelectionModeEnum.Row, .ExtendLastCol = True}
    Private WithEvents mTimer As New System.Windows.Forms.Timer With {.Interval = 500}
    Private WithEvents mSlave As ModbusSlave
    Private mNodoMemoryArea As NodoMemoryArea
    Private mView As ViewsEnum = ViewsEnum.WithEngUnit
    Private mChanged As Boolean

    Public Sub New()
        grd.Rows.Count = 1
        grd.Rows.Fixed = 1
        grd.Cols.Fixed = 0
        Controls.Add(grd)
    End Sub

    ''' <summary>The program hosting the control; its log gets the errors of a refresh.</summary>
    Public Property ModbusSlaveApplication As IModbusSlaveApplication

    ''' <summary>When True the control sets the grid's columns (count, captions, widths) for each view.</summary>
    Public Property GridFormatColumns As Boolean = True

    Public Property View As ViewsEnum
        Get
            Return mView
        End Get
        Set(value As ViewsEnum)
            mView = value
            fill()
        End Set
    End Property

    ''' <summary>The node of the area shown; Nothing empties the grid. Setting it always reloads the grid.</summary>
    Public Property NodoMemoryArea As NodoMemoryArea
        Get
            Return mNodoMemoryArea
        End Get
        Set(value As NodoMemoryArea)
            mNodoMemoryArea = value
            mSlave = value?.MemoryArea.ModbusSlave
            mTimer.Enabled = value IsNot Nothing
            fill()
        End Set
    End Property

    ''' <summary>Raised on any thread; the timer refreshes the grid.</summary>
    Private Sub mSlave_ValuesChanged(sender As Object, e As EventArgs) Handles mSlave.ValuesChanged
        mChanged = True
    End Sub

    Private Sub mTimer_Tick(sender As Object, e As EventArgs) Handles mTimer.Tick
        If Not mChanged Then Return
        mChanged = False
        Try
            fill()
        Catch ex As Exception
            ModbusSlaveApplication?.Logger?.WriteException(ex.ToString, True)
        End Try
    End Sub

    Private Sub formatColumns()
        Dim raw = mView <> ViewsEnum.WithEngUnit
        grd.Cols.Count = If(raw, 2, 4)
        grd.Cols(grdCols.Indirizzo).Caption = Landador.Risorse.TestiComuni.Indirizzo
        grd.Cols(grdCols.Indirizzo).Width = 90
        grd.Cols(grdCols.Valore).Caption = Landador.Risorse.TestiComuni.Valore
        grd.Cols(grdCols.Valore).Width = If(raw, 150, 200)
        If raw Then Return
        grd.Cols(grdCols.Nome).Caption = Landador.Risorse.TestiComuni.Nome
        grd.Cols(grdCols.Nome).Width = 150
        grd.Cols(grdCols.TipoDati).Caption = Landador.Risorse.TestiComuni.TipoDato
        grd.Cols(grdCols.TipoDati).Width = 110
    End Sub

    Private Sub fill()
        Dim area = mNodoMemoryArea?.MemoryArea
        grd.BeginUpdate()
        Try
            If GridFormatColumns Then formatColumns()
            If area Is Nothing Then
                grd.Rows.Count = grd.Rows.Fixed
            ElseIf mView = ViewsEnum.WithEngUnit Then
                Dim vars = area.Variables.OrderBy(Function(v) CInt(v.AddressBase1) * 16 + Math.Max(0, v.Bit)).ToList()
                grd.Rows.Count = grd.Rows.Fixed + vars.Count
                For i = 0 To vars.Count - 1
                    Dim r = grd.Rows.Fixed + i
                    grd.SetData(r, grdCols.Indirizzo, vars(i).Address)
                    grd.SetData(r, grdCols.Valore, vars(i).ValueToString)
                    grd.SetData(r, grdCols.Nome, vars(i).Name)
                    grd.SetData(r, grdCols.TipoDati, vars(i).DataTypeName)
                Next
            Else
                Dim values As Integer()
                If area.IsRegisterArea Then
                    values = area.ReadRegisters(0, area.Length).Select(Function(w) CInt(w)).ToArray()
                Else
                    values = area.ReadBits(0, area.Length).Select(Function(b) If(b, 1, 0)).ToArray()
                End If
                grd.Rows.Count = grd.Rows.Fixed + values.Length
                Dim prefix = CInt(area.Type).ToString & "x"
                For i = 0 To values.Length - 1
                    Dim r = grd.Rows.Fixed + i
                    grd.SetData(r, grdCols.Indirizzo, prefix & (i + 1).ToString("00000"))
                    grd.SetData(r, grdCols.Valore, formatValue(values(i), area.IsRegisterArea))
                Next
            End If
        Finally
            grd.EndUpdate()
        End Try
    End Sub

    ''' <summary>A register as 65535, FFFF or 1111111111111111; a bit as 0 or 1 in every view.</summary>
    Private Function formatValue(v As Integer, register As Boolean) As String
        If Not register Then Return v.ToString
        Select Case mView
            Case ViewsEnum.Hexadecimal : Return v.ToString("X4")
            Case ViewsEnum.Binary : Return Convert.ToString(v, 2).PadLeft(16, "0"c)
            Case Else : Return v.ToString
        End Select
    End Function

    Protected Overrides Sub Dispose(disposing As Boolean)
        If disposing Then
            mSlave = Nothing
            mTimer.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

End Class
End Namespace
