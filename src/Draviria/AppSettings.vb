Namespace Global.Draviria

    ''' <summary>
    ''' Base of a program's settings class, whose shared properties read the application config.
    ''' </summary>
    Public Class AppSettings
    End Class

End Namespace
