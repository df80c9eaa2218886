Imports GarteVia
Imports Interop.AgtUIFramework
Imports System.Windows.Forms
Imports Xunit

Public Class DisplayHtmlTests

    Private Shared Function OneBased(ByVal type As Type, ByVal value As Object) As Array
        Dim values As Array = Array.CreateInstance(type, New Integer() {1}, New Integer() {1})
        values.SetValue(value, 1)
        Return values
    End Function

    <Fact>
    Public Sub ShowsTheHelpPageThatAContextInvokes()
        Dim shell As New Host.Shell()
        ' As the Data context does: InstallDirectory\Configuration\page, event 3024, one-based arrays.
        Dim page As String = String.Format("{0}\{1}\{2}", shell.Setting("InstallDirectory"), "Configuration", "Data_Context_Help_Page.htm")
        Dim container As IAgtUIContainer = shell
        Dim trace As String = IO.Path.GetTempFileName()
        Environment.SetEnvironmentVariable("AGT_TRACE_FILE", trace)
        Try
            container.InvokeUIComp("gartevia.agtdisplayhtml", OneBased(GetType(Integer), 3024), OneBased(GetType(Object), New Object() {page}), AgtUIContainerTypes.eCONTAINER_DEFAULT)
        Finally
            Environment.SetEnvironmentVariable("AGT_TRACE_FILE", Nothing)
        End Try

        ' The shell created 006 by the ProgId that the contexts ask for and shows it in its body.
        Dim display As TallalorDisplayHTML = Assert.IsType(Of TallalorDisplayHTML)(shell.CurrentComponent)
        Assert.Same(shell.Form, display.FindForm())
        Assert.NotNull(display.Controls.OfType(Of WebBrowser)().SingleOrDefault())
        ' It navigated without an error: a malformed address or wrong arrays would be traced. (Mono's
        ' WebBrowser has no engine here and keeps no address; the page itself must exist.)
        Assert.Equal("", IO.File.ReadAllText(trace))
        Assert.True(IO.File.Exists(New Uri(page).LocalPath))
    End Sub

    <Fact>
    Public Sub AnEmptyProgIdClearsTheBody()
        Dim shell As New Host.Shell()
        Dim container As IAgtUIContainer = shell
        container.InvokeUIComp("agtuicompchipsummary.agtchipsummary", OneBased(GetType(Integer), 1), OneBased(GetType(Object), "x"), AgtUIContainerTypes.eCONTAINER_DEFAULT)
        container.InvokeUIComp("", OneBased(GetType(Integer), 1), OneBased(GetType(Object), "x"), AgtUIContainerTypes.eCONTAINER_SIMPLE)
        Assert.Null(shell.CurrentComponent)
    End Sub
End Class
