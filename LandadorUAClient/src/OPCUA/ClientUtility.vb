Imports Opc.Ua
Imports Opc.Ua.Client
Imports Landador.Extensions

Namespace OPCUA

    ''' <summary>
    ''' Helpers of the address space browser and of the method call window: browsing with
    ''' continuation points, the icon key of a node, and a small editor for a value.
    ''' </summary>
    Public NotInheritable Class ClientUtility

        Private Sub New()
        End Sub

        ''' <summary>
        ''' Browses the nodes and returns all their references, following continuation points. On a
        ''' failure it throws when throwOnError is set, otherwise returns Nothing.
        ''' </summary>
        Public Shared Function Browse(session As Session, view As ViewDescription, nodesToBrowse As BrowseDescriptionCollection, throwOnError As Boolean) As ReferenceDescriptionCollection
            ' Any exception, including a failed validation, lands in the Catch. With throwOnError
            ' False the caller gets Nothing, not the references gathered so far.
            Try
                Dim references As New ReferenceDescriptionCollection()
                Dim results As BrowseResultCollection = Nothing
                Dim diagnosticInfos As DiagnosticInfoCollection = Nothing

                ' A zero limit leaves the number of references per node to the server, which may
                ' still return continuation points for the rest.
                session.Browse(Nothing, view, 0UI, nodesToBrowse, results, diagnosticInfos)
                ' The results are checked against the request list, so a count mismatch throws
                ' before any result is read by index.
                ClientBase.ValidateResponse(results, nodesToBrowse)
                ClientBase.ValidateDiagnosticInfos(diagnosticInfos, nodesToBrowse)

                Dim continuationPoints As New ByteStringCollection()
                Do
                    ' Each pass reads the current results, from Browse on the first pass and from
                    ' BrowseNext after that, and keeps the continuation points of the nodes that
                    ' have more references.
                    For ii As Integer = 0 To results.Count - 1
                        ' a bad result for one node leaves the others.
                        If StatusCode.IsBad(results(ii).StatusCode) Then Continue For
                        references.AddRange(results(ii).References)
                        If results(ii).ContinuationPoint IsNot Nothing AndAlso results(ii).ContinuationPoint.Length > 0 Then
                            continuationPoints.Add(results(ii).ContinuationPoint)
                        End If
                    Next
                    ' For example, with a server that returns 100 references at a time, a node
                    ' with 250 references needs Browse and then two BrowseNext passes (100, 100,
                    ' then 50 with no point), and then the loop ends.
                    If continuationPoints.Count = 0 Then Exit Do

                    ' The points are copied before the clear, because continuationPoints is
                    ' refilled on the next pass while revisedPoints stays the request that the
                    ' results are validated against.
                    Dim revisedPoints As New ByteStringCollection()
                    revisedPoints.AddRange(continuationPoints)
                    continuationPoints.Clear()
                    ' False asks for the next batch instead of releasing the points. results and
                    ' diagnosticInfos are overwritten for the next pass.
                    session.BrowseNext(Nothing, False, revisedPoints, results, diagnosticInfos)
                    ClientBase.ValidateResponse(results, revisedPoints)
                    ClientBase.ValidateDiagnosticInfos(diagnosticInfos, revisedPoints)
                Loop

                Return references
            Catch ex As Exception
                ' A bare Throw keeps the original stack trace.
                If throwOnError Then Throw
                Return Nothing
            End Try
        End Function

        ''' <summary>
        ''' The key (an IconKey name) of the image of a node: folders open when selected, variables
        ''' of the property type are properties.
        ''' </summary>
        Public Shared Function GetImageKey(session As Session, nodeClass As NodeClass, typeDefinitionId As ExpandedNodeId, selected As Boolean) As String
            ' Any node class not listed below, such as Unspecified, falls through to OpcAttribute.
            Select Case nodeClass
                Case NodeClass.Object
                    ' Only objects of the folder type get folder images. selected picks the open
                    ' one.
                    If typeDefinitionId IsNot Nothing AndAlso typeDefinitionId = ObjectTypeIds.FolderType Then
                        Return If(selected, IconKey.OpcOpenFolder, IconKey.OpcClosedFolder).ToString()
                    End If
                    Return IconKey.OpcObject.ToString()
                Case NodeClass.Variable
                    If typeDefinitionId IsNot Nothing AndAlso typeDefinitionId = VariableTypeIds.PropertyType Then
                        Return IconKey.OpcProperty.ToString()
                    End If
                    Return IconKey.OpcVariable.ToString()
                Case NodeClass.Method
                    Return IconKey.OpcMethod.ToString()
                ' The three type classes share one image.
                Case NodeClass.ObjectType, NodeClass.VariableType, NodeClass.DataType
                    Return IconKey.OpcObjectType.ToString()
                Case NodeClass.ReferenceType
                    Return IconKey.OpcReference.ToString()
                Case NodeClass.View
                    Return IconKey.OpcView.ToString()
            End Select
            Return IconKey.OpcAttribute.ToString()
        End Function

        ''' <summary>
        ''' Shows the value in a small dialog (an array one element a line) and returns the value
        ''' typed in, converted to the data type; Nothing when the dialog is cancelled.
        ''' </summary>
        Public Shared Function EditValue(session As Session, value As Object, dataType As NodeId, valueRank As Integer) As Object
            ' With a Nothing session, the null-conditional passes Nothing as the type tree instead
            ' of throwing here.
            Dim builtIn As BuiltInType = TypeInfo.GetBuiltInType(dataType, session?.TypeTree)
            ' A Variant is unwrapped so the text box shows its inner value.
            If TypeOf value Is [Variant] Then value = DirectCast(value, [Variant]).Value
            ' OneOrMoreDimensions is 0, so any rank from 0 up is edited as lines. Scalar (-1), Any
            ' (-2) and ScalarOrOneDimension (-3) are edited as one value.
            Dim isArray As Boolean = valueRank >= ValueRanks.OneOrMoreDimensions

            Using frm As New Form(), txt As New TextBox(), btnOK As New Button(), btnCancel As New Button()
                frm.Text = "{0} ({1}{2})".FormatWith(Risorse.TestiLoc.Value, builtIn, If(isArray, "[]", ""))
                frm.FormBorderStyle = FormBorderStyle.SizableToolWindow
                frm.StartPosition = FormStartPosition.CenterParent
                ' The text box is the client height minus 48 (152 or 16) and the buttons sit at
                ' the height minus 32 (168 or 32).
                frm.ClientSize = New Size(320, If(isArray, 200, 64))
                txt.Multiline = isArray
                txt.ScrollBars = If(isArray, ScrollBars.Vertical, ScrollBars.None)
                txt.SetBounds(8, 8, 304, frm.ClientSize.Height - 48)
                txt.Anchor = AnchorStyles.Top Or AnchorStyles.Left Or AnchorStyles.Right Or AnchorStyles.Bottom
                btnOK.Text = "OK"
                btnOK.DialogResult = DialogResult.OK
                btnOK.SetBounds(156, frm.ClientSize.Height - 32, 75, 24)
                btnCancel.Text = Risorse.TestiLoc.Cancel
                btnCancel.DialogResult = DialogResult.Cancel
                btnCancel.SetBounds(237, frm.ClientSize.Height - 32, 75, 24)
                btnOK.Anchor = AnchorStyles.Bottom Or AnchorStyles.Right
                btnCancel.Anchor = AnchorStyles.Bottom Or AnchorStyles.Right
                frm.Controls.AddRange(New Control() {txt, btnOK, btnCancel})
                ' A multiline box needs Enter for new lines, so arrays get no accept button.
                frm.AcceptButton = If(isArray, Nothing, btnOK)
                frm.CancelButton = btnCancel

                ' An array rank with a non-Array value, such as Nothing, falls back to a single
                ' text.
                If isArray AndAlso TypeOf value Is Array Then
                    txt.Lines = (From o As Object In DirectCast(value, Array) Select valueToText(o)).ToArray()
                Else
                    txt.Text = valueToText(value)
                End If

                ' After a failed conversion the message is shown and the dialog reopens with the
                ' typed text. This repeats until a conversion succeeds or the dialog is cancelled.
                Do
                    If frm.ShowDialog() <> DialogResult.OK Then Return Nothing
                    Try
                        If isArray Then
                            ' Blank lines are dropped, so the lines "1", "" and "2" give two
                            ' elements.
                            Dim lines As String() = txt.Lines.Where(Function(l) l.Length > 0).ToArray()
                            Return TypeInfo.Cast(lines, builtIn)
                        End If
                        Return TypeInfo.Cast(txt.Text, builtIn)
                    Catch ex As Exception
                        MsgBox(ex.Message, MsgBoxStyle.Exclamation)
                    End Try
                Loop
            End Using
        End Function

        ''' <summary>
        ''' Byte arrays become Base64, dates use the round-trip "o" format, and the rest uses the
        ''' invariant culture, so the text does not depend on the thread culture that setLanguage
        ''' may have set.
        ''' </summary>
        Private Shared Function valueToText(value As Object) As String
            If value Is Nothing Then Return String.Empty
            If TypeOf value Is Byte() Then Return Convert.ToBase64String(DirectCast(value, Byte()))
            If TypeOf value Is DateTime Then Return DirectCast(value, DateTime).ToString("o", Globalization.CultureInfo.InvariantCulture)
            Return Convert.ToString(value, Globalization.CultureInfo.InvariantCulture)
        End Function

    End Class

End Namespace
