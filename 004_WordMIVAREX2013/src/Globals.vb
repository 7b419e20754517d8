''' <summary>
''' Holds the add-in's shared entry points: the add-in object and the Word application factory can
''' each be set once, and the ribbon collection is built from that factory the first time it is
''' read. Ribbons calls into the factory, so Factory must be set before Ribbons is first read.
''' </summary>
<System.CodeDom.Compiler.GeneratedCode("Microsoft.VisualStudio.Tools.Office.ProgrammingModel.dll", "11.0.0.0")> _
<System.Diagnostics.DebuggerNonUserCode()> _
Friend NotInheritable Class Globals

    Private Shared _ThisAddIn As Global.WordMIVAREX_2013.ThisAddIn
    Private Shared _factory As Microsoft.Office.Tools.Word.ApplicationFactory
    Private Shared _ThisRibbonCollection As ThisRibbonCollection

    Private Sub New()
    End Sub

    Friend Shared Property ThisAddIn() As Global.WordMIVAREX_2013.ThisAddIn
        Get
            Return _ThisAddIn
        End Get
        Set(ByVal value As Global.WordMIVAREX_2013.ThisAddIn)
            ' Once a non-Nothing value is stored, every later set throws NotSupportedException;
            ' assigning Nothing while the field is empty leaves it unset.
            If _ThisAddIn Is Nothing Then
                _ThisAddIn = value
            Else
                Throw New System.NotSupportedException()
            End If
        End Set
    End Property

    Friend Shared Property Factory() As Microsoft.Office.Tools.Word.ApplicationFactory
        Get
            Return _factory
        End Get
        Set(ByVal value As Microsoft.Office.Tools.Word.ApplicationFactory)
            If _factory Is Nothing Then
                _factory = value
            Else
                Throw New System.NotSupportedException()
            End If
        End Set
    End Property

    Friend Shared ReadOnly Property Ribbons() As ThisRibbonCollection
        Get
            ' The collection is created on first read and reused afterwards; if _factory is still
            ' Nothing here, the GetRibbonFactory call throws NullReferenceException.
            If (Globals._ThisRibbonCollection Is Nothing) Then
                Globals._ThisRibbonCollection = New ThisRibbonCollection(Globals._factory.GetRibbonFactory())
            End If
            Return Globals._ThisRibbonCollection
        End Get
    End Property
End Class

<System.CodeDom.Compiler.GeneratedCode("Microsoft.VisualStudio.Tools.Office.ProgrammingModel.dll", "11.0.0.0")> _
<System.Diagnostics.DebuggerNonUserCode()> _
Friend NotInheritable Class ThisRibbonCollection
    Inherits Microsoft.Office.Tools.Ribbon.RibbonCollectionBase

    Friend Sub New(ByVal factory As Microsoft.Office.Tools.Ribbon.RibbonFactory)
        MyBase.New(factory)
    End Sub

    <System.Diagnostics.DebuggerNonUserCode()> _
    Friend ReadOnly Property Ribbon1() As Word2013JB7Ribbon
        Get
            ' Looks up the ribbon of this type in the collection the base class built from the
            ' ribbon factory.
            Return Me.GetRibbon(Of Word2013JB7Ribbon)()
        End Get
    End Property
End Class
