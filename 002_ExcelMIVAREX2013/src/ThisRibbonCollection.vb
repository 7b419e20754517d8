''' <summary>
''' Gives typed access to the add-in's ribbon: the constructor hands the RibbonFactory to the base
''' collection, and the Excel2013JB7Ribbon property fetches that ribbon through the base class's
''' generic GetRibbon lookup.
''' </summary>
<System.CodeDom.Compiler.GeneratedCode("Microsoft.VisualStudio.Tools.Office.ProgrammingModel.dll", "11.0.0.0"), _
 System.Diagnostics.DebuggerNonUserCode()> _
Friend NotInheritable Class ThisRibbonCollection
    Inherits Microsoft.Office.Tools.Ribbon.RibbonCollectionBase

    <System.Diagnostics.DebuggerNonUserCode()> _
    Friend ReadOnly Property Excel2013JB7Ribbon() As Excel2013JB7Ribbon
        Get
            Return Me.GetRibbon(Of Excel2013JB7Ribbon)()
        End Get
    End Property

    Friend Sub New(ByVal factory As Microsoft.Office.Tools.Ribbon.RibbonFactory)
        MyBase.New(factory)
    End Sub
End Class
