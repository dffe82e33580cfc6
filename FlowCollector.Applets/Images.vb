''' <summary>
''' Exposes bitmaps embedded in the assembly's resources through one lazily created ResourceManager
''' that every accessor shares. Each image function asks that manager for an object by a name
''' obtained from StringResolver.ResolveString, then casts it to Bitmap using whatever culture
''' SetResourceCulture last stored. Callers who want a specific culture must set it before fetching
''' images. Otherwise the field stays Nothing and lookups follow the current UI culture.
''' </summary>
<Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), _
 Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Resources.Tools.StronglyTypedResourceBuilder", "4.0.0.0")> _
Friend NotInheritable Class Images

    ''' <summary>
    ''' Cached manager. It stays Nothing until the first GetResourceManager call, after which every
    ''' accessor reuses the same instance.
    ''' </summary>
    Private Shared resourceMan As Global.System.Resources.ResourceManager

    ''' <summary>
    ''' Culture passed to every GetObject call. Nothing lets the ResourceManager fall back to the
    ''' thread's current UI culture.
    ''' </summary>
    Private Shared resourceCulture As Global.System.Globalization.CultureInfo

    Friend Shared Function GetResourceManager() As Global.System.Resources.ResourceManager
        ' Creates the manager only on first use, so the resource base name is resolved once and
        ' the assembly is not probed before it is needed.
        If Object.ReferenceEquals(resourceMan, Nothing) Then
            ' The base name comes from StringResolver, and lookups are bound to the assembly that
            ' contains Images.
            Dim temp As Global.System.Resources.ResourceManager = New Global.System.Resources.ResourceManager(StringResolver.ResolveString(1583234981), GetType(Images).Assembly)
            resourceMan = temp
        End If
        Return resourceMan
    End Function

    Friend Shared Function GetResourceCulture() As Global.System.Globalization.CultureInfo
        Return resourceCulture
    End Function

    ''' <summary>
    ''' Affects only lookups made after this call. Bitmaps already returned keep the culture they
    ''' were fetched with.
    ''' </summary>
    Friend Shared Sub SetResourceCulture(ByVal culture As Global.System.Globalization.CultureInfo)
        resourceCulture = culture
    End Sub

    Friend Shared Function CopyImage() As Global.System.Drawing.Bitmap
        ' GetObject returns Nothing when no resource has this name, so the cast then yields
        ' Nothing rather than throwing. A resource of another type makes CType throw
        ' InvalidCastException.
        Dim obj As Object = GetResourceManager().GetObject(StringResolver.ResolveString(1583234893), resourceCulture)
        Return CType(obj, Global.System.Drawing.Bitmap)
    End Function

    Friend Shared Function FindImage() As Global.System.Drawing.Bitmap
        Dim obj As Object = GetResourceManager().GetObject(StringResolver.ResolveString(1583234931), resourceCulture)
        Return CType(obj, Global.System.Drawing.Bitmap)
    End Function

    Friend Shared Function Info() As Global.System.Drawing.Bitmap
        Dim obj As Object = GetResourceManager().GetObject(StringResolver.ResolveString(1583234915), resourceCulture)
        Return CType(obj, Global.System.Drawing.Bitmap)
    End Function

    Friend Shared Function RefreshImage() As Global.System.Drawing.Bitmap
        Dim obj As Object = GetResourceManager().GetObject(StringResolver.ResolveString(1583234920), resourceCulture)
        Return CType(obj, Global.System.Drawing.Bitmap)
    End Function

    Friend Shared Function SaveImage() As Global.System.Drawing.Bitmap
        Dim obj As Object = GetResourceManager().GetObject(StringResolver.ResolveString(1583234846), resourceCulture)
        Return CType(obj, Global.System.Drawing.Bitmap)
    End Function

    Friend Shared Function ServiceStopped() As Global.System.Drawing.Bitmap
        Dim obj As Object = GetResourceManager().GetObject(StringResolver.ResolveString(1583234817), resourceCulture)
        Return CType(obj, Global.System.Drawing.Bitmap)
    End Function

    ''' <summary>
    ''' Image7 through Image15 follow the same lookup-and-cast pattern and differ only in the
    ''' integer passed to StringResolver to obtain the resource name.
    ''' </summary>
    Friend Shared Function Image7() As Global.System.Drawing.Bitmap
        Dim obj As Object = GetResourceManager().GetObject(StringResolver.ResolveString(1583234870), resourceCulture)
        Return CType(obj, Global.System.Drawing.Bitmap)
    End Function

    Friend Shared Function Image8() As Global.System.Drawing.Bitmap
        Dim obj As Object = GetResourceManager().GetObject(StringResolver.ResolveString(1583234875), resourceCulture)
        Return CType(obj, Global.System.Drawing.Bitmap)
    End Function

    Friend Shared Function Image9() As Global.System.Drawing.Bitmap
        Dim obj As Object = GetResourceManager().GetObject(StringResolver.ResolveString(1583234862), resourceCulture)
        Return CType(obj, Global.System.Drawing.Bitmap)
    End Function

    Friend Shared Function Image10() As Global.System.Drawing.Bitmap
        Dim obj As Object = GetResourceManager().GetObject(StringResolver.ResolveString(1583234771), resourceCulture)
        Return CType(obj, Global.System.Drawing.Bitmap)
    End Function

    Friend Shared Function Image11() As Global.System.Drawing.Bitmap
        Dim obj As Object = GetResourceManager().GetObject(StringResolver.ResolveString(1583234759), resourceCulture)
        Return CType(obj, Global.System.Drawing.Bitmap)
    End Function

    Friend Shared Function Image12() As Global.System.Drawing.Bitmap
        Dim obj As Object = GetResourceManager().GetObject(StringResolver.ResolveString(1583234760), resourceCulture)
        Return CType(obj, Global.System.Drawing.Bitmap)
    End Function

    Friend Shared Function Image13() As Global.System.Drawing.Bitmap
        Dim obj As Object = GetResourceManager().GetObject(StringResolver.ResolveString(1583234813), resourceCulture)
        Return CType(obj, Global.System.Drawing.Bitmap)
    End Function

    Friend Shared Function Image14() As Global.System.Drawing.Bitmap
        Dim obj As Object = GetResourceManager().GetObject(StringResolver.ResolveString(1583234784), resourceCulture)
        Return CType(obj, Global.System.Drawing.Bitmap)
    End Function

    Friend Shared Function Image15() As Global.System.Drawing.Bitmap
        ' This class stores no returned bitmap, so every call goes back to the ResourceManager for
        ' the object.
        Dim obj As Object = GetResourceManager().GetObject(StringResolver.ResolveString(1583234707), resourceCulture)
        Return CType(obj, Global.System.Drawing.Bitmap)
    End Function
End Class
