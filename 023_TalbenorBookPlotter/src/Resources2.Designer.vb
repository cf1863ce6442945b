Option Strict On
Option Explicit On

Imports System

'''<summary>
'''  A strongly-typed resource module, for looking up localized icons and images.
'''</summary>
<Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Resources.Tools.StronglyTypedResourceBuilder", "17.0.0.0"),  _
 Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
 Global.Microsoft.VisualBasic.HideModuleNameAttribute()>  _
Friend Module Resources2

    Private resourceMan As Global.System.Resources.ResourceManager

    Private resourceCulture As Global.System.Globalization.CultureInfo

    '''<summary>
    '''  Returns the cached ResourceManager instance used by this module.
    '''</summary>
    Friend Function GetResourceManager() As Global.System.Resources.ResourceManager
        If Object.ReferenceEquals(resourceMan, Nothing) Then
            Dim temp As Global.System.Resources.ResourceManager = New Global.System.Resources.ResourceManager(ResourceStrings.GetString(-268112863), GetType(Resources2).Assembly)
            resourceMan = temp
        End If
        Return resourceMan
    End Function

    '''<summary>
    '''  Returns the culture used for all resource lookups in this module.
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

    '''<summary>
    '''  Looks up a localized resource of type System.Drawing.Icon similar to (Icon).
    '''</summary>
    Friend Function GetIcon1() As System.Drawing.Icon
        Dim obj As Object = GetResourceManager().GetObject(ResourceStrings.GetString(-268112836), resourceCulture)
        Return CType(obj, System.Drawing.Icon)
    End Function

    '''<summary>
    '''  Looks up a localized resource of type System.Drawing.Icon similar to (Icon).
    '''</summary>
    Friend Function GetIcon2() As System.Drawing.Icon
        Dim obj As Object = GetResourceManager().GetObject(ResourceStrings.GetString(-268128713), resourceCulture)
        Return CType(obj, System.Drawing.Icon)
    End Function

    '''<summary>
    '''  Looks up a localized resource of type System.Drawing.Icon similar to (Icon).
    '''</summary>
    Friend Function GetIcon3() As System.Drawing.Icon
        Dim obj As Object = GetResourceManager().GetObject(ResourceStrings.GetString(-268112693), resourceCulture)
        Return CType(obj, System.Drawing.Icon)
    End Function

    '''<summary>
    '''  Looks up a localized resource of type System.Drawing.Icon similar to (Icon).
    '''</summary>
    Friend Function GetIcon4() As System.Drawing.Icon
        Dim obj As Object = GetResourceManager().GetObject(ResourceStrings.GetString(-268112675), resourceCulture)
        Return CType(obj, System.Drawing.Icon)
    End Function

    '''<summary>
    '''  Looks up a localized resource of type System.Drawing.Bitmap.
    '''</summary>
    Friend Function GetBitmap() As System.Drawing.Bitmap
        Dim obj As Object = GetResourceManager().GetObject(ResourceStrings.GetString(-268112659), resourceCulture)
        Return CType(obj, System.Drawing.Bitmap)
    End Function

    '''<summary>
    '''  Looks up a localized resource of type System.Drawing.Icon similar to (Icon).
    '''</summary>
    Friend Function GetIcon5() As System.Drawing.Icon
        Dim obj As Object = GetResourceManager().GetObject(ResourceStrings.GetString(-268112656), resourceCulture)
        Return CType(obj, System.Drawing.Icon)
    End Function

    '''<summary>
    '''  Looks up a localized resource of type System.Drawing.Icon similar to (Icon).
    '''</summary>
    Friend Function GetIcon6() As System.Drawing.Icon
        Dim obj As Object = GetResourceManager().GetObject(ResourceStrings.GetString(-268112765), resourceCulture)
        Return CType(obj, System.Drawing.Icon)
    End Function

    '''<summary>
    '''  Looks up a localized resource of type System.Drawing.Icon similar to (Icon).
    '''</summary>
    Friend Function GetIcon7() As System.Drawing.Icon
        Dim obj As Object = GetResourceManager().GetObject(ResourceStrings.GetString(-268112752), resourceCulture)
        Return CType(obj, System.Drawing.Icon)
    End Function
End Module
