''' <summary>
''' The add-in's shared objects, as the VSTO runtime's Globals class holds them: the add-in and the
''' factory the ribbon is built with (Excel2013JB7Ribbon.Designer.vb).
''' </summary>
Friend NotInheritable Class Globals

    Private Shared _ThisAddIn As ThisAddIn
    Private Shared _factory As Microsoft.Office.Tools.Excel.ApplicationFactory

    Private Sub New()
    End Sub

    Friend Shared Property ThisAddIn() As ThisAddIn
        Get
            Return _ThisAddIn
        End Get
        Set(ByVal value As ThisAddIn)
            _ThisAddIn = value
        End Set
    End Property

    Friend Shared Property Factory() As Microsoft.Office.Tools.Excel.ApplicationFactory
        Get
            Return _factory
        End Get
        Set(ByVal value As Microsoft.Office.Tools.Excel.ApplicationFactory)
            _factory = value
        End Set
    End Property
End Class
