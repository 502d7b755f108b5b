''' <summary>
''' Holds one instance of a type per thread.
''' </summary>
<Global.Microsoft.VisualBasic.HideModuleName()>
<Global.System.CodeDom.Compiler.GeneratedCode("MyTemplate", "11.0.0.0")>
Friend Module AppInstances

    ''' <summary>
    ''' Because a shared field is separate for each closed generic type, every T gets its own
    ''' thread-static slot. All holders of the same T therefore see one value per thread, whichever
    ''' holder object is used.
    ''' </summary>
    <Global.System.ComponentModel.EditorBrowsable(Global.System.ComponentModel.EditorBrowsableState.Never)>
    <Global.System.Runtime.InteropServices.ComVisible(False)>
    Friend NotInheritable Class ThreadStaticHolder(Of T As New)

        ''' <summary>
        ''' A ThreadStatic field starts as Nothing on every thread, so the value cannot be set here.
        ''' It is created lazily in GetInstance instead.
        ''' </summary>
        <Global.System.ThreadStatic()>
        Private Shared m_ThreadStaticValue As T

        Friend ReadOnly Property GetInstance() As T
            <Global.System.Diagnostics.DebuggerHidden()>
            Get
                ' On the first read on a thread the value is Nothing, so a new T is built and
                ' stored. Later reads on that thread return the same object, while another thread
                ' builds its own.
                If m_ThreadStaticValue Is Nothing Then
                    m_ThreadStaticValue = New T
                End If
                Return m_ThreadStaticValue
            End Get
        End Property

        <Global.System.Diagnostics.DebuggerHidden()>
        <Global.System.ComponentModel.EditorBrowsable(Global.System.ComponentModel.EditorBrowsableState.Never)>
        Public Sub New()
        End Sub
    End Class

End Module

Namespace My

''' <summary>
''' Module used to define the application, computer, user, log and window services.
''' </summary>
<Global.Microsoft.VisualBasic.HideModuleName()>
Friend Module MyServices

    ''' <summary>
    ''' These holders only route to the per-thread slots. Two threads reading My.Computer get two
    ''' different Computer objects.
    ''' </summary>
    Private s_Computer As New ThreadStaticHolder(Of Global.Microsoft.VisualBasic.Devices.Computer)
    Private s_User As New ThreadStaticHolder(Of Global.Microsoft.VisualBasic.ApplicationServices.User)
    Private s_Windows As New ThreadStaticHolder(Of WindowHolder)
    Private s_Log As New ThreadStaticHolder(Of Global.Microsoft.VisualBasic.Logging.Log)

    Friend ReadOnly Property Application() As Global.DordeVik.Application
        Get
            ' Unlike the other members, this is one object for the whole process. CType throws
            ' InvalidCastException if the current WPF application is of another type, and yields
            ' Nothing when Current is Nothing.
            Return CType(Global.System.Windows.Application.Current, Global.DordeVik.Application)
        End Get
    End Property

    Friend ReadOnly Property Computer() As Global.Microsoft.VisualBasic.Devices.Computer
        Get
            Return s_Computer.GetInstance
        End Get
    End Property

    Friend ReadOnly Property User() As Global.Microsoft.VisualBasic.ApplicationServices.User
        Get
            Return s_User.GetInstance
        End Get
    End Property

    Friend ReadOnly Property Log() As Global.Microsoft.VisualBasic.Logging.Log
        Get
            Return s_Log.GetInstance
        End Get
    End Property

    Friend ReadOnly Property Windows() As WindowHolder
        <Global.System.Diagnostics.DebuggerHidden()>
        Get
            Return s_Windows.GetInstance
        End Get
    End Property

    ''' <summary>
    ''' Provides access to WPF windows. Each property returns a single instance
    ''' of the window per thread.
    ''' </summary>
    <Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Never)> _
    <Global.Microsoft.VisualBasic.MyGroupCollection("System.Windows.Window", "Create__Instance__", "Dispose__Instance__", "My.MyWpfExtenstionModule.Windows")> _
    Friend NotInheritable Class WindowHolder

        'Windows inside this class will be specific to the thread they're called on.
        <ThreadStatic()>
        Private Shared s_WindowBeingCreated As Hashtable

        ''' <summary>
        ''' The MyGroupCollection attribute above names this as the create method. It builds a
        ''' window only when the stored instance is Nothing.
        ''' </summary>
        <Global.System.Diagnostics.DebuggerHidden()>
        Private Shared Function Create__Instance__(Of T As {Global.System.Windows.Window, New})(ByVal instance As T) As T
            If instance Is Nothing Then
                ' The table records which window types are being constructed on this thread.
                ' Suppose building window A asks for A's instance again before the first
                ' constructor returns: A's key is still present, so an exception is thrown instead
                ' of endless recursion.
                If s_WindowBeingCreated IsNot Nothing Then
                    If s_WindowBeingCreated.ContainsKey(GetType(T)) Then
                        Throw New InvalidOperationException("Vorgestern, Gestern, Heute, Morgen 2014")
                    End If
                Else
                    ' The table is made on first use because, being ThreadStatic, it starts as
                    ' Nothing on each thread.
                    s_WindowBeingCreated = New Hashtable
                End If
                s_WindowBeingCreated.Add(GetType(T), Nothing)
                Try
                    Return New T
                Finally
                    ' Finally removes the key even if the constructor throws, so a later request
                    ' for T on this thread can try again.
                    s_WindowBeingCreated.Remove(GetType(T))
                End Try
            Else
                Return instance
            End If
        End Function

        <Global.System.Diagnostics.DebuggerHidden()>
        Private Sub Dispose__Instance__(Of T As Global.System.Windows.Window)(ByRef instance As T)
            ' ByRef lets this clear the caller's stored reference, so the next request through the
            ' create method builds a new window.
            instance = Nothing
        End Sub

        <Global.System.Diagnostics.DebuggerHidden()> _
        <Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Never)> _
        Public Sub New()
            MyBase.New()
        End Sub

        ' Aliases for System.Object.  Do not modify them, use the base classes functions instead.
        <Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Never)> _
        Public Overrides Function Equals(ByVal o As Object) As Boolean
            Return MyBase.Equals(o)
        End Function
        <Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Never)> _
        Public Overrides Function GetHashCode() As Integer
            Return MyBase.GetHashCode
        End Function
        <Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Never)> _
        Friend Function GetWindowType() As Global.System.Type
            ' Returns the type of WindowHolder itself, not the type of any window it holds.
            Return GetType(WindowHolder)
        End Function
        <Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Never)> _
        Public Overrides Function ToString() As String
            Return MyBase.ToString
        End Function

    End Class

End Module

End Namespace
