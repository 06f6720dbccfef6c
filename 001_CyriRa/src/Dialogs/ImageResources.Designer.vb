Namespace Dialogs
<Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Resources.Tools.StronglyTypedResourceBuilder", "17.0.0.0"),  _
 Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
 Global.System.Runtime.CompilerServices.CompilerGeneratedAttribute(),  _
 Global.Microsoft.VisualBasic.HideModuleNameAttribute()>  _
Friend Module ImageResources
    
    Private resourceMan As Global.System.Resources.ResourceManager
    
    Private resourceCulture As Global.System.Globalization.CultureInfo
    
    '<summary>
    '  Returns the cached ResourceManager instance used by this class.
    '</summary>
    <Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Advanced)>  _
    Friend ReadOnly Property ResourceLookup() As Global.System.Resources.ResourceManager
        Get
            If Object.ReferenceEquals(resourceMan, Nothing) Then
                Dim temp As Global.System.Resources.ResourceManager = New Global.System.Resources.ResourceManager("CyriRa.Resources", GetType(ImageResources).Assembly)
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
    Friend Property Culture() As Global.System.Globalization.CultureInfo
        Get
            Return resourceCulture
        End Get
        Set
            resourceCulture = value
        End Set
    End Property
    
    '<summary>
    '  Находит локализованный ресурс типа System.Drawing.Bitmap.
    '</summary>
    Friend Function LoadPrimaryBitmap() As System.Drawing.Bitmap
        Dim obj As Object = ResourceLookup.GetObject(Localization.StringTable.GetString0(), resourceCulture)
        Return CType(obj, System.Drawing.Bitmap)
    End Function
    
    '<summary>
    '  Находит локализованный ресурс типа System.Drawing.Bitmap.
    '</summary>
    Friend Function LoadSecondaryBitmap() As System.Drawing.Bitmap
        Dim obj As Object = ResourceLookup.GetObject(Localization.StringTable.GetString1(), resourceCulture)
        Return CType(obj, System.Drawing.Bitmap)
    End Function
End Module
End Namespace
