Imports System.IO
Imports System.Runtime.Serialization
Imports Landador.McLog

Public Class LogTests

    <Fact>
    Public Sub AnEntryIsWrittenToTheFileUnlessItsKindIsExcluded()
        ' The GUID subfolder is never created here, so the log itself has to create the directory
        ' before writing.
        Dim file As String = Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString("N"), "prova.log")
        Using log As New McLog.Log("Log di prova", file, Nothing)
            ' Trace is excluded after construction but before any write, so the trace entry below
            ' must be dropped.
            log.Impostazioni.TipiEsclusi.Add(TipoLog.Trace)
            log.WriteError("errore di lettura", True)
            log.WriteTrace("traccia", True)
        End Using

        Dim righe As String() = IO.File.ReadAllLines(file)
        ' The first line is the title given to the constructor.
        Assert.Equal("Log di prova", righe(0))
        ' Two lines: the title and the error; the excluded trace line is absent.
        Assert.Equal(2, righe.Length)
        ' An entry ends with a tab, the kind name Errore, a tab and the message.
        Assert.EndsWith(vbTab & "Errore" & vbTab & "errore di lettura", righe(1))
        Directory.Delete(Path.GetDirectoryName(file), True)
    End Sub

    <Fact>
    Public Sub AFileOverItsSizeLimitIsSetAside()
        Dim file As String = Path.GetTempFileName()
        ' The existing file is already larger than the limit of 2 set below.
        IO.File.WriteAllText(file, New String("x"c, 3000))
        Using log As New McLog.Log("Log di prova", file, Nothing)
            log.Impostazioni.DimensioneMassimaFile = 2
            log.WriteInfo("nuovo", True)
        End Using

        ' The whole previous content, 3000 bytes, is moved to file & ".old", and the log starts a
        ' new file holding only the new entry.
        Assert.Equal(3000, New FileInfo(file & ".old").Length)
        Assert.Contains("nuovo", IO.File.ReadAllText(file))
        Assert.DoesNotContain("xxx", IO.File.ReadAllText(file))
        IO.File.Delete(file)
        IO.File.Delete(file & ".old")
    End Sub

    <Fact>
    Public Sub TheSettingsPassThroughWcf()
        Dim imp As New ImpostazioniLog With {.OrdineLVInvertito = True, .SysLogAbilitato = True, .SysLogPorta = 1514}
        imp.TipiEsclusi.Add(TipoLog.Debug)
        Dim dcs As New DataContractSerializer(GetType(ImpostazioniLog))
        Dim ms As New MemoryStream()
        dcs.WriteObject(ms, imp)
        ' The stream must be rewound before reading, or ReadObject would start at its end.
        ms.Position = 0
        Dim r = CType(dcs.ReadObject(ms), ImpostazioniLog)
        Assert.True(r.OrdineLVInvertito)
        Assert.True(r.SysLogAbilitato)
        Assert.Equal(1514, r.SysLogPorta)
        ' Debug was excluded, so IsAbilitato must report it as off after the round trip.
        Assert.False(r.IsAbilitato(TipoLog.Debug))
    End Sub

End Class
