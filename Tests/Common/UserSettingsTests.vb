Imports System.IO
Imports Landador.Configurazione

Public Class UserSettingsTests

    ''' <summary>
    ''' Settings with a string, an enum and a nested log settings object, so all three kinds are
    ''' checked through Save and Restore.
    ''' </summary>
    Public Class ProvaSettings
        Inherits UserSettingsBase
        Public Property Nome As String
        Public Property Lingua As Languages
        Public Property Log As McLog.ImpostazioniLog
        Public Sub New()
        End Sub
        Public Sub New(file As String)
            ' The file passed to the base is where Save writes and what File returns after
            ' Restore.
            MyBase.New(file)
        End Sub
    End Class

    <Fact>
    Public Sub SavedSettingsAreRestoredAndBoundToTheirFile()
        ' The GUID subfolder does not exist yet, so Save has to create the directory.
        Dim file As String = Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString("N"), "prova.ini")
        Dim s As New ProvaSettings(file) With {.Nome = "Impianto 1", .Lingua = Languages.English,
            .Log = New McLog.ImpostazioniLog With {.OrdineLVInvertito = True, .DimensioneMassimaFile = 64}}
        s.Log.TipiEsclusi.Add(McLog.TipoLog.Trace)
        s.Save()

        Dim r = UserSettingsBase.Restore(Of ProvaSettings)(file)
        Assert.Equal("Impianto 1", r.Nome)
        ' Saved as Languages.English and compared with Languages.Inglese, so the test requires the
        ' two to be the same value.
        Assert.Equal(Languages.Inglese, r.Lingua)
        Assert.True(r.Log.OrdineLVInvertito)
        Assert.Equal(64, r.Log.DimensioneMassimaFile)
        ' Only the one kind excluded before saving, Trace, comes back.
        Assert.Equal({McLog.TipoLog.Trace}, r.Log.TipiEsclusi.ToArray())
        ' The restored object is bound to the path it was read from.
        Assert.Equal(file, r.File)
        Directory.Delete(Path.GetDirectoryName(file), True)
    End Sub

    <Fact>
    Public Sub RestoringAMissingFileThrows()
        ' A missing file must raise an IOException or a subclass of it, not return default
        ' settings.
        Assert.ThrowsAny(Of IOException)(Sub() UserSettingsBase.Restore(Of ProvaSettings)(Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString("N") & ".ini")))
    End Sub

    ''' <summary>
    ''' Implements IConfigurationFile, holding the header in mInfo and replacing it through
    ''' SetConfigurationInfo.
    ''' </summary>
    Public Class Progetto
        Implements IConfigurationFile
        ''' <summary>
        ''' Default header of a new instance: 3 and "Prova".
        ''' </summary>
        Private mInfo As New ConfigurationInfo(3, "Prova", "2.74")
        Public Property Valore As Integer
        Public ReadOnly Property ConfigurationInfo As ConfigurationInfo Implements IConfigurationFile.ConfigurationInfo
            Get
                Return mInfo
            End Get
        End Property
        Public Sub SetConfigurationInfo(ci As ConfigurationInfo) Implements IConfigurationFile.SetConfigurationInfo
            mInfo = ci
        End Sub
    End Class

    <Fact>
    Public Sub AProjectFileKeepsItsHeader()
        Dim file As String = Path.GetTempFileName()
        Dim p As New Progetto With {.Valore = 42}
        p.SetConfigurationInfo(New ConfigurationInfo(7, "Vecchio", "1.0"))
        SerializeUtil.WriteToFile(file, p)

        Dim r = CType(SerializeUtil.ReadFromFile(file, GetType(Progetto)), Progetto)
        Assert.Equal(42, r.Valore)
        ' The header was set to 7 and "Vecchio" before writing; reading back must give those, not
        ' the 3 and "Prova" a new instance starts with.
        Assert.Equal(7, r.ConfigurationInfo.Version)
        Assert.Equal("Vecchio", r.ConfigurationInfo.Title)
        IO.File.Delete(file)
    End Sub

End Class
