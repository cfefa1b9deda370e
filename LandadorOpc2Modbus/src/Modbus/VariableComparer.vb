Namespace Modbus
''' <summary>
''' Ordinamento delle variabili per la griglia. SortBy on the current criterion reverses the
''' direction; another criterion starts ascending.
''' </summary>
Public Class VariableComparer
    Implements IComparer(Of Variable)

    Public Enum ComparerType
        TIPO_INDIRIZZO
        TIPO_DATI
        VALORE
        NOME
    End Enum

    Public Shared ReadOnly Property [Default] As New VariableComparer

    Private mType As ComparerType = ComparerType.TIPO_INDIRIZZO

    Public ReadOnly Property IsAscending As Boolean = True

    Public Sub SortBy(type As ComparerType)
        If type = mType Then
            _IsAscending = Not _IsAscending
        Else
            mType = type
            _IsAscending = True
        End If
    End Sub

    Public Function Compare(x As Variable, y As Variable) As Integer Implements IComparer(Of Variable).Compare
        Dim r As Integer
        ' TIPO_INDIRIZZO has no case here, so r stays 0 and the address tie-break below alone sets
        ' the order.
        Select Case mType
            Case ComparerType.TIPO_DATI
                r = x.DataType.CompareTo(y.DataType)
            Case ComparerType.VALORE
                ' Two numeric values compare as Double, so 9 comes before 10; otherwise their
                ' texts compare, where "10" comes before "9".
                If IsNumeric(x.Value) AndAlso IsNumeric(y.Value) Then
                    r = CDbl(x.Value).CompareTo(CDbl(y.Value))
                Else
                    r = String.Compare(x.ValueToString, y.ValueToString, StringComparison.CurrentCulture)
                End If
            Case ComparerType.NOME
                r = String.Compare(x.Name, y.Name, StringComparison.CurrentCulture)
        End Select
        ' Ties fall back to the key address*16+bit: address 3, bit 2 gives 50, which comes before
        ' address 4, bit 0 at 64.
        If r = 0 Then r = (CInt(x.AddressBase1) * 16 + x.Bit).CompareTo(CInt(y.AddressBase1) * 16 + y.Bit)
        ' Descending negates the whole result, tie-break included.
        Return If(IsAscending, r, -r)
    End Function
End Class
End Namespace
