Option Strict On
Option Explicit On


Namespace My.Resources
    
    <Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Resources.Tools.StronglyTypedResourceBuilder", "2.0.0.0"),  _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
     Global.System.Runtime.CompilerServices.CompilerGeneratedAttribute()>  _
    Friend Class DataFiles
        
        Private Shared resourceMan As Global.System.Resources.ResourceManager
        
        Private Shared resourceCulture As Global.System.Globalization.CultureInfo
        
        <Global.System.Diagnostics.CodeAnalysis.SuppressMessageAttribute("Microsoft.Performance", "CA1811:AvoidUncalledPrivateCode")>  _
        Friend Sub New()
            MyBase.New
        End Sub
        
        '<summary>
        '  Returns the cached ResourceManager instance used by this class.
        '</summary>
        <Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Friend Shared ReadOnly Property ResourceManager() As Global.System.Resources.ResourceManager
            Get
                If Object.ReferenceEquals(resourceMan, Nothing) Then
                    Dim temp As Global.System.Resources.ResourceManager = New Global.System.Resources.ResourceManager("KhmerConversion.DataFiles", GetType(DataFiles).Assembly)
                    resourceMan = temp
                End If
                Return resourceMan
            End Get
        End Property
        
        '<summary>
        '  Overrides the current thread's CurrentUICulture property for all
        '  resource lookups using this strongly typed resource class.
        '</summary>
        <Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Friend Shared Property Culture() As Global.System.Globalization.CultureInfo
            Get
                Return resourceCulture
            End Get
            Set(ByVal value As Global.System.Globalization.CultureInfo)
                resourceCulture = value
            End Set
        End Property
        
        Friend Shared ReadOnly Property ABCFile() As String
            Get
                Return ResourceManager.GetString("ABCFile", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property ABCZSFile() As String
            Get
                Return ResourceManager.GetString("ABCZSFile", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property AcledaFile() As String
            Get
                Return ResourceManager.GetString("AcledaFile", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property AnlongvillKhekFile() As String
            Get
                Return ResourceManager.GetString("AnlongvillKhekFile", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property ApsaraFile() As String
            Get
                Return ResourceManager.GetString("ApsaraFile", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property BattSiemFile() As String
            Get
                Return ResourceManager.GetString("BattSiemFile", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property FKFile() As String
            Get
                Return ResourceManager.GetString("FKFile", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property khekFile() As String
            Get
                Return ResourceManager.GetString("khekFile", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property limonFile() As String
            Get
                Return ResourceManager.GetString("limonFile", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property terminatorGraph() As String
            Get
                Return ResourceManager.GetString("terminatorGraph", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property TELTADORFile() As String
            Get
                Return ResourceManager.GetString("TELTADORFile", resourceCulture)
            End Get
        End Property
    End Class
End Namespace
