' Keeps one project's OPC UA sessions, keyed by session name, and ties each session to that
' project. Adding a session gives it a unique name first, then sets its parent, and removing one
' clears that parent. Setting Configuration subscribes the collection to that configuration's
' certificate validator. When the validator reports an untrusted certificate, the handler here
' decides whether to accept it: it accepts automatically if configured to, and otherwise asks the
' user. The dialog is marshalled through the project's synchronizing object when one is present.
Imports System.ComponentModel
Imports System.Collections.ObjectModel
Imports System.Windows.Forms
Imports System.Xml.Serialization
Imports Landador.Extensions
Imports Opc.Ua
Imports Opc.Ua.Client
Imports Landador.Risorse

Namespace OPCUA

    Public Class SessionUACollection
        Inherits KeyedCollection(Of String, SessionUA)

        Private mConfiguration As Opc.Ua.ApplicationConfiguration
        Private ReadOnly mProject As Project
        Private WithEvents mCertificateValidator As Opc.Ua.CertificateValidator

        Public Sub New(ByVal project As Project)
            mProject = project
        End Sub

        ''' <summary>
        ''' The session name is the key, so a session renamed after being added needs ChangeKey, or
        ''' lookups by the new name fail.
        ''' </summary>
        Protected Overrides Function GetKeyForItem(ByVal session As SessionUA) As String
            Return session.Name.ToString
        End Function

        Friend Sub ChangeKey(ByVal session As SessionUA, ByVal newKey As String)
            MyBase.ChangeItemKey(session, newKey)
        End Sub

        Public Shadows Sub Add(ByVal session As SessionUA)
            ' Empty or duplicate names are replaced instead of letting the base Add throw for a
            ' duplicate key.
            If String.IsNullOrEmpty(session.Name) OrElse Me.Contains(session.Name) Then
                session.Name = GetValidName()
            End If
            MyBase.Add(session)
            ' The parent is set only after the base Add succeeds.
            session.Parent = mProject
        End Sub

        Public Sub AddRange(ByVal collection As IEnumerable(Of SessionUA))
            For Each newItem In collection
                Add(newItem)
            Next
        End Sub

        ''' <summary>
        ''' Remove and RemoveAt both reach this override, so removed sessions no longer point at the
        ''' project.
        ''' </summary>
        Protected Overrides Sub RemoveItem(ByVal index As Integer)
            Me(index).Parent = Nothing
            MyBase.RemoveItem(index)
        End Sub

        <XmlIgnore()> _
        Public Property Configuration() As Opc.Ua.ApplicationConfiguration
            Get
                Return mConfiguration
            End Get
            Set(ByVal value As ApplicationConfiguration)
                mConfiguration = value
                ' Assigning the WithEvents field also detaches the handler from any previous
                ' validator.
                If mConfiguration Is Nothing Then
                    mCertificateValidator = Nothing
                Else
                    mCertificateValidator = mConfiguration.CertificateValidator
                End If
            End Set
        End Property

        Public ReadOnly Property Parent() As Project
            Get
                Return mProject
            End Get
        End Property

        <XmlIgnore()> _
        <Browsable(False)> _
        <DefaultValue(CType(Nothing, String))> _
        Friend ReadOnly Property SynchronizingObject() As ISynchronizeInvoke
            Get
                Return mProject.SynchronizingObject
            End Get
        End Property

        ''' <summary>
        ''' Counts up from 1 and returns the first prefixed name not already a key, so gaps are
        ''' reused: with suffixes 1 and 3 taken, suffix 2 is returned.
        ''' </summary>
        Public Function GetValidName() As String
            Dim cont As Integer = 0
            Dim newName As String
            Do
                cont += 1
                newName = TestiLoc.Sessione & cont
            Loop While Me.Contains(newName)
            Return newName
        End Function

        Private Sub mCertificateValidator_CertificateValidation(ByVal sender As Opc.Ua.CertificateValidator, ByVal e As Opc.Ua.CertificateValidationEventArgs) Handles mCertificateValidator.CertificateValidation
            If Me.SynchronizingObject IsNot Nothing Then
                ' Re-runs this handler on the thread that owns the synchronizing object, so the
                ' message box is shown on the UI thread, and waits there for the answer, which e.Accept
                ' must hold when the handler returns (a reconnect validates on a timer thread).
                If Me.SynchronizingObject.InvokeRequired Then
                    Dim x As New Opc.Ua.CertificateValidationEventHandler(AddressOf mCertificateValidator_CertificateValidation)
                    Me.SynchronizingObject.Invoke(x, New Object() {sender, e})
                    Return
                End If
            End If
            ' Configuration is not Nothing here, because the validator raising this event was
            ' taken from it.
            e.Accept = Me.Configuration.SecurityConfiguration.AutoAcceptUntrustedCertificates
            If Not Me.Configuration.SecurityConfiguration.AutoAcceptUntrustedCertificates Then
                Dim res As DialogResult = MessageBox.Show(TestiLoc.AccettareUntrustedCertificate.FormatWith(e.Certificate.Subject), TestiLoc.UntrustedCertificate, MessageBoxButtons.YesNo, MessageBoxIcon.Exclamation)
                ' Only a Yes answer accepts the certificate; No rejects it.
                e.Accept = (res = DialogResult.Yes)
            End If
        End Sub

    End Class

End Namespace
