Option Strict On
Option Explicit On

Imports System

Namespace My.Resources
    
    '''<summary>
    '''  Класс ресурса со строгой типизацией для поиска локализованных строк и т.д.
    '''</summary>
    <Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Resources.Tools.StronglyTypedResourceBuilder", "4.0.0.0"),  _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
     Global.System.Runtime.CompilerServices.CompilerGeneratedAttribute(),  _
     Global.Microsoft.VisualBasic.HideModuleNameAttribute()>  _
    Friend Module Resources
        
        Private resourceMan As Global.System.Resources.ResourceManager
        
        Private resourceCulture As Global.System.Globalization.CultureInfo
        
        '''<summary>
        '''  Возвращает кэшированный экземпляр ResourceManager, использованный этим классом.
        '''</summary>
        <Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Friend ReadOnly Property ResourceManager() As Global.System.Resources.ResourceManager
            Get
                If Object.ReferenceEquals(resourceMan, Nothing) Then
                    Dim temp As Global.System.Resources.ResourceManager = New Global.System.Resources.ResourceManager("SetupAllComponents.Resources", GetType(Resources).Assembly)
                    resourceMan = temp
                End If
                Return resourceMan
            End Get
        End Property
        
        '''<summary>
        '''  Перезаписывает свойство CurrentUICulture текущего потока для всех
        '''  обращений к ресурсу с помощью этого класса ресурса со строгой типизацией.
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
        
        '''<summary>
        '''  Ищет локализованную строку.
        '''</summary>
        Friend ReadOnly Property ComponentNameService() As String
            Get
                Return ResourceManager.GetString("ComponentNameService", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Ищет локализованную строку.
        '''</summary>
        Friend ReadOnly Property ComponentNameUI() As String
            Get
                Return ResourceManager.GetString("ComponentNameUI", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Ищет локализованную строку.
        '''</summary>
        Friend ReadOnly Property ExternalProcessTimeoutMinutes() As String
            Get
                Return ResourceManager.GetString("ExternalProcessTimeoutMinutes", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Ищет локализованный ресурс типа System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property header2() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("header2", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        '''<summary>
        '''  Ищет локализованную строку.
        '''</summary>
        Friend ReadOnly Property HelpFileName() As String
            Get
                Return ResourceManager.GetString("HelpFileName", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Ищет локализованную строку.
        '''</summary>
        Friend ReadOnly Property INSFolderNameCMP() As String
            Get
                Return ResourceManager.GetString("INSFolderNameCMP", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Ищет локализованную строку.
        '''</summary>
        Friend ReadOnly Property INSFolderNameDNF() As String
            Get
                Return ResourceManager.GetString("INSFolderNameDNF", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Ищет локализованную строку.
        '''</summary>
        Friend ReadOnly Property INSFolderNameSSE() As String
            Get
                Return ResourceManager.GetString("INSFolderNameSSE", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Ищет локализованную строку.
        '''</summary>
        Friend ReadOnly Property INSFolderNameWI() As String
            Get
                Return ResourceManager.GetString("INSFolderNameWI", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Ищет локализованную строку.
        '''</summary>
        Friend ReadOnly Property INSFolderNameWPS() As String
            Get
                Return ResourceManager.GetString("INSFolderNameWPS", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Ищет локализованную строку.
        '''</summary>
        Friend ReadOnly Property Link_CLN_x64() As String
            Get
                Return ResourceManager.GetString("Link_CLN_x64", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Ищет локализованную строку.
        '''</summary>
        Friend ReadOnly Property Link_CLN_x86() As String
            Get
                Return ResourceManager.GetString("Link_CLN_x86", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Ищет локализованную строку.
        '''</summary>
        Friend ReadOnly Property Link_DNF_Bootstrapper() As String
            Get
                Return ResourceManager.GetString("Link_DNF_Bootstrapper", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Ищет локализованную строку.
        '''</summary>
        Friend ReadOnly Property Link_DNF_Full() As String
            Get
                Return ResourceManager.GetString("Link_DNF_Full", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Ищет локализованную строку.
        '''</summary>
        Friend ReadOnly Property Link_SSE_x64_Eng() As String
            Get
                Return ResourceManager.GetString("Link_SSE_x64_Eng", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Ищет локализованную строку.
        '''</summary>
        Friend ReadOnly Property Link_SSE_x64_Rus() As String
            Get
                Return ResourceManager.GetString("Link_SSE_x64_Rus", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Ищет локализованную строку.
        '''</summary>
        Friend ReadOnly Property Link_SSE_x86_Eng() As String
            Get
                Return ResourceManager.GetString("Link_SSE_x86_Eng", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Ищет локализованную строку.
        '''</summary>
        Friend ReadOnly Property Link_SSE_x86_Rus() As String
            Get
                Return ResourceManager.GetString("Link_SSE_x86_Rus", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Ищет локализованную строку.
        '''</summary>
        Friend ReadOnly Property Link_SVC_x64() As String
            Get
                Return ResourceManager.GetString("Link_SVC_x64", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Ищет локализованную строку.
        '''</summary>
        Friend ReadOnly Property Link_SVC_x86() As String
            Get
                Return ResourceManager.GetString("Link_SVC_x86", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Ищет локализованную строку.
        '''</summary>
        Friend ReadOnly Property Link_WI_Srv2003_x64_Eng() As String
            Get
                Return ResourceManager.GetString("Link_WI_Srv2003_x64_Eng", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Ищет локализованную строку.
        '''</summary>
        Friend ReadOnly Property Link_WI_Srv2003_x64_Rus() As String
            Get
                Return ResourceManager.GetString("Link_WI_Srv2003_x64_Rus", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Ищет локализованную строку.
        '''</summary>
        Friend ReadOnly Property Link_WI_Srv2003_x86_Eng() As String
            Get
                Return ResourceManager.GetString("Link_WI_Srv2003_x86_Eng", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Ищет локализованную строку.
        '''</summary>
        Friend ReadOnly Property Link_WI_Srv2003_x86_Rus() As String
            Get
                Return ResourceManager.GetString("Link_WI_Srv2003_x86_Rus", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Ищет локализованную строку.
        '''</summary>
        Friend ReadOnly Property Link_WI_Vista_x64_Eng() As String
            Get
                Return ResourceManager.GetString("Link_WI_Vista_x64_Eng", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Ищет локализованную строку.
        '''</summary>
        Friend ReadOnly Property Link_WI_Vista_x64_Rus() As String
            Get
                Return ResourceManager.GetString("Link_WI_Vista_x64_Rus", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Ищет локализованную строку.
        '''</summary>
        Friend ReadOnly Property Link_WI_Vista_x86_Eng() As String
            Get
                Return ResourceManager.GetString("Link_WI_Vista_x86_Eng", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Ищет локализованную строку.
        '''</summary>
        Friend ReadOnly Property Link_WI_Vista_x86_Rus() As String
            Get
                Return ResourceManager.GetString("Link_WI_Vista_x86_Rus", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Ищет локализованную строку.
        '''</summary>
        Friend ReadOnly Property Link_WI_XP_x64_Eng() As String
            Get
                Return ResourceManager.GetString("Link_WI_XP_x64_Eng", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Ищет локализованную строку.
        '''</summary>
        Friend ReadOnly Property Link_WI_XP_x64_Rus() As String
            Get
                Return ResourceManager.GetString("Link_WI_XP_x64_Rus", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Ищет локализованную строку.
        '''</summary>
        Friend ReadOnly Property Link_WI_XP_x86_Eng() As String
            Get
                Return ResourceManager.GetString("Link_WI_XP_x86_Eng", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Ищет локализованную строку.
        '''</summary>
        Friend ReadOnly Property Link_WI_XP_x86_Rus() As String
            Get
                Return ResourceManager.GetString("Link_WI_XP_x86_Rus", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Ищет локализованную строку.
        '''</summary>
        Friend ReadOnly Property Link_WPS_Srv2003_x64_Eng() As String
            Get
                Return ResourceManager.GetString("Link_WPS_Srv2003_x64_Eng", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Ищет локализованную строку.
        '''</summary>
        Friend ReadOnly Property Link_WPS_Srv2003_x64_Rus() As String
            Get
                Return ResourceManager.GetString("Link_WPS_Srv2003_x64_Rus", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Ищет локализованную строку.
        '''</summary>
        Friend ReadOnly Property Link_WPS_Srv2003_x86_Eng() As String
            Get
                Return ResourceManager.GetString("Link_WPS_Srv2003_x86_Eng", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Ищет локализованную строку.
        '''</summary>
        Friend ReadOnly Property Link_WPS_Srv2003_x86_Rus() As String
            Get
                Return ResourceManager.GetString("Link_WPS_Srv2003_x86_Rus", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Ищет локализованную строку.
        '''</summary>
        Friend ReadOnly Property Link_WPS_Vista_x64_Eng() As String
            Get
                Return ResourceManager.GetString("Link_WPS_Vista_x64_Eng", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Ищет локализованную строку.
        '''</summary>
        Friend ReadOnly Property Link_WPS_Vista_x64_Rus() As String
            Get
                Return ResourceManager.GetString("Link_WPS_Vista_x64_Rus", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Ищет локализованную строку.
        '''</summary>
        Friend ReadOnly Property Link_WPS_Vista_x86_Eng() As String
            Get
                Return ResourceManager.GetString("Link_WPS_Vista_x86_Eng", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Ищет локализованную строку.
        '''</summary>
        Friend ReadOnly Property Link_WPS_Vista_x86_Rus() As String
            Get
                Return ResourceManager.GetString("Link_WPS_Vista_x86_Rus", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Ищет локализованную строку.
        '''</summary>
        Friend ReadOnly Property Link_WPS_XP_x64_Eng() As String
            Get
                Return ResourceManager.GetString("Link_WPS_XP_x64_Eng", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Ищет локализованную строку.
        '''</summary>
        Friend ReadOnly Property Link_WPS_XP_x64_Rus() As String
            Get
                Return ResourceManager.GetString("Link_WPS_XP_x64_Rus", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Ищет локализованную строку.
        '''</summary>
        Friend ReadOnly Property Link_WPS_XP_x86_Eng() As String
            Get
                Return ResourceManager.GetString("Link_WPS_XP_x86_Eng", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Ищет локализованную строку.
        '''</summary>
        Friend ReadOnly Property Link_WPS_XP_x86_Rus() As String
            Get
                Return ResourceManager.GetString("Link_WPS_XP_x86_Rus", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Ищет локализованную строку.
        '''</summary>
        Friend ReadOnly Property ProductCodeClient() As String
            Get
                Return ResourceManager.GetString("ProductCodeClient", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Ищет локализованную строку.
        '''</summary>
        Friend ReadOnly Property ProductCodeService() As String
            Get
                Return ResourceManager.GetString("ProductCodeService", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Ищет локализованную строку.
        '''</summary>
        Friend ReadOnly Property ProductName() As String
            Get
                Return ResourceManager.GetString("ProductName", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Ищет локализованный ресурс типа System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property refresh() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("refresh", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        '''<summary>
        '''  Ищет локализованную строку.
        '''</summary>
        Friend ReadOnly Property SQLDatabaseName() As String
            Get
                Return ResourceManager.GetString("SQLDatabaseName", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Ищет локализованную строку.
        '''</summary>
        Friend ReadOnly Property TrialPeriodLengthDays() As String
            Get
                Return ResourceManager.GetString("TrialPeriodLengthDays", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Ищет локализованную строку.
        '''</summary>
        Friend ReadOnly Property Лицензионное_соглашение() As String
            Get
                Return ResourceManager.GetString("Лицензионное_соглашение", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Ищет локализованную строку.
        '''</summary>
        Friend ReadOnly Property Создание_БД() As String
            Get
                Return ResourceManager.GetString("Создание_БД", resourceCulture)
            End Get
        End Property
    End Module
End Namespace
