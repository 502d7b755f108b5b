' Supplies the application's shared services for the WPF project: the running Application object,
' plus Computer, User, Log and a window holder, each returned from its own thread-safe provider
' field. The code is compiled only when the project's _MyType is not "Empty". WindowHolder
' supplies the create and dispose hooks that the MyGroupCollection attribute names, so default
' form-style window properties can be created on first use and cleared on disposal.
#If _MyType <> "Empty" Then

''' <summary>
''' Module providing the application, computer, user, log and window objects for WPF specific features.
''' </summary>
<Global.Microsoft.VisualBasic.HideModuleName()> _
Friend Module MyServices
    ''' <summary>
    ''' Each provider field backs exactly one property below, and each getter returns whatever
    ''' instance its provider hands back from GetInstance.
    ''' </summary>
    Private s_Computer As New Global.IPA_DocStore_Analyser.My.MyProject.ThreadSafeObjectProvider(Of Global.Microsoft.VisualBasic.Devices.Computer)
    Private s_User As New Global.IPA_DocStore_Analyser.My.MyProject.ThreadSafeObjectProvider(Of Global.Microsoft.VisualBasic.ApplicationServices.User)
    Private s_Windows As New Global.IPA_DocStore_Analyser.My.MyProject.ThreadSafeObjectProvider(Of WindowHolder)
    Private s_Log As New Global.IPA_DocStore_Analyser.My.MyProject.ThreadSafeObjectProvider(Of Global.Microsoft.VisualBasic.Logging.Log)

    Friend ReadOnly Property Application() As Global.IPA_DocStore_Analyser.Application
        Get
            ' CType of a Nothing Current yields Nothing, but a Current of any other Application
            ' type throws InvalidCastException here.
            Return CType(Global.System.Windows.Application.Current, Global.IPA_DocStore_Analyser.Application)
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
        <Global.System.Diagnostics.DebuggerHidden()> _
        Get
            Return s_Windows.GetInstance
        End Get
    End Property

    ''' <summary>
    ''' Class used to define the Windows property.
    ''' </summary>
    <Global.System.ComponentModel.EditorBrowsable(Global.System.ComponentModel.EditorBrowsableState.Never)> _
    <Global.Microsoft.VisualBasic.MyGroupCollection("System.Windows.Window", "Create__Instance__", "Dispose__Instance__", "My.MyWpfExtenstionModule.Windows")> _
    Friend NotInheritable Class WindowHolder
        ''' <summary>
        ''' ThreadStatic gives every thread its own table, and on each thread that table starts as
        ''' Nothing, which is why Create__Instance__ checks for Nothing before using it.
        ''' </summary>
        <Global.System.ThreadStatic()> _
        Private Shared s_WindowBeingCreated As Global.System.Collections.Hashtable

        <Global.System.Diagnostics.DebuggerHidden()> _
        Private Shared Function Create__Instance__(Of T As {New, Global.System.Windows.Window})(ByVal Instance As T) As T
            If Instance Is Nothing Then
                If s_WindowBeingCreated IsNot Nothing Then
                    ' A type already recorded on this thread makes the call throw rather than
                    ' construct T again, which stops a window constructor that re-enters this path
                    ' for its own type from recursing.
                    If s_WindowBeingCreated.ContainsKey(GetType(T)) Then
                        Throw New Global.System.InvalidOperationException("")
                    End If
                Else
                    s_WindowBeingCreated = New Global.System.Collections.Hashtable()
                End If
                ' The type is recorded before New T() runs so the guard above already sees it
                ' during construction.
                s_WindowBeingCreated.Add(GetType(T), Nothing)
                Return New T()
            Else
                Return Instance
            End If
        End Function

        <Global.System.Diagnostics.DebuggerHidden()> _
        Private Sub Dispose__Instance__(Of T As Global.System.Windows.Window)(ByRef instance As T)
            ' Because instance is passed ByRef, the caller's backing reference is cleared, so the
            ' next create call builds a new window.
            instance = Nothing
        End Sub

        <Global.System.Diagnostics.DebuggerHidden()> _
        <Global.System.ComponentModel.EditorBrowsable(Global.System.ComponentModel.EditorBrowsableState.Never)> _
        Public Sub New()
            MyBase.New()
        End Sub

        <Global.System.ComponentModel.EditorBrowsable(Global.System.ComponentModel.EditorBrowsableState.Never)> _
        Public Overrides Function Equals(ByVal o As Object) As Boolean
            Return MyBase.Equals(o)
        End Function

        <Global.System.ComponentModel.EditorBrowsable(Global.System.ComponentModel.EditorBrowsableState.Never)> _
        Public Overrides Function GetHashCode() As Integer
            Return MyBase.GetHashCode()
        End Function

        <Global.System.ComponentModel.EditorBrowsable(Global.System.ComponentModel.EditorBrowsableState.Never)> _
        Friend Function GetWindowsType() As Global.System.Type
            Return GetType(WindowHolder)
        End Function

        <Global.System.ComponentModel.EditorBrowsable(Global.System.ComponentModel.EditorBrowsableState.Never)> _
        Public Overrides Function ToString() As String
            Return MyBase.ToString()
        End Function
    End Class
End Module

#End If
