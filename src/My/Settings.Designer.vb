Option Strict On
Option Explicit On

Namespace My

    Partial Friend NotInheritable Class MySettings
        Inherits Global.System.Configuration.ApplicationSettingsBase

        Private Shared defaultInstance As MySettings = CType(Global.System.Configuration.ApplicationSettingsBase.Synchronized(New MySettings()), MySettings)

        Private Shared addedHandler As Boolean

        Private Shared addedHandlerLockObject As New Object

        Private Shared Sub AutoSaveSettings(sender As Global.System.Object, e As Global.System.EventArgs)
            If My.Application.SaveMySettingsOnExit Then
                My.Settings.Save()
            End If
        End Sub

        Public Shared ReadOnly Property [Default]() As MySettings
            Get
                If Not addedHandler Then
                    SyncLock addedHandlerLockObject
                        If Not addedHandler Then
                            AddHandler My.Application.Shutdown, AddressOf AutoSaveSettings
                            addedHandler = True
                        End If
                    End SyncLock
                End If
                Return defaultInstance
            End Get
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(), Global.System.Configuration.DefaultSettingValueAttribute("")>
        Public Property DefPalette2() As String
            Get
                Return CType(Me("DefPalette2"), String)
            End Get
            Set
                Me("DefPalette2") = value
            End Set
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(), Global.System.Configuration.DefaultSettingValueAttribute("")>
        Public Property DefPalette16() As String
            Get
                Return CType(Me("DefPalette16"), String)
            End Get
            Set
                Me("DefPalette16") = value
            End Set
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(), Global.System.Configuration.DefaultSettingValueAttribute("")>
        Public Property DefPalette256() As String
            Get
                Return CType(Me("DefPalette256"), String)
            End Get
            Set
                Me("DefPalette256") = value
            End Set
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(), Global.System.Configuration.DefaultSettingValueAttribute("8")>
        Public Property WKColorNo256() As Integer
            Get
                Return CType(Me("WKColorNo256"), Integer)
            End Get
            Set
                Me("WKColorNo256") = value
            End Set
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(), Global.System.Configuration.DefaultSettingValueAttribute("2")>
        Public Property WKColorNo16() As Integer
            Get
                Return CType(Me("WKColorNo16"), Integer)
            End Get
            Set
                Me("WKColorNo16") = value
            End Set
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(), Global.System.Configuration.DefaultSettingValueAttribute("Unchecked")>
        Public Property PNGIcon() As Global.System.Windows.Forms.CheckState
            Get
                Return CType(Me("PNGIcon"), Global.System.Windows.Forms.CheckState)
            End Get
            Set
                Me("PNGIcon") = value
            End Set
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(), Global.System.Configuration.DefaultSettingValueAttribute("Checked")>
        Public Property PNGSaveOption() As Global.System.Windows.Forms.CheckState
            Get
                Return CType(Me("PNGSaveOption"), Global.System.Windows.Forms.CheckState)
            End Get
            Set
                Me("PNGSaveOption") = value
            End Set
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(), Global.System.Configuration.DefaultSettingValueAttribute("Checked")>
        Public Property MultiIconView() As Global.System.Windows.Forms.CheckState
            Get
                Return CType(Me("MultiIconView"), Global.System.Windows.Forms.CheckState)
            End Get
            Set
                Me("MultiIconView") = value
            End Set
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(), Global.System.Configuration.DefaultSettingValueAttribute("Checked")>
        Public Property PreView() As Global.System.Windows.Forms.CheckState
            Get
                Return CType(Me("PreView"), Global.System.Windows.Forms.CheckState)
            End Get
            Set
                Me("PreView") = value
            End Set
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(), Global.System.Configuration.DefaultSettingValueAttribute("White")>
        Public Property ImgBgColor() As Global.System.Drawing.Color
            Get
                Return CType(Me("ImgBgColor"), Global.System.Drawing.Color)
            End Get
            Set
                Me("ImgBgColor") = value
            End Set
        End Property
    End Class
End Namespace

Namespace My

    <Global.Microsoft.VisualBasic.HideModuleNameAttribute()>
    Friend Module MySettingsProperty

        Friend ReadOnly Property Settings() As Global.MiroTo.My.MySettings
            Get
                Return Global.MiroTo.My.MySettings.Default
            End Get
        End Property
    End Module
End Namespace
