' Reads and writes appSettings entries in the program's own configuration file, swallowing
' configuration errors so reads fall back to an empty string.
Imports System
Imports System.Configuration

Public Class SettingsManager
    Public Shared Function ReadSetting(ByVal key As String) As String
        Try
            ' A missing key gives an empty string, the same result as an empty value.
            Return If(ConfigurationManager.AppSettings(key), String.Empty)
        Catch ex As ConfigurationErrorsException
        End Try

        Return String.Empty
    End Function
    Public Shared Sub AddUpdateAppSettings(ByVal key As String, ByVal value As String)
        Try
            Dim configFile = ConfigurationManager.OpenExeConfiguration(ConfigurationUserLevel.None)
            Dim settings = configFile.AppSettings.Settings
            If settings.Count = 0 Or settings(key) Is Nothing Then
                settings.Add(key, value)
            Else
                settings(key).Value = value
            End If
            configFile.Save(ConfigurationSaveMode.Modified)
            ' Without this refresh, AppSettings would keep serving the cached section and
            ' ReadSetting would not see the saved value.
            ConfigurationManager.RefreshSection(configFile.AppSettings.SectionInformation.Name)
        Catch ex As ConfigurationErrorsException
        End Try
    End Sub

End Class
