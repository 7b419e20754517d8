Imports System.Runtime.InteropServices

''' <summary>
''' Interface for external users to access some utility functions.
''' </summary>
<ComVisible(True)> _
<InterfaceType(ComInterfaceType.InterfaceIsIDispatch)> _
Public Interface IAddInUtilities
    ''' <summary>
    ''' Call the batch update function as an external call.
    ''' </summary>
    Sub batch()
End Interface
