Namespace My

    ''' <summary>
    ''' The user settings that the range-scan dialogs bind to, saved when the program ends.
    ''' </summary>
    Partial Friend NotInheritable Class MySettings
        Inherits Global.System.Configuration.ApplicationSettingsBase

        Private Shared defaultInstance As MySettings = CType(Global.System.Configuration.ApplicationSettingsBase.Synchronized(New MySettings), MySettings)

        Private Shared addedHandler As Boolean

        Private Shared Sub AutoSaveSettings(ByVal sender As Global.System.Object, ByVal e As Global.System.EventArgs)
            If My.Application.SaveMySettingsOnExit Then
                My.Settings.Save()
            End If
        End Sub

        Public Shared ReadOnly Property [Default]() As MySettings
            Get
                If Not addedHandler Then
                    AddHandler My.Application.Shutdown, AddressOf AutoSaveSettings
                    addedHandler = True
                End If
                Return defaultInstance
            End Get
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(), Global.System.Configuration.DefaultSettingValueAttribute("")>
        Public Property InputFolder() As String
            Get
                Return CType(Me("InputFolder"), String)
            End Get
            Set(ByVal value As String)
                Me("InputFolder") = value
            End Set
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(), Global.System.Configuration.DefaultSettingValueAttribute("")>
        Public Property OutputFolder() As String
            Get
                Return CType(Me("OutputFolder"), String)
            End Get
            Set(ByVal value As String)
                Me("OutputFolder") = value
            End Set
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(), Global.System.Configuration.DefaultSettingValueAttribute("")>
        Public Property FromFile() As String
            Get
                Return CType(Me("FromFile"), String)
            End Get
            Set(ByVal value As String)
                Me("FromFile") = value
            End Set
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(), Global.System.Configuration.DefaultSettingValueAttribute("")>
        Public Property ToFile() As String
            Get
                Return CType(Me("ToFile"), String)
            End Get
            Set(ByVal value As String)
                Me("ToFile") = value
            End Set
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(), Global.System.Configuration.DefaultSettingValueAttribute("150")>
        Public Property txtBankAWOffset_Text() As String
            Get
                Return CType(Me("txtBankAWOffset_Text"), String)
            End Get
            Set(ByVal value As String)
                Me("txtBankAWOffset_Text") = value
            End Set
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(), Global.System.Configuration.DefaultSettingValueAttribute("False")>
        Public Property rdoBank_Checked() As Boolean
            Get
                Return CType(Me("rdoBank_Checked"), Boolean)
            End Get
            Set(ByVal value As Boolean)
                Me("rdoBank_Checked") = value
            End Set
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(), Global.System.Configuration.DefaultSettingValueAttribute("True")>
        Public Property rdoLevee_Checked() As Boolean
            Get
                Return CType(Me("rdoLevee_Checked"), Boolean)
            End Get
            Set(ByVal value As Boolean)
                Me("rdoLevee_Checked") = value
            End Set
        End Property
    End Class
End Namespace

Namespace My

    <Global.Microsoft.VisualBasic.HideModuleNameAttribute()>
    Friend Module MySettingsProperty

        Friend ReadOnly Property Settings() As Global.StabilityWithUplift.My.MySettings
            Get
                Return Global.StabilityWithUplift.My.MySettings.Default
            End Get
        End Property
    End Module
End Namespace
