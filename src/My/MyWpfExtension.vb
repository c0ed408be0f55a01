' Compiled only when the project's My type is not "Empty", this code supplies the My members of a
' WPF application. Computer, User, Log and Windows each come from a ThreadSafeObjectProvider,
' which builds its object on first use and keeps one per thread, so two threads reading My.Windows
' get separate MyWindows objects with separate windows. MyWindows holds one default instance per
' window class. Reading a property creates the window through Create__Instance__ when its field is
' empty, and setting the property to Nothing clears the field so that the next read builds a new
' one. Application returns the running WPF application cast to the project's Application class,
' and Info describes the executing assembly.
#If _MyType <> "Empty" Then

Namespace My
    ''' <summary>
    ''' Module used to define the properties that are available in the My Namespace for WPF projects.
    ''' </summary>
    <Global.Microsoft.VisualBasic.HideModuleName()> _
    Module MyWpfExtension
        ''' <summary>
        ''' Each provider is created with the module but builds its object lazily, so no Computer,
        ''' User, MyWindows or Log exists until the matching property is read.
        ''' </summary>
        Private s_Computer As New ThreadSafeObjectProvider(Of Global.Microsoft.VisualBasic.Devices.Computer)
        Private s_User As New ThreadSafeObjectProvider(Of Global.Microsoft.VisualBasic.ApplicationServices.User)
        Private s_Windows As New ThreadSafeObjectProvider(Of MyWindows)
        Private s_Log As New ThreadSafeObjectProvider(Of Global.Microsoft.VisualBasic.Logging.Log)
        ''' <summary>
        ''' Returns the application object for the running application
        ''' </summary>
        <Global.System.Diagnostics.CodeAnalysis.SuppressMessageAttribute("Microsoft.Performance", "CA1811:AvoidUncalledPrivateCode")> _
        Public ReadOnly Property Application() As Application
            Get
                ' Application.Current is the WPF application object; the cast gives the project's
                ' own Application class, so a missing current application yields Nothing and an
                ' application of another class fails the cast.
                Return CType(Global.System.Windows.Application.Current, Application)
            End Get
        End Property
        ''' <summary>
        ''' Returns information about the host computer.
        ''' </summary>
        <Global.System.Diagnostics.CodeAnalysis.SuppressMessageAttribute("Microsoft.Performance", "CA1811:AvoidUncalledPrivateCode")> _
        Public ReadOnly Property Computer() As Global.Microsoft.VisualBasic.Devices.Computer
            Get
                ' GetInstance returns the calling thread's object, creating it on that thread's
                ' first call; later calls on the same thread return the same object.
                Return s_Computer.GetInstance()
            End Get
        End Property
        ''' <summary>
        ''' Returns information for the current Web user.
        ''' </summary>
        <Global.System.Diagnostics.CodeAnalysis.SuppressMessageAttribute("Microsoft.Performance", "CA1811:AvoidUncalledPrivateCode")> _
        Public ReadOnly Property User() As Global.Microsoft.VisualBasic.ApplicationServices.User
            Get
                Return s_User.GetInstance()
            End Get
        End Property
        ''' <summary>
        ''' Returns application log object
        ''' </summary>
        <Global.System.Diagnostics.CodeAnalysis.SuppressMessageAttribute("Microsoft.Performance", "CA1811:AvoidUncalledPrivateCode")> _
        Public ReadOnly Property Log() As Global.Microsoft.VisualBasic.Logging.Log
            Get
                Return s_Log.GetInstance()
            End Get
        End Property
        ''' <summary>
        ''' Returns collection of form objects registered with the My.Application.FormFactory service
        ''' </summary>
        ''' <returns>collection of form objects</returns>
        <Global.System.Diagnostics.CodeAnalysis.SuppressMessageAttribute("Microsoft.Performance", "CA1811:AvoidUncalledPrivateCode")> _
        Public ReadOnly Property Windows() As MyWindows
            <Global.System.Diagnostics.DebuggerHidden()> _
            Get
                Return s_Windows.GetInstance()
            End Get
        End Property

        <Global.System.Runtime.CompilerServices.CompilerGenerated()> _
        <Global.System.ComponentModel.EditorBrowsable(Global.System.ComponentModel.EditorBrowsableState.Never)> _
        Public NotInheritable Class MyWindows
            <Global.System.Diagnostics.DebuggerHidden()> _
            Private Shared Function Create__Instance__(Of T As {New, Global.System.Windows.Window})(ByVal instance As T) As T
                If instance Is Nothing Then
                    If Not s_WindowBeingCreated Is Nothing Then
                        ' The type is recorded while it is constructed. If it is already recorded
                        ' on this thread, a constructor is reaching its own property, which would
                        ' recurse, so the call throws instead.
                        If s_WindowBeingCreated.ContainsKey(GetType(T)) Then
                            Throw New Global.System.InvalidOperationException("The window cannot be accessed via My.Windows from the Window constructor.")
                        End If
                    Else
                        ' The table is thread-static with no initializer, so it is Nothing on
                        ' every thread until that thread first creates a window here; after that
                        ' the same table is reused.
                        s_WindowBeingCreated = New Global.System.Collections.Hashtable
                    End If
                    ' The type is marked before the constructor runs, so a property read made from
                    ' inside that constructor finds it. Add would throw on a type already present,
                    ' but the check above has already thrown in that case.
                    s_WindowBeingCreated.Add(GetType(T), Nothing)
                    Try
                        ' If the constructor throws, the exception reaches the property's caller
                        ' and the field stays Nothing, so the next read tries again.
                        Return New T()
                    Finally
                        ' Removing the mark in Finally keeps it from outliving a failed
                        ' constructor; otherwise every later read of that window's property on
                        ' this thread would throw the recursion error.
                        s_WindowBeingCreated.Remove(GetType(T))
                    End Try
                Else
                    Return instance
                End If
            End Function

            <Global.System.Diagnostics.DebuggerHidden()> _
            Private Sub Dispose__Instance__(Of T As Global.System.Windows.Window)(ByRef instance As T)
                ' ByRef lets this clear the caller's field directly. Only the reference is
                ' dropped; the window is not closed here, and the next read of the property builds
                ' a new one.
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
                Return MyBase.GetHashCode
            End Function
            <Global.System.ComponentModel.EditorBrowsable(Global.System.ComponentModel.EditorBrowsableState.Never)> _
            Public Overloads Function [GetType]() As Global.System.Type
                ' Returns the MyWindows type directly; like Equals, GetHashCode and ToString, this
                ' member only passes through and is hidden from the editor.
                Return GetType(MyWindows)
            End Function
            <Global.System.ComponentModel.EditorBrowsable(Global.System.ComponentModel.EditorBrowsableState.Never)> _
            Public Overrides Function ToString() As String
                Return MyBase.ToString
            End Function

            ''' <summary>
            ''' Holds, per thread, the window types whose constructors are running, so building a
            ''' window on one thread never blocks building the same type on another.
            ''' </summary>
            <Global.System.ThreadStaticAttribute()> Private Shared s_WindowBeingCreated As Global.System.Collections.Hashtable
            ''' <summary>
            ''' The field is public but hidden from the editor; the MainWindow property fills it on
            ''' first read.
            ''' </summary>
            <Global.System.ComponentModel.EditorBrowsable(Global.System.ComponentModel.EditorBrowsableState.Never)> Public m_MainWindow As MainWindow
            Public Property MainWindow() As MainWindow
                Get
                    ' Writing the result back makes the instance persist: the first read stores
                    ' the new MainWindow, and each later read passes the stored one to
                    ' Create__Instance__, which returns it unchanged.
                    m_MainWindow = Create__Instance__(m_MainWindow)
                    Return m_MainWindow
                End Get
                Set(ByVal value As MainWindow)
                    ' Assigning the current value, including Nothing when the field is already
                    ' empty, does nothing. Any other non-Nothing value throws, so the property
                    ' cannot be pointed at an outside window; Nothing clears it.
                    If value Is m_MainWindow Then Return
                    If Not value Is Nothing Then
                        Throw New Global.System.ArgumentException("Property can only be set to Nothing")
                    End If
                    Dispose__Instance__(m_MainWindow)
                End Set
            End Property

            <Global.System.ComponentModel.EditorBrowsable(Global.System.ComponentModel.EditorBrowsableState.Never)> Public m_winAbout As winAbout
            Public Property winAbout() As winAbout
                Get
                    ' Same pattern as MainWindow: the window is created on first read and kept
                    ' until the property is set to Nothing.
                    m_winAbout = Create__Instance__(m_winAbout)
                    Return m_winAbout
                End Get
                Set(ByVal value As winAbout)
                    If value Is m_winAbout Then Return
                    If Not value Is Nothing Then
                        Throw New Global.System.ArgumentException("Property can only be set to Nothing")
                    End If
                    Dispose__Instance__(m_winAbout)
                End Set
            End Property

            <Global.System.ComponentModel.EditorBrowsable(Global.System.ComponentModel.EditorBrowsableState.Never)> Public m_winEventEdit As winEventEdit
            Public Property winEventEdit() As winEventEdit
                Get
                    m_winEventEdit = Create__Instance__(m_winEventEdit)
                    Return m_winEventEdit
                End Get
                Set(ByVal value As winEventEdit)
                    If value Is m_winEventEdit Then Return
                    If Not value Is Nothing Then
                        Throw New Global.System.ArgumentException("Property can only be set to Nothing")
                    End If
                    Dispose__Instance__(m_winEventEdit)
                End Set
            End Property

            <Global.System.ComponentModel.EditorBrowsable(Global.System.ComponentModel.EditorBrowsableState.Never)> Public m_winJolieSettings As winJolieSettings
            Public Property winJolieSettings() As winJolieSettings
                Get
                    m_winJolieSettings = Create__Instance__(m_winJolieSettings)
                    Return m_winJolieSettings
                End Get
                Set(ByVal value As winJolieSettings)
                    If value Is m_winJolieSettings Then Return
                    If Not value Is Nothing Then
                        Throw New Global.System.ArgumentException("Property can only be set to Nothing")
                    End If
                    Dispose__Instance__(m_winJolieSettings)
                End Set
            End Property

            <Global.System.ComponentModel.EditorBrowsable(Global.System.ComponentModel.EditorBrowsableState.Never)> Public m_winSettings As winSettings
            Public Property winSettings() As winSettings
                Get
                    m_winSettings = Create__Instance__(m_winSettings)
                    Return m_winSettings
                End Get
                Set(ByVal value As winSettings)
                    If value Is m_winSettings Then Return
                    If Not value Is Nothing Then
                        Throw New Global.System.ArgumentException("Property can only be set to Nothing")
                    End If
                    Dispose__Instance__(m_winSettings)
                End Set
            End Property

            <Global.System.ComponentModel.EditorBrowsable(Global.System.ComponentModel.EditorBrowsableState.Never)> Public m_winTaskEdit As winTaskEdit
            Public Property winTaskEdit() As winTaskEdit
                Get
                    m_winTaskEdit = Create__Instance__(m_winTaskEdit)
                    Return m_winTaskEdit
                End Get
                Set(ByVal value As winTaskEdit)
                    If value Is m_winTaskEdit Then Return
                    If Not value Is Nothing Then
                        Throw New Global.System.ArgumentException("Property can only be set to Nothing")
                    End If
                    Dispose__Instance__(m_winTaskEdit)
                End Set
            End Property
        End Class


    End Module
End Namespace
Partial Class Application
    ''' <summary>
    ''' Returns information about the application's assembly.
    ''' </summary>
    Friend ReadOnly Property Info() As Global.Microsoft.VisualBasic.ApplicationServices.AssemblyInfo
        Get
            ' A new AssemblyInfo is built on every read. GetExecutingAssembly returns the assembly
            ' that contains this code, so the information describes the application itself.
            Return New Global.Microsoft.VisualBasic.ApplicationServices.AssemblyInfo(Global.System.Reflection.Assembly.GetExecutingAssembly())
        End Get
    End Property
End Class

#End If
