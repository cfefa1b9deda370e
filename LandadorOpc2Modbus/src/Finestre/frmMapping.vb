' Lets the user map a Modbus slave memory area to OPC DA items, OPC AE conditions and OPC UA items
' by dragging rows between two grids. grd lists the area's addresses with the mapped item text
' beside each, and grdOPC lists the project's OPC sources whose data type fits the area. Loading
' fills grdOPC first; memoryAreaToFrm then rebuilds grd and, through updateVar and getOpcString,
' colours each OPC row by how many variables use it. Drops and deletions change the area's
' variable list together with the project's Mappings and DictionaryVars, and then rebuild grd. Row
' UserData carries the links: a Variable on grd rows and the source object on grdOPC rows, while
' mSelChange keeps the two SelChange handlers from re-entering each other.
Option Strict On
Imports System.Runtime.InteropServices
Imports Landador.Extensions

Namespace Finestre

Partial Friend Class frmMapping
#Region " Public & friend "

    ''' <summary>
    ''' Joins server, group and item text into the key that ties a grdOPC row to mapping text in grd
    ''' column 1. The trailing separator keeps item "A1" from matching text that starts with "A10",
    ''' because "S|G|A1|" is not a prefix of "S|G|A10|".
    ''' </summary>
    Private Const ItemSep As String = "|"
    ''' <summary>
    ''' Costruttore
    ''' </summary>
    ''' <param name="ma">Riferimento all'applicazione</param>
    ''' <param name="conn">Riferimento alla connessione da mappare</param>
    ''' <param name="memoryArea">Riferimento all'area di memoria da mappare, può essere Nothing</param>
    ''' <remarks></remarks>
    Public Sub New(ByVal ma As LandadorApplication, ByVal conn As ModbusUI.NodoSlave, ByVal memoryArea As ModbusUI.NodoMemoryArea)
        MyBase.New()
        'This call is required by the Windows Form Designer.
        InitializeComponent()
        ' Only references are stored here; both grids are filled later in form_Load.
        mLandadorApplication = ma
        mNodoConnessione = conn
        mConnessione = mNodoConnessione.Slave
        mNodoDispositivo = memoryArea
        ' mMemoryArea is taken from the node only when a node is given, otherwise it stays
        ' Nothing.
        If memoryArea IsNot Nothing Then
            mMemoryArea = mNodoDispositivo.MemoryArea
        End If
        mInitOK = True
    End Sub

    ''' <summary>
    ''' Ritorna o setta le caratteristiche della window
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Property Setting() As Landador.Mapping.MappingSetting
        Get
            ' Takes a snapshot of bounds, window state, splitter position and every column width
            ' of both grids in column order, so that Set can restore the widths by index.
            Dim myWS As New Landador.Mapping.MappingSetting
            With myWS
                .Left = Me.Left
                .Top = Me.Top
                .Width = Me.Width
                .Height = Me.Height
                .State = Me.WindowState
                .SplitPosition = Me.VSplitter.SplitPosition
                .LeftGrdColumnsWidth.Clear()
                Dim i As Integer
                For i = 0 To (Me.grd.Cols.Count - 1)
                    .LeftGrdColumnsWidth.Add(Me.grd.Cols(i).Width)
                Next
                .RightGrdColumnsWidth.Clear()
                For i = 0 To (Me.grdOPC.Cols.Count - 1)
                    .RightGrdColumnsWidth.Add(Me.grdOPC.Cols(i).Width)
                Next
            End With
            Return myWS
        End Get
        Set(ByVal value As Landador.Mapping.MappingSetting)
            ' Nothing leaves the window as it is.
            If value Is Nothing Then Exit Property
            With value
                Me.SetBounds(.Left, .Top, .Width, .Height)
                ' A window saved while minimized reopens as Normal; the change is written into the
                ' passed setting object as well.
                If .State = FormWindowState.Minimized Then .State = FormWindowState.Normal
                Me.WindowState = .State
                Me.VSplitter.SplitPosition = .SplitPosition
                Dim i As Integer
                ' Widths are applied only to columns present in both lists: 5 saved widths on a
                ' 4-column grid restore columns 0 to 3 and ignore the fifth.
                For i = 0 To Math.Min((Me.grd.Cols.Count), .LeftGrdColumnsWidth.Count) - 1
                    Me.grd.Cols(i).Width = .LeftGrdColumnsWidth(i)
                Next
                For i = 0 To Math.Min((Me.grdOPC.Cols.Count), .RightGrdColumnsWidth.Count) - 1
                    Me.grdOPC.Cols(i).Width = .RightGrdColumnsWidth(i)
                Next
            End With
        End Set
    End Property

#End Region
#Region " Private "
    Private mLandadorApplication As LandadorApplication
    Private mMemoryArea As Landador.Modbus.MemoryArea
    Private mConnessione As Landador.Modbus.ModbusSlave
    Private mNodoDispositivo As ModbusUI.NodoMemoryArea
    Private mNodoConnessione As ModbusUI.NodoSlave
    Private mModificato As Boolean
    Private mIsOK As Boolean
    Private mEP As New ErrorProvider
    Private mInitOK As Boolean

#Region " Grid Selection OPC"
    ''' <summary>
    ''' True between a left press on an already selected grdOPC row and either the start of a drag
    ''' or the mouse release; mPtDownOPC holds the press point used to measure the move.
    ''' </summary>
    Private mCheckingDragOPC As Boolean = False
    Private mPtDownOPC As Point = Point.Empty
#End Region

#Region " Grid Selection Library "
    ''' <summary>
    ''' Same press-then-move state as the OPC pair above, but for drags that start on grd.
    ''' </summary>
    Private mCheckingDrag As Boolean = False
    Private mPtDown As Point = Point.Empty
#End Region

    ''' <summary>
    ''' Styles created in form_Load. On grd, green marks every row that shows a mapped variable.
    ''' </summary>
    Private mCsGrdGreen As C1.Win.C1FlexGrid.CellStyle
    Private mCsGrdBlue As C1.Win.C1FlexGrid.CellStyle
    ''' <summary>
    ''' On grdOPC the style counts the variables mapped to a row's source: green for one, yellow for
    ''' two, red for three or more (see setSelected). The SelChange handlers treat any style other
    ''' than Normal as mapped.
    ''' </summary>
    Private mCsGrdOpcGreen As C1.Win.C1FlexGrid.CellStyle
    Private mCsGrdOpcBlue As C1.Win.C1FlexGrid.CellStyle
    Private mCsGrdOpcRed As C1.Win.C1FlexGrid.CellStyle
    Private mCsGrdOpcYellow As C1.Win.C1FlexGrid.CellStyle

    ''' <summary>
    ''' Set while one SelChange handler changes the other grid's selection, so that the second
    ''' handler does not run in turn and bounce the change back.
    ''' </summary>
    Private mSelChange As Boolean = False

#Region " Private "
    ''' <summary>
    ''' Leaves the default look when the owner uses the system Control colour. Otherwise it paints
    ''' the form in the owner's colour, the labels in a darker shade and the splitter in a darker
    ''' one still.
    ''' </summary>
    Private Sub rendering()
        If Owner.BackColor = SystemColors.Control Then Exit Sub
        Dim baseColor As Color = Owner.BackColor
        Dim dark15 As Color = Landador.Controlli.Drawing.Colors.DarkColor(baseColor, 15)
        Dim dark30 As Color = Landador.Controlli.Drawing.Colors.DarkColor(baseColor, 30)
        Me.VSplitter.BackColor = dark30
        Me.lblPnlDX.BackColor = dark15
        Me.lblPnlSX.BackColor = dark15
        Me.lblProperty.BackColor = dark15
        Me.BackColor = baseColor
    End Sub
    ''' <summary>
    ''' Order matters here: the styles must exist before updateVar uses them, and grdOPC must be
    ''' filled before memoryAreaToFrm, because getOpcString colours grdOPC rows by finding their
    ''' UserData.
    ''' </summary>
    Private Sub form_Load(ByVal sender As Object, ByVal e As EventArgs) Handles MyBase.Load
        Me.Icon = AssemblyVersion.Icon
        rendering()
        ' Header rows grow by a fifth, rounded by CInt: a height of 20 becomes 24.
        Dim height As Integer = CInt(Me.grd.Rows(0).HeightDisplay * 1.2)
        Me.grd.Rows(0).HeightDisplay = height
        Me.grdOPC.Rows(0).HeightDisplay = height

        Dim clrGreen As Color = Color.FromArgb(192, 255, 192)
        Dim clrBlue As Color = Color.LightSkyBlue
        Dim clrRed As Color = Color.FromArgb(255, 96, 96)
        Dim clrYellow As Color = Color.FromArgb(255, 255, 128)

        With Me.grd.Styles
            ' The names "Normal" and "Green" are compared as text in setSelected, so renaming a
            ' style breaks the colour cycle.
            Me.mCsGrdBlue = .Add("Blue", .Normal)
            Me.mCsGrdBlue.BackColor = clrBlue
            Me.mCsGrdGreen = .Add("Green", .Normal)
            Me.mCsGrdGreen.BackColor = clrGreen
        End With

        With Me.grdOPC.Styles
            Me.mCsGrdOpcBlue = .Add("Blue", .Normal)
            Me.mCsGrdOpcBlue.BackColor = clrBlue
            Me.mCsGrdOpcGreen = .Add("Green", .Normal)
            Me.mCsGrdOpcGreen.BackColor = clrGreen
            Me.mCsGrdOpcYellow = .Add("Yellow", .Normal)
            Me.mCsGrdOpcYellow.BackColor = clrYellow
            Me.mCsGrdOpcRed = .Add("Red", .Normal)
            Me.mCsGrdOpcRed.BackColor = clrRed
        End With

        ' addLbProperty reads mMemoryArea.IsRegisterArea, and updateOPC filters sources by
        ' mMemoryArea.Type.
        setGridCaptionName()
        addLbProperty()
        updateOPC()
        memoryAreaToFrm()
    End Sub
#End Region
#Region " Routine "
    ''' <summary>
    ''' Only columns 0, 1 and 3 get localized captions; column 2 keeps its own.
    ''' </summary>
    Private Sub setGridCaptionName()
        With Me.grdOPC
            .Cols(0).Caption = Landador.Risorse.TestiLoc.MappingServer
            .Cols(1).Caption = Landador.Risorse.TestiLoc.MappingGruppo
            .Cols(3).Caption = Landador.Risorse.TestiComuni.TipoDato
        End With
    End Sub

    ''' <summary>
    ''' Aggiorna le informazioni dell'area/variabili sulla griglia
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub memoryAreaToFrm()
        ' Rebuilds grd from scratch: one row per register or coil address, then updateVar expands
        ' bit registers and writes each variable's mapping text. Scroll position and selection are
        ' restored afterwards, so a rebuild after a drop or a delete does not move the view.
        With Me.grd
            Dim orgPos As Point = .ScrollPosition
            Dim orgSel As C1.Win.C1FlexGrid.CellRange = .Selection
            ' Shrinking to the header row first discards every data row, including the bit rows
            ' inserted by an earlier updateVar and their UserData, so that the new count starts
            ' from plain rows.
            .Rows.Count = 1
            .Rows.Count = mMemoryArea.Length + 1
            Dim prefix As String = String.Empty
            ' Selects the conventional Modbus reference prefix for the area's data model; any
            ' other model leaves the prefix empty.
            Select Case mMemoryArea.Type
                Case Modbus.DataModel.HoldingRegister
                    prefix = "4x"
                Case Modbus.DataModel.InputRegister
                    prefix = "3x"
                Case Modbus.DataModel.Coils
                    prefix = "0x"
                Case Modbus.DataModel.DiscreteInput
                    prefix = "1x"
            End Select
            .SetData(0, 0, Landador.Risorse.TestiComuni.Indirizzo)
            Dim i As Integer
            ' Row i shows address i: in a holding register area row 7 reads "4x00007", with five
            ' digits zero-padded.
            For i = 1 To mMemoryArea.Length
                .SetData(i, 0, prefix & i.ToString("00000"))
                ' Column 0 UserData holds the numeric address, which getRowFromVar and both drop
                ' methods read instead of parsing the text.
                .SetUserData(i, 0, i)
            Next
            updateVar()
            .ScrollPosition = orgPos
            .Select(orgSel)
        End With
    End Sub
    ''' <summary>
    ''' Returns the mapping's first-side parameter text for a variable, or an empty string when the
    ''' variable has no mapping. As a side effect it advances the colour of the grdOPC row whose
    ''' UserData is that mapping's source, which is how updateVar counts uses per OPC source.
    ''' </summary>
    Private Function getOpcString(ByVal var As Landador.Modbus.Variable) As String
        If Me.mLandadorApplication.Progetto.DictionaryVars.ContainsKey(var) Then
            Dim m As Mapping.Mapping = Me.mLandadorApplication.Progetto.DictionaryVars(var)
            Dim ret As String = m.Map1.ParametersToString
            ' AE mappings are matched through their condition, DA and UA mappings through their
            ' item, which is the same object stored as UserData on grdOPC rows by updateOPC.
            If TypeOf (m.Map1) Is Mapping.OpcAeMap Then
                With CType(m.Map1, Mapping.OpcAeMap)
                    setSelected(.Condition)
                End With
            ElseIf TypeOf (m.Map1) Is Mapping.OpcDaMap Then
                With CType(m.Map1, Mapping.OpcDaMap)
                    setSelected(.Item)
                End With
            Else
                ' Any mapping that is neither AE nor DA is cast as a UA mapping.
                With CType(m.Map1, Mapping.OpcUaMap)
                    setSelected(.Item)
                End With
            End If
            Return ret
        Else
            Return String.Empty
        End If
    End Function
    ''' <summary>
    ''' Writes mapping text and green style onto the rows each variable occupies, and links those
    ''' rows to the variable through Rows.UserData.
    ''' </summary>
    Private Sub updateVar()
        With Me.grd
            .SetData(0, 1, "Item OPC")
            ' The OPC colours are reset first because each getOpcString call below advances a
            ' row's colour one step.
            setDeselected()
            Dim var As Landador.Modbus.Variable
            Dim cr As C1.Win.C1FlexGrid.CellRange
            Dim i As Integer
            Dim opcItem As String
            For Each var In mMemoryArea.Variables
                opcItem = getOpcString(var)
                Dim index As Integer = getRowFromVar(var)
                ' A variable that starts past the area's last register has no row to show it on.
                If index >= .Rows.Count Then Continue For

                ' In a register area the first bit variable on a register turns its single row
                ' into 16 rows, one per bit. Column 1 UserData on the original row marks the
                ' register as already expanded, so later bit variables on the same register reuse
                ' the rows.
                If mMemoryArea.IsRegisterArea AndAlso var.DataType = Landador.Modbus.ModbusSlaveDataType.Bit Then
                    'Controllo se è già presente lo schema per un BIT
                    If Me.grd.GetUserData(index, 1) Is Nothing Then
                        'Devo aggiungere lo schema
                        .Rows.InsertRange(index + 1, 15)
                        ' Example: register 4x00010 on row 10 becomes rows 10 to 25, labelled
                        ' 4x00010:00 to 4x00010:15, and each row holds its bit number in column 1
                        ' UserData.
                        .SetUserData(index, 1, 0)
                        Dim str As String = .GetDataDisplay(index, 0)
                        .SetData(index, 0, str & ":00")
                        For i = 1 To 15
                            .SetData(index + i, 0, str & ":" & i.ToString("00"))
                            ' Bit rows copy the register's address into column 0 UserData so
                            ' address lookups and drops treat them as part of that register.
                            .SetUserData(index + i, 0, Me.grd.GetUserData(index, 0))
                            .SetUserData(index + i, 1, i)
                        Next
                    End If
                    ' A variable with Bit 3 on that register lands on row 13.
                    index += var.Bit
                    cr = .GetCellRange(index, 1)
                    cr.Style = Me.mCsGrdGreen
                    .SetData(index, 1, opcItem)
                    .Rows(index).UserData = var
                Else
                    ' A variable that is not a bit covers NumElements consecutive rows, and each
                    ' of those rows points to it through Rows.UserData. One that runs past the
                    ' area's end fills the rows there are.
                    For i = 0 To Math.Min(var.NumElements, .Rows.Count - index) - 1
                        cr = .GetCellRange(index + i, 1)
                        cr.Style = Me.mCsGrdGreen
                        .SetData(index + i, 1, opcItem)
                        .Rows(index + i).UserData = var
                    Next
                End If
            Next
        End With
    End Sub
    ''' <summary>
    ''' Starts at 1 so the header row keeps its own style.
    ''' </summary>
    Private Sub setDeselected()
        With Me.grdOPC
            Dim i As Integer
            For i = 1 To .Rows.Count - 1
                .Rows(i).Style = .Styles.Normal
            Next
        End With
    End Sub
    ''' <summary>
    ''' Matches rows by reference to the source object, not by text. Each call moves a matching row
    ''' one step: Normal to Green, Green to Yellow, and anything else to Red, so three or more uses
    ''' stay Red.
    ''' </summary>
    Private Sub setSelected(ByVal item As Object)
        With Me.grdOPC
            Dim i As Integer
            For i = 1 To .Rows.Count - 1
                With .Rows(i)
                    If CObj(.UserData) Is item Then
                        If .Style.Name = "Normal" Then
                            .Style = Me.mCsGrdOpcGreen
                        ElseIf .Style.Name = "Green" Then
                            .Style = Me.mCsGrdOpcYellow
                        Else
                            .Style = Me.mCsGrdOpcRed
                        End If
                    End If
                End With
            Next
        End With
    End Sub
    Private Function getRowFromVar(ByVal var As Landador.Modbus.Variable) As Integer
        Dim i As Integer
        ' A row index is never below its address, since row i starts as address i and expansions
        ' only push rows down, so the search starts there. An expanded register is found at its
        ' :00 row. An address that no row holds gives Rows.Count.
        For i = var.AddressBase1 To Me.grd.Rows.Count - 1
            If CUShort(Me.grd.GetUserData(i, 0)) = var.AddressBase1 Then
                Exit For
            End If
        Next
        Return i
    End Function

    ''' <summary>
    ''' Aggiunge le possibili proprietà da associare ad una variabile MB ad opc.
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub addLbProperty()
        ' Register areas offer every ConnectedProperties value, in enum order; bit areas offer
        ' only Value.
        If Me.mMemoryArea.IsRegisterArea Then
            Dim proprieta As Landador.Mapping.ConnectedProperties
            For Each proprieta In [Enum].GetValues(GetType(Landador.Mapping.ConnectedProperties))
                Me.lbProperty.Items.Add(proprieta.ToString)
            Next
        Else
            Me.lbProperty.Items.Add(Landador.Mapping.ConnectedProperties.Value.ToString)
        End If
        ' The first entry is checked, so a drop always has at least one property unless the user
        ' clears it.
        Me.lbProperty.SetItemChecked(0, True)
    End Sub
    ''' <summary>
    ''' Aggiorna le informazioni visualizzate sulla griglia opc
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub updateOPC()
        ' Fills grdOPC in two passes. The first pass counts every DA item, AE condition and UA
        ' item to size the grid. The second pass writes only the sources whose data type the
        ' configuration allows for this area type, and the grid is then shrunk to the rows
        ' actually used.
        Dim prj As Landador.Driver.Project = Me.mLandadorApplication.Progetto
        Dim server As Landador.OPC.DA.OPCServerDA
        Dim srvAE As Landador.OPC.AE.OPCServerAE
        Dim group As Landador.OPC.DA.OPCGroup
        Dim sub1 As Landador.OPC.AE.Subscription
        Dim item As Landador.OPC.DA.OPCItem
        Dim condition As Landador.OPC.AE.Condition
        Dim sessioneUA As Landador.OPCUA.SessionUA
        Dim subUA As Landador.OPCUA.SubscriptionUA
        Dim itemUA As Landador.OPCUA.ItemUA
        Dim ii As Integer

        'Conto gli item opc
        ii = 0
        ' This count is an upper bound: sources rejected by the type filter below leave rows
        ' unused.
        For Each server In prj.ServersDA
            For Each group In server.Groups
                ii += group.Items.Count
            Next
        Next
        For Each srvAE In prj.ServersAE
            For Each sub1 In srvAE.Subscriptions
                ii += sub1.Conditions.Count
            Next
        Next
        For Each sessioneUA In prj.ProjectUA.Sessions
            For Each subUA In sessioneUA.Subscriptions
                ii += subUA.Items.Count
            Next
        Next
        ' Plus one for the header row.
        Me.grdOPC.Rows.Count = ii + 1

        ' The next grdOPC row to fill; it starts under the header and ends one past the last
        ' filled row.
        Dim clientHandle As Integer = 1
        Dim tipo As VarEnum
        For Each server In prj.ServersDA
            For Each group In server.Groups
                For Each item In group.Items
                    ' A DA item shows its requested type, or the server's canonical type when no
                    ' type was requested.
                    If item.RequestedDataType = VarEnum.VT_EMPTY Then
                        tipo = item.CanonicalDataType
                    Else
                        tipo = item.RequestedDataType
                    End If
                    Dim tipod As Landador.Modbus.ModbusSlaveDataType = SharedFunctions.VarEnumToDatatype(tipo)
                    ' The lookup pairs the Modbus data type with the area type (PLC type 0); a
                    ' missing entry means the item cannot be mapped here and gets no row.
                    If ModbusUIConfig.Config.Definition.TipoDati.FindByIDTipoDatiIDAreaIDTipoPLC(CInt(tipod), CInt(mMemoryArea.Type), 0) Is Nothing Then Continue For
                    With Me.grdOPC
                        ' Row UserData holds the source object itself; setSelected and the drop
                        ' methods depend on it.
                        .Rows(clientHandle).UserData = item
                        .SetData(clientHandle, 0, server.ServerName)
                        .SetData(clientHandle, 1, group.Name)
                        .SetData(clientHandle, 2, item.ItemID)
                        .SetData(clientHandle, 3, OPC.UtilityOPC.VarEnumToString(tipo))
                    End With
                    clientHandle += 1
                Next
            Next
        Next
        ' AE conditions are listed without the type filter and always shown as boolean.
        For Each srvAE In prj.ServersAE
            For Each sub1 In srvAE.Subscriptions
                For Each condition In sub1.Conditions
                    With Me.grdOPC
                        .Rows(clientHandle).UserData = condition

                        ' The owning subscription is kept in column 0 UserData because an AE
                        ' mapping needs both subscription and condition, and the row's UserData
                        ' holds only the condition.
                        .SetUserData(clientHandle, 0, sub1)
                        .SetData(clientHandle, 0, srvAE.ServerName)
                        .SetData(clientHandle, 1, sub1.Name)
                        .SetData(clientHandle, 2, condition.Source)
                        .SetData(clientHandle, 3, OPC.UtilityOPC.VarEnumToString(VarEnum.VT_BOOL))
                    End With
                    clientHandle += 1
                Next
            Next
        Next

        For Each sessioneUA In prj.ProjectUA.Sessions
            For Each subUA In sessioneUA.Subscriptions
                For Each itemUA In subUA.Items

                    ' A UA item's type is read from the type info of its current value.
                    Dim type As Global.Opc.Ua.TypeInfo = itemUA.Value.WrappedValue.TypeInfo

                    Dim tipod As Integer = Landador.SharedFunctions.BuildInTypeToDatatype(type)
                    If Landador.ModbusUIConfig.Config.Definition.TipoDati.FindByIDTipoDatiIDAreaIDTipoPLC(tipod, CInt(Me.mMemoryArea.Type), 0) Is Nothing Then Continue For

                    With Me.grdOPC
                        .Rows(clientHandle).UserData = itemUA
                        .SetData(clientHandle, 0, sessioneUA.Name)
                        .SetData(clientHandle, 1, subUA.Name)

                        .SetData(clientHandle, 2, itemUA.FullName)

                        .SetData(clientHandle, 3, OPCUA.Utility.FormUtils.TypeInfoToString(type))

                    End With
                    clientHandle += 1
                Next
            Next
        Next


        ' Drops the unused rows: 10 sources counted with 3 rejected gives 11 rows at first and 8
        ' here.
        Me.grdOPC.Rows.Count = clientHandle
    End Sub

#End Region
#End Region
#Region " Drag"
    ''' <summary>
    ''' A left press on a row that is already selected cancels the grid's own mouse handling, so a
    ''' multi-row selection survives until it is clear whether the user is dragging or just
    ''' clicking.
    ''' </summary>
    Private Sub grdOPC_BeforeMouseDown(ByVal sender As Object, ByVal e As C1.Win.C1FlexGrid.BeforeMouseDownEventArgs) Handles grdOPC.BeforeMouseDown
        If e.Button = MouseButtons.Left Then
            Dim gr As Integer = Me.grdOPC.MouseRow
            If gr > -1 Then
                If Me.grdOPC.Rows(gr).Selected Then
                    'Pronto per drag&drop
                    mPtDownOPC = New Point(e.X, e.Y)
                    e.Cancel = True
                End If
            End If
            ' Arms the drag only when the press was cancelled above; a press on an unselected row
            ' lets the grid select normally.
            mCheckingDragOPC = e.Cancel
        Else
            'Annullato
            mCheckingDragOPC = False
        End If
    End Sub
    Private Sub grdOPC_MouseMove(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles grdOPC.MouseMove
        If mCheckingDragOPC Then
            ' The move is measured as the sum of the horizontal and vertical distance: 3 pixels
            ' right and 3 down gives 6, which starts a drag.
            Dim delta As Integer = Math.Abs(mPtDownOPC.X - e.X) + Math.Abs(mPtDownOPC.Y - e.Y)
            If delta > 5 Then
                ' The payload is only the text "OPC"; the drop reads the actual sources from
                ' grdOPC's current selection.
                Me.DoDragDrop("OPC", DragDropEffects.Move)
                mCheckingDragOPC = False
            End If
        End If
    End Sub
    ''' <summary>
    ''' A release without a drag completes the click that mouse-down cancelled: Ctrl or Shift
    ''' toggles the row's selection, otherwise the row becomes the current row.
    ''' </summary>
    Private Sub grdOPC_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles grdOPC.MouseUp
        If mCheckingDragOPC Then
            Dim gr As Integer = Me.grdOPC.MouseRow
            If (Control.ModifierKeys And (Keys.Control Or Keys.Shift)) <> 0 Then
                Me.grdOPC.Rows(gr).Selected = Not Me.grdOPC.Rows(gr).Selected
            Else
                Me.grdOPC.Row = gr
            End If
            mCheckingDragOPC = False
        End If
    End Sub

    ''' <summary>
    ''' Same press handling as grdOPC, for moving variables already placed in grd.
    ''' </summary>
    Private Sub grd_BeforeMouseDown(ByVal sender As Object, ByVal e As C1.Win.C1FlexGrid.BeforeMouseDownEventArgs) Handles grd.BeforeMouseDown
        If e.Button = MouseButtons.Left Then
            Dim gr As Integer = Me.grd.MouseRow
            If gr > -1 AndAlso Me.grd.Rows(gr).Selected Then
                'Pronto per drag&drop
                mPtDown = New Point(e.X, e.Y)
                e.Cancel = True
            End If
        End If
        ' For a non-left button e.Cancel is not set here, so the drag state is cleared.
        mCheckingDrag = e.Cancel
    End Sub
    Private Sub grd_MouseMove(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles grd.MouseMove
        If mCheckingDrag Then
            Dim delta As Integer = Math.Abs(mPtDown.X - e.X) + Math.Abs(mPtDown.Y - e.Y)
            If delta > 5 Then
                ' The payload "Var" marks a move of grd's own selected variables.
                Me.DoDragDrop("Var", DragDropEffects.Move)
                mCheckingDrag = False
            End If
        End If
    End Sub
    Private Sub grd_MouseUp(ByVal sender As Object, ByVal e As MouseEventArgs) Handles grd.MouseUp
        If mCheckingDrag Then
            Dim gr As Integer = Me.grd.MouseRow
            If (Control.ModifierKeys And (Keys.Control Or Keys.Shift)) <> 0 Then
                Me.grd.Rows(gr).Selected = Not Me.grd.Rows(gr).Selected
            Else
                Me.grd.Row = gr
            End If
            mCheckingDrag = False
        End If
    End Sub
    ''' <summary>
    ''' The text payload tells which grid the drag came from: "OPC" creates new mappings, anything
    ''' else moves existing variables.
    ''' </summary>
    Private Sub grd_DragDrop(ByVal sender As Object, ByVal e As System.Windows.Forms.DragEventArgs) Handles grd.DragDrop
        If e.Data.GetData(GetType(String)).ToString = "OPC" Then
            Me.dragDropOPC()
        Else
            Me.dragDropVar()
        End If
        Me.mLandadorApplication.FormMain.AggiornaGrids(True)
    End Sub
    ''' <summary>
    ''' Creates one variable and mapping for each selected OPC row and each checked property, placed
    ''' one after another from the drop row's address and bit. A first pass measures how far the new
    ''' block reaches; variables already inside that range are deleted, then the block is created
    ''' and grd is rebuilt.
    ''' </summary>
    Private Sub dragDropOPC()
        'Drag & Drop dal grid degli item opc al grid delle variabili, associo gli item selezionati a partire dalla riga su cui è stato effettuato il drop
        With Me.grd
            Dim ii As Integer = .MouseRow
            Dim r As C1.Win.C1FlexGrid.Row
            Dim rr As Integer

            Dim obj As Object
            Dim [var] As Landador.Modbus.Variable
            Dim itemopc As Landador.OPC.DA.OPCItem
            Dim condition As Landador.OPC.AE.Condition
            Dim sub1 As Landador.OPC.AE.Subscription

            Dim itemproperty As Landador.Mapping.ConnectedProperties

            Dim tipoVar As VarEnum
            Dim tipoDato As Landador.Modbus.ModbusSlaveDataType
            Dim numElements As Integer
            Dim linkFirstBit As Boolean = False

            Dim itemuauopc As Landador.OPCUA.ItemUA

            Dim varUAType As Global.Opc.Ua.TypeInfo


            'Indirizzo della prima variabile da creare
            Dim clientAddress As UInt16 = CUShort(.GetUserData(ii, 0))
            Dim addressCalc As Integer = 0
            Dim actualclientBit As Integer
            Dim preClientBit As Integer
            Dim append As Boolean = True

            'Determino l'indirizzo dove inizio ad effetuare in inserimento delle nuove variabili
            'prima variabile da associare
            '--------------------------------------------
            ' Calcolo se è necessaria la creazione di un nuovo indirizzo che va localizzato nella lista delle variabili 
            ' per l'area modbus, se devo inserire variabili di tipo bit (InputStatus-Coils) o WORD (semplici o array) in 
            ' un area di registri bisogna garantire che i valori verrrano memorizzati effettivamente nell'area dei registri,
            ' quindi per le variabili di tipo BitStato, bisogna determinare se queste stanno già puntando su una giusta variabile 
            ' di tipo bit, nel caso in cui l'ultima correlata con il registro corrente contiene dei bit liberi in coda questa viene
            ' usata, in caso contrario verrà creata una nuova variabile, inoltre è verificato che la nuova sia inserita sul primo
            ' bit disponibile.
            '--------------------------------------------
            If .GetUserData(ii, 1) Is Nothing Then
                preClientBit = 0
            Else
                preClientBit = CInt(.GetUserData(ii, 1))
            End If
            ' Both bit counters start at the drop row's bit, or 0 on an unexpanded row;
            ' preClientBit is used only for measuring the range, and actualclientBit for placing
            ' the variables.
            actualclientBit = preClientBit
            ' First pass: it only sums the registers the block will use into addressCalc and
            ' clears append when any entry is not a single bit.
            For Each r In Me.grdOPC.Rows.Selected
                obj = r.UserData
                If TypeOf obj Is OPC.DA.OPCItem Then
                    itemopc = CType(obj, OPC.DA.OPCItem)
                    For Each obj In Me.lbProperty.CheckedItems
                        itemproperty = CType([Enum].Parse(GetType(Landador.Mapping.ConnectedProperties), obj.ToString), Landador.Mapping.ConnectedProperties)
                        tipoVar = SharedFunctions.DAConnectedPropertiesToVarEnum(itemopc, itemproperty)
                        tipoDato = SharedFunctions.VarEnumToDatatype(tipoVar)
                        numElements = ModbusUIConfig.Config.Definition.ElencoTipoDati.FindByID(CInt(tipoDato)).NumElem
                        ' The register count is the type's per-element size times the element
                        ' count: a type taking 2 registers with 10 elements uses 20.
                        numElements *= getElementNumber(itemopc, tipoVar)
                        ' Bits in a register area pack 16 to a register; only a completed register
                        ' adds to addressCalc.
                        If Me.mMemoryArea.IsRegisterArea AndAlso tipoDato = Modbus.ModbusSlaveDataType.Bit Then
                            preClientBit += 1
                            If preClientBit = 16 Then
                                preClientBit = 0
                                addressCalc += 1
                            End If
                        ElseIf Me.mMemoryArea.IsRegisterArea AndAlso tipoDato = Modbus.ModbusSlaveDataType.ArrayBit Then
                            preClientBit = 0
                            addressCalc += CInt(Math.Ceiling(numElements / 16))
                        Else
                            ' Any word-sized entry means the drop overwrites whole registers, not
                            ' only free bits.
                            append = False
                            addressCalc += numElements
                            If preClientBit > 0 Then preClientBit = 0
                        End If
                    Next
                ElseIf TypeOf obj Is OPC.AE.Condition Then
                    condition = CType(obj, OPC.AE.Condition)
                    For Each obj In Me.lbProperty.CheckedItems
                        itemproperty = CType([Enum].Parse(GetType(Landador.Mapping.ConnectedProperties), obj.ToString), Landador.Mapping.ConnectedProperties)
                        tipoVar = SharedFunctions.ConnectedPropertiesToVarEnum(itemproperty)
                        tipoDato = SharedFunctions.VarEnumToDatatype(tipoVar)
                        numElements = ModbusUIConfig.Config.Definition.ElencoTipoDati.FindByID(CInt(tipoDato)).NumElem
                        If Me.mMemoryArea.IsRegisterArea AndAlso tipoDato = Modbus.ModbusSlaveDataType.Bit Then
                            preClientBit += 1
                            If preClientBit = 16 Then
                                preClientBit = 0
                                addressCalc += 1
                            End If
                        Else
                            append = False
                            addressCalc += numElements
                            If preClientBit > 0 Then addressCalc += 1
                        End If
                    Next
                Else

                    itemuauopc = CType(obj, OPCUA.ItemUA)
                    For Each obj In Me.lbProperty.CheckedItems

                        itemproperty = CType([Enum].Parse(GetType(Landador.Mapping.ConnectedProperties), obj.ToString), Landador.Mapping.ConnectedProperties)
                        varUAType = SharedFunctions.UAConnectedPropertiesToTypeInfo(itemuauopc, itemproperty)
                        tipoDato = SharedFunctions.BuildInTypeToDatatype(varUAType)
                        numElements = ModbusUIConfig.Config.Definition.ElencoTipoDati.FindByID(CInt(tipoDato)).NumElem
                        numElements *= getElementNumber(itemuauopc, varUAType)
                        If Me.mMemoryArea.IsRegisterArea AndAlso tipoDato = Modbus.ModbusSlaveDataType.Bit Then
                            preClientBit += 1
                            If preClientBit = 16 Then
                                preClientBit = 0
                                addressCalc += 1
                            End If
                        ElseIf Me.mMemoryArea.IsRegisterArea AndAlso tipoDato = Modbus.ModbusSlaveDataType.ArrayBit Then
                            preClientBit = 0
                            addressCalc += CInt(Math.Ceiling(numElements / 16))
                        Else
                            append = False
                            addressCalc += numElements
                            If preClientBit > 0 Then preClientBit = 0
                        End If
                    Next
                End If
            Next
            'Fine Calcolo aggiunta  address nel caso di variabili bit
            '----------------------------------------------------------

            rr = ii
            'Calcolo se devo eliminare delle variabili dall'area
            If Not append AndAlso .GetUserData(rr, 1) IsNot Nothing Then
                ' When whole registers are overwritten and the drop is on a bit row, the clearing
                ' starts from that register's :00 row, so every bit variable on it is removed:
                ' dropping on :05 steps back 5 rows.
                rr -= CInt(.GetUserData(rr, 1))
            End If
            ' The loop always clears the drop row, then continues while the next row's address is
            ' below the first address past the new block. A variable covering several rows is met
            ' several times, but eliminaVariabile ignores one that is already gone.
            Do
                obj = .Rows(rr).UserData
                If obj IsNot Nothing Then
                    [var] = CType(obj, Landador.Modbus.Variable)
                    eliminaVariabile([var])
                End If
                rr += 1
            Loop While rr < .Rows.Count AndAlso CShort(.GetUserData(rr, 0)) < (clientAddress + addressCalc)

            'Devo aggiungere le variabili coinvolte
            For Each r1 As C1.Win.C1FlexGrid.Row In Me.grdOPC.Rows.Selected
                ' Second pass: it builds the variables with the same size rules as the first pass,
                ' so their addresses stay within the range just cleared.
                obj = r1.UserData
                If TypeOf obj Is OPC.DA.OPCItem Then
                    itemopc = CType(obj, OPC.DA.OPCItem)
                    For Each obj In Me.lbProperty.CheckedItems
                        itemproperty = CType([Enum].Parse(GetType(Landador.Mapping.ConnectedProperties), obj.ToString), Landador.Mapping.ConnectedProperties)

                        tipoVar = SharedFunctions.DAConnectedPropertiesToVarEnum(itemopc, itemproperty)
                        tipoDato = SharedFunctions.VarEnumToDatatype(tipoVar)
                        numElements = ModbusUIConfig.Config.Definition.ElencoTipoDati.FindByID(CInt(tipoDato)).NumElem

                        ' An entry that is not a bit and follows packed bits starts on the next
                        ' register at bit 0 when the bits left a register partly filled.
                        If linkFirstBit AndAlso tipoDato <> Modbus.ModbusSlaveDataType.Bit Then
                            If actualclientBit > 0 Then clientAddress += CUShort(1)
                            actualclientBit = 0
                        End If

                        ' Each variable gets a fresh name from the area and the current address;
                        ' Length holds the element count, not the register count.
                        [var] = New Landador.Modbus.Variable
                        With [var]
                            .Name = SharedFunctions.GetVarName(Me.mMemoryArea)
                            .AddressBase1 = clientAddress
                            .DataType = tipoDato
                            .Length = getElementNumber(itemopc, tipoVar)
                            ' A bit takes the next free bit of the current register; after bit 15
                            ' the address moves on and the counter restarts at 0.
                            If Me.mMemoryArea.IsRegisterArea AndAlso tipoDato = Modbus.ModbusSlaveDataType.Bit Then
                                .Bit = actualclientBit
                                actualclientBit += 1
                                If actualclientBit = 16 Then
                                    actualclientBit = 0
                                    clientAddress += CUShort(1)
                                Else
                                    linkFirstBit = True
                                End If
                            ElseIf Me.mMemoryArea.IsRegisterArea AndAlso tipoDato = Modbus.ModbusSlaveDataType.ArrayBit Then
                                .Bit = 0
                                actualclientBit = 0
                                ' Uses the same register count as the first pass: Ceiling(Length /
                                ' 16).
                                clientAddress += CUShort(Math.Ceiling((.Length) / 16.0))
                            Else
                                ' Bit -1 marks a variable that is not placed on a single bit.
                                .Bit = -1
                                actualclientBit = 0
                                clientAddress += CUShort(numElements)
                            End If
                        End With
                        ' The variable, the Mappings list and DictionaryVars are updated together;
                        ' eliminaVariabile removes from all three, and getOpcString looks mappings
                        ' up by variable.
                        Me.mMemoryArea.Variables.Add([var])
                        Dim m As New Landador.Mapping.Mapping(New Landador.Mapping.OpcDaMap(itemopc, itemproperty), New Landador.Mapping.ModbusSlaveMap([var]))
                        Me.mLandadorApplication.Progetto.Mappings.Add(m)
                        Me.mLandadorApplication.Progetto.DictionaryVars.Add([var], m)
                    Next
                ElseIf TypeOf obj Is OPC.AE.Condition Then
                    condition = CType(obj, OPC.AE.Condition)
                    ' The subscription stored by updateOPC in column 0 UserData of the same grdOPC
                    ' row.
                    sub1 = CType(Me.grdOPC.GetUserData(r1.Index, 0), OPC.AE.Subscription)
                    For Each obj In Me.lbProperty.CheckedItems
                        itemproperty = CType([Enum].Parse(GetType(Landador.Mapping.ConnectedProperties), obj.ToString), Landador.Mapping.ConnectedProperties)

                        tipoVar = SharedFunctions.ConnectedPropertiesToVarEnum(itemproperty)
                        tipoDato = SharedFunctions.VarEnumToDatatype(tipoVar)
                        numElements = ModbusUIConfig.Config.Definition.ElencoTipoDati.FindByID(CInt(tipoDato)).NumElem

                        ' AE entries that are not bits always move to the next register after
                        ' packed bits.
                        If linkFirstBit AndAlso tipoDato <> Modbus.ModbusSlaveDataType.Bit Then
                            actualclientBit = 0
                            clientAddress += CUShort(1)
                        End If

                        [var] = New Landador.Modbus.Variable
                        With [var]
                            .Name = SharedFunctions.GetVarName(Me.mMemoryArea)
                            .AddressBase1 = clientAddress
                            .DataType = tipoDato
                            If Me.mMemoryArea.IsRegisterArea AndAlso tipoDato = Modbus.ModbusSlaveDataType.Bit Then
                                .Bit = actualclientBit
                                actualclientBit += 1
                                If actualclientBit = 16 Then
                                    actualclientBit = 0
                                    clientAddress += CUShort(1)
                                Else
                                    linkFirstBit = True
                                End If
                            Else
                                .Bit = -1
                                actualclientBit = 0
                                clientAddress += CUShort(numElements)
                            End If
                        End With
                        Me.mMemoryArea.Variables.Add([var])
                        Dim m As New Landador.Mapping.Mapping(New Landador.Mapping.OpcAeMap(sub1, condition, itemproperty), New Landador.Mapping.ModbusSlaveMap([var]))
                        Me.mLandadorApplication.Progetto.Mappings.Add(m)
                        Me.mLandadorApplication.Progetto.DictionaryVars.Add([var], m)
                    Next
                Else
                    ' A UA item follows the DA rules, with sizes taken from its type info instead
                    ' of a VarEnum.
                    itemuauopc = CType(obj, OPCUA.ItemUA)
                    For Each obj In Me.lbProperty.CheckedItems
                        itemproperty = CType([Enum].Parse(GetType(Landador.Mapping.ConnectedProperties), obj.ToString), Landador.Mapping.ConnectedProperties)

                        varUAType = SharedFunctions.UAConnectedPropertiesToTypeInfo(itemuauopc, itemproperty)
                        tipoDato = SharedFunctions.BuildInTypeToDatatype(varUAType)
                        numElements = ModbusUIConfig.Config.Definition.ElencoTipoDati.FindByID(CInt(tipoDato)).NumElem

                        If linkFirstBit AndAlso tipoDato <> Modbus.ModbusSlaveDataType.Bit Then
                            If actualclientBit > 0 Then clientAddress += CUShort(1)
                            actualclientBit = 0
                        End If

                        [var] = New Landador.Modbus.Variable
                        With [var]
                            .Name = SharedFunctions.GetVarName(Me.mMemoryArea)
                            .AddressBase1 = clientAddress
                            .DataType = tipoDato
                            .Length = getElementNumber(itemuauopc, varUAType)
                            If Me.mMemoryArea.IsRegisterArea AndAlso tipoDato = Modbus.ModbusSlaveDataType.Bit Then
                                .Bit = actualclientBit
                                actualclientBit += 1
                                If actualclientBit = 16 Then
                                    actualclientBit = 0
                                    clientAddress += CUShort(1)
                                Else
                                    linkFirstBit = True
                                End If
                            ElseIf Me.mMemoryArea.IsRegisterArea AndAlso tipoDato = Modbus.ModbusSlaveDataType.ArrayBit Then
                                .Bit = 0
                                actualclientBit = 0
                                clientAddress += CUShort(Math.Ceiling((.Length) / 16.0))
                            Else
                                .Bit = -1
                                actualclientBit = 0
                                clientAddress += CUShort(numElements)
                            End If
                        End With
                        Me.mMemoryArea.Variables.Add([var])
                        Dim m As New Landador.Mapping.Mapping(New Landador.Mapping.OpcUaMap(itemuauopc, itemproperty), New Landador.Mapping.ModbusSlaveMap([var]))
                        Me.mLandadorApplication.Progetto.Mappings.Add(m)
                        Me.mLandadorApplication.Progetto.DictionaryVars.Add([var], m)
                    Next
                End If
            Next
            ' The drop row is reselected before the rebuild, which restores that selection.
            .Select(ii, 0)
            Me.memoryAreaToFrm()
            Me.mLandadorApplication.Modificato = True
            Me.mLandadorApplication.FormMain.AggiornaGrids(False)
        End With
    End Sub
    ''' <summary>
    ''' Moves the variables selected in grd to the drop row: it measures their span, removes other
    ''' variables in the target range, then gives each moved variable new consecutive addresses and
    ''' bits in selection order. The variables keep their mappings, since only their address and bit
    ''' change.
    ''' </summary>
    Private Sub dragDropVar()
        With Me.grd
            Dim ii As Integer = .MouseRow
            Dim r As C1.Win.C1FlexGrid.Row
            Dim rr As Integer
            Dim obj As Object
            Dim [var] As Landador.Modbus.Variable
            Dim tipoDato As Landador.Modbus.ModbusSlaveDataType
            Dim numElements As Integer
            Dim linkFirstBit As Boolean = False


            'Indirizzo della prima variabile da creare
            Dim clientAddress As UInt16 = CUShort(.GetUserData(ii, 0))
            Dim addressCalc As Integer = 0
            Dim actualclientBit As Integer
            Dim preClientBit As Integer
            Dim append As Boolean = True

            ' The distinct variables to move, in the order they are first met in the selection.
            Dim lsv As New List(Of Landador.Modbus.Variable)

            'Determino l'indirizzo dove inizio ad effetuare in inserimento delle nuove variabili
            'prima variabile da associare
            '--------------------------------------------
            ' Calcolo se è necessaria la creazione di un nuovo indirizzo che va localizzato nella lista delle variabili 
            ' per l'area modbus, se devo inserire variabili di tipo bit (InputStatus-Coils) o WORD (semplici o array) in 
            ' un area di registri bisogna garantire che i valori verrrano memorizzati effettivamente nell'area dei registri,
            ' quindi per le variabili di tipo BitStato, bisogna determinare se queste stanno già puntando su una giusta variabile 
            ' di tipo bit, nel caso in cui l'ultima correlata con il registro corrente contiene dei bit liberi in coda questa viene
            ' usata, in caso contrario verrà creata una nuova variabile, inoltre è verificato che la nuova sia inserita sul primo
            ' bit disponibile.
            '--------------------------------------------
            If .GetUserData(ii, 1) Is Nothing Then
                preClientBit = 0
            Else
                preClientBit = CInt(.GetUserData(ii, 1))
            End If
            actualclientBit = preClientBit
            For Each r In .Rows.Selected
                ' A variable that spans several selected rows is counted once.
                If r.UserData IsNot Nothing AndAlso Not lsv.Contains(CType(r.UserData, Landador.Modbus.Variable)) Then
                    obj = r.UserData
                    [var] = CType(obj, Landador.Modbus.Variable)
                    lsv.Add([var])
                    If Me.mMemoryArea.IsRegisterArea AndAlso [var].DataType = Modbus.ModbusSlaveDataType.Bit Then
                        preClientBit += 1
                        If preClientBit = 16 Then
                            preClientBit = 0
                            addressCalc += 1
                        End If
                    Else
                        ' A word variable takes its NumElements registers, plus one more when it
                        ' follows a partly filled register.
                        append = False
                        addressCalc += [var].NumElements
                        If preClientBit > 0 Then addressCalc += 1
                    End If
                End If
            Next
            'Fine Calcolo aggiunta  address nel caso di variabili bit
            '----------------------------------------------------------


            rr = ii
            'Calcolo se devo eliminare delle variabili dall'area
            If Not append AndAlso .GetUserData(rr, 1) IsNot Nothing Then
                ' When whole registers are overwritten, the clearing starts from the :00 row of a
                ' bit register.
                rr -= CInt(.GetUserData(rr, 1))
            End If
            Do
                obj = .Rows(rr).UserData
                If obj IsNot Nothing Then
                    [var] = CType(obj, Landador.Modbus.Variable)
                    ' Variables being moved are kept, even when their old rows lie inside the
                    ' target range.
                    If Not lsv.Contains([var]) Then
                        eliminaVariabile([var])
                    End If
                End If
                rr += 1
            Loop While rr < .Rows.Count AndAlso CShort(.GetUserData(rr, 0)) < (clientAddress + addressCalc)

            'Devo riassociare le variabili coinvolte
            For Each v As Landador.Modbus.Variable In lsv
                Dim m As Landador.Mapping.Mapping = Me.mLandadorApplication.Progetto.DictionaryVars(v)

                ' Each variable keeps its type and size; only its address and bit are rewritten
                ' below.
                tipoDato = v.DataType
                numElements = CType(v, Landador.Modbus.Variable).NumElements

                ' After packed bits, a variable that is not a bit starts on the next register at
                ' bit 0.
                If linkFirstBit AndAlso tipoDato <> Modbus.ModbusSlaveDataType.Bit Then
                    actualclientBit = 0
                    clientAddress += CUShort(1)
                End If

                With v
                    ' A bit variable takes the next free bit; after bit 15 the address moves on.
                    ' Other variables get Bit -1 and advance the address by their size.
                    .AddressBase1 = clientAddress
                    If Me.mMemoryArea.IsRegisterArea AndAlso tipoDato = Modbus.ModbusSlaveDataType.Bit Then
                        .Bit = actualclientBit
                        actualclientBit += 1
                        If actualclientBit = 16 Then
                            actualclientBit = 0
                            clientAddress += CUShort(1)
                        Else
                            linkFirstBit = True
                        End If
                    Else
                        .Bit = -1
                        actualclientBit = 0
                        clientAddress += CUShort(numElements)
                    End If
                End With
            Next
            ' The grid is rebuilt from the new addresses.
            Me.memoryAreaToFrm()
            Me.mLandadorApplication.Modificato = True
            Me.mLandadorApplication.FormMain.AggiornaGrids(False)
        End With
    End Sub

    ''' <summary>
    ''' Returns 1 for scalars. Arrays and strings start at DefaultArrayLength. A string with a
    ''' current value uses its text length, and an empty string falls back to the default. An array
    ''' uses the length of its current value, and fewer than 2 elements fall back to the default.
    ''' </summary>
    Private Function getElementNumber(ByVal item As OPC.DA.OPCItem, ByVal type As VarEnum) As Integer
        ' Example: a VT_BSTR item whose value is a 5-character string gives 5. A string item with
        ' no value goes through the array branch, where TryCast fails and the default stays.
        Dim size As Integer = 1
        If OPC.UtilityOPC.VarEnumIsArray(type) OrElse type = VarEnum.VT_BSTR Then
            size = Me.mLandadorApplication.Progetto.DefaultArrayLength
            If item.Value Is Nothing = False AndAlso type = VarEnum.VT_BSTR Then
                size = item.Value.ToString.Length
                If size = 0 Then
                    size = Me.mLandadorApplication.Progetto.DefaultArrayLength
                End If
            Else
                Dim v As Array = TryCast(item.Value, Array)
                If v IsNot Nothing Then size = v.Length
                If size < 2 Then size = Me.mLandadorApplication.Progetto.DefaultArrayLength
            End If
        End If
        Return size
    End Function

    ''' <summary>
    ''' Same sizing as the DA overload, for UA type info: scalars give 1. Strings use their current
    ''' text length, and any other array value, such as the bytes of a ByteString, uses its length.
    ''' An empty string, a missing value or fewer than 2 elements keeps DefaultArrayLength.
    ''' </summary>
    Private Function getElementNumber(ByVal item As OPCUA.ItemUA, ByVal type As Global.Opc.Ua.TypeInfo) As Integer
        Dim size As Integer = 1

        ' A ValueRank other than -1 marks an array in OPC UA; ByteString and String are sized like
        ' arrays.
        If type.ValueRank <> -1 OrElse type.BuiltInType = Global.Opc.Ua.BuiltInType.ByteString OrElse type.BuiltInType = Global.Opc.Ua.BuiltInType.String Then
            size = Me.mLandadorApplication.Progetto.DefaultArrayLength
            If type.BuiltInType = Global.Opc.Ua.BuiltInType.String Then
                If item.Value.Value IsNot Nothing = True Then
                    size = item.Value.Value.ToString.Length
                End If
                If size = 0 Then
                    size = Me.mLandadorApplication.Progetto.DefaultArrayLength
                End If
            Else
                If item.Value.Value IsNot Nothing = True Then
                    Dim v As Array = TryCast(item.Value.Value, Array)
                    If v IsNot Nothing Then size = v.Length
                    If size < 2 Then size = Me.mLandadorApplication.Progetto.DefaultArrayLength
                End If
            End If
        End If
        Return size
    End Function

    ''' <summary>
    ''' Removes a variable together with its mapping. A variable with no mapping is left untouched,
    ''' so calling this again for the same variable does nothing.
    ''' </summary>
    Private Sub eliminaVariabile(ByVal var As Landador.Modbus.Variable)
        With Me.mLandadorApplication.Progetto
            If .DictionaryVars.ContainsKey(var) Then
                Dim map As Mapping.Mapping = .DictionaryVars(var)
                ' The mapping is taken out of the project list before it is disposed, and the
                ' dictionary entry is removed after it.
                .Mappings.Remove(map)
                map.Dispose()
                .DictionaryVars.Remove(var)
                ' The variable is removed from its own area's list, the one it references, not
                ' from mMemoryArea directly.
                var.MemoryArea.Variables.Remove(var)
            End If
        End With
    End Sub

    Private Sub grd_DragOver(ByVal sender As Object, ByVal e As System.Windows.Forms.DragEventArgs) Handles grd.DragOver
        ' Every drag over grd is accepted as a move; grd_DragDrop decides from the payload what
        ' the drop means.
        e.Effect = DragDropEffects.Move
    End Sub

    Private Sub btnHelp_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnHelp.Click
        ' The help topic is taken from the form's Tag.
        Me.mLandadorApplication.HTMLHelp.VisualizzaTopic(Me.Tag.ToString, Nothing)
    End Sub

    Private Sub btnClose_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnClose.Click
        Me.Close()
    End Sub

    Private Sub cmsElimina_Click(ByVal sender As Object, ByVal e As EventArgs) Handles cmsElimina.Click
        elimina()
    End Sub

    Private Sub cms_Opening(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles cms.Opening
        ' The context menu does not open when grd has no selected rows.
        e.Cancel = Me.grd.Rows.Selected.Count = 0
    End Sub
    ''' <summary>
    ''' Deletes the variable on each selected row; rows without one are skipped, and a variable
    ''' spread over several rows is removed only once. grd is then rebuilt from the remaining
    ''' variables.
    ''' </summary>
    Private Sub elimina()
        For Each r As C1.Win.C1FlexGrid.Row In Me.grd.Rows.Selected
            If r.UserData IsNot Nothing Then eliminaVariabile(CType(r.UserData, Landador.Modbus.Variable))
        Next
        Me.memoryAreaToFrm()
        Me.mLandadorApplication.Modificato = True
        Me.mLandadorApplication.FormMain.AggiornaGrids(False)
    End Sub

    ''' <summary>
    ''' The grid may never delete its own rows, because grd rows stand for addresses; a delete
    ''' request removes the selected variables instead.
    ''' </summary>
    Private Sub grd_BeforeDeleteRow(ByVal sender As Object, ByVal e As C1.Win.C1FlexGrid.RowColEventArgs) Handles grd.BeforeDeleteRow
        e.Cancel = True
        With Me.grd
            If .Selection.IsValid Then
                elimina()
            End If
        End With
    End Sub

    ''' <summary>
    ''' With automatic selection on, selecting OPC rows selects the grd rows mapped to them. Only
    ''' coloured (mapped) OPC rows build keys, and a grd row matches when its mapping text starts
    ''' with one. The view scrolls to the first match.
    ''' </summary>
    Private Sub grdOPC_SelChange(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles grdOPC.SelChange
        If Not mSelChange AndAlso Me.chkSelezioneAutomatica.Checked Then
            ' Set before touching grd so that grd_SelChange, raised by the changes below, returns
            ' at once.
            mSelChange = True
            With Me.grd
                Dim index As Integer
                For index = 1 To .Rows.Count - 1
                    .Rows(index).Selected = False
                Next
            End With
            With Me.grdOPC
                If .Selection.IsValid Then
                    Dim index1, index2 As Integer

                    'Calcolo gli elementi da selezionare
                    Dim lsStr As New List(Of String)
                    Dim str As String
                    For index1 = 1 To .Rows.Count - 1
                        With .Rows(index1)
                            If .Selected AndAlso .Style.Name <> "Normal" Then
                                ' The key is server, group and item, each followed by ItemSep, as
                                ' in "S|G|A1|".
                                lsStr.Add(.Grid.GetDataDisplay(index1, 0) & ItemSep & .Grid.GetDataDisplay(index1, 1) & ItemSep & .Grid.GetDataDisplay(index1, 2) & ItemSep)
                            End If
                        End With
                    Next
                    Dim ret2 As Integer = 0
                    If lsStr.Count > 0 Then
                        'Inizio a cercare gli elementi da selezionare

                        With Me.grd
                            For index1 = 1 To .Rows.Count - 1
                                If .Rows(index1).UserData Is Nothing = False Then
                                    str = .GetDataDisplay(index1, 1)
                                    For index2 = 0 To lsStr.Count - 1
                                        If str.StartsWith(lsStr(index2)) Then
                                            .Rows(index1).Selected = True
                                            ' Only the first matching grd row is kept for
                                            ' scrolling.
                                            If ret2 = 0 Then
                                                ret2 = index1
                                            End If
                                            Exit For
                                        End If
                                    Next
                                End If
                            Next
                        End With
                    End If
                    If ret2 > 0 Then
                        'Se c'è un elemento ci posiziono 
                        With grd
                            ' k is the negative offset of the target row from the first scrollable
                            ' row, in the same sign as ScrollPosition.Y. If the row lies above or
                            ' below the visible band, the view scrolls so that the row sits about
                            ' half a screen below the top.
                            Dim baseRow As Integer = .Rows.Fixed + .Rows.Frozen
                            Dim k As Integer = .Rows(baseRow).Top - .Rows(ret2).Top
                            If k > .ScrollPosition.Y OrElse k < (.ScrollPosition.Y - .ScrollableRectangle.Height) Then
                                .ScrollPosition = New Point(0, k + .ScrollableRectangle.Height \ 2)
                            End If
                        End With
                    End If
                End If
            End With
            mSelChange = False
        End If
    End Sub

    ''' <summary>
    ''' The reverse direction: selecting grd rows selects the OPC rows whose key starts the selected
    ''' rows' mapping text. ret2 ends on the last matching OPC row, and the view scrolls there.
    ''' </summary>
    Private Sub grd_SelChange(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles grd.SelChange
        If Not mSelChange AndAlso Me.chkSelezioneAutomatica.Checked Then
            mSelChange = True
            With Me.grdOPC
                Dim index As Integer
                For index = 1 To .Rows.Count - 1
                    .Rows(index).Selected = False
                Next
            End With
            With Me.grd
                If .Selection.IsValid Then
                    'Calcolo gli elementi da selezionare
                    Dim lsStr As New List(Of String)
                    Dim index1, index2 As Integer
                    For index1 = 1 To .Rows.Count - 1
                        With .Rows(index1)
                            ' Rows without mapping text are left out, so they cannot match every
                            ' OPC row through an empty prefix.
                            If .Selected AndAlso .Grid.GetDataDisplay(index1, 1).IsNotEmptyOrWhiteSpace Then
                                lsStr.Add(.Grid.GetDataDisplay(index1, 1))
                            End If
                        End With
                    Next
                    Dim ret2 As Integer = 0
                    If lsStr.Count > 0 Then
                        'Inizio a cercare gli elementi da selezionare
                        Dim str As String
                        With Me.grdOPC
                            For index1 = 1 To .Rows.Count - 1
                                str = .GetDataDisplay(index1, 0) & ItemSep & .GetDataDisplay(index1, 1) & ItemSep & .GetDataDisplay(index1, 2) & ItemSep
                                For index2 = 0 To lsStr.Count - 1
                                    ' The test is reversed from grdOPC_SelChange: the grd text
                                    ' must start with the OPC row's key.
                                    If lsStr(index2).StartsWith(str) Then
                                        .Rows(index1).Selected = True
                                        ret2 = index1
                                        Exit For
                                    End If
                                Next
                            Next
                        End With
                    End If
                    If ret2 > 0 Then
                        'Se c'è un elemento ci posiziono 
                        With grdOPC
                            Dim baseRow As Integer = .Rows.Fixed + .Rows.Frozen
                            Dim k As Integer = .Rows(baseRow).Top - .Rows(ret2).Top
                            ' Same visibility test and half-screen centring as in
                            ' grdOPC_SelChange, here on grdOPC.
                            If k > .ScrollPosition.Y OrElse k < (.ScrollPosition.Y - .ScrollableRectangle.Height) Then
                                .ScrollPosition = New Point(0, k + .ScrollableRectangle.Height \ 2)
                            End If
                        End With
                    End If
                End If
            End With
            mSelChange = False
        End If
    End Sub
#End Region
End Class
End Namespace
