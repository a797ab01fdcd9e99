Option Strict On
Option Explicit On

Imports System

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
                    Dim temp As Global.System.Resources.ResourceManager = New Global.System.Resources.ResourceManager("SOLTAZO_Restart.resources", GetType(Resources).Assembly)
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

        '''<summary>
        '''  Looks up a localized string similar to string01.
        '''</summary>
        Friend ReadOnly Property string01() As String
            Get
                Return ResourceManager.GetString("string01", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to string02.
        '''</summary>
        Friend ReadOnly Property string02() As String
            Get
                Return ResourceManager.GetString("string02", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to string03.
        '''</summary>
        Friend ReadOnly Property string03() As String
            Get
                Return ResourceManager.GetString("string03", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to string04.
        '''</summary>
        Friend ReadOnly Property string04() As String
            Get
                Return ResourceManager.GetString("string04", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to string09.
        '''</summary>
        Friend ReadOnly Property string09() As String
            Get
                Return ResourceManager.GetString("string09", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to string10.
        '''</summary>
        Friend ReadOnly Property string10() As String
            Get
                Return ResourceManager.GetString("string10", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to string11.
        '''</summary>
        Friend ReadOnly Property string11() As String
            Get
                Return ResourceManager.GetString("string11", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to string12.
        '''</summary>
        Friend ReadOnly Property string12() As String
            Get
                Return ResourceManager.GetString("string12", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to string13.
        '''</summary>
        Friend ReadOnly Property string13() As String
            Get
                Return ResourceManager.GetString("string13", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to string14.
        '''</summary>
        Friend ReadOnly Property string14() As String
            Get
                Return ResourceManager.GetString("string14", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to string15.
        '''</summary>
        Friend ReadOnly Property string15() As String
            Get
                Return ResourceManager.GetString("string15", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to string16.
        '''</summary>
        Friend ReadOnly Property string16() As String
            Get
                Return ResourceManager.GetString("string16", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to string17.
        '''</summary>
        Friend ReadOnly Property string17() As String
            Get
                Return ResourceManager.GetString("string17", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to string44.
        '''</summary>
        Friend ReadOnly Property string44() As String
            Get
                Return ResourceManager.GetString("string44", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to string45.
        '''</summary>
        Friend ReadOnly Property string45() As String
            Get
                Return ResourceManager.GetString("string45", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to string46.
        '''</summary>
        Friend ReadOnly Property string46() As String
            Get
                Return ResourceManager.GetString("string46", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to string47.
        '''</summary>
        Friend ReadOnly Property string47() As String
            Get
                Return ResourceManager.GetString("string47", resourceCulture)
            End Get
        End Property
    End Module
End Namespace
