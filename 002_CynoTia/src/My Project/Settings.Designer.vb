Option Strict On
Option Explicit On

Namespace My

    <Global.System.Runtime.CompilerServices.CompilerGeneratedAttribute(), _
     Global.System.CodeDom.Compiler.GeneratedCodeAttribute("Microsoft.VisualStudio.Editors.SettingsDesigner.SettingsSingleFileGenerator", "17.0.0.0"), _
     Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Advanced)> _
    Partial Friend NotInheritable Class MySettings
        Inherits Global.System.Configuration.ApplicationSettingsBase

        Private Shared defaultInstance As MySettings = CType(Global.System.Configuration.ApplicationSettingsBase.Synchronized(New MySettings()), MySettings)

#Region "My.Settings Auto-Save Functionality"
#If _MyType = "WindowsForms" Then
        Private Shared addedHandler As Boolean

        Private Shared addedHandlerLockObject As New Object

        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Advanced)> _
        Private Shared Sub AutoSaveSettings(ByVal sender As Global.System.Object, ByVal e As Global.System.EventArgs)
            If My.Application.SaveMySettingsOnExit Then
                My.Settings.Save()
            End If
        End Sub
#End If
#End Region

        Public Shared ReadOnly Property [Default]() As MySettings
            Get

#If _MyType = "WindowsForms" Then
                If Not addedHandler Then
                    SyncLock addedHandlerLockObject
                        If Not addedHandler Then
                            AddHandler My.Application.Shutdown, AddressOf AutoSaveSettings
                            addedHandler = True
                        End If
                    End SyncLock
                End If
#End If
                Return defaultInstance
            End Get
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(), _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), _
         Global.System.Configuration.DefaultSettingValueAttribute("Server=127.0.0.1,1433;Database=CYNOTIA;User ID=sa;Password=cynotia")> _
        Public Property Baza() As String
            Get
                Return CType(Me("Baza"), String)
            End Get
            Set(ByVal value As String)
                Me("Baza") = value
            End Set
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(), _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), _
         Global.System.Configuration.DefaultSettingValueAttribute("Server=127.0.0.1,1433;Database=CYNOTIADIC;User ID=sa;Password=cynotia")> _
        Public Property Dic() As String
            Get
                Return CType(Me("Dic"), String)
            End Get
            Set(ByVal value As String)
                Me("Dic") = value
            End Set
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(), _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), _
         Global.System.Configuration.DefaultSettingValueAttribute("Server=127.0.0.1,1433;Database=CYNOTIAIZPISI;User ID=sa;Password=cynotia")> _
        Public Property Izpisi() As String
            Get
                Return CType(Me("Izpisi"), String)
            End Get
            Set(ByVal value As String)
                Me("Izpisi") = value
            End Set
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(), _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), _
         Global.System.Configuration.DefaultSettingValueAttribute("Server=127.0.0.1,1433;Database=master;User ID=sa;Password=cynotia")> _
        Public Property Master() As String
            Get
                Return CType(Me("Master"), String)
            End Get
            Set(ByVal value As String)
                Me("Master") = value
            End Set
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(), _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), _
         Global.System.Configuration.DefaultSettingValueAttribute("Server=127.0.0.1,1433;Database=CYNOTIACILJ;User ID=sa;Password=cynotia")> _
        Public Property Cilj() As String
            Get
                Return CType(Me("Cilj"), String)
            End Get
            Set(ByVal value As String)
                Me("Cilj") = value
            End Set
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(), _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), _
         Global.System.Configuration.DefaultSettingValueAttribute("001")> _
        Public Property Uporabnik() As String
            Get
                Return CType(Me("Uporabnik"), String)
            End Get
            Set(ByVal value As String)
                Me("Uporabnik") = value
            End Set
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(), _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), _
         Global.System.Configuration.DefaultSettingValueAttribute("2026")> _
        Public Property LetoGK() As String
            Get
                Return CType(Me("LetoGK"), String)
            End Get
            Set(ByVal value As String)
                Me("LetoGK") = value
            End Set
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(), _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), _
         Global.System.Configuration.DefaultSettingValueAttribute("/tmp/CynoTia")> _
        Public Property PotDoIzpisov() As String
            Get
                Return CType(Me("PotDoIzpisov"), String)
            End Get
            Set(ByVal value As String)
                Me("PotDoIzpisov") = value
            End Set
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(), _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), _
         Global.System.Configuration.DefaultSettingValueAttribute("SQL")> _
        Public Property Provider() As String
            Get
                Return CType(Me("Provider"), String)
            End Get
            Set(ByVal value As String)
                Me("Provider") = value
            End Set
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(), _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), _
         Global.System.Configuration.DefaultSettingValueAttribute("1")> _
        Public Property VelikostFonta() As String
            Get
                Return CType(Me("VelikostFonta"), String)
            End Get
            Set(ByVal value As String)
                Me("VelikostFonta") = value
            End Set
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(), _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), _
         Global.System.Configuration.DefaultSettingValueAttribute("")> _
        Public Property TipPrevoda() As String
            Get
                Return CType(Me("TipPrevoda"), String)
            End Get
            Set(ByVal value As String)
                Me("TipPrevoda") = value
            End Set
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(), _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), _
         Global.System.Configuration.DefaultSettingValueAttribute("file:///tmp/CynoTia/dtecbs-l.xml")> _
        Public Property TecajnicaURL() As String
            Get
                Return CType(Me("TecajnicaURL"), String)
            End Get
            Set(ByVal value As String)
                Me("TecajnicaURL") = value
            End Set
        End Property
    End Class
End Namespace

Namespace My

    <Global.Microsoft.VisualBasic.HideModuleNameAttribute(), _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), _
     Global.System.Runtime.CompilerServices.CompilerGeneratedAttribute()> _
    Friend Module MySettingsProperty

        <Global.System.ComponentModel.Design.HelpKeywordAttribute("My.Settings")> _
        Friend ReadOnly Property Settings() As Global.CynoTia.My.MySettings
            Get
                Return Global.CynoTia.My.MySettings.Default
            End Get
        End Property
    End Module
End Namespace
