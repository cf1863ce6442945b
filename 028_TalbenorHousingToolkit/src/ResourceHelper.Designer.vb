Option Strict On
Option Explicit On

'''<summary>
'''  A strongly-typed resource module, for looking up localized resources.
'''</summary>
<Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Resources.Tools.StronglyTypedResourceBuilder", "17.0.0.0"),  _
 Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
 Global.Microsoft.VisualBasic.HideModuleNameAttribute()>  _
Friend Module ResourceHelper

    Private resourceMan As Global.System.Resources.ResourceManager

    Private resourceCulture As Global.System.Globalization.CultureInfo

    '''<summary>
    '''  Returns the cached ResourceManager instance used by this module.
    '''</summary>
    Friend Function GetResourceManager() As Global.System.Resources.ResourceManager
        If Object.ReferenceEquals(resourceMan, Nothing) Then
            Dim temp As Global.System.Resources.ResourceManager = New Global.System.Resources.ResourceManager("My.Resources.Resources", GetType(ResourceHelper).Assembly)
            resourceMan = temp
        End If
        Return resourceMan
    End Function

    '''<summary>
    '''  Returns the culture used for all resource lookups of this module.
    '''</summary>
    Friend Function GetResourceCulture() As Global.System.Globalization.CultureInfo
        Return resourceCulture
    End Function

    '''<summary>
    '''  Overrides the current thread's CurrentUICulture property for all
    '''  resource lookups using this strongly typed resource module.
    '''</summary>
    Friend Sub SetResourceCulture(ByVal value As Global.System.Globalization.CultureInfo)
        resourceCulture = value
    End Sub

    Friend Function GetIcon01() As System.Drawing.Icon
        Dim obj As Object = GetResourceManager().GetObject("add_ind", resourceCulture)
        Return CType(obj, System.Drawing.Icon)
    End Function

    Friend Function GetIcon02() As System.Drawing.Icon
        Dim obj As Object = GetResourceManager().GetObject("add_tab", resourceCulture)
        Return CType(obj, System.Drawing.Icon)
    End Function

    Friend Function GetIcon03() As System.Drawing.Icon
        Dim obj As Object = GetResourceManager().GetObject("TALBENORico", resourceCulture)
        Return CType(obj, System.Drawing.Icon)
    End Function

    Friend Function GetIcon04() As System.Drawing.Icon
        Dim obj As Object = GetResourceManager().GetObject("clear_tab", resourceCulture)
        Return CType(obj, System.Drawing.Icon)
    End Function

    Friend Function GetIcon05() As System.Drawing.Icon
        Dim obj As Object = GetResourceManager().GetObject("edit_ind", resourceCulture)
        Return CType(obj, System.Drawing.Icon)
    End Function

    Friend Function GetIcon06() As System.Drawing.Icon
        Dim obj As Object = GetResourceManager().GetObject("edit_tab", resourceCulture)
        Return CType(obj, System.Drawing.Icon)
    End Function

    Friend Function GetIcon07() As System.Drawing.Icon
        Dim obj As Object = GetResourceManager().GetObject("icon07", resourceCulture)
        Return CType(obj, System.Drawing.Icon)
    End Function

    Friend Function GetBitmap01() As System.Drawing.Bitmap
        Dim obj As Object = GetResourceManager().GetObject("Housing_Toolkit", resourceCulture)
        Return CType(obj, System.Drawing.Bitmap)
    End Function

    Friend Function GetIcon08() As System.Drawing.Icon
        Dim obj As Object = GetResourceManager().GetObject("housing_toolkit_ico", resourceCulture)
        Return CType(obj, System.Drawing.Icon)
    End Function

    Friend Function GetIcon09() As System.Drawing.Icon
        Dim obj As Object = GetResourceManager().GetObject("map_ind", resourceCulture)
        Return CType(obj, System.Drawing.Icon)
    End Function

    Friend Function GetIcon10() As System.Drawing.Icon
        Dim obj As Object = GetResourceManager().GetObject("remove_ind", resourceCulture)
        Return CType(obj, System.Drawing.Icon)
    End Function

    Friend Function GetBitmap02() As System.Drawing.Bitmap
        Dim obj As Object = GetResourceManager().GetObject("toolkit", resourceCulture)
        Return CType(obj, System.Drawing.Bitmap)
    End Function
End Module
