' Starts the application. It installs an assembly resolver, sets the thread culture to Japanese,
' configures Windows Forms and DevExpress appearance, and then runs the main form. The resolver
' first reuses an assembly that is already loaded. Otherwise it loads the assembly from a libs
' folder beside the executable, and it looks for satellite assemblies in per-culture subfolders of
' libs.
Imports System.Globalization
Imports System.IO
Imports System.Reflection
Imports System.Runtime.CompilerServices
Imports System.Threading
Imports System.Windows.Forms
Imports DevExpress.LookAndFeel
Imports DevExpress.Skins
Imports DevExpress.XtraEditors

Public Module Program
    ''' <summary>
    ''' This per-thread guard stops the resolver from re-entering itself when its own lookups raise
    ''' further resolve requests.
    ''' </summary>
    <ThreadStatic> Private _isResolvingAssembly As Boolean

    <STAThread>
    Public Sub Main()
        AddHandler AppDomain.CurrentDomain.AssemblyResolve, AddressOf OnResolveAssembly

        Dim japaneseCulture = New CultureInfo("ja-JP")
        Thread.CurrentThread.CurrentCulture = japaneseCulture
        Thread.CurrentThread.CurrentUICulture = japaneseCulture

        Application.EnableVisualStyles()
        Application.SetCompatibleTextRenderingDefault(False)

        StartDevExpressApp()
    End Sub

    ''' <summary>
    ''' NoInlining keeps this method's DevExpress references out of Main, so those types are only
    ''' resolved after the handler is registered.
    ''' </summary>
    <MethodImpl(MethodImplOptions.NoInlining)>
    Private Sub StartDevExpressApp()
        WindowsFormsSettings.SetDPIAware()
        WindowsFormsSettings.DefaultFont = New Font("Yu Gothic UI", 9.25F, FontStyle.Regular)
        SkinManager.EnableFormSkins()
        SkinManager.EnableMdiFormSkins()
        WindowsFormsSettings.CompactUIMode = DevExpress.Utils.DefaultBoolean.Default
        UserLookAndFeel.Default.SetSkinStyle("DevExpress Style")

        Application.Run(New MainForm())
    End Sub

    Private Function OnResolveAssembly(sender As Object, args As ResolveEventArgs) As Assembly
        If _isResolvingAssembly Then
            Return Nothing
        End If

        _isResolvingAssembly = True
        Try
            Dim requestedAssembly As New AssemblyName(args.Name)
            ' Requests for the application's own resources assembly are declined at once, without
            ' any search.
            If String.Equals(requestedAssembly.Name, "SiteRescueExtractor.resources", StringComparison.OrdinalIgnoreCase) Then
                Return Nothing
            End If

            For Each loadedAssembly As System.Reflection.Assembly In AppDomain.CurrentDomain.GetAssemblies()
                If String.Equals(loadedAssembly.GetName().Name, requestedAssembly.Name, StringComparison.OrdinalIgnoreCase) Then
                    ' An already-loaded assembly is reused only for culture-neutral requests. It
                    ' is matched by simple name, with no check of the version.
                    If requestedAssembly.CultureInfo Is Nothing OrElse String.IsNullOrEmpty(requestedAssembly.CultureInfo.Name) Then
                        Return loadedAssembly
                    End If
                End If
            Next

            Dim libsDirectory As String = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "libs")
            If requestedAssembly.CultureInfo IsNot Nothing AndAlso Not String.IsNullOrEmpty(requestedAssembly.CultureInfo.Name) Then
                Dim cultureAssemblyPath As String = Path.Combine(libsDirectory, requestedAssembly.CultureInfo.Name, requestedAssembly.Name & ".dll")
                If File.Exists(cultureAssemblyPath) Then
                    Return Assembly.LoadFrom(cultureAssemblyPath)
                End If

                ' If the full culture folder, such as libs\ja-JP, has no file, the two-letter
                ' folder such as libs\ja is tried next. Culture-specific requests never fall
                ' through to the neutral path.
                Dim neutralCultureAssemblyPath As String = Path.Combine(libsDirectory, requestedAssembly.CultureInfo.TwoLetterISOLanguageName, requestedAssembly.Name & ".dll")
                If File.Exists(neutralCultureAssemblyPath) Then
                    Return Assembly.LoadFrom(neutralCultureAssemblyPath)
                End If

                Return Nothing
            End If

            Dim filePath As String = Path.Combine(libsDirectory, requestedAssembly.Name & ".dll")
            If File.Exists(filePath) Then
                Return Assembly.LoadFrom(filePath)
            End If
        Catch
        Finally
            ' Any failure is swallowed and yields Nothing. The guard is reset in every case, so
            ' later resolves on this thread still run.
            _isResolvingAssembly = False
        End Try

        Return Nothing
    End Function
End Module
