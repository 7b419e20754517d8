''' <summary>
''' The add-in's start: the host (Office and the VSTO runtime) creates it, hands it the PowerPoint
''' Application and raises Startup, takes the ribbon it creates, and asks it for the object that
''' outside programs call (AddInUtilities.batch).
''' </summary>
Public Class ThisAddIn
    Inherits Microsoft.Office.Tools.AddInBase

    Friend WithEvents Application As Microsoft.Office.Interop.PowerPoint.Application

    Public Sub New(ByVal factory As Microsoft.Office.Tools.PowerPoint.ApplicationFactory, ByVal serviceProvider As System.IServiceProvider)
        MyBase.New(factory, serviceProvider, "AddIn", "ThisAddIn")
    End Sub

    Protected Overrides Sub Initialize()
        MyBase.Initialize()
        Me.Application = Me.GetHostItem(Of Microsoft.Office.Interop.PowerPoint.Application)(GetType(Microsoft.Office.Interop.PowerPoint.Application), "Application")
    End Sub

    Private Sub ThisAddIn_Startup(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Startup
        oPPoint = Me.Application
    End Sub

    Protected Overrides Function CreateRibbonObjects() As Microsoft.Office.Tools.Ribbon.OfficeRibbonBase()
        Return New Microsoft.Office.Tools.Ribbon.OfficeRibbonBase() {New PPointMIVAREX2010Ribbon()}
    End Function

    Protected Overrides Function RequestComAddInAutomationService() As Object
        Return New AddInUtilities()
    End Function

End Class
