Namespace My.Resources

    ''' <summary>
    '''   A strongly-typed resource class, for looking up localized strings, etc.
    ''' </summary>
    <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),
     Global.System.Runtime.CompilerServices.CompilerGeneratedAttribute(),
     Global.Microsoft.VisualBasic.HideModuleNameAttribute()>
    Friend Module Resources

        Private resourceMan As Global.System.Resources.ResourceManager

        Private resourceCulture As Global.System.Globalization.CultureInfo

        Friend ReadOnly Property ResourceManager() As Global.System.Resources.ResourceManager
            Get
                If Object.ReferenceEquals(resourceMan, Nothing) Then
                    resourceMan = New Global.System.Resources.ResourceManager("Syritec.KeyboardWedge.Resources", GetType(Resources).Assembly)
                End If
                Return resourceMan
            End Get
        End Property

        Friend ReadOnly Property strCoreEndPointNameLengthEnd() As String
            Get
                Return ResourceManager.GetString("strCoreEndPointNameLengthEnd", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property strInValidEndPointName() As String
            Get
                Return ResourceManager.GetString("strInValidEndPointName", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property strInvalidResetTimer() As String
            Get
                Return ResourceManager.GetString("strInvalidResetTimer", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property strInvalidPowerSetting() As String
            Get
                Return ResourceManager.GetString("strInvalidPowerSetting", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property strPasswordsDoNotMatch() As String
            Get
                Return ResourceManager.GetString("strPasswordsDoNotMatch", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property strInvalidExistingPassword() As String
            Get
                Return ResourceManager.GetString("strInvalidExistingPassword", resourceCulture)
            End Get
        End Property

    End Module

End Namespace
