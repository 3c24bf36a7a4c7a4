''' <summary>
''' Item types for Main's error and configuration lists.
''' </summary>
Public Class CommonClass

    Public Class ErrorItem
    End Class

    Public Class ConfigItem
    End Class

End Class

''' <summary>
''' Error mode for QuickBooks Online processing.
''' </summary>
Public Class CCRErrorMode

    ''' <summary>
    ''' Called at start-up, once the main form exists. Errors are caught and logged by each caller,
    ''' and there is no process-wide error mode to set here, so nothing needs to change.
    ''' </summary>
    Public Shared Sub SetError()
    End Sub

End Class
