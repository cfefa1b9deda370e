' Lets the user call one OPC UA method on a server object and see its outputs. Show reads the
' method's InputArguments and OutputArguments properties through the session into two lists. Those
' lists are bound to the input and output grids. The user edits the inputs, and the call button
' sends a single Call request and copies the returned values back into the output rows. Show must
' run before any handler, because they all read mSession. While the dialog is open, a
' SessionClosing subscription closes it if that session ends.
Imports System.Windows.Forms
Imports Opc.Ua
Imports Opc.Ua.Client
Imports Landador.OPCUA

Namespace Finestre
Friend Class frmCallMethod

   Private mSession As Session
   Private mMethodId As NodeId
   Private mObjectId As NodeId
   ''' <summary>
   ''' Reused across Show calls: updateArgument clears each list before refilling it, and each list
   ''' is a binding-source data source.
   ''' </summary>
   Private mInputArguments As New List(Of Argument)
   Private mOutputArguments As New List(Of Argument)


   Public Sub New()
      InitializeComponent()
   End Sub

   Public Overloads Sub Show(ByVal session As Session, ByVal objectId As NodeId, ByVal methodId As NodeId)

      If session Is Nothing Then Throw New ArgumentNullException("session")
      If methodId Is Nothing Then Throw New ArgumentNullException("methodId")

      ' Unsubscribes from the previous session so a reopened dialog listens only to the current
      ' one.
      If mSession IsNot Nothing Then RemoveHandler mSession.SessionClosing, AddressOf Session_Closing
      mSession = session
      AddHandler mSession.SessionClosing, AddressOf Session_Closing

      mObjectId = objectId
      mMethodId = methodId

      ' fetch the method node.

      Dim oType = TryCast(mSession.NodeCache.Find(mObjectId), Node)
      Dim nMethod = TryCast(mSession.NodeCache.Find(mMethodId), Node)

      ' load the arguments.
      If oType IsNot Nothing AndAlso nMethod IsNot Nothing Then
         ' The caption is set only when both nodes are in the node cache; otherwise the previous
         ' Text stays.
         Text = String.Format(Risorse.TestiLoc.Richiamo & "{0}.{1}", oType, nMethod)
      End If

      updateArgument(True)
      updateArgument(False)

      ' initialize the controls.
      bsInputArgument.DataSource = mInputArguments
      bsOutputArgument.DataSource = mOutputArguments

      ' ShowDialog blocks until the form closes, so the unsubscribe below runs afterwards. By then
      ' mSession is Nothing if Session_Closing already ran.
      ShowDialog()
      If mSession IsNot Nothing Then RemoveHandler mSession.SessionClosing, AddressOf Session_Closing
      BringToFront()
   End Sub

   ''' <summary>
   ''' Loads the argument definitions from the server for the current method.
   ''' </summary>
   Private Function updateArgument(ByVal inputArgs As Boolean) As Boolean

      Dim result As Boolean
      ' fetch the function node.
      Dim browseName As QualifiedName
      Dim arguments As List(Of Argument)
      If inputArgs Then
         browseName = "InputArguments"
         arguments = mInputArguments
      Else
         browseName = "OutputArguments"
         arguments = mOutputArguments
      End If

      ' Looks for a forward HasProperty child of the method, subtypes included, whose browse name
      ' is the one chosen above.
      Dim argumentsNode = TryCast(mSession.NodeCache.Find(mMethodId, ReferenceTypeIds.HasProperty, False, True, browseName), VariableNode)

      ' Cleared before the lookup, so a method without this property shows an empty grid rather
      ' than the previous method's rows.
      arguments.Clear()

      If argumentsNode Is Nothing Then
         result = False
      Else
         ' read the arguments.
         Dim argumentsValue As ExtensionObject() = TryCast(mSession.ReadValue(argumentsNode.NodeId).Value, ExtensionObject())

         If argumentsValue IsNot Nothing Then
            For ii As Integer = 0 To argumentsValue.Length - 1
               Dim arg = TryCast(argumentsValue(ii).Body, Argument)

               If arg IsNot Nothing Then

                  If arg.Value Is Nothing Then

                      ' Fills a starting value the user can edit, for example 0 for a scalar
                      ' Int32.
                      arg.Value = TypeInfo.GetDefaultValue(arg.DataType, arg.ValueRank, mSession.TypeTree)

                     If arg.Value Is Nothing Then
                         ' Fallback for structured types that have no type-tree default. The
                         ' encodeable factory supplies the CLR type: a scalar gets a new instance
                         ' wrapped in an ExtensionObject, and any other rank gets an empty array.
                         ' If no type is known, Value stays Nothing.
                         Dim sysType = mSession.MessageContext.Factory.GetSystemType(arg.DataType)
                         If sysType IsNot Nothing Then
                             If arg.ValueRank = ValueRanks.Scalar Then
                                 arg.Value = New ExtensionObject(Activator.CreateInstance(sysType))
                             Else
                                 arg.Value = New ExtensionObject() {}
                             End If
                         End If
                     End If
                  End If

                  ' Entries whose body is not an Argument are skipped, so list positions can
                  ' differ from the server's array.
                  arguments.Add(arg)
               End If
            Next
         End If

      End If
      Return result
   End Function

   Private Sub Session_Closing(sender As Object, e As EventArgs)
      ' Ignores closing events from other sessions. Clearing mSession before Close keeps Show from
      ' unsubscribing a second time.
      If ReferenceEquals(sender, mSession) Then
         RemoveHandler mSession.SessionClosing, AddressOf Session_Closing
         mSession = Nothing
         Close()
      End If
   End Sub

   Private Sub frm_Load(sender As Object, e As EventArgs) Handles Me.Load
   End Sub

   Private Sub btnClose_Click(sender As System.Object, e As System.EventArgs) Handles btnClose.Click
      Close()
   End Sub

   Private Sub btnRichiama_Click(sender As System.Object, e As System.EventArgs) Handles btnRichiama.Click
      Try
         ' build list of inputs to the function.

         Dim results As CallMethodResultCollection = Nothing
         Dim diagnosticInfos As DiagnosticInfoCollection = Nothing

         Dim inputArguments As VariantCollection = New VariantCollection()

         ' Inputs are sent in list order, which follows the server's InputArguments array.
         For Each arg In mInputArguments
             inputArguments.Add(New [Variant](getValue(arg)))
         Next

         Dim request As CallMethodRequest = New CallMethodRequest()

         request.ObjectId = mObjectId
         request.MethodId = mMethodId
         request.InputArguments = inputArguments

         Dim methodsToCall As CallMethodRequestCollection = New CallMethodRequestCollection()
         methodsToCall.Add(request)

         ' Only one request is sent, so only results(0) is read.
         Dim respHeader = mSession.Call(Nothing, methodsToCall, results, diagnosticInfos)

         If StatusCode.IsBad(results(0).StatusCode) Then
            ' Turns a bad status into an exception so the Catch below reports it.
            Throw ServiceResultException.Create(results(0).StatusCode, 0, diagnosticInfos, respHeader.StringTable)
         End If

         ' copy the outputs.
         Dim ii As Integer = 0
         ' Copies values by position and stops early if the server returned fewer outputs than
         ' were defined; extra returned values are ignored.
         For Each arg In mOutputArguments
             If ii = results(0).OutputArguments.Count Then Exit For
             arg.Value = results(0).OutputArguments(ii)
             ii += 1
         Next
         ' Refreshes the grid, since assigning arg.Value does not notify the binding.
         bsOutputArgument.ResetBindings(False)

         lblResult.ForeColor = SystemColors.ControlText
         lblResult.Text = Risorse.TestiLoc.MethodOK
      Catch ex As Exception
            lblResult.ForeColor = Color.Red
            lblResult.Text = Risorse.TestiLoc.MethodKO & ex.Message
      End Try
   End Sub

   Private Sub grd_OwnerDrawCell(sender As Object, e As C1.Win.C1FlexGrid.OwnerDrawCellEventArgs) Handles grdInput.OwnerDrawCell, grdOutput.OwnerDrawCell
      Dim grid = DirectCast(sender, C1.Win.C1FlexGrid.C1FlexGrid)

      If e.Row < grid.Rows.Fixed Then
         Return
      End If

      Dim arg = DirectCast(grid.Rows(e.Row).DataSource, Argument)

      ' Only the DataType column is rewritten. It shows the cached node or the raw NodeId, plus
      ' "[]" for a non-negative rank: rank 1 gives "Int32[]", rank -1 gives "Int32".
      If grid.Cols(e.Col).Name = "DataType" Then
         Dim cellText As String
         Dim foundNode = mSession.NodeCache.Find(arg.DataType)

         If foundNode IsNot Nothing Then
             cellText = String.Format("{0}", foundNode)
         Else
             cellText = String.Format("{0}", arg.DataType)
         End If

         If arg.ValueRank >= 0 Then
             cellText += "[]"
         End If

         e.Text = cellText
      End If
   End Sub

   Private Function getValue(ByVal arg As Argument) As Object


      ' Maps the argument's DataType and rank to a CLR type and converts the value's text to it,
      ' for example "42" to Integer 42 for a scalar Int32. If conversion fails, the value is
      ' returned unchanged; a Nothing value also lands in the Catch and comes back as Nothing.
      Dim builtIn As BuiltInType = TypeInfo.GetBuiltInType(arg.DataType, mSession.TypeTree)
      Dim sysType As Type = TypeInfo.GetSystemType(builtIn, arg.ValueRank)

      Try
         Return Convert.ChangeType(arg.Value.ToString(), sysType)
      Catch ex As Exception
         Return arg.Value
      End Try
   End Function


   Private Sub grdInput_CellButtonClick(ByVal sender As Object, ByVal e As C1.Win.C1FlexGrid.RowColEventArgs) Handles grdInput.CellButtonClick
      Dim grid = DirectCast(sender, C1.Win.C1FlexGrid.C1FlexGrid)

      If e.Row < grid.Rows.Fixed Then
         Return
      End If

      Dim arg = DirectCast(grid.Rows(e.Row).DataSource, Argument)

      ' A Nothing result is treated as cancel and leaves the value as it was.
      Dim newValue = ClientUtility.EditValue(mSession, arg.Value, arg.DataType, arg.ValueRank)

      If newValue IsNot Nothing Then
         arg.Value = newValue
         bsInputArgument.ResetBindings(False)
      End If
   End Sub

End Class
End Namespace
