Option Explicit On
Option Strict On

''' <summary>
''' Friend, so these constants are visible only inside this assembly. Const values are copied into
''' each place that uses them.
''' </summary>
Friend Module AssemblyVersion
    Public Const Company = "Landador"
    Public Const CompanyFull = "Landador S.r.l."
    Public Const Copyright = "Copyright © 2002-2025 Landador S.r.l."
    Public Const CompanyWEB = "http://www.vendor.example"
    Public Const CompanyEmail = "info@vendor.example"

    Public Const OPTION_NUMBER As Integer = 4
    Private Const WINDOWS_SERVICE_OPTION As String = "Windows Service"
    Private Const DATABASE_OPTION As String = "Database"
    Private Const UTILITY_VERSION As String = "3.33.2025.0529"

    Public Const ApplicationName = "OPC"
    Public Const GUID = "52883D39-CE39-412A-A043-A102DDEC78C5"
    ''' <summary>
    ''' Four dot-separated numeric parts, so Version.Parse accepts this string.
    ''' </summary>
    Public Const Version = "2.74.2025.0206"
End Module
