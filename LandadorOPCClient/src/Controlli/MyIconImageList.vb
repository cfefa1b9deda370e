' Extends IconImageList so that, when the list is initialized, it registers a fixed set of icons
' from the Risorse resources, each under its own string key.
Namespace Controlli
Class MyIconImageList
    Inherits IconImageList

    ''' <summary>
    ''' Base initialization runs first, and the keys below are then added in the order written.
    ''' </summary>
    Protected Overrides Sub Initialize()
        MyBase.Initialize()

        ' The plural Cechi_ entries and the singular Cechio_ entries are separate keys mapped to
        ' different resources.
        MyBase.AddIcon("Cechi_Gialli", Risorse.Icons.Quadrato_Giallo2bis)
        MyBase.AddIcon("Cechi_Verdi", Risorse.Icons.Quadrato_Verde2bis)
        MyBase.AddIcon("Cechio_Blu", Risorse.Icons.Quadrato_Blu2)
        MyBase.AddIcon("Cechio_Giallo", Risorse.Icons.Quadrato_Giallo2)
        MyBase.AddIcon("Cechio_GialloRosso", Risorse.Icons.Cechio_GialloRosso)
        MyBase.AddIcon("Cechio_Rosso", Risorse.Icons.Quadrato_Rosso2)
        MyBase.AddIcon("Cechio_Verde", Risorse.Icons.Quadrato_Verde2)
        MyBase.AddIcon("Cechio_VerdeRosso", Risorse.Icons.Cechio_VerdeRosso)

        MyBase.AddIcon("Download_01", Risorse.Icons.Download_01)
        MyBase.AddIcon("Download_03", Risorse.Icons.Download_03)

        ' These remaining keys draw on the IconsApp resource set rather than Icons.
        MyBase.AddIcon("PC", Risorse.IconsApp.Pc_17)
        MyBase.AddIcon("Object", Risorse.IconsApp._Object)
        MyBase.AddIcon("Variable", Risorse.IconsApp.Variable)
        MyBase.AddIcon("Evento", Risorse.IconsApp.Evento)
        MyBase.AddIcon("Condizione", Risorse.IconsApp.Condizione)
    End Sub

End Class
End Namespace
