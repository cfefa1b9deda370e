''' <summary>
''' The program's own icon and About logo, taken from the executable.
''' </summary>
Friend Module AssemblyVersion

    Friend ReadOnly Property Icon As System.Drawing.Icon
        Get
            Return System.Drawing.Icon.ExtractAssociatedIcon(GetType(AssemblyVersion).Assembly.Location)
        End Get
    End Property

    Friend ReadOnly Property LogoAbout As System.Drawing.Image
        Get
            Return Icon.ToBitmap()
        End Get
    End Property

End Module
