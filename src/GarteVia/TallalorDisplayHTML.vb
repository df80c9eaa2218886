' Hosts a web browser control as a COM-visible ActiveX component for a host UI framework. The
' framework drives it through the component interface. OnSelect and Update scan an event list and
' navigate the browser to the address carried with each display-page event, while the other
' interface members are empty or return Nothing. Errors during that scan are written to a trace
' channel and shown to the user. Shared registration hooks add ActiveX registry entries when the
' assembly is registered for COM, and remove the class key when it is unregistered.
Imports System.Runtime.InteropServices
Imports Agilent.Bioanalyzer.Diagnostics

<Guid("DA585E19-B11F-4729-A0C6-43A949C5A868"), _
 ClassInterface(ClassInterfaceType.None), _
 ComVisible(True), _
 TypeLibType(TypeLibTypeFlags.FControl), _
 ProgId("GarteVia.AgtDisplayHTML")> _
Public Class TallalorDisplayHTML
    Implements Interop.AgtUIFramework.IAgtUIComponent

    ''' <summary>
    ''' Trace channel used by ShowError to record the full exception text.
    ''' </summary>
    Private Codesite As New CodesiteTrace("HTML Display Control", Drawing.Color.DarkOrange)

    Public Enum TallalorVespucciEventTypes
        ''' <summary>
        ''' Event code matched in Update. The parameter entry paired with this event holds the page
        ''' address at element 0.
        ''' </summary>
        eUIFW_EVENT_DISPLAY_HTML_PAGE = 3024  'Tell this UI to display the specified page in the HTML control
    End Enum

    Public Sub New()
        InitializeComponent()
        AddHandler wbrHTML.DocumentCompleted, AddressOf wbrHTML_DocumentCompleted
    End Sub

    Private Sub wbrHTML_DocumentCompleted(ByVal sender As Object, ByVal e As WebBrowserDocumentCompletedEventArgs)
    End Sub


#Region " ITallalorUIDisplay "
    Private Sub ITallalorUIComponent_Hide() Implements Interop.AgtUIFramework.IAgtUIComponent.Hide
    End Sub

    Private Sub ITallalorUIComponent_Init(ByVal lngCookie As Integer, ByVal pAppContext As Interop.AgtUIFramework.IAgtAppContext) Implements Interop.AgtUIFramework.IAgtUIComponent.Init
    End Sub

    Private ReadOnly Property ITallalorUIComponent_MenuItems() As Object Implements Interop.AgtUIFramework.IAgtUIComponent.MenuItems
        Get
            Return Nothing
        End Get
    End Property
    Private ReadOnly Property ITallalorUIComponent_ToolBarItems() As Object Implements Interop.AgtUIFramework.IAgtUIComponent.ToolBarItems
        Get
            Return Nothing
        End Get
    End Property

    Private Sub ITallalorUIComponent_OnExit() Implements Interop.AgtUIFramework.IAgtUIComponent.OnExit
    End Sub

    Private Sub ITallalorUIComponent_OnPrepareForExit(ByRef blnCancel As Boolean) Implements Interop.AgtUIFramework.IAgtUIComponent.OnPrepareForExit
    End Sub

    Private Sub ITallalorUIComponent_OnSelect(ByVal obj As Object, ByVal blnReLoad As Boolean, ByRef events As System.Array, ByRef eventparams As System.Array) Implements Interop.AgtUIFramework.IAgtUIComponent.OnSelect
        ' Selection is handled exactly like an update. obj and blnReLoad are not used, so
        ' selecting with the same events re-navigates to the same page.
        ITallalorUIComponent_Update(events, eventparams)
    End Sub

    Private Sub ITallalorUIComponent_Show() Implements Interop.AgtUIFramework.IAgtUIComponent.Show
    End Sub


    Private Sub ITallalorUIComponent_Update(ByRef events As System.Array, ByRef eventparams As System.Array) Implements Interop.AgtUIFramework.IAgtUIComponent.Update
        Try
            Dim i As Integer
            ' Reads indices 1 through Length of both arrays, so the caller's arrays must accept
            ' those indices and be the same size. A bad index, a missing parameter or an address
            ' that is not a valid URI throws into the Catch below, which stops the remaining
            ' events.
            For i = 1 To events.Length
                ' Set page state to next state passed in event
                If events(i) = TallalorVespucciEventTypes.eUIFW_EVENT_DISPLAY_HTML_PAGE Then
                    ' Move to next page
                    wbrHTML.Navigate(New Uri(CStr((eventparams(i))(0))))
                End If
            Next
        Catch ex As Exception
            ' Only the first failure is reported, because the loop ends once an exception is
            ' raised.
            ShowError(ex)
        End Try
    End Sub

#End Region

    'format error message useing codesite
    Public Sub ShowError(ByRef ex As Exception)
        ' Logs the full exception, including its stack trace, while the message box shows only the
        ' short Message.
        Me.Codesite.TraceError(ex.ToString())
        MessageBox.Show(ex.Message, "2100 Expert", MessageBoxButtons.OK, MessageBoxIcon.Error)
    End Sub

    ' Because registry file given by User Interface Framework vendor does not work,
    ' Add code to register .ocx control
    <System.Runtime.InteropServices.ComRegisterFunction()> _
    Private Shared Sub ComRegister(ByVal t As Type)
        ' Builds the class key from this type's GUID in braced "B" form, for example
        ' "{DA585E19-...}".
        Dim sKey As String = "CLSID\\" & t.GUID.ToString("B")
        ' Opened for writing. The class key is expected to exist already when this runs, since
        ' regKey is used without a Nothing check.
        Dim regKey As Microsoft.Win32.RegistryKey = Microsoft.Win32.Registry.ClassesRoot.OpenSubKey(sKey, True)

        ' Create a "Control" subkey to mark this as a usable ActiveX control
        regKey.CreateSubKey("Control").Close()

        ' Also add the MiscStatus flags
        Dim subKey As Microsoft.Win32.RegistryKey = regKey.CreateSubKey("MiscStatus")
        subKey.SetValue("", "131457")
        subKey.Close()

        ' Register the type library
        subKey = regKey.CreateSubKey("TypeLib")
        ' Points the control at the type library generated for this assembly.
        Dim tlid As Guid = System.Runtime.InteropServices.Marshal.GetTypeLibGuidForAssembly(t.Assembly)
        subKey.SetValue("", tlid.ToString("B"))
        subKey.Close()

        ' Register the control version
        subKey = regKey.CreateSubKey("Version")
        Dim ver As Version = t.Assembly.GetName().Version

        Dim verStr As String = String.Format("{0}.{1}", ver.Major, ver.Minor)

        ' An assembly left at version 0.0.x.x is registered as "1.0" instead.
        If verStr = "0.0" Then
            verStr = "1.0"
        End If

        subKey.SetValue("", verStr)
        subKey.Close()
        regKey.Close()
    End Sub

    <System.Runtime.InteropServices.ComUnregisterFunction()> _
    Private Shared Sub ComUnregister(ByVal t As Type)
        Dim sKey As String = "CLSID\\" & t.GUID.ToString("B")
        ' Removes the whole class key tree, including the Control, MiscStatus, TypeLib and Version
        ' subkeys added in ComRegister.
        Microsoft.Win32.Registry.ClassesRoot.DeleteSubKeyTree(sKey)
    End Sub

End Class
