''' <summary>
''' Typed access to one embedded resource set. Each member resolves a resource name and fetches that
''' resource through one shared ResourceManager, using the culture held in resourceCulture.
''' </summary>
<Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Resources.Tools.StronglyTypedResourceBuilder", "4.0.0.0"), _
 Global.System.Diagnostics.DebuggerNonUserCodeAttribute()> _
Friend NotInheritable Class Strings2

    ''' <summary>
    ''' Created on the first call to GetResourceManager and reused after that. Every member of this
    ''' class shares it.
    ''' </summary>
    Private Shared resourceMan As Global.System.Resources.ResourceManager

    ''' <summary>
    ''' Stays Nothing until SetResourceCulture is called. While it is Nothing, the ResourceManager
    ''' uses the thread's current UI culture and falls back to the neutral resources.
    ''' </summary>
    Private Shared resourceCulture As Global.System.Globalization.CultureInfo

    ''' <summary>
    ''' Returns the cached manager and builds it on the first call. The base name must match an
    ''' embedded resource in this assembly, or every lookup below throws
    ''' MissingManifestResourceException.
    ''' </summary>
    Friend Shared Function GetResourceManager() As Global.System.Resources.ResourceManager
        ' ReferenceEquals makes this a plain reference test against Nothing, so any equality
        ' operator on the type plays no part. No member of this class ever sets resourceMan back
        ' to Nothing. The test is therefore true only until the first construction succeeds.
        If Object.ReferenceEquals(resourceMan, Nothing) Then
            ' The manager is built into a local and stored only after that. So resourceMan holds
            ' either Nothing or a fully constructed manager.
            Dim temp As Global.System.Resources.ResourceManager = New Global.System.Resources.ResourceManager(StringResolver.ResolveString(1583234684), GetType(Strings2).Assembly)
            ' From this assignment on, every later call to any member takes the short path: one
            ' reference check, then the return. If the constructor throws, the field stays Nothing
            ' and the next call tries to build the manager again.
            resourceMan = temp
        End If
        ' This is the same instance the typed members below use. Calling GetString or GetObject on
        ' it directly, with the same resolved name and resourceCulture, gives the same result as
        ' the matching member. This is how a caller reaches an entry that has no member here.
        Return resourceMan
    End Function

    ''' <summary>
    ''' Returns only the stored override. Nothing means no override is set; it is not the culture
    ''' actually used for lookups.
    ''' </summary>
    Friend Shared Function GetResourceCulture() As Global.System.Globalization.CultureInfo
        ' After SetResourceCulture(x), this returns x itself. While it returns Nothing, the
        ' culture that lookups actually use is CultureInfo.CurrentUICulture of whichever thread
        ' makes the lookup.
        Return resourceCulture
    End Function

    ''' <summary>
    ''' Changes the culture for every later lookup through this class, for all callers, because the
    ''' field is shared. It does not touch the Images class, which keeps its own culture field.
    ''' Passing Nothing goes back to the current UI culture.
    ''' </summary>
    Friend Shared Sub SetResourceCulture(ByVal culture As Global.System.Globalization.CultureInfo)
        ' There is no check and no lock here, and each member reads the field again on every
        ' lookup. A change made while another thread is inside a member applies to that lookup
        ' only if the lookup has not yet read the field. Text that was fetched before the change
        ' keeps the old culture's wording until it is fetched again.
        resourceCulture = culture
    End Sub

    ''' <summary>
    ''' Every Text member follows this pattern. The name is resolved and looked up again on each
    ''' call, so this class caches no text and a culture change shows on the next call. GetString
    ''' returns Nothing when the name is not in the resources. It throws InvalidOperationException
    ''' when the stored resource is not a string.
    ''' </summary>
    Friend Shared Function ClearLogCaption() As String
        ' Evaluation runs in this order: GetResourceManager() first, then ResolveString, then the
        ' read of resourceCulture. If this is the first call to any member,
        ' ResolveString(1583234684) runs and the manager is built before ResolveString(1583234584)
        ' supplies this member's name.
        Return GetResourceManager().GetString(StringResolver.ResolveString(1583234584), resourceCulture)
    End Function

    Friend Shared Function ClearLogQuestion() As String
        ' If the resolver ever yields Nothing, GetString throws ArgumentNullException instead of
        ' returning Nothing. This overload also matches names case-sensitively, so the resolved
        ' name must equal the stored key exactly, including letter case.
        Return GetResourceManager().GetString(StringResolver.ResolveString(1583234614), resourceCulture)
    End Function

    Friend Shared Function CollectorIPConfiguration() As String
        ' Worked fallback example: if resourceCulture is fr-CA, GetString looks first in the fr-CA
        ' satellite, then in fr, then in the neutral resources of the main assembly. The first set
        ' that holds the name supplies the text, so a French entry is used when fr-CA has none.
        Return GetResourceManager().GetString(StringResolver.ResolveString(1583234616), resourceCulture)
    End Function

    Friend Shared Function GroupBy() As String
        ' While no override is set, two threads whose UI cultures differ can get different text
        ' from this same member at the same moment. The culture comes from the calling thread, not
        ' from shared state.
        Return GetResourceManager().GetString(StringResolver.ResolveString(1583234606), resourceCulture)
    End Function

    Friend Shared Function LockGroupingOn() As String
        ' The manager caches one resource set per culture. The first lookup in a new culture loads
        ' that culture's satellite, and later lookups in that culture reuse it. The first call
        ' after switching to a new culture can therefore take longer than the ones after it.
        Return GetResourceManager().GetString(StringResolver.ResolveString(1583234522), resourceCulture)
    End Function

    Friend Shared Function LogClearedFormat() As String
        ' A missing entry comes back as Nothing. If the result is then used as a composite format
        ' string, String.Format throws ArgumentNullException for it, so any caller that formats
        ' with it depends on the entry existing.
        Return GetResourceManager().GetString(StringResolver.ResolveString(1583234504), resourceCulture)
    End Function

    Friend Shared Function LogFileFilter() As String
        ' Members of the same return type differ only in their resolver number. A wrong or swapped
        ' number still compiles and shows up only at run time, as Nothing, different text, or one
        ' of the exceptions above.
        Return GetResourceManager().GetString(StringResolver.ResolveString(1583234533), resourceCulture)
    End Function

    Friend Shared Function LogReadError() As String
        ' A new member should go through GetResourceManager() and not read resourceMan directly.
        ' The field is Nothing until the first GetResourceManager call, so a direct read before
        ' then raises NullReferenceException.
        Return GetResourceManager().GetString(StringResolver.ResolveString(1583234453), resourceCulture)
    End Function

    Friend Shared Function OpenFolderCaption() As String
        ' Nothing in this class caches the resolved name. ResolveString runs on every call,
        ' followed by the manager's lookup, so a member called in a tight loop repeats both steps
        ' each time.
        Return GetResourceManager().GetString(StringResolver.ResolveString(1583234443), resourceCulture)
    End Function

    Friend Shared Function SaveImageKey() As String
        ' Whatever its name says, this member calls GetString and returns the String stored under
        ' its resolved name, never a Bitmap. If that entry held an image, GetString would throw
        ' instead of converting it.
        Return GetResourceManager().GetString(StringResolver.ResolveString(1583234469), resourceCulture)
    End Function

    Friend Shared Function ServiceImage() As String
        ' This is the same case as SaveImageKey: the return type is String, and the value comes
        ' from a text entry of this resource set. Any image a caller needs has to come from a
        ' GetObject member such as Image1.
        Return GetResourceManager().GetString(StringResolver.ResolveString(1583234395), resourceCulture)
    End Function

    Friend Shared Function ServiceStartLink() As String
        Return GetResourceManager().GetString(StringResolver.ResolveString(1583234418), resourceCulture)
    End Function

    Friend Shared Function ServiceStopLink() As String
        Return GetResourceManager().GetString(StringResolver.ResolveString(1583234322), resourceCulture)
    End Function

    Friend Shared Function SortAscending() As String
        ' If no satellite assembly exists for any culture, every call returns the neutral text
        ' whatever resourceCulture holds, because fallback always ends at the neutral resources in
        ' the main assembly.
        Return GetResourceManager().GetString(StringResolver.ResolveString(1583234353), resourceCulture)
    End Function

    Friend Shared Function SortDescending() As String
        ' Passing CultureInfo.InvariantCulture to SetResourceCulture sends lookups straight to the
        ' neutral resources and skips every satellite, whatever the threads' UI cultures are.
        Return GetResourceManager().GetString(StringResolver.ResolveString(1583234256), resourceCulture)
    End Function

    Friend Shared Function TurnOffGroups() As String
        ' Two calls can give different results. For example, an entry that exists only in the de
        ' satellite returns text while the culture is de-DE, and returns Nothing after
        ' SetResourceCulture switches to a culture whose fallback chain never reaches de.
        Return GetResourceManager().GetString(StringResolver.ResolveString(1583234288), resourceCulture)
    End Function

    Friend Shared Function UnlockGroupingOn() As String
        ' Satellites are looked up from the assembly that declares Strings2. They must be named
        ' after that assembly and placed in a subfolder named for the culture, or lookups silently
        ' fall back to the neutral text.
        Return GetResourceManager().GetString(StringResolver.ResolveString(1583234195), resourceCulture)
    End Function

    Friend Shared Function Unsort() As String
        Return GetResourceManager().GetString(StringResolver.ResolveString(1583234226), resourceCulture)
    End Function

    ''' <summary>
    ''' This member and the ones after it through oe return whatever string is stored under their
    ''' resolved names. When the entry is absent from the whole fallback chain, the caller gets
    ''' Nothing rather than an exception, so a Nothing test is the only sign of a missing entry.
    ''' </summary>
    Friend Shared Function dq() As String
        Return GetResourceManager().GetString(StringResolver.ResolveString(1583234140), resourceCulture)
    End Function

    Friend Shared Function dr() As String
        Return GetResourceManager().GetString(StringResolver.ResolveString(1583234163), resourceCulture)
    End Function

    Friend Shared Function ds() As String
        Return GetResourceManager().GetString(StringResolver.ResolveString(1583234076), resourceCulture)
    End Function

    Friend Shared Function dv() As String
        Return GetResourceManager().GetString(StringResolver.ResolveString(1583234104), resourceCulture)
    End Function

    Friend Shared Function hh() As String
        Return GetResourceManager().GetString(StringResolver.ResolveString(1583234003), resourceCulture)
    End Function

    Friend Shared Function hj() As String
        Return GetResourceManager().GetString(StringResolver.ResolveString(1583233989), resourceCulture)
    End Function

    Friend Shared Function ht() As String
        Return GetResourceManager().GetString(StringResolver.ResolveString(1583234040), resourceCulture)
    End Function

    Friend Shared Function hu() As String
        Return GetResourceManager().GetString(StringResolver.ResolveString(1583233949), resourceCulture)
    End Function

    Friend Shared Function ia() As String
        Return GetResourceManager().GetString(StringResolver.ResolveString(1583233969), resourceCulture)
    End Function

    ''' <summary>
    ''' Passing resourceCulture while it is Nothing behaves like the one-argument GetString
    ''' overload: the culture is chosen when the call runs, not when the class was loaded.
    ''' </summary>
    Friend Shared Function ja() As String
        Return GetResourceManager().GetString(StringResolver.ResolveString(1583233964), resourceCulture)
    End Function

    Friend Shared Function jb() As String
        Return GetResourceManager().GetString(StringResolver.ResolveString(1583233857), resourceCulture)
    End Function

    Friend Shared Function jg() As String
        Return GetResourceManager().GetString(StringResolver.ResolveString(1583233899), resourceCulture)
    End Function

    Friend Shared Function km() As String
        Return GetResourceManager().GetString(StringResolver.ResolveString(1583233807), resourceCulture)
    End Function

    Friend Shared Function kn() As String
        Return GetResourceManager().GetString(StringResolver.ResolveString(1583233838), resourceCulture)
    End Function

    Friend Shared Function ko() As String
        Return GetResourceManager().GetString(StringResolver.ResolveString(1583233728), resourceCulture)
    End Function

    Friend Shared Function kp() As String
        Return GetResourceManager().GetString(StringResolver.ResolveString(1583233789), resourceCulture)
    End Function

    Friend Shared Function kq() As String
        Return GetResourceManager().GetString(StringResolver.ResolveString(1583233685), resourceCulture)
    End Function

    Friend Shared Function ns() As String
        Return GetResourceManager().GetString(StringResolver.ResolveString(1583233677), resourceCulture)
    End Function

    Friend Shared Function nt() As String
        Return GetResourceManager().GetString(StringResolver.ResolveString(1583233720), resourceCulture)
    End Function

    Friend Shared Function nu() As String
        Return GetResourceManager().GetString(StringResolver.ResolveString(1583233621), resourceCulture)
    End Function

    Friend Shared Function nv() As String
        Return GetResourceManager().GetString(StringResolver.ResolveString(1583233604), resourceCulture)
    End Function

    Friend Shared Function nw() As String
        Return GetResourceManager().GetString(StringResolver.ResolveString(1583233656), resourceCulture)
    End Function

    Friend Shared Function nx() As String
        Return GetResourceManager().GetString(StringResolver.ResolveString(1583233564), resourceCulture)
    End Function

    Friend Shared Function ny() As String
        Return GetResourceManager().GetString(StringResolver.ResolveString(1583233572), resourceCulture)
    End Function

    Friend Shared Function nz() As String
        Return GetResourceManager().GetString(StringResolver.ResolveString(1583233473), resourceCulture)
    End Function

    Friend Shared Function oa() As String
        Return GetResourceManager().GetString(StringResolver.ResolveString(1583233533), resourceCulture)
    End Function

    Friend Shared Function ob() As String
        Return GetResourceManager().GetString(StringResolver.ResolveString(1583233512), resourceCulture)
    End Function

    Friend Shared Function oc() As String
        Return GetResourceManager().GetString(StringResolver.ResolveString(1583233413), resourceCulture)
    End Function

    Friend Shared Function od() As String
        Return GetResourceManager().GetString(StringResolver.ResolveString(1583233470), resourceCulture)
    End Function

    Friend Shared Function oe() As String
        Return GetResourceManager().GetString(StringResolver.ResolveString(1583233365), resourceCulture)
    End Function

    ''' <summary>
    ''' This member and the seven others whose names start with SCSTATUS each take no argument and
    ''' return one fixed entry. Nothing in this class maps a status value to one of them, so
    ''' supporting a new status means adding a member with its own resolver number.
    ''' </summary>
    Friend Shared Function SCSTATUS_ContinuePending() As String
        Return GetResourceManager().GetString(StringResolver.ResolveString(1583233355), resourceCulture)
    End Function

    Friend Shared Function SCSTATUS_Other() As String
        Return GetResourceManager().GetString(StringResolver.ResolveString(1583233376), resourceCulture)
    End Function

    Friend Shared Function SCSTATUS_PausePending() As String
        Return GetResourceManager().GetString(StringResolver.ResolveString(1583233292), resourceCulture)
    End Function

    Friend Shared Function SCSTATUS_Paused() As String
        Return GetResourceManager().GetString(StringResolver.ResolveString(1583233325), resourceCulture)
    End Function

    Friend Shared Function SCSTATUS_Running() As String
        Return GetResourceManager().GetString(StringResolver.ResolveString(1583233219), resourceCulture)
    End Function

    Friend Shared Function SCSTATUS_StartPending() As String
        Return GetResourceManager().GetString(StringResolver.ResolveString(1583233252), resourceCulture)
    End Function

    Friend Shared Function SCSTATUS_StopPending() As String
        Return GetResourceManager().GetString(StringResolver.ResolveString(1583233179), resourceCulture)
    End Function

    Friend Shared Function SCSTATUS_Stopped() As String
        Return GetResourceManager().GetString(StringResolver.ResolveString(1583233200), resourceCulture)
    End Function

    ''' <summary>
    ''' The number in a member name has no link to its resolver number. For example, Text57 passes
    ''' 1583233199, and nothing derives one from the other.
    ''' </summary>
    Friend Shared Function Text57() As String
        Return GetResourceManager().GetString(StringResolver.ResolveString(1583233199), resourceCulture)
    End Function

    ''' <summary>
    ''' Resolver numbers do not run in member order: Text57 uses 1583233199, Text58 1583233117 and
    ''' Text59 1583233143. A member's number cannot be worked out from its neighbours and has to be
    ''' read from its own call.
    ''' </summary>
    Friend Shared Function Text58() As String
        Return GetResourceManager().GetString(StringResolver.ResolveString(1583233117), resourceCulture)
    End Function

    Friend Shared Function Text59() As String
        Return GetResourceManager().GetString(StringResolver.ResolveString(1583233143), resourceCulture)
    End Function

    Friend Shared Function Text60() As String
        Return GetResourceManager().GetString(StringResolver.ResolveString(1583233120), resourceCulture)
    End Function

    Friend Shared Function Text61() As String
        Return GetResourceManager().GetString(StringResolver.ResolveString(1583233050), resourceCulture)
    End Function

    Friend Shared Function Text62() As String
        Return GetResourceManager().GetString(StringResolver.ResolveString(1583233062), resourceCulture)
    End Function

    Friend Shared Function Text63() As String
        Return GetResourceManager().GetString(StringResolver.ResolveString(1583232981), resourceCulture)
    End Function

    Friend Shared Function Text64() As String
        Return GetResourceManager().GetString(StringResolver.ResolveString(1583232970), resourceCulture)
    End Function

    Friend Shared Function Text65() As String
        Return GetResourceManager().GetString(StringResolver.ResolveString(1583233017), resourceCulture)
    End Function

    Friend Shared Function Text66() As String
        Return GetResourceManager().GetString(StringResolver.ResolveString(1583232917), resourceCulture)
    End Function

    Friend Shared Function Text67() As String
        Return GetResourceManager().GetString(StringResolver.ResolveString(1583232898), resourceCulture)
    End Function

    Friend Shared Function Text68() As String
        Return GetResourceManager().GetString(StringResolver.ResolveString(1583232945), resourceCulture)
    End Function

    Friend Shared Function Text69() As String
        Return GetResourceManager().GetString(StringResolver.ResolveString(1583232852), resourceCulture)
    End Function

    Friend Shared Function Text70() As String
        Return GetResourceManager().GetString(StringResolver.ResolveString(1583232842), resourceCulture)
    End Function

    ''' <summary>
    ''' Every Image member follows this pattern. GetObject returns Nothing for a missing name, and
    ''' CType then returns Nothing. CType throws InvalidCastException when the stored object is not
    ''' a Bitmap.
    ''' </summary>
    Friend Shared Function Image1() As Global.System.Drawing.Bitmap
        ' GetObject uses the same culture fallback as GetString. A bitmap stored in a culture's
        ' satellite under this name replaces the neutral one for that culture only.
        Dim obj As Object = GetResourceManager().GetObject(StringResolver.ResolveString(1583232878), resourceCulture)
        ' For an Object that holds a Bitmap, CType only checks the type, so the reference returned
        ' is the very object GetObject produced.
        Return CType(obj, Global.System.Drawing.Bitmap)
    End Function

    ''' <summary>
    ''' Same lookup and cast rules as Image1.
    ''' </summary>
    Friend Shared Function Image2() As Global.System.Drawing.Bitmap
        ' Image entries share the manager and resourceCulture with the text entries, so one
        ' SetResourceCulture call switches this class's images and text together.
        Dim obj As Object = GetResourceManager().GetObject(StringResolver.ResolveString(1583232785), resourceCulture)
        Return CType(obj, Global.System.Drawing.Bitmap)
    End Function

    Friend Shared Function Text71() As String
        Return GetResourceManager().GetString(StringResolver.ResolveString(1583232781), resourceCulture)
    End Function

    Friend Shared Function Text72() As String
        Return GetResourceManager().GetString(StringResolver.ResolveString(1583232825), resourceCulture)
    End Function

    ''' <summary>
    ''' Same lookup and cast rules as Image1.
    ''' </summary>
    Friend Shared Function Image3() As Global.System.Drawing.Bitmap
        ' A culture-specific image wins only if that culture's satellite holds an entry under
        ' exactly this resolved name. Otherwise fallback returns the neutral bitmap with no sign
        ' that it did so.
        Dim obj As Object = GetResourceManager().GetObject(StringResolver.ResolveString(1583232814), resourceCulture)
        Return CType(obj, Global.System.Drawing.Bitmap)
    End Function

    Friend Shared Function Text73() As String
        Return GetResourceManager().GetString(StringResolver.ResolveString(1583232733), resourceCulture)
    End Function

    Friend Shared Function Text74() As String
        Return GetResourceManager().GetString(StringResolver.ResolveString(1583232718), resourceCulture)
    End Function

    Friend Shared Function Text75() As String
        Return GetResourceManager().GetString(StringResolver.ResolveString(1583232760), resourceCulture)
    End Function

    Friend Shared Function Text76() As String
        Return GetResourceManager().GetString(StringResolver.ResolveString(1583232670), resourceCulture)
    End Function

    Friend Shared Function Text77() As String
        Return GetResourceManager().GetString(StringResolver.ResolveString(1583232690), resourceCulture)
    End Function

    Friend Shared Function Text78() As String
        Return GetResourceManager().GetString(StringResolver.ResolveString(1583232686), resourceCulture)
    End Function

    Friend Shared Function Text79() As String
        Return GetResourceManager().GetString(StringResolver.ResolveString(1583232586), resourceCulture)
    End Function

    Friend Shared Function Text80() As String
        Return GetResourceManager().GetString(StringResolver.ResolveString(1583232613), resourceCulture)
    End Function

    Friend Shared Function Text81() As String
        Return GetResourceManager().GetString(StringResolver.ResolveString(1583232516), resourceCulture)
    End Function

    Friend Shared Function Text82() As String
        Return GetResourceManager().GetString(StringResolver.ResolveString(1583232550), resourceCulture)
    End Function

    Friend Shared Function Text83() As String
        Return GetResourceManager().GetString(StringResolver.ResolveString(1583232469), resourceCulture)
    End Function

    Friend Shared Function Text84() As String
        Return GetResourceManager().GetString(StringResolver.ResolveString(1583232459), resourceCulture)
    End Function

    Friend Shared Function Text85() As String
        Return GetResourceManager().GetString(StringResolver.ResolveString(1583232507), resourceCulture)
    End Function

    Friend Shared Function Text86() As String
        Return GetResourceManager().GetString(StringResolver.ResolveString(1583232407), resourceCulture)
    End Function

    Friend Shared Function Text87() As String
        Return GetResourceManager().GetString(StringResolver.ResolveString(1583232390), resourceCulture)
    End Function

    Friend Shared Function Text88() As String
        Return GetResourceManager().GetString(StringResolver.ResolveString(1583232447), resourceCulture)
    End Function

    Friend Shared Function Text89() As String
        Return GetResourceManager().GetString(StringResolver.ResolveString(1583232427), resourceCulture)
    End Function

    Friend Shared Function Text90() As String
        Return GetResourceManager().GetString(StringResolver.ResolveString(1583232347), resourceCulture)
    End Function

    Friend Shared Function Text91() As String
        Return GetResourceManager().GetString(StringResolver.ResolveString(1583232331), resourceCulture)
    End Function

    Friend Shared Function Text92() As String
        Return GetResourceManager().GetString(StringResolver.ResolveString(1583232356), resourceCulture)
    End Function

    Friend Shared Function Text93() As String
        Return GetResourceManager().GetString(StringResolver.ResolveString(1583232284), resourceCulture)
    End Function

    Friend Shared Function Text94() As String
        Return GetResourceManager().GetString(StringResolver.ResolveString(1583232310), resourceCulture)
    End Function

    Friend Shared Function Text95() As String
        Return GetResourceManager().GetString(StringResolver.ResolveString(1583232288), resourceCulture)
    End Function

    Friend Shared Function Text96() As String
        Return GetResourceManager().GetString(StringResolver.ResolveString(1583232217), resourceCulture)
    End Function

    Friend Shared Function Text97() As String
        Return GetResourceManager().GetString(StringResolver.ResolveString(1583232255), resourceCulture)
    End Function

    Friend Shared Function Text98() As String
        Return GetResourceManager().GetString(StringResolver.ResolveString(1583232238), resourceCulture)
    End Function

    Friend Shared Function Text99() As String
        Return GetResourceManager().GetString(StringResolver.ResolveString(1583232154), resourceCulture)
    End Function

    ''' <summary>
    ''' Worked trace: with SetResourceCulture(de-AT) in effect, ResolveString(1583232181) supplies
    ''' the name, and the manager checks de-AT, then de, then neutral. If none of them holds the
    ''' name, Text100 returns Nothing.
    ''' </summary>
    Friend Shared Function Text100() As String
        Return GetResourceManager().GetString(StringResolver.ResolveString(1583232181), resourceCulture)
    End Function

    Friend Shared Function Text101() As String
        Return GetResourceManager().GetString(StringResolver.ResolveString(1583232165), resourceCulture)
    End Function

    Friend Shared Function Text102() As String
        Return GetResourceManager().GetString(StringResolver.ResolveString(1583232081), resourceCulture)
    End Function

    Friend Shared Function Text103() As String
        Return GetResourceManager().GetString(StringResolver.ResolveString(1583232064), resourceCulture)
    End Function

    Friend Shared Function Text104() As String
        Return GetResourceManager().GetString(StringResolver.ResolveString(1583232112), resourceCulture)
    End Function

    Friend Shared Function Text105() As String
        Return GetResourceManager().GetString(StringResolver.ResolveString(1583232022), resourceCulture)
    End Function

    Friend Shared Function Text106() As String
        Return GetResourceManager().GetString(StringResolver.ResolveString(1583232004), resourceCulture)
    End Function

    Friend Shared Function Text107() As String
        Return GetResourceManager().GetString(StringResolver.ResolveString(1583232048), resourceCulture)
    End Function

    Friend Shared Function Text108() As String
        Return GetResourceManager().GetString(StringResolver.ResolveString(1583232046), resourceCulture)
    End Function

    Friend Shared Function Text109() As String
        Return GetResourceManager().GetString(StringResolver.ResolveString(1583231963), resourceCulture)
    End Function

    Friend Shared Function Text110() As String
        Return GetResourceManager().GetString(StringResolver.ResolveString(1583231944), resourceCulture)
    End Function

    Friend Shared Function Text111() As String
        Return GetResourceManager().GetString(StringResolver.ResolveString(1583231979), resourceCulture)
    End Function

    Friend Shared Function Text112() As String
        Return GetResourceManager().GetString(StringResolver.ResolveString(1583231875), resourceCulture)
    End Function

    Friend Shared Function Text113() As String
        Return GetResourceManager().GetString(StringResolver.ResolveString(1583231929), resourceCulture)
    End Function

    Friend Shared Function Text114() As String
        Return GetResourceManager().GetString(StringResolver.ResolveString(1583231827), resourceCulture)
    End Function

    Friend Shared Function Text115() As String
        Return GetResourceManager().GetString(StringResolver.ResolveString(1583231809), resourceCulture)
    End Function

    Friend Shared Function Text116() As String
        Return GetResourceManager().GetString(StringResolver.ResolveString(1583231867), resourceCulture)
    End Function

    Friend Shared Function Text117() As String
        Return GetResourceManager().GetString(StringResolver.ResolveString(1583231848), resourceCulture)
    End Function

    Friend Shared Function Text118() As String
        Return GetResourceManager().GetString(StringResolver.ResolveString(1583231759), resourceCulture)
    End Function

    Friend Shared Function Text119() As String
        Return GetResourceManager().GetString(StringResolver.ResolveString(1583231804), resourceCulture)
    End Function

    Friend Shared Function Text120() As String
        Return GetResourceManager().GetString(StringResolver.ResolveString(1583231789), resourceCulture)
    End Function

    Friend Shared Function Text121() As String
        Return GetResourceManager().GetString(StringResolver.ResolveString(1583231711), resourceCulture)
    End Function

    ''' <summary>
    ''' Uses the same resolver number as Images.Image8. The lookup still goes through this class's
    ''' manager and culture, not those of Images.
    ''' </summary>
    Friend Shared Function Image4() As Global.System.Drawing.Bitmap
        Dim obj As Object = GetResourceManager().GetObject(StringResolver.ResolveString(1583234875), resourceCulture)
        Return CType(obj, Global.System.Drawing.Bitmap)
    End Function

    ''' <summary>
    ''' The position of a member in the class has no effect on lookups; only its resolver number
    ''' decides which entry is read. Moving Image4 between Text121 and Text122 therefore changed
    ''' nothing for either of them.
    ''' </summary>
    Friend Shared Function Text122() As String
        Return GetResourceManager().GetString(StringResolver.ResolveString(1583231681), resourceCulture)
    End Function

    Friend Shared Function Text123() As String
        Return GetResourceManager().GetString(StringResolver.ResolveString(1583231742), resourceCulture)
    End Function

    Friend Shared Function Text124() As String
        Return GetResourceManager().GetString(StringResolver.ResolveString(1583231639), resourceCulture)
    End Function

    Friend Shared Function Text125() As String
        Return GetResourceManager().GetString(StringResolver.ResolveString(1583231629), resourceCulture)
    End Function

    Friend Shared Function Text126() As String
        Return GetResourceManager().GetString(StringResolver.ResolveString(1583231651), resourceCulture)
    End Function

    Friend Shared Function Text127() As String
        Return GetResourceManager().GetString(StringResolver.ResolveString(1583231578), resourceCulture)
    End Function

    Friend Shared Function Text128() As String
        Return GetResourceManager().GetString(StringResolver.ResolveString(1583231613), resourceCulture)
    End Function

    Friend Shared Function Text129() As String
        Return GetResourceManager().GetString(StringResolver.ResolveString(1583231511), resourceCulture)
    End Function

    Friend Shared Function Text130() As String
        Return GetResourceManager().GetString(StringResolver.ResolveString(1583231489), resourceCulture)
    End Function

    Friend Shared Function Text131() As String
        Return GetResourceManager().GetString(StringResolver.ResolveString(1583231550), resourceCulture)
    End Function

    Friend Shared Function Text132() As String
        Return GetResourceManager().GetString(StringResolver.ResolveString(1583231531), resourceCulture)
    End Function

    Friend Shared Function Text133() As String
        Return GetResourceManager().GetString(StringResolver.ResolveString(1583231431), resourceCulture)
    End Function

    Friend Shared Function Text134() As String
        Return GetResourceManager().GetString(StringResolver.ResolveString(1583231487), resourceCulture)
    End Function

    Friend Shared Function Text135() As String
        Return GetResourceManager().GetString(StringResolver.ResolveString(1583231379), resourceCulture)
    End Function

    Friend Shared Function Text136() As String
        Return GetResourceManager().GetString(StringResolver.ResolveString(1583231414), resourceCulture)
    End Function

    Friend Shared Function Text137() As String
        Return GetResourceManager().GetString(StringResolver.ResolveString(1583231404), resourceCulture)
    End Function

    Friend Shared Function Text138() As String
        Return GetResourceManager().GetString(StringResolver.ResolveString(1583231297), resourceCulture)
    End Function

    Friend Shared Function Text139() As String
        Return GetResourceManager().GetString(StringResolver.ResolveString(1583231358), resourceCulture)
    End Function

    Friend Shared Function Text140() As String
        Return GetResourceManager().GetString(StringResolver.ResolveString(1583231339), resourceCulture)
    End Function

    Friend Shared Function Text141() As String
        Return GetResourceManager().GetString(StringResolver.ResolveString(1583231238), resourceCulture)
    End Function

    Friend Shared Function Text142() As String
        Return GetResourceManager().GetString(StringResolver.ResolveString(1583231240), resourceCulture)
    End Function

    Friend Shared Function Text143() As String
        Return GetResourceManager().GetString(StringResolver.ResolveString(1583231279), resourceCulture)
    End Function

    Friend Shared Function Text144() As String
        Return GetResourceManager().GetString(StringResolver.ResolveString(1583231174), resourceCulture)
    End Function

    Friend Shared Function Text145() As String
        Return GetResourceManager().GetString(StringResolver.ResolveString(1583231201), resourceCulture)
    End Function

    Friend Shared Function Text146() As String
        Return GetResourceManager().GetString(StringResolver.ResolveString(1583231119), resourceCulture)
    End Function

    Friend Shared Function Text147() As String
        Return GetResourceManager().GetString(StringResolver.ResolveString(1583231148), resourceCulture)
    End Function

    Friend Shared Function Text148() As String
        Return GetResourceManager().GetString(StringResolver.ResolveString(1583231052), resourceCulture)
    End Function

    Friend Shared Function Text149() As String
        Return GetResourceManager().GetString(StringResolver.ResolveString(1583231099), resourceCulture)
    End Function

    Friend Shared Function Text150() As String
        Return GetResourceManager().GetString(StringResolver.ResolveString(1583231081), resourceCulture)
    End Function

    Friend Shared Function Text151() As String
        Return GetResourceManager().GetString(StringResolver.ResolveString(1583230983), resourceCulture)
    End Function

    ''' <summary>
    ''' Same lookup and cast rules as Image1.
    ''' </summary>
    Friend Shared Function Image5() As Global.System.Drawing.Bitmap
        ' This class keeps no state besides the manager and the culture. It neither stores nor
        ' disposes the bitmap it returns; whatever happens to the bitmap after the return is up to
        ' the caller.
        Dim obj As Object = GetResourceManager().GetObject(StringResolver.ResolveString(1583230990), resourceCulture)
        Return CType(obj, Global.System.Drawing.Bitmap)
    End Function

    Friend Shared Function Text152() As String
        Return GetResourceManager().GetString(StringResolver.ResolveString(1583231027), resourceCulture)
    End Function

    Friend Shared Function Text153() As String
        Return GetResourceManager().GetString(StringResolver.ResolveString(1583231020), resourceCulture)
    End Function

    Friend Shared Function Text154() As String
        Return GetResourceManager().GetString(StringResolver.ResolveString(1583230922), resourceCulture)
    End Function

    Friend Shared Function Text155() As String
        Return GetResourceManager().GetString(StringResolver.ResolveString(1583230949), resourceCulture)
    End Function

    Friend Shared Function Text156() As String
        Return GetResourceManager().GetString(StringResolver.ResolveString(1583230876), resourceCulture)
    End Function

    Friend Shared Function Text157() As String
        Return GetResourceManager().GetString(StringResolver.ResolveString(1583230900), resourceCulture)
    End Function

    Friend Shared Function Text158() As String
        Return GetResourceManager().GetString(StringResolver.ResolveString(1583230881), resourceCulture)
    End Function

    Friend Shared Function Text159() As String
        Return GetResourceManager().GetString(StringResolver.ResolveString(1583230784), resourceCulture)
    End Function

    Friend Shared Function Text160() As String
        Return GetResourceManager().GetString(StringResolver.ResolveString(1583230841), resourceCulture)
    End Function

    Friend Shared Function Text161() As String
        Return GetResourceManager().GetString(StringResolver.ResolveString(1583230741), resourceCulture)
    End Function

    Friend Shared Function Text162() As String
        Return GetResourceManager().GetString(StringResolver.ResolveString(1583230720), resourceCulture)
    End Function

    Friend Shared Function Text163() As String
        Return GetResourceManager().GetString(StringResolver.ResolveString(1583230779), resourceCulture)
    End Function

    Friend Shared Function Text164() As String
        Return GetResourceManager().GetString(StringResolver.ResolveString(1583230675), resourceCulture)
    End Function

    Friend Shared Function Text165() As String
        Return GetResourceManager().GetString(StringResolver.ResolveString(1583230667), resourceCulture)
    End Function

    Friend Shared Function Text166() As String
        Return GetResourceManager().GetString(StringResolver.ResolveString(1583230716), resourceCulture)
    End Function

    Friend Shared Function Text167() As String
        Return GetResourceManager().GetString(StringResolver.ResolveString(1583230699), resourceCulture)
    End Function

    Friend Shared Function Text168() As String
        Return GetResourceManager().GetString(StringResolver.ResolveString(1583230617), resourceCulture)
    End Function

    Friend Shared Function Text169() As String
        Return GetResourceManager().GetString(StringResolver.ResolveString(1583230600), resourceCulture)
    End Function

    Friend Shared Function Text170() As String
        Return GetResourceManager().GetString(StringResolver.ResolveString(1583230629), resourceCulture)
    End Function

    Friend Shared Function Text171() As String
        Return GetResourceManager().GetString(StringResolver.ResolveString(1583230555), resourceCulture)
    End Function

    Friend Shared Function Text172() As String
        Return GetResourceManager().GetString(StringResolver.ResolveString(1583230577), resourceCulture)
    End Function

    Friend Shared Function Text173() As String
        Return GetResourceManager().GetString(StringResolver.ResolveString(1583230568), resourceCulture)
    End Function

    Friend Shared Function Text174() As String
        Return GetResourceManager().GetString(StringResolver.ResolveString(1583230465), resourceCulture)
    End Function

    Friend Shared Function Text175() As String
        Return GetResourceManager().GetString(StringResolver.ResolveString(1583230524), resourceCulture)
    End Function

    Friend Shared Function Text176() As String
        Return GetResourceManager().GetString(StringResolver.ResolveString(1583230504), resourceCulture)
    End Function

    Friend Shared Function Text177() As String
        Return GetResourceManager().GetString(StringResolver.ResolveString(1583230406), resourceCulture)
    End Function

    Friend Shared Function Text178() As String
        Return GetResourceManager().GetString(StringResolver.ResolveString(1583230462), resourceCulture)
    End Function

    Friend Shared Function Text179() As String
        Return GetResourceManager().GetString(StringResolver.ResolveString(1583230364), resourceCulture)
    End Function

    Friend Shared Function Text180() As String
        Return GetResourceManager().GetString(StringResolver.ResolveString(1583230395), resourceCulture)
    End Function

    ''' <summary>
    ''' With no override set, changing Thread.CurrentThread.CurrentUICulture just before this call
    ''' is enough to change its result. The culture is read when GetString runs.
    ''' </summary>
    Friend Shared Function Text181() As String
        Return GetResourceManager().GetString(StringResolver.ResolveString(1583230276), resourceCulture)
    End Function

    Friend Shared Function Text182() As String
        Return GetResourceManager().GetString(StringResolver.ResolveString(1583230306), resourceCulture)
    End Function

    Friend Shared Function Text183() As String
        Return GetResourceManager().GetString(StringResolver.ResolveString(1583230208), resourceCulture)
    End Function

    Friend Shared Function Text184() As String
        Return GetResourceManager().GetString(StringResolver.ResolveString(1583230249), resourceCulture)
    End Function

    Friend Shared Function Text185() As String
        Return GetResourceManager().GetString(StringResolver.ResolveString(1583230156), resourceCulture)
    End Function

    Friend Shared Function Text186() As String
        Return GetResourceManager().GetString(StringResolver.ResolveString(1583230184), resourceCulture)
    End Function

    Friend Shared Function Text187() As String
        Return GetResourceManager().GetString(StringResolver.ResolveString(1583230088), resourceCulture)
    End Function

    Friend Shared Function Text188() As String
        Return GetResourceManager().GetString(StringResolver.ResolveString(1583230115), resourceCulture)
    End Function

    Friend Shared Function Text189() As String
        Return GetResourceManager().GetString(StringResolver.ResolveString(1583230032), resourceCulture)
    End Function

    Friend Shared Function Text190() As String
        Return GetResourceManager().GetString(StringResolver.ResolveString(1583230068), resourceCulture)
    End Function

    Friend Shared Function Text191() As String
        Return GetResourceManager().GetString(StringResolver.ResolveString(1583230057), resourceCulture)
    End Function

    Friend Shared Function Text192() As String
        Return GetResourceManager().GetString(StringResolver.ResolveString(1583230004), resourceCulture)
    End Function

    Friend Shared Function Text193() As String
        Return GetResourceManager().GetString(StringResolver.ResolveString(1583229996), resourceCulture)
    End Function

    Friend Shared Function Text194() As String
        Return GetResourceManager().GetString(StringResolver.ResolveString(1583229890), resourceCulture)
    End Function

    Friend Shared Function Text195() As String
        Return GetResourceManager().GetString(StringResolver.ResolveString(1583229948), resourceCulture)
    End Function

    Friend Shared Function Text196() As String
        Return GetResourceManager().GetString(StringResolver.ResolveString(1583229854), resourceCulture)
    End Function

    Friend Shared Function Text197() As String
        Return GetResourceManager().GetString(StringResolver.ResolveString(1583229887), resourceCulture)
    End Function

    Friend Shared Function Text198() As String
        Return GetResourceManager().GetString(StringResolver.ResolveString(1583229866), resourceCulture)
    End Function

    Friend Shared Function Text199() As String
        Return GetResourceManager().GetString(StringResolver.ResolveString(1583229762), resourceCulture)
    End Function

    Friend Shared Function Text200() As String
        Return GetResourceManager().GetString(StringResolver.ResolveString(1583229809), resourceCulture)
    End Function

    Friend Shared Function Text201() As String
        Return GetResourceManager().GetString(StringResolver.ResolveString(1583229803), resourceCulture)
    End Function

    Friend Shared Function Text202() As String
        Return GetResourceManager().GetString(StringResolver.ResolveString(1583229699), resourceCulture)
    End Function

    Friend Shared Function Text203() As String
        Return GetResourceManager().GetString(StringResolver.ResolveString(1583229746), resourceCulture)
    End Function

    Friend Shared Function Text204() As String
        Return GetResourceManager().GetString(StringResolver.ResolveString(1583229737), resourceCulture)
    End Function

    Friend Shared Function Text205() As String
        Return GetResourceManager().GetString(StringResolver.ResolveString(1583229661), resourceCulture)
    End Function

    Friend Shared Function Text206() As String
        Return GetResourceManager().GetString(StringResolver.ResolveString(1583229642), resourceCulture)
    End Function

    Friend Shared Function Text207() As String
        Return GetResourceManager().GetString(StringResolver.ResolveString(1583229691), resourceCulture)
    End Function

    Friend Shared Function Text208() As String
        Return GetResourceManager().GetString(StringResolver.ResolveString(1583229578), resourceCulture)
    End Function

    Friend Shared Function Text209() As String
        Return GetResourceManager().GetString(StringResolver.ResolveString(1583229627), resourceCulture)
    End Function

    Friend Shared Function Text210() As String
        Return GetResourceManager().GetString(StringResolver.ResolveString(1583229611), resourceCulture)
    End Function

    Friend Shared Function Text211() As String
        Return GetResourceManager().GetString(StringResolver.ResolveString(1583229517), resourceCulture)
    End Function

    Friend Shared Function Text212() As String
        Return GetResourceManager().GetString(StringResolver.ResolveString(1583229551), resourceCulture)
    End Function

    Friend Shared Function Text213() As String
        Return GetResourceManager().GetString(StringResolver.ResolveString(1583229465), resourceCulture)
    End Function

    Friend Shared Function Text214() As String
        Return GetResourceManager().GetString(StringResolver.ResolveString(1583229503), resourceCulture)
    End Function

    Friend Shared Function Text215() As String
        Return GetResourceManager().GetString(StringResolver.ResolveString(1583229481), resourceCulture)
    End Function

    Friend Shared Function Text216() As String
        Return GetResourceManager().GetString(StringResolver.ResolveString(1583229379), resourceCulture)
    End Function

    Friend Shared Function Text217() As String
        Return GetResourceManager().GetString(StringResolver.ResolveString(1583229426), resourceCulture)
    End Function

    Friend Shared Function Text218() As String
        Return GetResourceManager().GetString(StringResolver.ResolveString(1583229421), resourceCulture)
    End Function

    Friend Shared Function Text219() As String
        Return GetResourceManager().GetString(StringResolver.ResolveString(1583229314), resourceCulture)
    End Function

    Friend Shared Function Text220() As String
        Return GetResourceManager().GetString(StringResolver.ResolveString(1583229360), resourceCulture)
    End Function

    Friend Shared Function Text221() As String
        Return GetResourceManager().GetString(StringResolver.ResolveString(1583229269), resourceCulture)
    End Function

    Friend Shared Function Text222() As String
        Return GetResourceManager().GetString(StringResolver.ResolveString(1583229260), resourceCulture)
    End Function

    Friend Shared Function Text223() As String
        Return GetResourceManager().GetString(StringResolver.ResolveString(1583229309), resourceCulture)
    End Function

    Friend Shared Function Text224() As String
        Return GetResourceManager().GetString(StringResolver.ResolveString(1583229295), resourceCulture)
    End Function

    Friend Shared Function Text225() As String
        Return GetResourceManager().GetString(StringResolver.ResolveString(1583229202), resourceCulture)
    End Function

    Friend Shared Function Text226() As String
        Return GetResourceManager().GetString(StringResolver.ResolveString(1583229196), resourceCulture)
    End Function

    Friend Shared Function Text227() As String
        Return GetResourceManager().GetString(StringResolver.ResolveString(1583229226), resourceCulture)
    End Function

    Friend Shared Function Text228() As String
        Return GetResourceManager().GetString(StringResolver.ResolveString(1583229170), resourceCulture)
    End Function

    Friend Shared Function Text229() As String
        Return GetResourceManager().GetString(StringResolver.ResolveString(1583229158), resourceCulture)
    End Function

    Friend Shared Function Text230() As String
        Return GetResourceManager().GetString(StringResolver.ResolveString(1583229160), resourceCulture)
    End Function

    ''' <summary>
    ''' Same lookup and cast rules as Image1.
    ''' </summary>
    Friend Shared Function Image6() As Global.System.Drawing.Bitmap
        ' A missing entry makes this return Nothing rather than throw. A caller that goes straight
        ' on to a Bitmap member such as Width gets a NullReferenceException unless it checks for
        ' Nothing first.
        Dim obj As Object = GetResourceManager().GetObject(StringResolver.ResolveString(1583229084), resourceCulture)
        Return CType(obj, Global.System.Drawing.Bitmap)
    End Function

    Friend Shared Function Text231() As String
        Return GetResourceManager().GetString(StringResolver.ResolveString(1583229068), resourceCulture)
    End Function

    Friend Shared Function Text232() As String
        Return GetResourceManager().GetString(StringResolver.ResolveString(1583229118), resourceCulture)
    End Function

    Friend Shared Function Text233() As String
        Return GetResourceManager().GetString(StringResolver.ResolveString(1583229097), resourceCulture)
    End Function

    ''' <summary>
    ''' Like every member here, this one can be the very first call into the class. The manager is
    ''' built on demand and the culture may stay Nothing, so no setup call has to come first.
    ''' </summary>
    Friend Shared Function Text234() As String
        Return GetResourceManager().GetString(StringResolver.ResolveString(1583229023), resourceCulture)
    End Function
End Class
