Imports System.Xml.Serialization

Namespace OPCUA

    ''' <summary>
    ''' The client settings kept in the project and in the settings file: transport limits, client
    ''' configuration, trace and certificate options, and the date format of the item grid.
    ''' ClientInstance builds the ApplicationConfiguration from them (loadConfiguration).
    ''' </summary>
    Public Class ClientConfig

        ''' <summary>
        ''' The field initializers are the defaults a new instance starts with before any setter
        ''' runs. Here that means a fresh TransportQuotas and ClientConfiguration, Error-only
        ''' tracing, deleting the trace on load, no automatic trust and a 2048-bit minimum key size.
        ''' </summary>
        Private mTransportQuotas As New Opc.Ua.TransportQuotas
        Private mClientConfiguration As New Driver.ClientConfiguration
        ''' <summary>
        ''' Holds only the Error flag, so a default configuration traces errors alone. Adding other
        ''' TraceMasks flags with Or widens what gets written to the trace file.
        ''' </summary>
        Private mTraceMasks As Integer = Opc.Ua.Utils.TraceMasks.Error
        Private mDeleteTraceOnLoad As Boolean = True
        Private mAutoAcceptUntrustedCertificates As Boolean = False
        Private mRejectSHA1SignedCertificates As Boolean = False
        Private mSuppressNonceValidationErrors As Boolean = False
        ''' <summary>
        ''' Stored as a UShort, so any key size from 0 to 65535 is accepted as given. No check
        ''' against common sizes is made here.
        ''' </summary>
        Private mMinimumCertificateKeySize As UShort = 2048
        Private mDateTimeFormat As New Landador.Utility.DateTimeFormats

        Public Property TransportQuotas As Opc.Ua.TransportQuotas
            Get
                Return mTransportQuotas
            End Get
            Set(value As Opc.Ua.TransportQuotas)
                ' Nothing is replaced by a new default TransportQuotas, so the getter never
                ' returns Nothing and callers may read its members directly. Code still holding
                ' the previous object no longer affects this configuration after a set.
                mTransportQuotas = If(value, New Opc.Ua.TransportQuotas)
            End Set
        End Property

        Public Property ClientConfiguration As Driver.ClientConfiguration
            Get
                Return mClientConfiguration
            End Get
            Set(value As Driver.ClientConfiguration)
                ' Applies the same Nothing rule as TransportQuotas: assigning Nothing stores a new
                ' default ClientConfiguration, so the property is always usable.
                mClientConfiguration = If(value, New Driver.ClientConfiguration)
            End Set
        End Property

        ''' <summary>
        ''' Opc.Ua.Utils.TraceMasks flags written to the UA trace file.
        ''' </summary>
        Public Property TraceMasks As Integer
            Get
                Return mTraceMasks
            End Get
            Set(value As Integer)
                ' Stored as a raw Integer with no validation, so any combination of bits is kept
                ' exactly as assigned.
                mTraceMasks = value
            End Set
        End Property

        Public Property DeleteTraceOnLoad As Boolean
            Get
                Return mDeleteTraceOnLoad
            End Get
            Set(value As Boolean)
                mDeleteTraceOnLoad = value
            End Set
        End Property

        Public Property AutoAcceptUntrustedCertificates As Boolean
            Get
                Return mAutoAcceptUntrustedCertificates
            End Get
            Set(value As Boolean)
                mAutoAcceptUntrustedCertificates = value
            End Set
        End Property

        Public Property RejectSHA1SignedCertificates As Boolean
            Get
                Return mRejectSHA1SignedCertificates
            End Get
            Set(value As Boolean)
                mRejectSHA1SignedCertificates = value
            End Set
        End Property

        Public Property SuppressNonceValidationErrors As Boolean
            Get
                Return mSuppressNonceValidationErrors
            End Get
            Set(value As Boolean)
                mSuppressNonceValidationErrors = value
            End Set
        End Property

        Public Property MinimumCertificateKeySize As UShort
            Get
                Return mMinimumCertificateKeySize
            End Get
            Set(value As UShort)
                mMinimumCertificateKeySize = value
            End Set
        End Property

        ''' <summary>
        ''' Format of the time stamps in the item grid, stored by its index.
        ''' </summary>
        Public Property DateTimeFormat As Landador.Utility.DateTimeFormats
            Get
                Return mDateTimeFormat
            End Get
            Set(value As Landador.Utility.DateTimeFormats)
                ' Nothing is swapped for a new default DateTimeFormats, so the grid always has a
                ' format object to read.
                mDateTimeFormat = If(value, New Landador.Utility.DateTimeFormats)
            End Set
        End Property

    End Class

End Namespace
