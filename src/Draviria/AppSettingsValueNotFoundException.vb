Namespace Global.Draviria.Exceptions

    ''' <summary>
    ''' Thrown when a required application setting is missing or empty. The message names the key.
    ''' </summary>
    Public Class AppSettingsValueNotFoundException
        Inherits Exception

        Public Sub New(ByVal key As String)
            MyBase.New("The application setting '" & key & "' is missing or empty.")
        End Sub
    End Class

End Namespace
