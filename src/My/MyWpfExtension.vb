' Compiled only when the project's _MyType is not "Empty", this module supplies the members
' reached as My.Application, My.Computer, My.User, My.Log and My.Windows. Application casts the
' current WPF application object. Computer, User, Log and Windows each come from a
' ThreadSafeObjectProvider, so each thread lazily gets its own instance. MyWindows hands out one
' window per Window type through Create__Instance__, which stops a window from reaching its own
' entry while its constructor runs. Dispose__Instance__ clears an entry so the next read builds a
' new window.
#If _MyType <> "Empty" Then

Namespace My
    ''' <summary>
    ''' Module used to define the properties that are available in the My Namespace for WPF projects.
    ''' </summary>
    <Global.Microsoft.VisualBasic.HideModuleName()> _
    Module MyWpfExtension
        ''' <summary>
        ''' Returns the Application object for the My Namespace. Returns Global.System.Windows.Application.Current
        ''' </summary>
        <Global.System.Diagnostics.CodeAnalysis.SuppressMessageAttribute("Microsoft.Performance", "CA1811:AvoidUncalledPrivateCode")> _
        Friend ReadOnly Property Application() As [Application]
            Get
                ' The cast throws InvalidCastException if Application.Current is not this
                ' project's Application class, and yields Nothing when there is no current
                ' application.
                Return CType(Global.System.Windows.Application.Current, [Application])
            End Get
        End Property
        ''' <summary>
        ''' ThreadSafeObjectProvider keeps its instance per thread and creates it on the first
        ''' GetInstance call, so two threads reading My.Computer get distinct objects.
        ''' </summary>
        Private s_Computer As New ThreadSafeObjectProvider(Of Global.Microsoft.VisualBasic.Devices.Computer)
        ''' <summary>
        ''' Returns information about the host computer.
        ''' </summary>
        <Global.System.Diagnostics.CodeAnalysis.SuppressMessageAttribute("Microsoft.Performance", "CA1811:AvoidUncalledPrivateCode")> _
        Friend ReadOnly Property Computer() As Global.Microsoft.VisualBasic.Devices.Computer
            Get
                Return s_Computer.GetInstance()
            End Get
        End Property
        Private s_User As New ThreadSafeObjectProvider(Of Global.Microsoft.VisualBasic.ApplicationServices.User)
        ''' <summary>
        ''' Returns information for the current Application user.
        ''' </summary>
        <Global.System.Diagnostics.CodeAnalysis.SuppressMessageAttribute("Microsoft.Performance", "CA1811:AvoidUncalledPrivateCode")> _
        Friend ReadOnly Property User() As Global.Microsoft.VisualBasic.ApplicationServices.User
            Get
                Return s_User.GetInstance()
            End Get
        End Property
        Private s_Log As New ThreadSafeObjectProvider(Of Global.Microsoft.VisualBasic.Logging.Log)
        ''' <summary>
        ''' Provides access to the application log.
        ''' </summary>
        <Global.System.Diagnostics.CodeAnalysis.SuppressMessageAttribute("Microsoft.Performance", "CA1811:AvoidUncalledPrivateCode")> _
        Friend ReadOnly Property Log() As Global.Microsoft.VisualBasic.Logging.Log
            Get
                Return s_Log.GetInstance()
            End Get
        End Property
        ''' <summary>
        ''' Windows is per thread as well, which matches WPF windows being tied to the dispatcher
        ''' thread that creates them.
        ''' </summary>
        Private s_Windows As New ThreadSafeObjectProvider(Of MyWindows)
        ''' <summary>
        ''' Provides access to the windows in this project.
        ''' </summary>
        <Global.System.Diagnostics.CodeAnalysis.SuppressMessageAttribute("Microsoft.Performance", "CA1811:AvoidUncalledPrivateCode")> _
        <Global.System.Diagnostics.DebuggerHidden()> _
        Friend ReadOnly Property Windows() As MyWindows
            Get
                Return s_Windows.GetInstance()
            End Get
        End Property

        '''**************************************************************************
        '''             TYPE DEFINITIONS FOR THE OPEN FORMS PROPERTY ON My
        ''' 
        ''' 
        ''' 
        ''' This project is a WPF project, so the corresponding windows are accessed
        ''' by shared properties on the My.Windows class defined below.
        ''' 
        ''' 
        '''**************************************************************************


        ''' <summary>
        ''' Contains the definitions for the windows of this project that can be accessed
        ''' by shared property.
        ''' </summary>
        <Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Never), _
         Global.Microsoft.VisualBasic.MyGroupCollection("System.Windows.Window", "Create__Instance__", "Dispose__Instance__", "My.MyWpfExtenstionModule.Windows")> _
        Friend NotInheritable Class MyWindows

            ''' <summary>
            ''' The MyGroupCollection attribute gives MyWindows one property per Window subclass.
            ''' Its getter passes the backing field to Create__Instance__, and assigning Nothing
            ''' goes through Dispose__Instance__. This ThreadStatic table holds the window types
            ''' currently being constructed on this thread. It is Nothing at the start of every
            ''' thread, which is why it is created lazily below.
            ''' </summary>
            <Global.System.ThreadStatic()> Private Shared s_WindowBeingCreated As Global.System.Collections.Hashtable
            <Global.System.Diagnostics.DebuggerHidden()> _
            Private Shared Function Create__Instance__(Of T As {New, Global.System.Windows.Window})(ByVal Instance As T) As T
                If Instance Is Nothing Then
                    If s_WindowBeingCreated IsNot Nothing Then
                        ' The backing field stays Nothing until New T() returns. If Window1's
                        ' constructor reads My.Windows.Window1, this second call finds Window1 in
                        ' the table and throws instead of recursing without end.
                        If s_WindowBeingCreated.ContainsKey(GetType(T)) Then
                            Throw New Global.System.InvalidOperationException("The window cannot be accessed via My.Windows from the Window constructor.")
                        End If
                    Else
                        s_WindowBeingCreated = New Global.System.Collections.Hashtable
                    End If
                    s_WindowBeingCreated.Add(GetType(T), Nothing)
                    Try
                        Return New T()
                    Finally
                        ' Removing in Finally clears the marker even when the constructor throws,
                        ' so a later read can try again instead of hitting the exception above.
                        s_WindowBeingCreated.Remove(GetType(T))
                    End Try
                Else
                    Return Instance
                End If
            End Function

            ''' <summary>
            ''' Only the caller's reference is cleared; the window is not closed, and the next read
            ''' of the property builds a fresh one.
            ''' </summary>
            <Global.System.Diagnostics.DebuggerHidden()> _
            Private Sub Dispose__Instance__(Of T As Global.System.Windows.Window)(ByRef instance As T)
                instance = Nothing
            End Sub

            <Global.System.Diagnostics.DebuggerHidden()> _
            <Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Never)> _
            Public Sub New()
                MyBase.New()
            End Sub

            <Global.System.ComponentModel.EditorBrowsable(Global.System.ComponentModel.EditorBrowsableState.Never)> _
            Public Overrides Function Equals(ByVal o As Object) As Boolean
                Return MyBase.Equals(o)
            End Function
            <Global.System.ComponentModel.EditorBrowsable(Global.System.ComponentModel.EditorBrowsableState.Never)> _
            Public Overrides Function GetHashCode() As Integer
                Return MyBase.GetHashCode
            End Function
            ''' <summary>
            ''' Overloads hides Object.GetType from callers of this type. Returning
            ''' GetType(MyWindows) matches the runtime type because the class is NotInheritable.
            ''' </summary>
            <Global.System.ComponentModel.EditorBrowsable(Global.System.ComponentModel.EditorBrowsableState.Never)> _
            Friend Overloads Function [GetType]() As Global.System.Type
                Return GetType(MyWindows)
            End Function
            <Global.System.ComponentModel.EditorBrowsable(Global.System.ComponentModel.EditorBrowsableState.Never)> _
            Public Overrides Function ToString() As String
                Return MyBase.ToString
            End Function

        End Class

    End Module

End Namespace

#End If
