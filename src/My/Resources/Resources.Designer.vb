Option Strict On
Option Explicit On


Namespace My.Resources
    
    '''<summary>
    '''  A strongly-typed resource class, for looking up localized strings, etc.
    '''</summary>
    <Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Resources.Tools.StronglyTypedResourceBuilder", "17.0.0.0"),  _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
     Global.System.Runtime.CompilerServices.CompilerGeneratedAttribute(),  _
     Global.Microsoft.VisualBasic.HideModuleNameAttribute()>  _
    Friend Module Resources
        
        Private resourceMan As Global.System.Resources.ResourceManager
        
        Private resourceCulture As Global.System.Globalization.CultureInfo
        
        '''<summary>
        '''  Returns the cached ResourceManager instance used by this class.
        '''</summary>
        <Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Friend ReadOnly Property ResourceManager() As Global.System.Resources.ResourceManager
            Get
                If Object.ReferenceEquals(resourceMan, Nothing) Then
                    Dim temp As Global.System.Resources.ResourceManager = New Global.System.Resources.ResourceManager("SUISUI_SERVER.Resources", GetType(Resources).Assembly)
                    resourceMan = temp
                End If
                Return resourceMan
            End Get
        End Property
        
        '''<summary>
        '''  Overrides the current thread's CurrentUICulture property for all
        '''  resource lookups using this strongly typed resource class.
        '''</summary>
        <Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Friend Property Culture() As Global.System.Globalization.CultureInfo
            Get
                Return resourceCulture
            End Get
            Set
                resourceCulture = value
            End Set
        End Property
        
        Friend ReadOnly Property Disp001_SystemFolder() As String
            Get
                Return ResourceManager.GetString("Disp001_SystemFolder", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property Disp002_IpAddress() As String
            Get
                Return ResourceManager.GetString("Disp002_IpAddress", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property Disp003_PortNumber() As String
            Get
                Return ResourceManager.GetString("Disp003_PortNumber", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property Disp004_btnStart() As String
            Get
                Return ResourceManager.GetString("Disp004_btnStart", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property Disp005_btnStop() As String
            Get
                Return ResourceManager.GetString("Disp005_btnStop", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property Disp006_OutputLogError() As String
            Get
                Return ResourceManager.GetString("Disp006_OutputLogError", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property Disp007_LogFileCounterLimit() As String
            Get
                Return ResourceManager.GetString("Disp007_LogFileCounterLimit", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property Disp008_Request() As String
            Get
                Return ResourceManager.GetString("Disp008_Request", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property Disp009_Send() As String
            Get
                Return ResourceManager.GetString("Disp009_Send", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property Disp010_Delete() As String
            Get
                Return ResourceManager.GetString("Disp010_Delete", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property Disp011_Response() As String
            Get
                Return ResourceManager.GetString("Disp011_Response", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property Disp012_Receive() As String
            Get
                Return ResourceManager.GetString("Disp012_Receive", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property Disp013_CommunicationError() As String
            Get
                Return ResourceManager.GetString("Disp013_CommunicationError", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property Disp014_License() As String
            Get
                Return ResourceManager.GetString("Disp014_License", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property Disp014_Setting() As String
            Get
                Return ResourceManager.GetString("Disp014_Setting", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property msg001() As String
            Get
                Return ResourceManager.GetString("msg001", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property msg002() As String
            Get
                Return ResourceManager.GetString("msg002", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property msg003() As String
            Get
                Return ResourceManager.GetString("msg003", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property msg004() As String
            Get
                Return ResourceManager.GetString("msg004", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property msg005() As String
            Get
                Return ResourceManager.GetString("msg005", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property msg006() As String
            Get
                Return ResourceManager.GetString("msg006", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property msg007() As String
            Get
                Return ResourceManager.GetString("msg007", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property msg008() As String
            Get
                Return ResourceManager.GetString("msg008", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property msg009() As String
            Get
                Return ResourceManager.GetString("msg009", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property msg010() As String
            Get
                Return ResourceManager.GetString("msg010", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property msg011() As String
            Get
                Return ResourceManager.GetString("msg011", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property msg012() As String
            Get
                Return ResourceManager.GetString("msg012", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property msg013() As String
            Get
                Return ResourceManager.GetString("msg013", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property msg014() As String
            Get
                Return ResourceManager.GetString("msg014", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property msg015() As String
            Get
                Return ResourceManager.GetString("msg015", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property msg016() As String
            Get
                Return ResourceManager.GetString("msg016", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property msg017() As String
            Get
                Return ResourceManager.GetString("msg017", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property msg018() As String
            Get
                Return ResourceManager.GetString("msg018", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property msg019() As String
            Get
                Return ResourceManager.GetString("msg019", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property msg020() As String
            Get
                Return ResourceManager.GetString("msg020", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property msg021() As String
            Get
                Return ResourceManager.GetString("msg021", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property msg022() As String
            Get
                Return ResourceManager.GetString("msg022", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property msg023() As String
            Get
                Return ResourceManager.GetString("msg023", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property msg024() As String
            Get
                Return ResourceManager.GetString("msg024", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property msg025() As String
            Get
                Return ResourceManager.GetString("msg025", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property msg026() As String
            Get
                Return ResourceManager.GetString("msg026", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property msg501() As String
            Get
                Return ResourceManager.GetString("msg501", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property msg502() As String
            Get
                Return ResourceManager.GetString("msg502", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property msg503() As String
            Get
                Return ResourceManager.GetString("msg503", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property msg504() As String
            Get
                Return ResourceManager.GetString("msg504", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property msg505() As String
            Get
                Return ResourceManager.GetString("msg505", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property msg506() As String
            Get
                Return ResourceManager.GetString("msg506", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property msg507() As String
            Get
                Return ResourceManager.GetString("msg507", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property msg508() As String
            Get
                Return ResourceManager.GetString("msg508", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property msg509() As String
            Get
                Return ResourceManager.GetString("msg509", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property msg510() As String
            Get
                Return ResourceManager.GetString("msg510", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property msg511() As String
            Get
                Return ResourceManager.GetString("msg511", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property msg512() As String
            Get
                Return ResourceManager.GetString("msg512", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property msg513() As String
            Get
                Return ResourceManager.GetString("msg513", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property msg514() As String
            Get
                Return ResourceManager.GetString("msg514", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property msg515() As String
            Get
                Return ResourceManager.GetString("msg515", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property msg516() As String
            Get
                Return ResourceManager.GetString("msg516", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property msg517() As String
            Get
                Return ResourceManager.GetString("msg517", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property msg518() As String
            Get
                Return ResourceManager.GetString("msg518", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property msg519() As String
            Get
                Return ResourceManager.GetString("msg519", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property msg520() As String
            Get
                Return ResourceManager.GetString("msg520", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property msg521() As String
            Get
                Return ResourceManager.GetString("msg521", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property msg522() As String
            Get
                Return ResourceManager.GetString("msg522", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property msg523() As String
            Get
                Return ResourceManager.GetString("msg523", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property msg524() As String
            Get
                Return ResourceManager.GetString("msg524", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property msg525() As String
            Get
                Return ResourceManager.GetString("msg525", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property msg526() As String
            Get
                Return ResourceManager.GetString("msg526", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property msg527() As String
            Get
                Return ResourceManager.GetString("msg527", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property msg528() As String
            Get
                Return ResourceManager.GetString("msg528", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property msg529() As String
            Get
                Return ResourceManager.GetString("msg529", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property msg530() As String
            Get
                Return ResourceManager.GetString("msg530", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property msg531() As String
            Get
                Return ResourceManager.GetString("msg531", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property msg532() As String
            Get
                Return ResourceManager.GetString("msg532", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property msg533() As String
            Get
                Return ResourceManager.GetString("msg533", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property msg534() As String
            Get
                Return ResourceManager.GetString("msg534", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property msg535() As String
            Get
                Return ResourceManager.GetString("msg535", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property msg536() As String
            Get
                Return ResourceManager.GetString("msg536", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property msg537() As String
            Get
                Return ResourceManager.GetString("msg537", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property msg538() As String
            Get
                Return ResourceManager.GetString("msg538", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property msg539() As String
            Get
                Return ResourceManager.GetString("msg539", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property msg540() As String
            Get
                Return ResourceManager.GetString("msg540", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property msg541() As String
            Get
                Return ResourceManager.GetString("msg541", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property msg542() As String
            Get
                Return ResourceManager.GetString("msg542", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property msg543() As String
            Get
                Return ResourceManager.GetString("msg543", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property msg544() As String
            Get
                Return ResourceManager.GetString("msg544", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property msg545() As String
            Get
                Return ResourceManager.GetString("msg545", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property msg546() As String
            Get
                Return ResourceManager.GetString("msg546", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property msg547() As String
            Get
                Return ResourceManager.GetString("msg547", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property msg548() As String
            Get
                Return ResourceManager.GetString("msg548", resourceCulture)
            End Get
        End Property
    End Module
End Namespace
