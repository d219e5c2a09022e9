Imports System.Configuration
Imports System.Reflection

''' <summary>
''' Sets an appSettings value as the program reads it, by changing the configuration that Mono's
''' ConfigurationManager holds for this application.
''' </summary>
Friend Module TestSettings

    Friend Sub SetAppSetting(ByVal Key As String, ByVal Value As String)
        ConfigurationManager.AppSettings.Get(Key) ' loads the configuration first
        Dim system = GetType(ConfigurationManager).GetField("configSystem", BindingFlags.NonPublic Or BindingFlags.Static).GetValue(Nothing)
        Dim config = CType(system.GetType.GetField("cfg", BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(system), Configuration)
        config.AppSettings.Settings(Key).Value = Value
    End Sub

End Module
