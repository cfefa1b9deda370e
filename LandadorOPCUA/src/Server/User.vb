Imports Landador.Extensions.StringExtensions

Namespace Server
''' <summary>
''' One configured login entry; the server and ServerConfig match it by SidType and Name.
''' </summary>
Public Class User
    Public Sub New()
    End Sub

    Public Property Caption() As String
    Get
        Return mCaption
    End Get
    Set(ByVal value As String)
        mCaption = value
    End Set
    End Property
    Private mCaption As String

    Public Property Description() As String
    Get
        Return mDescription
    End Get
    Set(ByVal value As String)
        mDescription = value
    End Set
    End Property
    Private mDescription As String

    Public Property Name() As String
    Get
        Return mName
    End Get
    Set(ByVal value As String)
        mName = value
    End Set
    End Property
    Private mName As String

    Public Property SidType() As Landador.Security.SidType
    Get
        Return mSidType
    End Get
    Set(ByVal value As Landador.Security.SidType)
        mSidType = value
    End Set
    End Property
    ''' <summary>
    ''' Defaults to Internal, so a new entry is an internal user unless set otherwise.
    ''' </summary>
    Private mSidType As Landador.Security.SidType = Landador.Security.SidType.Internal

    ''' <summary>
    ''' Read-only entries cannot write, and GetWindowsUser prefers a writable group over them.
    ''' </summary>
    Public Property IsReadonly() As Boolean
    Get
        Return mIsReadonly
    End Get
    Set(ByVal value As Boolean)
        mIsReadonly = value
    End Set
    End Property
    Private mIsReadonly As Boolean

    ''' <summary>
    ''' Kept out of XML so the clear-text password is never written; PasswordEncripted carries it
    ''' under the element name "Password".
    ''' </summary>
    <System.Xml.Serialization.XmlIgnore()>
    Public Property Password() As String
    Get
        Return mPassword
    End Get
    Set(ByVal value As String)
        mPassword = value
    End Set
    End Property
    Private mPassword As String

    ''' <summary>
    ''' The same fixed key encrypts on save and decrypts on load; changing it makes saved passwords
    ''' fail to decrypt.
    ''' </summary>
    Private Const EncriptPassword As String = "ENCRYPTION_KEY_PLACEHOLDER"
    <System.Xml.Serialization.XmlElement(ElementName:="Password")>
    Public Property PasswordEncripted() As String
        Get
            Return mPassword.EncryptToString(EncriptPassword)
        End Get
        Set(ByVal value As String)
            ' A value that cannot be decrypted leaves an empty password instead of failing the
            ' whole load.
            Try
                mPassword = value.DecryptFromString(EncriptPassword)
            Catch ex As Exception
                mPassword = String.Empty
            End Try
        End Set
    End Property

    Public ReadOnly Property IsInternal() As Boolean
    Get
        Return mSidType = Landador.Security.SidType.Internal
    End Get
    End Property

    Public ReadOnly Property UserType() As String
    Get
        ' Internal entries show as the server's own users, and every other SidType shows as
        ' Windows.
        If mSidType = Landador.Security.SidType.Internal Then Return "OPC UA Server" Else Return "Windows"
    End Get
    End Property

    Public ReadOnly Property FullName() As String
    Get
        ' Internal entries display their Name; other entries display their Caption.
        If mSidType = Landador.Security.SidType.Internal Then Return mName
        Return mCaption
    End Get
    End Property

End Class
End Namespace
