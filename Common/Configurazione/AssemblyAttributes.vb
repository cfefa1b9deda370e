Imports System.Reflection

Namespace Configurazione

    ''' <summary>
    ''' The descriptive attributes of an assembly (title, description, company, copyright, version).
    ''' A missing attribute gives an empty string; a missing title gives the assembly's name.
    ''' </summary>
    Public Class AssemblyAttributes

        Private ReadOnly mAssembly As Assembly

        Public Sub New(assembly As Assembly)
            mAssembly = assembly
        End Sub

        Private Function attributo(Of T As Attribute)() As T
            Return CType(Attribute.GetCustomAttribute(mAssembly, GetType(T)), T)
        End Function

        Public ReadOnly Property Title As String
            Get
                Dim a = attributo(Of AssemblyTitleAttribute)()
                If a IsNot Nothing AndAlso a.Title <> String.Empty Then Return a.Title
                Return mAssembly.GetName().Name
            End Get
        End Property

        ''' <summary>
        ''' The description; the title when the assembly has none.
        ''' </summary>
        Public ReadOnly Property Description As String
            Get
                Dim a = attributo(Of AssemblyDescriptionAttribute)()
                If a IsNot Nothing AndAlso a.Description <> String.Empty Then Return a.Description
                Return Title
            End Get
        End Property

        Public ReadOnly Property Product As String
            Get
                Dim a = attributo(Of AssemblyProductAttribute)()
                Return If(a Is Nothing, String.Empty, a.Product)
            End Get
        End Property

        Public ReadOnly Property Company As String
            Get
                Dim a = attributo(Of AssemblyCompanyAttribute)()
                Return If(a Is Nothing, String.Empty, a.Company)
            End Get
        End Property

        Public ReadOnly Property Copyright As String
            Get
                Dim a = attributo(Of AssemblyCopyrightAttribute)()
                Return If(a Is Nothing, String.Empty, a.Copyright)
            End Get
        End Property

        Public ReadOnly Property AssemblyVersion As Version
            Get
                Return mAssembly.GetName().Version
            End Get
        End Property

        ''' <summary>
        ''' Major.Minor, e.g. "2.74".
        ''' </summary>
        Public ReadOnly Property Version As String
            Get
                Return AssemblyVersion.ToString(2)
            End Get
        End Property

        ''' <summary>
        ''' "Ver. 2.74", as shown in the status bars.
        ''' </summary>
        Public ReadOnly Property VersionFormatted As String
            Get
                Return "Ver. " & Version
            End Get
        End Property

        ''' <summary>
        ''' All four parts, e.g. "2.74.2025.206".
        ''' </summary>
        Public ReadOnly Property VersionWithBuild As String
            Get
                Return AssemblyVersion.ToString()
            End Get
        End Property

    End Class

End Namespace
