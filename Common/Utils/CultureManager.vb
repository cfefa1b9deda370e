Imports System.ComponentModel
Imports System.Globalization
Imports System.Reflection
Imports System.Resources

Namespace Utils

    ''' <summary>
    ''' Switches the language of the running program. Setting the shared ApplicationUICulture changes the
    ''' thread's UI culture; every CultureManager then reads its ManagedControl's localized resources
    ''' again (the control itself as "$this", its designer fields by name, and nested user controls
    ''' from their own resources) and raises ApplicationUICultureChanged.
    ''' Properties named in ExcludeProperties, and the form's size and position, are left as they are.
    ''' </summary>
    Public Class CultureManager
        Inherits Component

        Private Shared ReadOnly sManagers As New List(Of WeakReference)
        Private Shared ReadOnly sKeptOnThis As String() = {"Size", "ClientSize", "Location", "WindowState", "StartPosition"}

        Public Event ApplicationUICultureChanged(newCulture As CultureInfo)

        Public Sub New()
            SyncLock sManagers
                sManagers.Add(New WeakReference(Me))
            End SyncLock
        End Sub

        Public Sub New(container As IContainer)
            Me.New()
            container?.Add(Me)
        End Sub

        ''' <summary>The form or user control whose resources are applied again.</summary>
        Public Property ManagedControl As Control

        ''' <summary>Properties never set again from the resources (e.g. "ColumnInfo").</summary>
        Public ReadOnly Property ExcludeProperties As New List(Of String)

        Public Shared Property ApplicationUICulture As CultureInfo
            Get
                Return Threading.Thread.CurrentThread.CurrentUICulture
            End Get
            Set(value As CultureInfo)
                Threading.Thread.CurrentThread.CurrentUICulture = value
                Dim managers As List(Of CultureManager)
                SyncLock sManagers
                    sManagers.RemoveAll(Function(w) Not w.IsAlive)
                    managers = sManagers.Select(Function(w) TryCast(w.Target, CultureManager)).Where(Function(m) m IsNot Nothing).ToList()
                End SyncLock
                For Each m As CultureManager In managers
                    m.cultureChanged(value)
                Next
            End Set
        End Property

        Private Sub cultureChanged(culture As CultureInfo)
            If ManagedControl IsNot Nothing Then
                ManagedControl.SuspendLayout()
                applyResources(ManagedControl, culture, New HashSet(Of Object))
                ManagedControl.ResumeLayout(True)
            End If
            RaiseEvent ApplicationUICultureChanged(culture)
        End Sub

        ''' <summary>Sets target's localized properties from the resources of its own type.</summary>
        Private Sub applyResources(target As Object, culture As CultureInfo, done As HashSet(Of Object))
            If Not done.Add(target) Then Return
            Dim t As Type = target.GetType()
            ' The resources of the nearest type (the class or one it inherits) that has them.
            While t IsNot Nothing AndAlso Not t.Assembly.GetManifestResourceNames().Contains(t.FullName & ".resources")
                t = t.BaseType
            End While
            If t Is Nothing OrElse t.Assembly Is GetType(Control).Assembly Then Return

            Dim components As New Dictionary(Of String, Object)
            components("$this") = target
            For Each f As FieldInfo In t.GetFields(BindingFlags.Instance Or BindingFlags.NonPublic Or BindingFlags.Public)
                Dim v As Object = f.GetValue(target)
                If TypeOf v Is Component Then components(f.Name.TrimStart("_"c)) = v
            Next

            ' Values from the neutral resources up to the specific culture; the most specific wins.
            Dim values As New Dictionary(Of String, Object)
            Dim rm As New ComponentResourceManager(t)
            Dim chain As New List(Of CultureInfo)
            Dim c As CultureInfo = culture
            While c IsNot Nothing AndAlso Not c.Equals(CultureInfo.InvariantCulture)
                chain.Insert(0, c)
                c = c.Parent
            End While
            chain.Insert(0, CultureInfo.InvariantCulture)
            For Each ci As CultureInfo In chain
                Dim rs As ResourceSet = Nothing
                Try
                    rs = rm.GetResourceSet(ci, True, False)
                Catch ex As MissingManifestResourceException
                End Try
                If rs Is Nothing Then Continue For
                For Each e As DictionaryEntry In rs
                    values(CStr(e.Key)) = e.Value
                Next
            Next

            For Each kv As KeyValuePair(Of String, Object) In values
                Dim k As Integer = kv.Key.LastIndexOf("."c)
                If k <= 0 OrElse kv.Key.StartsWith(">>") Then Continue For
                Dim name As String = kv.Key.Substring(0, k), prop As String = kv.Key.Substring(k + 1)
                Dim comp As Object = Nothing
                If Not components.TryGetValue(name, comp) OrElse ExcludeProperties.Contains(prop) Then Continue For
                If name = "$this" AndAlso sKeptOnThis.Contains(prop) Then Continue For
                Dim pd As PropertyDescriptor = TypeDescriptor.GetProperties(comp)(prop)
                If pd Is Nothing OrElse pd.IsReadOnly Then Continue For
                If kv.Value Is Nothing OrElse pd.PropertyType.IsInstanceOfType(kv.Value) Then pd.SetValue(comp, kv.Value)
            Next

            For Each comp As Object In components.Values
                If comp IsNot target AndAlso TypeOf comp Is UserControl Then applyResources(comp, culture, done)
            Next
        End Sub

        Protected Overrides Sub Dispose(disposing As Boolean)
            SyncLock sManagers
                sManagers.RemoveAll(Function(w) Not w.IsAlive OrElse w.Target Is Me)
            End SyncLock
            MyBase.Dispose(disposing)
        End Sub

    End Class

End Namespace
