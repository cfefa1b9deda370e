' Holds the client's session and subscription settings, with defaults, and a list of discovery URL
' templates. GetClientConfig copies these values into a new Opc.Ua.ClientConfiguration. Each
' template carries a {0} format placeholder that is filled in elsewhere.
Imports System.Xml.Serialization

Imports Opc.Ua

Namespace Driver

Public Class ClientConfiguration

#Region "costruttori privati e pubblici"

    Public Sub New()
        ' The constructor seeds three templates, so every new instance, including one created by
        ' XmlSerializer, starts with this list.
        mWellKnownDiscoveryUrls = New StringCollection
        mWellKnownDiscoveryUrls.Add("opc.tcp://{0}:4840")
        mWellKnownDiscoveryUrls.Add("http://{0}:52601/UADiscovery")
        mWellKnownDiscoveryUrls.Add("http://{0}/UADiscovery/Default.svc")
    End Sub

#End Region 'Costruttori Privati e Pubblici

#Region "Variabili Private"

    ''' <summary>
    ''' Both values pass unchanged into the Opc.Ua configuration, and neither setter checks their
    ''' range.
    ''' </summary>
    Private mDefaultSessionTimeout As Integer = 60000
    Private mMinSubscriptionLifetime As Integer = 10000

    Private ReadOnly mWellKnownDiscoveryUrls As StringCollection

#End Region 'Variabili Private 

#Region "Proprietà Privata e Pubblica"

    Public Property DefaultSessionTimeout() As Integer
        Get
            Return mDefaultSessionTimeout
        End Get
        Set(ByVal value As Integer)
            mDefaultSessionTimeout = value
        End Set
    End Property

    Public Property MinSubscriptionLifetime() As Integer
        Get
            Return mMinSubscriptionLifetime
        End Get
        Set(ByVal value As Integer)
            mMinSubscriptionLifetime = value
        End Set
    End Property

    ''' <summary>
    ''' Excluded from XML, so a deserialized instance keeps only the constructor's three templates.
    ''' </summary>
    <XmlIgnore()> _
    Public ReadOnly Property WellKnownDiscoveryUrls() As StringCollection
        Get
            Return mWellKnownDiscoveryUrls
        End Get
    End Property

#End Region 'Proprietà Privata e Pubblica

#Region "funzioni Pubbliche"

    ''' <summary>
    ''' Builds a fresh object on each call.
    ''' </summary>
    Public Function GetClientConfig() As Opc.Ua.ClientConfiguration

        Dim lConfig As New Opc.Ua.ClientConfiguration With {
            .DefaultSessionTimeout = mDefaultSessionTimeout,
            .MinSubscriptionLifetime = mMinSubscriptionLifetime
        }
        ' Adds the current entries, so later edits to this list do not reach an already returned
        ' configuration.
        lConfig.WellKnownDiscoveryUrls.AddRange(mWellKnownDiscoveryUrls)

        GetClientConfig = lConfig
    End Function

#End Region 'funzioni Pubbliche

End Class


End Namespace 'Landador.Driver
