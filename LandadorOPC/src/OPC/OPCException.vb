' Wraps an integer OPC or COM result code in a .NET exception, so that failures can be handled
' with Try-Catch. The constructor builds the message once from the code. ErrorCodeAndMessage later
' combines the enum name when there is one, the code as eight hex digits, and that message.
Imports System.Runtime.InteropServices

Imports System.Text

Namespace OPC
    'NOTA : serve a convertire un errore di OPC in una "istanza" .NET per funzionare con Try-Catch
    Public Class OPCException
        Inherits Exception
        Private ReadOnly mErrorCode As Integer
        Public ReadOnly Property ErrorCode() As Integer
            Get
                Return mErrorCode
            End Get
        End Property

        Public ReadOnly Property ErrorCodeAndMessage() As String
            Get
                If [Enum].IsDefined(GetType(OPC.OPCError), mErrorCode) Then
                    Return CType(ErrorCode, OPC.OPCError).ToString & " (" & IntegerToHex(mErrorCode) & "): " & Message
                Else
                    Return "(" & IntegerToHex(mErrorCode) & "): " & Message
                End If
            End Get
        End Property

        Public Sub New(ByVal errorCode As Integer)
            MyBase.New(code2OPCErrorMessage(errorCode))
            mErrorCode = errorCode
        End Sub

        Private Shared Function IntegerToHex(ByVal i As Integer) As String
            Return "0x" & Hex(i).PadLeft(8, "0"c)
        End Function

        ''' <summary>
        ''' Codes defined in OPCError take their text from a resource keyed by the enum name. Other
        ''' codes go through ThrowExceptionForHR only to capture the message of the exception it
        ''' raises. A non-failure code such as 1 raises nothing, so the message is left empty.
        ''' </summary>
        Private Shared Function code2OPCErrorMessage(ByVal errorCode As Integer) As String
            Dim s As String

            If [Enum].IsDefined(GetType(OPC.OPCError), errorCode) Then
                s = Risorse.OPCError.ResourceManager.GetString(CType(errorCode, OPC.OPCError).ToString)

            Else
                Try
                    Marshal.ThrowExceptionForHR(errorCode)
                    s = String.Empty

                Catch ex As Exception
                    s = ex.Message
                End Try
            End If

            Return s
        End Function
    End Class 'OPCException
End Namespace
