' Exposes the application's user-scoped settings as typed properties over ApplicationSettingsBase,
' all reached through one shared instance. Callers go through My.Settings, which returns
' MySettings.Default. In a Windows Forms build, the first read of Default also hooks application
' shutdown so that settings are saved on exit when SaveMySettingsOnExit is set. Each property
' reads and writes its value in the base class's name-keyed store, so each key string must equal
' its property's name. Changed values persist for the user only once Save runs.
Namespace My
  
  <Global.System.Runtime.CompilerServices.CompilerGeneratedAttribute(), _
   Global.System.CodeDom.Compiler.GeneratedCodeAttribute("Microsoft.VisualStudio.Editors.SettingsDesigner.SettingsSingleFileGenerator", "10.0.0.0"), _
   Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Advanced)> _
  Partial Friend NotInheritable Class MySettings
      Inherits Global.System.Configuration.ApplicationSettingsBase
    
      ''' <summary>
      ''' Built once, when the class is first touched. Synchronized marks the instance so that
      ''' access to its values is locked, because this single object is shared by every caller and
      ''' thread.
      ''' </summary>
      Private Shared defaultInstance As MySettings = CType(Global.System.Configuration.ApplicationSettingsBase.Synchronized(New MySettings), MySettings)
      
#Region "My.Settings Auto-Save Functionality"
#If _MyType = "WindowsForms" Then
      ''' <summary>
      ''' Becomes True once AutoSaveSettings is attached to Shutdown. Without it, every read of
      ''' Default would add another handler, and the settings would be saved once per handler at
      ''' exit.
      ''' </summary>
      Private Shared addedHandler As Boolean

      ''' <summary>
      ''' A private lock target, so no outside code can hold the same lock and stall the handler
      ''' registration in Default.
      ''' </summary>
      Private Shared addedHandlerLockObject As New Object

      <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Advanced)> _
      Private Shared Sub AutoSaveSettings(ByVal sender As Global.System.Object, ByVal e As Global.System.EventArgs)
        ' When the application's save-on-exit option is off, the shutdown leaves any unsaved
        ' in-memory changes unwritten.
        If My.Application.SaveMySettingsOnExit Then
          My.Settings.Save()
        End If
      End Sub
#End If
#End Region
    
      Public Shared ReadOnly Property [Default]() As MySettings
          Get
              
#If _MyType = "WindowsForms" Then
                   ' Double-checked lock. The outer test skips locking on every read once the
                   ' handler exists. The inner test stops a second thread, which waited on the
                   ' lock, from attaching the handler again.
                   If Not addedHandler Then
                        SyncLock addedHandlerLockObject
                            If Not addedHandler Then
                                AddHandler My.Application.Shutdown, AddressOf AutoSaveSettings
                                addedHandler = True
                            End If
                        End SyncLock
                    End If
#End If
              ' The same instance is returned with or without the shutdown hook. In builds other
              ' than Windows Forms, nothing saves automatically, so callers must call Save
              ' themselves.
              Return defaultInstance
          End Get
      End Property
    
      <Global.System.Configuration.UserScopedSettingAttribute(), _
       Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), _
       Global.System.Configuration.DefaultSettingValueAttribute("System.Environment.GetFolderPath(Environment.SpecialFolder.Personal)")> _
      Public Property INPUT_FOLDER() As String
          Get
              ' The base indexer loads the persisted per-user value on first access, or falls back
              ' to the attribute's default text when none is stored.
              Return CType(Me("INPUT_FOLDER"),String)
          End Get
          Set
              ' Assigning changes only the in-memory value. It reaches the user's stored settings
              ' when Save runs, either directly or through the shutdown hook.
              Me("INPUT_FOLDER") = value
          End Set
      End Property
    
      <Global.System.Configuration.UserScopedSettingAttribute(), _
       Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), _
       Global.System.Configuration.DefaultSettingValueAttribute("System.Environment.GetFolderPath(Environment.SpecialFolder.Personal)")> _
      Public Property OUTPUT_FOLDER() As String
          Get
              Return CType(Me("OUTPUT_FOLDER"),String)
          End Get
          Set
              Me("OUTPUT_FOLDER") = value
          End Set
      End Property
    
      <Global.System.Configuration.UserScopedSettingAttribute(), _
       Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), _
       Global.System.Configuration.DefaultSettingValueAttribute("XVID")> _
      Public Property VIDEO_FOURCC() As String
          Get
              ' Default is "XVID" when the user has never stored another value.
              Return CType(Me("VIDEO_FOURCC"),String)
          End Get
          Set
              Me("VIDEO_FOURCC") = value
          End Set
      End Property
    
      <Global.System.Configuration.UserScopedSettingAttribute(), _
       Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), _
       Global.System.Configuration.DefaultSettingValueAttribute("640")> _
      Public Property SCREEN_WIDTH() As Integer
          Get
              ' The stored value is converted to Integer. A user who never changed it gets 640
              ' from the attribute's default text.
              Return CType(Me("SCREEN_WIDTH"),Integer)
          End Get
          Set
              Me("SCREEN_WIDTH") = value
          End Set
      End Property
    
      <Global.System.Configuration.UserScopedSettingAttribute(), _
       Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), _
       Global.System.Configuration.DefaultSettingValueAttribute("0")> _
      Public Property FILTER_SMOOTH() As Integer
          Get
              Return CType(Me("FILTER_SMOOTH"),Integer)
          End Get
          Set
              Me("FILTER_SMOOTH") = value
          End Set
      End Property
    
      <Global.System.Configuration.UserScopedSettingAttribute(), _
       Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), _
       Global.System.Configuration.DefaultSettingValueAttribute("32")> _
      Public Property FILTER_AUTOCROP() As Integer
          Get
              ' The attribute's text "32" is converted to the Integer 32 when no user value
              ' exists.
              Return CType(Me("FILTER_AUTOCROP"),Integer)
          End Get
          Set
              Me("FILTER_AUTOCROP") = value
          End Set
      End Property
    
      <Global.System.Configuration.UserScopedSettingAttribute(), _
       Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), _
       Global.System.Configuration.DefaultSettingValueAttribute("False")> _
      Public Property HQ() As Boolean
          Get
              ' The default text "False" is converted to Boolean False for a user with no stored
              ' value.
              Return CType(Me("HQ"),Boolean)
          End Get
          Set
              Me("HQ") = value
          End Set
      End Property
    
      <Global.System.Configuration.UserScopedSettingAttribute(), _
       Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), _
       Global.System.Configuration.DefaultSettingValueAttribute("True")> _
      Public Property DELETE_TEMP() As Boolean
          Get
              ' Unlike the other Boolean settings here, this one defaults to True.
              Return CType(Me("DELETE_TEMP"),Boolean)
          End Get
          Set
              Me("DELETE_TEMP") = value
          End Set
      End Property
    
      <Global.System.Configuration.UserScopedSettingAttribute(), _
       Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), _
       Global.System.Configuration.DefaultSettingValueAttribute("False")> _
      Public Property WARNING_X64() As Boolean
          Get
              Return CType(Me("WARNING_X64"),Boolean)
          End Get
          Set
              Me("WARNING_X64") = value
          End Set
      End Property
    
      <Global.System.Configuration.UserScopedSettingAttribute(), _
       Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), _
       Global.System.Configuration.DefaultSettingValueAttribute("False")> _
      Public Property WARNING_DPI() As Boolean
          Get
              Return CType(Me("WARNING_DPI"),Boolean)
          End Get
          Set
              Me("WARNING_DPI") = value
          End Set
      End Property
    
      <Global.System.Configuration.UserScopedSettingAttribute(), _
       Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), _
       Global.System.Configuration.DefaultSettingValueAttribute("1000")> _
      Public Property VOLUME() As Integer
          Get
              ' Defaults to 1000. The setter stores whatever Integer it is given, with no range
              ' check in this class.
              Return CType(Me("VOLUME"),Integer)
          End Get
          Set
              Me("VOLUME") = value
          End Set
      End Property
  End Class
End Namespace

Namespace My
  
  ''' <summary>
  ''' HideModuleName lets callers write My.Settings rather than qualifying the name with
  ''' MySettingsProperty.
  ''' </summary>
  <Global.Microsoft.VisualBasic.HideModuleNameAttribute(),  _
   Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
   Global.System.Runtime.CompilerServices.CompilerGeneratedAttribute()>  _
  Friend Module MySettingsProperty
    
    <Global.System.ComponentModel.Design.HelpKeywordAttribute("My.Settings")>  _
    Friend ReadOnly Property Settings() As Global.avi.NET.My.MySettings
      Get
        ' This goes through Default rather than the private field, so the first access via
        ' My.Settings also attaches the shutdown save in Windows Forms builds.
        Return Global.avi.NET.My.MySettings.Default
      End Get
    End Property
  End Module
End Namespace
