Imports System.Reflection

' Turns on the framework's lenient HTTP header parsing for the update download.
Public Class CUUHP_VB
    Public Shared Function UseUnsafeHeaderParsing(ByRef message As String) As Boolean
        Dim settingsType As Type = GetType(System.Net.Configuration.SettingsSection).Assembly.GetType("System.Net.Configuration.SettingsSectionInternal")
        Dim field As FieldInfo = If(settingsType Is Nothing, Nothing, settingsType.GetField("useUnsafeHeaderParsing", BindingFlags.NonPublic Or BindingFlags.Instance))
        If field Is Nothing Then
            ' Mono has no such setting; its parser is lenient already.
            message = "Lenient header parsing is this runtime's own"
            Return True
        End If
        Try
            Dim instance As Object = settingsType.InvokeMember("Section", BindingFlags.Static Or BindingFlags.GetProperty Or BindingFlags.NonPublic, Nothing, Nothing, New Object() {})
            field.SetValue(instance, True)
            Return True
        Catch ex As Exception
            message = ex.Message
            Return False
        End Try
    End Function
End Class
