Imports System.Runtime.InteropServices
Imports Landador.OPC
Imports Landador.OPC.DA

Namespace Opc

    Public Class UtilityOPCTests

        <Fact>
        Public Sub GetVARIANTs_ReadsANativeArrayAndFreesIt()
            Dim values As Object() = {42, "abc", 1.5}
            Dim size As Integer = UtilityOPC.VariantConstSize
            ' One contiguous block of VARIANTs, each placed at block plus i times the VARIANT
            ' size.
            Dim block As IntPtr = Marshal.AllocCoTaskMem(size * values.Length)
            For i As Integer = 0 To values.Length - 1
                Marshal.GetNativeVariantForObject(values(i), block + i * size)
            Next
            ' True asks GetVARIANTs to free the block after reading; block is passed ByRef, so the
            ' next assert checks that the caller's pointer was cleared.
            Dim result As Object() = UtilityOPC.GetVARIANTs(block, values.Length, True)
            Assert.Equal(values, result)
            Assert.Equal(IntPtr.Zero, block)
        End Sub

        <Fact>
        Public Sub QualityToString_NamesMasterStatusAndLimit()
            ' 0x56 splits into quality bits 01 (Uncertain), substatus 0101 (EGU exceeded) and
            ' limit bits 10 (high), each named in turn.
            Assert.Equal("Uncertain - EGU_EXCEEDED - LIMIT_HIGH", UtilityOPC.QualityToString(&H56S))
        End Sub

        <Fact>
        Public Sub AccessRightsToString_AcceptsTheAliasNames()
            ' OPC_READWRITEABLE gets the same text as READWRITEABLE.
            Assert.Equal("Read-Writeable", UtilityOPC.AccessRightsToString(OPC_ACCESS_RIGHTS.OPC_READWRITEABLE))
        End Sub

        <Fact>
        Public Sub OPCException_GivesTheTextOfASuccessCode()
            ' 0x4000E has the severity bit clear, so it is a success code, yet it still gets a
            ' name and a description.
            Dim ex As New OPCException(&H4000E)
            Assert.Equal("OPC_S_CLAMP (0x0004000E): the value was accepted with clamping", ex.ErrorCodeAndMessage)
        End Sub

    End Class

End Namespace
