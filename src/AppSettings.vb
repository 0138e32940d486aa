' Reads three required values from the appSettings section of the application configuration. Each
' shared property looks its key up again on every access. When the key is missing or empty it
' throws the not-found exception named after that key, so callers get either a non-empty string or
' an exception.
Imports System.Configuration

Public Class AppSettings
    Inherits Draviria.AppSettings

    Public Shared ReadOnly Property UserName()
        Get
            Dim _userName As String = ConfigurationManager.AppSettings("UserName")
            If String.IsNullOrEmpty(_userName) Then
                Throw New Draviria.Exceptions.AppSettingsValueNotFoundException("UserName")
            Else
                Return _userName
            End If
        End Get
    End Property

    Public Shared ReadOnly Property Password()
        Get
            Dim _pw As String = ConfigurationManager.AppSettings("Password")
            If String.IsNullOrEmpty(_pw) Then
                Throw New Draviria.Exceptions.AppSettingsValueNotFoundException("Password")
            Else
                Return _pw
            End If
        End Get
    End Property

    ''' <summary>
    ''' BillingParticular reads this in a field initializer, so a missing value surfaces as soon as
    ''' that form is constructed.
    ''' </summary>
    Public Shared ReadOnly Property DBConnection()
        Get
            Dim _dbConnection As String = ConfigurationManager.AppSettings("DBConnection")
            If String.IsNullOrEmpty(_dbConnection) Then
                Throw New Draviria.Exceptions.AppSettingsValueNotFoundException("DBConnection")
            Else
                Return _dbConnection
            End If
        End Get
    End Property


End Class
