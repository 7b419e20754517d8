''' <summary>
''' The add-in's start: the host (Office and the VSTO runtime) creates it, hands it the Word
''' Application and raises Startup, takes the ribbon it creates, and asks it for the object that
''' outside programs call (AddInUtilities.batch). Office creates it once per process; a host that
''' starts it again in the same process (the tests) keeps the first factory and add-in in Globals,
''' whose properties can be set only once.
''' </summary>
Public Class ThisAddIn
    Inherits Microsoft.Office.Tools.AddInBase

    Friend WithEvents Application As Microsoft.Office.Interop.Word.Application

    Public Sub New(ByVal factory As Microsoft.Office.Tools.Word.ApplicationFactory, ByVal serviceProvider As System.IServiceProvider)
        MyBase.New(factory, serviceProvider, "AddIn", "ThisAddIn")
        If Globals.Factory Is Nothing Then Globals.Factory = factory
    End Sub

    Protected Overrides Sub Initialize()
        MyBase.Initialize()
        Me.Application = Me.GetHostItem(Of Microsoft.Office.Interop.Word.Application)(GetType(Microsoft.Office.Interop.Word.Application), "Application")
        If Globals.ThisAddIn Is Nothing Then Globals.ThisAddIn = Me
    End Sub

    Private Sub ThisAddIn_Startup(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Startup
        oWord = Me.Application
    End Sub

    Protected Overrides Function CreateRibbonObjects() As Microsoft.Office.Tools.Ribbon.OfficeRibbonBase()
        Return New Microsoft.Office.Tools.Ribbon.OfficeRibbonBase() {New Word2013JB7Ribbon()}
    End Function

    Protected Overrides Function RequestComAddInAutomationService() As Object
        Return New AddInUtilities()
    End Function

End Class
