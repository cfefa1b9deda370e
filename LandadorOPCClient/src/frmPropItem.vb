' A dialog that shows and edits the properties of one OPC item held by a node of the main client
' form. On load it fills the requested data type list, then toForm copies the item into the
' controls and, when the item is connected, reads every property the server offers for it into the
' list view. Edits to the text boxes or the combo call modifica(True), which keeps the dirty and
' validity flags and updates the navigation buttons. applica writes changed values back to the
' item and its node, then marks the client as modified.
Imports System.ComponentModel
Imports System.Runtime.InteropServices
Imports Landador.Controlli.ControlliUtility
Imports Landador.OPC.DA
Imports Landador.OPC.Common
Imports Landador.OPC
Imports Landador.Utility.Extension

Friend Class frmPropItem
    Inherits Form

    Public Sub New(ByVal ni As frmClientOPC.NodoItem, ByVal opcClient As OPC.OPCClientGUI)
        MyBase.New()

        'Chiamata richiesta da Progettazione Windows Form.
        InitializeComponent()

        'Inserire il codice di inizializzazione successivo alla chiamata a InitializeComponent
        mOPCClient = opcClient
        mNi = ni
        mItem = ni.Item
    End Sub

    Private mItem As OPCItem
    Private mNi As frmClientOPC.NodoItem
    Private mModificato As Boolean
    Private t As DataTable
    Private mOPCClient As OPC.OPCClientGUI
    Private mIsOK As Boolean
    Private EP As New ErrorProvider

#Region "RequestedDataType"

    Private Sub addDataTypeRow(ByVal dt As DataTypeDS.DataTypeDataTable, ByVal var As Integer)
        ' The numeric VarEnum code is stored as a Short key with its display text, so the combo's
        ' SelectedValue can match CShort(RequestedDataType) in toForm.
        dt.AddDataTypeRow(CShort(var), UtilityOPC.VarEnumToString(CShort(var)))
    End Sub

    Private Sub initRequestedDataType()
        With DS
            ' VT_EMPTY must be the first row: applica resets the combo to index 0 when the server
            ' rejects a type.
            .DataType.AddDataTypeRow(CShort(VarEnum.VT_EMPTY), Risorse.TestiLoc.Vuoto)
            addDataTypeRow(.DataType, VarEnum.VT_UI1)
            addDataTypeRow(.DataType, VarEnum.VT_I2)
            addDataTypeRow(.DataType, VarEnum.VT_I4)
            addDataTypeRow(.DataType, VarEnum.VT_R4)
            addDataTypeRow(.DataType, VarEnum.VT_R8)
            addDataTypeRow(.DataType, VarEnum.VT_BOOL)
            addDataTypeRow(.DataType, VarEnum.VT_BSTR)
            addDataTypeRow(.DataType, VarEnum.VT_DATE)
            addDataTypeRow(.DataType, VarEnum.VT_CY)
            ' Array types are the base code ORed with the VT_ARRAY flag, e.g. VT_I4 (3) Or
            ' VT_ARRAY (&H2000) gives &H2003, which still fits in a Short.
            addDataTypeRow(.DataType, VarEnum.VT_UI1 Or VarEnum.VT_ARRAY)
            addDataTypeRow(.DataType, VarEnum.VT_I2 Or VarEnum.VT_ARRAY)
            addDataTypeRow(.DataType, VarEnum.VT_I4 Or VarEnum.VT_ARRAY)
            addDataTypeRow(.DataType, VarEnum.VT_R4 Or VarEnum.VT_ARRAY)
            addDataTypeRow(.DataType, VarEnum.VT_R8 Or VarEnum.VT_ARRAY)
            addDataTypeRow(.DataType, VarEnum.VT_BOOL Or VarEnum.VT_ARRAY)
            addDataTypeRow(.DataType, VarEnum.VT_BSTR Or VarEnum.VT_ARRAY)
            addDataTypeRow(.DataType, VarEnum.VT_DATE Or VarEnum.VT_ARRAY)
            addDataTypeRow(.DataType, VarEnum.VT_CY Or VarEnum.VT_ARRAY)
            addDataTypeRow(.DataType, VarEnum.VT_VARIANT Or VarEnum.VT_ARRAY)
        End With
    End Sub

#End Region

    Private Sub rendering()
        ' The owner's background is copied only when it differs from the default control color.
        If Not Owner.BackColor = SystemColors.Control Then
            Me.BackColor = Owner.BackColor
        End If
    End Sub

    Private Sub frm_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        Icon = AssemblyVersion.Icon
        Text = " " & Risorse.TestiLoc.TitoloPI
        rendering()

        ' The rows must exist before toForm sets SelectedValue, or the selection would find no
        ' matching row.
        initRequestedDataType()

        toForm()
    End Sub

    Private Sub toForm()
        With mItem
            txtItemID.Text = .ItemID
            cmbDataTypeRequest.SelectedValue = CShort(.RequestedDataType)
            txtAccessPath.Text = .AccessPath
            lblClientHandle.Text = UtilityOPC.IntegerToHex(.ClientHandle)
            lblCanonicalDataType.Text = UtilityOPC.VarEnumToString(.CanonicalDataType)
            lblAccessRights.Text = .AccessRightsToString

            'popolo griglia proprietà
            If .Status <> ConnectionState.Disconnected Then
                lblServerHandle.Text = UtilityOPC.IntegerToHex(.ServerHandle)
                Try
                    ' The item's parent's parent is taken as the DA server that answers the
                    ' property queries.
                    Dim s As OPCServerDA = .Parent.Parent
                    Dim av As List(Of OPCProperty) = s.QueryAvailableProperties(.ItemID, True)
                    lvProp.Items.Clear()

                    Dim l As New List(Of OPCProperty)
                    For i As Int32 = 0 To av.Count - 1
                        'try because many properties returned are not applicable for certain tag
                        Dim val As Object

                        ' The list is reused so that each property is read alone; one property
                        ' that fails shows an empty value without dropping the others.
                        l.Clear()
                        Try
                            l.Add(av(i))
                            val = s.GetItemProperties(.ItemID, l)(0).Data
                        Catch ex As Exception
                            val = String.Empty
                        End Try

                        Dim nampv As String = av(i).PropertyID.ToString
                        Dim valore As String = UtilityOPC.PropertyValueToString(av(i).PropertyID, val)

                        Dim lvi As New ListViewItem(New String() {nampv, av(i).Description, valore})
                        lvProp.Items.Add(lvi)
                    Next
                Catch ex As Exception
                    ' An error from the query itself stops filling the list and is only logged.
                    mOPCClient.Logger.WriteError(ex.Message, True)
                End Try

                txtItemID.ReadOnly = True
                txtAccessPath.ReadOnly = True


            End If
        End With
        ' Loading values into the controls fires their change handlers, which set the dirty flag;
        ' this call clears it again.
        modifica(False)
    End Sub

    Private Sub NavigationBar_ButtonOkClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles NavigationBar.ButtonOkClick
        ' OK applies only when something changed and the ItemID is valid, then always closes.
        If mModificato AndAlso mIsOK Then
            applica()
        End If
        Close()
    End Sub

    Private Sub NavigationBar_ButtonApplyClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles NavigationBar.ButtonApplyClick
        applica()
    End Sub

    Private Sub applica()
        If mModificato Then
            With mItem
                If .ItemID <> txtItemID.Text Then
                    Try
                        ' If this throws, the error is logged, but the node text below is still
                        ' set from whatever ItemID the item kept.
                        .ItemID = txtItemID.Text
                        mNi.GridItem.ItemName = .ItemID
                    Catch ex As OPCException
                        mOPCClient.Logger.WriteError(ex.ErrorCodeAndMessage, True)
                    Catch ex As Exception
                        mOPCClient.Logger.WriteError(ex.Message, True)
                    End Try
                    'appenna fatta l'operazione aggiorno anche sul nodo del client
                    mNi.Text = .ItemID
                End If
                ' Both sides are compared as numeric VarEnum codes, the combo value being the
                ' Short key of the data type table.
                If CInt(.RequestedDataType) <> CShort(cmbDataTypeRequest.SelectedValue) Then
                    Try
                        .RequestedDataType = CType(cmbDataTypeRequest.SelectedValue, VarEnum)
                    Catch ex As Exception
                        ' Setting SelectedIndex fires SelectedIndexChanged and sets the dirty
                        ' flag, which modifica(False) below clears.
                        .RequestedDataType = VarEnum.VT_EMPTY
                        cmbDataTypeRequest.SelectedIndex = 0
                        '** è stato gestito VT_EMPTY
                        mOPCClient.FormMain.ShowError(mItem.ItemID, ex, True)
                    End Try
                End If
                .AccessPath = txtAccessPath.Text
            End With
            modifica(False)
            ' Flags the whole client configuration as changed after the item is updated.
            mOPCClient.Modificato = True
        End If
    End Sub

    Private Sub controlChanged(sender As Object, e As EventArgs) Handles txtItemID.TextChanged, txtAccessPath.TextChanged
        ' Both handled text boxes are expected to be RegExTextBox2; an empty message removes the
        ' ErrorProvider icon.
        Dim ctrl As Controlli.RegExTextBox2 = CType(sender, Controlli.RegExTextBox2)
        If ctrl.IsValid Then
            EP.SetError(ctrl, "")
        Else
            EP.SetError(ctrl, ctrl.GetErrorMessage())
        End If
        modifica(True)
    End Sub

    ''' <summary>
    ''' Gestionde associata all'evento modificato
    ''' </summary>
    ''' <param name="modificato"></param>
    ''' <remarks></remarks>
    Private Sub modifica(ByVal modificato As Boolean)
        mModificato = modificato
        ' Validity depends only on the ItemID box, so an invalid access path shows its icon but
        ' does not block OK or Apply.
        Dim b As Boolean = txtItemID.IsValid
        mIsOK = b
        NavigationBar.UpdateNavButtons(b, modificato)
    End Sub

    Private Sub cmbDataTypeRequest_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmbDataTypeRequest.SelectedIndexChanged
        modifica(True)
    End Sub
End Class
