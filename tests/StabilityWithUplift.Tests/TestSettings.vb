Imports System.Configuration
Imports System.Reflection

''' <summary>Sets an appSettings value in the tests' configuration file, where the program reads it.</summary>
Friend Module TestSettings

    Friend Sub SetAppSetting(ByVal Key As String, ByVal Value As String)
        Dim config = ConfigurationManager.OpenExeConfiguration(GetType(TestSettings).Assembly.Location)
        config.AppSettings.Settings(Key).Value = Value
        config.Save()
        ConfigurationManager.RefreshSection("appSettings")
        ' Mono's RefreshSection does nothing: drop the configuration it holds, so that it reads the file again.
        Dim system = GetType(ConfigurationManager).GetField("configSystem", BindingFlags.NonPublic Or BindingFlags.Static).GetValue(Nothing)
        system.GetType.GetField("cfg", BindingFlags.NonPublic Or BindingFlags.Instance).SetValue(system, Nothing)
    End Sub

End Module
