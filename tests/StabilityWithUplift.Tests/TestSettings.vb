Imports System.Xml.Linq

''' <summary>
''' Runs code in a new application domain whose config file is the test's own App.config with
''' some appSettings changed, as the program reads them at its start.
''' </summary>
Friend Module TestSettings

    Friend Function DomainWithSettings(ByVal ParamArray Settings As String()) As AppDomain
        Dim setup = AppDomain.CurrentDomain.SetupInformation
        Dim config = XDocument.Load(setup.ConfigurationFile)
        For i As Integer = 0 To Settings.Length - 1 Step 2
            Dim key = Settings(i)
            config.Root.Element("appSettings").Elements("add").First(Function(e) e.Attribute("key").Value = key).SetAttributeValue("value", Settings(i + 1))
        Next
        Dim file = Path.Combine(Path.GetTempPath(), Guid.NewGuid.ToString & ".config")
        config.Save(file)
        Return AppDomain.CreateDomain(file, Nothing, New AppDomainSetup With {.ApplicationBase = setup.ApplicationBase, .ConfigurationFile = file})
    End Function

    Friend Function Create(Of T)(ByVal Domain As AppDomain) As T
        Return CType(Domain.CreateInstanceAndUnwrap(GetType(T).Assembly.FullName, GetType(T).FullName), T)
    End Function

End Module
