Namespace GeometryTools
''' <summary>
''' Every member here reads from the one shared ResourceManager and the one shared culture field, so
''' a change to either affects every icon and cursor below. HideModuleName lets callers write the
''' property names without the module prefix.
''' </summary>
<Global.Microsoft.VisualBasic.HideModuleName(), _
 Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), _
 Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Resources.Tools.StronglyTypedResourceBuilder", "4.0.0.0")> _
Friend Module ToolImages
 ''' <summary>
 ''' Nothing until ResourceManager is first read. After that it holds the same instance for the life
 ''' of the process, because nothing in this module resets it.
 ''' </summary>
 Private resourceMan As Global.System.Resources.ResourceManager
 
 ''' <summary>
 ''' Nothing by default. A Nothing culture makes every lookup below use the calling thread's
 ''' CurrentUICulture. The field is module-level, so it is shared by all threads rather than held
 ''' per thread.
 ''' </summary>
 Private resourceCulture As Global.System.Globalization.CultureInfo
 
 '<summary>
 '  Returns the cached ResourceManager instance used by this class.
 '</summary>
 <Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Advanced)> _
 Friend ReadOnly Property ResourceManager() As Global.System.Resources.ResourceManager
  Get
   ' This is a plain reference test, so the manager is built only when the field is still empty.
   ' Every later call returns the cached instance without touching the assembly again.
   If Object.ReferenceEquals(resourceMan, Nothing) Then
    ' The base name passed here must match the base name of a resources file embedded in this
    ' module's own assembly. If it does not, lookups fail with MissingManifestResourceException
    ' when no neutral resources can be found. The lookup does not return Nothing in that case.
    Dim temp As Global.System.Resources.ResourceManager = New Global.System.Resources.ResourceManager(EmbeddedResources.GetString(105046), GetType(ToolImages).Assembly)
    resourceMan = temp
   End If
   ' Callers receive the shared instance, so anything they do to it is seen by every property in
   ' this module.
   Return resourceMan
  End Get
 End Property
 
 '<summary>
 '  Overrides the current thread's CurrentUICulture property for all
 '  resource lookups using this strongly typed resource class.
 '</summary>
 <Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Advanced)> _
 Friend Property Culture() As Global.System.Globalization.CultureInfo
  Get
   ' A Nothing result means no override is in force, and lookups follow the calling thread's UI
   ' culture.
   Return resourceCulture
  End Get
  Set(ByVal value As Global.System.Globalization.CultureInfo)
   ' The new value affects every later lookup in the module and in every thread. Existing Bitmap
   ' or byte array objects that callers already hold are not changed. Setting Nothing puts lookups
   ' back onto the thread's CurrentUICulture. For example, with fr-FR set, GetObject searches
   ' fr-FR, then fr, then the neutral resources.
   resourceCulture = value
  End Set
 End Property
 
 '<summary>
 '  Looks up a localized resource of type System.Drawing.Bitmap.
 '</summary>
 Friend ReadOnly Property _90minus_1() As System.Drawing.Bitmap
  Get
   ' The resource is found only by the exact name built from this number. If that name is missing
   ' for the culture and all its fallbacks, GetObject returns Nothing and the property returns
   ' Nothing rather than throwing. Callers that pass the result straight to a toolbar button
   ' should expect that case.
   Dim obj As Object = ResourceManager.GetObject(EmbeddedResources.GetString(105087), resourceCulture)
   ' CType on Nothing yields Nothing. If the stored object is not a Bitmap, this throws
   ' InvalidCastException. Every Bitmap property below follows the same rule, so changing the type
   ' of an entry in the resources needs a matching change to its property.
   Return CType(obj, System.Drawing.Bitmap)
  End Get
 End Property
 
 '<summary>
 '  Looks up a localized resource of type System.Drawing.Bitmap.
 '</summary>
 Friend ReadOnly Property _90plus_1() As System.Drawing.Bitmap
  Get
   Dim obj As Object = ResourceManager.GetObject(EmbeddedResources.GetString(105108), resourceCulture)
   Return CType(obj, System.Drawing.Bitmap)
  End Get
 End Property
 
 '<summary>
 '  Looks up a localized resource of type System.Drawing.Bitmap.
 '</summary>
 Friend ReadOnly Property ang_NA() As System.Drawing.Bitmap
  Get
   Dim obj As Object = ResourceManager.GetObject(EmbeddedResources.GetString(105127), resourceCulture)
   Return CType(obj, System.Drawing.Bitmap)
  End Get
 End Property
 
 '<summary>
 '  Looks up a localized resource of type System.Drawing.Bitmap.
 '</summary>
 Friend ReadOnly Property ang_polar() As System.Drawing.Bitmap
  Get
   Dim obj As Object = ResourceManager.GetObject(EmbeddedResources.GetString(105140), resourceCulture)
   Return CType(obj, System.Drawing.Bitmap)
  End Get
 End Property
 
 '<summary>
 '  Looks up a localized resource of type System.Drawing.Bitmap.
 '</summary>
 Friend ReadOnly Property ang_QB() As System.Drawing.Bitmap
  Get
   Dim obj As Object = ResourceManager.GetObject(EmbeddedResources.GetString(105159), resourceCulture)
   Return CType(obj, System.Drawing.Bitmap)
  End Get
 End Property
 
 '<summary>
 '  Looks up a localized resource of type System.Drawing.Bitmap.
 '</summary>
 Friend ReadOnly Property ang_SA() As System.Drawing.Bitmap
  Get
   Dim obj As Object = ResourceManager.GetObject(EmbeddedResources.GetString(105172), resourceCulture)
   Return CType(obj, System.Drawing.Bitmap)
  End Get
 End Property
 
 '<summary>
 '  Looks up a localized resource of type System.Drawing.Bitmap.
 '</summary>
 Friend ReadOnly Property array_big2() As System.Drawing.Bitmap
  Get
   Dim obj As Object = ResourceManager.GetObject(EmbeddedResources.GetString(105185), resourceCulture)
   Return CType(obj, System.Drawing.Bitmap)
  End Get
 End Property
 
 '<summary>
 '  Looks up a localized resource of type System.Drawing.Bitmap.
 '</summary>
 Friend ReadOnly Property array_rectangular() As System.Drawing.Bitmap
  Get
   Dim obj As Object = ResourceManager.GetObject(EmbeddedResources.GetString(105206), resourceCulture)
   Return CType(obj, System.Drawing.Bitmap)
  End Get
 End Property
 
 '<summary>
 '  Looks up a localized resource of type System.Drawing.Bitmap.
 '</summary>
 Friend ReadOnly Property arrow1() As System.Drawing.Bitmap
  Get
   Dim obj As Object = ResourceManager.GetObject(EmbeddedResources.GetString(105241), resourceCulture)
   Return CType(obj, System.Drawing.Bitmap)
  End Get
 End Property
 
 '<summary>
 '  Looks up a localized resource of type System.Drawing.Bitmap.
 '</summary>
 Friend ReadOnly Property b_circle_g1() As System.Drawing.Bitmap
  Get
   Dim obj As Object = ResourceManager.GetObject(EmbeddedResources.GetString(105254), resourceCulture)
   Return CType(obj, System.Drawing.Bitmap)
  End Get
 End Property
 
 '<summary>
 '  Looks up a localized resource of type System.Drawing.Bitmap.
 '</summary>
 Friend ReadOnly Property b_rect_g1() As System.Drawing.Bitmap
  Get
   Dim obj As Object = ResourceManager.GetObject(EmbeddedResources.GetString(105277), resourceCulture)
   Return CType(obj, System.Drawing.Bitmap)
  End Get
 End Property
 
 '<summary>
 '  Looks up a localized resource of type System.Drawing.Bitmap.
 '</summary>
 Friend ReadOnly Property bezier7() As System.Drawing.Bitmap
  Get
   Dim obj As Object = ResourceManager.GetObject(EmbeddedResources.GetString(105296), resourceCulture)
   Return CType(obj, System.Drawing.Bitmap)
  End Get
 End Property
 
 '<summary>
 '  Looks up a localized resource of type System.Drawing.Bitmap.
 '</summary>
 Friend ReadOnly Property bSpline7() As System.Drawing.Bitmap
  Get
   Dim obj As Object = ResourceManager.GetObject(EmbeddedResources.GetString(105311), resourceCulture)
   Return CType(obj, System.Drawing.Bitmap)
  End Get
 End Property
 
 '<summary>
 '  Looks up a localized resource of type System.Drawing.Bitmap.
 '</summary>
 Friend ReadOnly Property buffer_g() As System.Drawing.Bitmap
  Get
   Dim obj As Object = ResourceManager.GetObject(EmbeddedResources.GetString(105328), resourceCulture)
   Return CType(obj, System.Drawing.Bitmap)
  End Get
 End Property
 
 '<summary>
 '  Looks up a localized resource of type System.Drawing.Bitmap.
 '</summary>
 Friend ReadOnly Property centroids() As System.Drawing.Bitmap
  Get
   Dim obj As Object = ResourceManager.GetObject(EmbeddedResources.GetString(105345), resourceCulture)
   Return CType(obj, System.Drawing.Bitmap)
  End Get
 End Property
 
 '<summary>
 '  Looks up a localized resource of type System.Drawing.Bitmap.
 '</summary>
 Friend ReadOnly Property chamfer_all() As System.Drawing.Bitmap
  Get
   Dim obj As Object = ResourceManager.GetObject(EmbeddedResources.GetString(105364), resourceCulture)
   Return CType(obj, System.Drawing.Bitmap)
  End Get
 End Property
 
 '<summary>
 '  Looks up a localized resource of type System.Drawing.Bitmap.
 '</summary>
 Friend ReadOnly Property chamfer_single() As System.Drawing.Bitmap
  Get
   Dim obj As Object = ResourceManager.GetObject(EmbeddedResources.GetString(105387), resourceCulture)
   Return CType(obj, System.Drawing.Bitmap)
  End Get
 End Property
 
 '<summary>
 '  Looks up a localized resource of type System.Drawing.Bitmap.
 '</summary>
 Friend ReadOnly Property circ_segment() As System.Drawing.Bitmap
  Get
   Dim obj As Object = ResourceManager.GetObject(EmbeddedResources.GetString(105416), resourceCulture)
   Return CType(obj, System.Drawing.Bitmap)
  End Get
 End Property
 
 '<summary>
 '  Looks up a localized resource of type System.Drawing.Bitmap.
 '</summary>
 Friend ReadOnly Property circle_donut1() As System.Drawing.Bitmap
  Get
   Dim obj As Object = ResourceManager.GetObject(EmbeddedResources.GetString(105441), resourceCulture)
   Return CType(obj, System.Drawing.Bitmap)
  End Get
 End Property
 
 '<summary>
 '  Looks up a localized resource of type System.Drawing.Bitmap.
 '</summary>
 Friend ReadOnly Property circle_poly1() As System.Drawing.Bitmap
  Get
   Dim obj As Object = ResourceManager.GetObject(EmbeddedResources.GetString(105468), resourceCulture)
   Return CType(obj, System.Drawing.Bitmap)
  End Get
 End Property
 
 '<summary>
 '  Looks up a localized resource of type System.Drawing.Bitmap.
 '</summary>
 Friend ReadOnly Property clean_overlaps1() As System.Drawing.Bitmap
  Get
   Dim obj As Object = ResourceManager.GetObject(EmbeddedResources.GetString(105493), resourceCulture)
   Return CType(obj, System.Drawing.Bitmap)
  End Get
 End Property
 
 '<summary>
 '  Looks up a localized resource of type System.Drawing.Bitmap.
 '</summary>
 Friend ReadOnly Property CleanDangles() As System.Drawing.Bitmap
  Get
   Dim obj As Object = ResourceManager.GetObject(EmbeddedResources.GetString(105524), resourceCulture)
   Return CType(obj, System.Drawing.Bitmap)
  End Get
 End Property
 
 '<summary>
 '  Looks up a localized resource of type System.Drawing.Bitmap.
 '</summary>
 Friend ReadOnly Property CleanDangles1() As System.Drawing.Bitmap
  Get
   Dim obj As Object = ResourceManager.GetObject(EmbeddedResources.GetString(105549), resourceCulture)
   Return CType(obj, System.Drawing.Bitmap)
  End Get
 End Property
 
 '<summary>
 '  Looks up a localized resource of type System.Drawing.Bitmap.
 '</summary>
 Friend ReadOnly Property cogofields_1() As System.Drawing.Bitmap
  Get
   Dim obj As Object = ResourceManager.GetObject(EmbeddedResources.GetString(105576), resourceCulture)
   Return CType(obj, System.Drawing.Bitmap)
  End Get
 End Property
 
 '<summary>
 '  Looks up a localized resource of type System.Drawing.Bitmap.
 '</summary>
 Friend ReadOnly Property cogoInverse_1() As System.Drawing.Bitmap
  Get
   Dim obj As Object = ResourceManager.GetObject(EmbeddedResources.GetString(105601), resourceCulture)
   Return CType(obj, System.Drawing.Bitmap)
  End Get
 End Property
 
 '<summary>
 '  Looks up a localized resource of type System.Drawing.Bitmap.
 '</summary>
 Friend ReadOnly Property cogoSetStartPoint_1() As System.Drawing.Bitmap
  Get
   Dim obj As Object = ResourceManager.GetObject(EmbeddedResources.GetString(105628), resourceCulture)
   Return CType(obj, System.Drawing.Bitmap)
  End Get
 End Property
 
 '<summary>
 '  Looks up a localized resource of type System.Drawing.Bitmap.
 '</summary>
 Friend ReadOnly Property cogoStart_2() As System.Drawing.Bitmap
  Get
   Dim obj As Object = ResourceManager.GetObject(EmbeddedResources.GetString(105667), resourceCulture)
   Return CType(obj, System.Drawing.Bitmap)
  End Get
 End Property
 
 '<summary>
 '  Looks up a localized resource of type System.Drawing.Bitmap.
 '</summary>
 Friend ReadOnly Property comp1() As System.Drawing.Bitmap
  Get
   Dim obj As Object = ResourceManager.GetObject(EmbeddedResources.GetString(105690), resourceCulture)
   Return CType(obj, System.Drawing.Bitmap)
  End Get
 End Property
 
 '<summary>
 '  Looks up a localized resource of type System.Drawing.Bitmap.
 '</summary>
 Friend ReadOnly Property convex_g2() As System.Drawing.Bitmap
  Get
   Dim obj As Object = ResourceManager.GetObject(EmbeddedResources.GetString(105701), resourceCulture)
   Return CType(obj, System.Drawing.Bitmap)
  End Get
 End Property
 
 '<summary>
 '  Looks up a localized resource of type System.Drawing.Bitmap.
 '</summary>
 Friend ReadOnly Property copy_traverse() As System.Drawing.Bitmap
  Get
   Dim obj As Object = ResourceManager.GetObject(EmbeddedResources.GetString(105720), resourceCulture)
   Return CType(obj, System.Drawing.Bitmap)
  End Get
 End Property
 
 '<summary>
 '  Looks up a localized resource of type System.Drawing.Bitmap.
 '</summary>
 Friend ReadOnly Property CopyFromLayer() As System.Drawing.Bitmap
  Get
   Dim obj As Object = ResourceManager.GetObject(EmbeddedResources.GetString(105747), resourceCulture)
   Return CType(obj, System.Drawing.Bitmap)
  End Get
 End Property
 
 '<summary>
 '  Looks up a localized resource of type System.Drawing.Bitmap.
 '</summary>
 Friend ReadOnly Property copyShapes2() As System.Drawing.Bitmap
  Get
   Dim obj As Object = ResourceManager.GetObject(EmbeddedResources.GetString(105774), resourceCulture)
   Return CType(obj, System.Drawing.Bitmap)
  End Get
 End Property
 
 '<summary>
 '  Looks up a localized resource of type System.Byte[].
 '</summary>
 Friend ReadOnly Property CROSS02() As Byte()
  Get
   ' This entry is kept as raw bytes, not as an image, so any conversion into a usable cursor is
   ' left to the caller. A missing name gives Nothing here, the same as for the Bitmap properties.
   Dim obj As Object = ResourceManager.GetObject(EmbeddedResources.GetString(105797), resourceCulture)
   ' CType to Byte() succeeds only if the stored object really is a byte array. A Bitmap stored
   ' under this name would throw InvalidCastException.
   Return CType(obj, Byte())
  End Get
 End Property
 
 '<summary>
 '  Looks up a localized resource of type System.Byte[].
 '</summary>
 Friend ReadOnly Property cursorIdentifyM() As Byte()
  Get
   ' The value is raw bytes, like CROSS02. A caller that builds a cursor from it must handle
   ' Nothing when the name is not found.
   Dim obj As Object = ResourceManager.GetObject(EmbeddedResources.GetString(105812), resourceCulture)
   Return CType(obj, Byte())
  End Get
 End Property
 
 '<summary>
 '  Looks up a localized resource of type System.Drawing.Bitmap.
 '</summary>
 Friend ReadOnly Property cut_polygon() As System.Drawing.Bitmap
  Get
   Dim obj As Object = ResourceManager.GetObject(EmbeddedResources.GetString(105843), resourceCulture)
   Return CType(obj, System.Drawing.Bitmap)
  End Get
 End Property
 
 '<summary>
 '  Looks up a localized resource of type System.Drawing.Bitmap.
 '</summary>
 Friend ReadOnly Property delete_dup_points() As System.Drawing.Bitmap
  Get
   Dim obj As Object = ResourceManager.GetObject(EmbeddedResources.GetString(105866), resourceCulture)
   Return CType(obj, System.Drawing.Bitmap)
  End Get
 End Property
 
 '<summary>
 '  Looks up a localized resource of type System.Drawing.Bitmap.
 '</summary>
 Friend ReadOnly Property delete_vertices1() As System.Drawing.Bitmap
  Get
   Dim obj As Object = ResourceManager.GetObject(EmbeddedResources.GetString(105901), resourceCulture)
   Return CType(obj, System.Drawing.Bitmap)
  End Get
 End Property
 
 '<summary>
 '  Looks up a localized resource of type System.Drawing.Bitmap.
 '</summary>
 Friend ReadOnly Property delete1() As System.Drawing.Bitmap
  Get
   Dim obj As Object = ResourceManager.GetObject(EmbeddedResources.GetString(105934), resourceCulture)
   Return CType(obj, System.Drawing.Bitmap)
  End Get
 End Property
 
 '<summary>
 '  Looks up a localized resource of type System.Drawing.Bitmap.
 '</summary>
 Friend ReadOnly Property densify_angle7() As System.Drawing.Bitmap
  Get
   Dim obj As Object = ResourceManager.GetObject(EmbeddedResources.GetString(105949), resourceCulture)
   Return CType(obj, System.Drawing.Bitmap)
  End Get
 End Property
 
 '<summary>
 '  Looks up a localized resource of type System.Drawing.Bitmap.
 '</summary>
 Friend ReadOnly Property densify7() As System.Drawing.Bitmap
  Get
   Dim obj As Object = ResourceManager.GetObject(EmbeddedResources.GetString(105978), resourceCulture)
   Return CType(obj, System.Drawing.Bitmap)
  End Get
 End Property
 
 '<summary>
 '  Looks up a localized resource of type System.Drawing.Bitmap.
 '</summary>
 Friend ReadOnly Property down() As System.Drawing.Bitmap
  Get
   Dim obj As Object = ResourceManager.GetObject(EmbeddedResources.GetString(105995), resourceCulture)
   Return CType(obj, System.Drawing.Bitmap)
  End Get
 End Property
 
 '<summary>
 '  Looks up a localized resource of type System.Drawing.Bitmap.
 '</summary>
 Friend ReadOnly Property down_checked() As System.Drawing.Bitmap
  Get
   Dim obj As Object = ResourceManager.GetObject(EmbeddedResources.GetString(106004), resourceCulture)
   Return CType(obj, System.Drawing.Bitmap)
  End Get
 End Property
 
 '<summary>
 '  Looks up a localized resource of type System.Drawing.Bitmap.
 '</summary>
 Friend ReadOnly Property draw_dup_points() As System.Drawing.Bitmap
  Get
   Dim obj As Object = ResourceManager.GetObject(EmbeddedResources.GetString(106029), resourceCulture)
   Return CType(obj, System.Drawing.Bitmap)
  End Get
 End Property
 
 '<summary>
 '  Looks up a localized resource of type System.Drawing.Bitmap.
 '</summary>
 Friend ReadOnly Property draw_gaps2() As System.Drawing.Bitmap
  Get
   Dim obj As Object = ResourceManager.GetObject(EmbeddedResources.GetString(106060), resourceCulture)
   Return CType(obj, System.Drawing.Bitmap)
  End Get
 End Property
 
 '<summary>
 '  Looks up a localized resource of type System.Drawing.Bitmap.
 '</summary>
 Friend ReadOnly Property draw_overlaps1() As System.Drawing.Bitmap
  Get
   Dim obj As Object = ResourceManager.GetObject(EmbeddedResources.GetString(106081), resourceCulture)
   Return CType(obj, System.Drawing.Bitmap)
  End Get
 End Property
 
 '<summary>
 '  Looks up a localized resource of type System.Drawing.Bitmap.
 '</summary>
 Friend ReadOnly Property draw_polygon1() As System.Drawing.Bitmap
  Get
   Dim obj As Object = ResourceManager.GetObject(EmbeddedResources.GetString(106110), resourceCulture)
   Return CType(obj, System.Drawing.Bitmap)
  End Get
 End Property
 
 '<summary>
 '  Looks up a localized resource of type System.Drawing.Bitmap.
 '</summary>
 Friend ReadOnly Property draw_spline1() As System.Drawing.Bitmap
  Get
   Dim obj As Object = ResourceManager.GetObject(EmbeddedResources.GetString(106137), resourceCulture)
   Return CType(obj, System.Drawing.Bitmap)
  End Get
 End Property
 
 '<summary>
 '  Looks up a localized resource of type System.Drawing.Bitmap.
 '</summary>
 Friend ReadOnly Property draw_vertices1() As System.Drawing.Bitmap
  Get
   Dim obj As Object = ResourceManager.GetObject(EmbeddedResources.GetString(106162), resourceCulture)
   Return CType(obj, System.Drawing.Bitmap)
  End Get
 End Property
 
 '<summary>
 '  Looks up a localized resource of type System.Drawing.Bitmap.
 '</summary>
 Friend ReadOnly Property draw_vertices2() As System.Drawing.Bitmap
  Get
   Dim obj As Object = ResourceManager.GetObject(EmbeddedResources.GetString(106191), resourceCulture)
   Return CType(obj, System.Drawing.Bitmap)
  End Get
 End Property
 
 '<summary>
 '  Looks up a localized resource of type System.Drawing.Bitmap.
 '</summary>
 Friend ReadOnly Property draw_vertices3() As System.Drawing.Bitmap
  Get
   Dim obj As Object = ResourceManager.GetObject(EmbeddedResources.GetString(106220), resourceCulture)
   Return CType(obj, System.Drawing.Bitmap)
  End Get
 End Property
 
 '<summary>
 '  Looks up a localized resource of type System.Drawing.Bitmap.
 '</summary>
 Friend ReadOnly Property drawNaNs() As System.Drawing.Bitmap
  Get
   Dim obj As Object = ResourceManager.GetObject(EmbeddedResources.GetString(106249), resourceCulture)
   Return CType(obj, System.Drawing.Bitmap)
  End Get
 End Property
 
 '<summary>
 '  Looks up a localized resource of type System.Drawing.Bitmap.
 '</summary>
 Friend ReadOnly Property drawPl2() As System.Drawing.Bitmap
  Get
   Dim obj As Object = ResourceManager.GetObject(EmbeddedResources.GetString(106266), resourceCulture)
   Return CType(obj, System.Drawing.Bitmap)
  End Get
 End Property
 
 '<summary>
 '  Looks up a localized resource of type System.Drawing.Bitmap.
 '</summary>
 Friend ReadOnly Property drop_att() As System.Drawing.Bitmap
  Get
   Dim obj As Object = ResourceManager.GetObject(EmbeddedResources.GetString(106281), resourceCulture)
   Return CType(obj, System.Drawing.Bitmap)
  End Get
 End Property
 
 '<summary>
 '  Looks up a localized resource of type System.Drawing.Bitmap.
 '</summary>
 Friend ReadOnly Property dupPolylines1() As System.Drawing.Bitmap
  Get
   Dim obj As Object = ResourceManager.GetObject(EmbeddedResources.GetString(106298), resourceCulture)
   Return CType(obj, System.Drawing.Bitmap)
  End Get
 End Property
 
 '<summary>
 '  Looks up a localized resource of type System.Drawing.Bitmap.
 '</summary>
 Friend ReadOnly Property eacircle_g1() As System.Drawing.Bitmap
  Get
   Dim obj As Object = ResourceManager.GetObject(EmbeddedResources.GetString(106325), resourceCulture)
   Return CType(obj, System.Drawing.Bitmap)
  End Get
 End Property
 
 '<summary>
 '  Looks up a localized resource of type System.Drawing.Bitmap.
 '</summary>
 Friend ReadOnly Property edit1() As System.Drawing.Bitmap
  Get
   Dim obj As Object = ResourceManager.GetObject(EmbeddedResources.GetString(106348), resourceCulture)
   Return CType(obj, System.Drawing.Bitmap)
  End Get
 End Property
 
 '<summary>
 '  Looks up a localized resource of type System.Drawing.Bitmap.
 '</summary>
 Friend ReadOnly Property env_g1() As System.Drawing.Bitmap
  Get
   Dim obj As Object = ResourceManager.GetObject(EmbeddedResources.GetString(106359), resourceCulture)
   Return CType(obj, System.Drawing.Bitmap)
  End Get
 End Property
 
 '<summary>
 '  Looks up a localized resource of type System.Drawing.Bitmap.
 '</summary>
 Friend ReadOnly Property etgt_cp1() As System.Drawing.Bitmap
  Get
   Dim obj As Object = ResourceManager.GetObject(EmbeddedResources.GetString(106372), resourceCulture)
   Return CType(obj, System.Drawing.Bitmap)
  End Get
 End Property
 
 '<summary>
 '  Looks up a localized resource of type System.Drawing.Bitmap.
 '</summary>
 Friend ReadOnly Property etgt_settings() As System.Drawing.Bitmap
  Get
   Dim obj As Object = ResourceManager.GetObject(EmbeddedResources.GetString(106389), resourceCulture)
   Return CType(obj, System.Drawing.Bitmap)
  End Get
 End Property
 
 '<summary>
 '  Looks up a localized resource of type System.Drawing.Bitmap.
 '</summary>
 Friend ReadOnly Property etst_logo_small() As System.Drawing.Bitmap
  Get
   Dim obj As Object = ResourceManager.GetObject(EmbeddedResources.GetString(106416), resourceCulture)
   Return CType(obj, System.Drawing.Bitmap)
  End Get
 End Property
 
 '<summary>
 '  Looks up a localized resource of type System.Drawing.Bitmap.
 '</summary>
 Friend ReadOnly Property explode1() As System.Drawing.Bitmap
  Get
   Dim obj As Object = ResourceManager.GetObject(EmbeddedResources.GetString(106447), resourceCulture)
   Return CType(obj, System.Drawing.Bitmap)
  End Get
 End Property
 
 '<summary>
 '  Looks up a localized resource of type System.Drawing.Bitmap.
 '</summary>
 Friend ReadOnly Property export3() As System.Drawing.Bitmap
  Get
   Dim obj As Object = ResourceManager.GetObject(EmbeddedResources.GetString(106464), resourceCulture)
   Return CType(obj, System.Drawing.Bitmap)
  End Get
 End Property
 
 '<summary>
 '  Looks up a localized resource of type System.Drawing.Bitmap.
 '</summary>
 Friend ReadOnly Property extend1() As System.Drawing.Bitmap
  Get
   Dim obj As Object = ResourceManager.GetObject(EmbeddedResources.GetString(106479), resourceCulture)
   Return CType(obj, System.Drawing.Bitmap)
  End Get
 End Property
 
 '<summary>
 '  Looks up a localized resource of type System.Drawing.Bitmap.
 '</summary>
 Friend ReadOnly Property f_g2() As System.Drawing.Bitmap
  Get
   Dim obj As Object = ResourceManager.GetObject(EmbeddedResources.GetString(106494), resourceCulture)
   Return CType(obj, System.Drawing.Bitmap)
  End Get
 End Property
 
 '<summary>
 '  Looks up a localized resource of type System.Drawing.Bitmap.
 '</summary>
 Friend ReadOnly Property fill_gaps2() As System.Drawing.Bitmap
  Get
   Dim obj As Object = ResourceManager.GetObject(EmbeddedResources.GetString(106503), resourceCulture)
   Return CType(obj, System.Drawing.Bitmap)
  End Get
 End Property
 
 '<summary>
 '  Looks up a localized resource of type System.Drawing.Bitmap.
 '</summary>
 Friend ReadOnly Property fillet_all() As System.Drawing.Bitmap
  Get
   Dim obj As Object = ResourceManager.GetObject(EmbeddedResources.GetString(106524), resourceCulture)
   Return CType(obj, System.Drawing.Bitmap)
  End Get
 End Property
 
 '<summary>
 '  Looks up a localized resource of type System.Drawing.Bitmap.
 '</summary>
 Friend ReadOnly Property fillet_single2() As System.Drawing.Bitmap
  Get
   Dim obj As Object = ResourceManager.GetObject(EmbeddedResources.GetString(106545), resourceCulture)
   Return CType(obj, System.Drawing.Bitmap)
  End Get
 End Property
 
 '<summary>
 '  Looks up a localized resource of type System.Drawing.Bitmap.
 '</summary>
 Friend ReadOnly Property flip1() As System.Drawing.Bitmap
  Get
   Dim obj As Object = ResourceManager.GetObject(EmbeddedResources.GetString(106574), resourceCulture)
   Return CType(obj, System.Drawing.Bitmap)
  End Get
 End Property
 
 '<summary>
 '  Looks up a localized resource of type System.Drawing.Bitmap.
 '</summary>
 Friend ReadOnly Property from_left() As System.Drawing.Bitmap
  Get
   Dim obj As Object = ResourceManager.GetObject(EmbeddedResources.GetString(106585), resourceCulture)
   Return CType(obj, System.Drawing.Bitmap)
  End Get
 End Property
 
 '<summary>
 '  Looks up a localized resource of type System.Drawing.Bitmap.
 '</summary>
 Friend ReadOnly Property from_left_checked() As System.Drawing.Bitmap
  Get
   Dim obj As Object = ResourceManager.GetObject(EmbeddedResources.GetString(106604), resourceCulture)
   Return CType(obj, System.Drawing.Bitmap)
  End Get
 End Property
 
 '<summary>
 '  Looks up a localized resource of type System.Drawing.Bitmap.
 '</summary>
 Friend ReadOnly Property from_right() As System.Drawing.Bitmap
  Get
   Dim obj As Object = ResourceManager.GetObject(EmbeddedResources.GetString(106639), resourceCulture)
   Return CType(obj, System.Drawing.Bitmap)
  End Get
 End Property
 
 '<summary>
 '  Looks up a localized resource of type System.Drawing.Bitmap.
 '</summary>
 Friend ReadOnly Property from_right_checked() As System.Drawing.Bitmap
  Get
   Dim obj As Object = ResourceManager.GetObject(EmbeddedResources.GetString(106660), resourceCulture)
   Return CType(obj, System.Drawing.Bitmap)
  End Get
 End Property
 
 '<summary>
 '  Looks up a localized resource of type System.Drawing.Bitmap.
 '</summary>
 Friend ReadOnly Property generalize7() As System.Drawing.Bitmap
  Get
   Dim obj As Object = ResourceManager.GetObject(EmbeddedResources.GetString(106697), resourceCulture)
   Return CType(obj, System.Drawing.Bitmap)
  End Get
 End Property
 
 '<summary>
 '  Looks up a localized resource of type System.Drawing.Bitmap.
 '</summary>
 Friend ReadOnly Property hex1() As System.Drawing.Bitmap
  Get
   Dim obj As Object = ResourceManager.GetObject(EmbeddedResources.GetString(106720), resourceCulture)
   Return CType(obj, System.Drawing.Bitmap)
  End Get
 End Property
 
 '<summary>
 '  Looks up a localized resource of type System.Drawing.Bitmap.
 '</summary>
 Friend ReadOnly Property hex3() As System.Drawing.Bitmap
  Get
   Dim obj As Object = ResourceManager.GetObject(EmbeddedResources.GetString(106729), resourceCulture)
   Return CType(obj, System.Drawing.Bitmap)
  End Get
 End Property
 
 '<summary>
 '  Looks up a localized resource of type System.Drawing.Bitmap.
 '</summary>
 Friend ReadOnly Property IdentifyPoint() As System.Drawing.Bitmap
  Get
   Dim obj As Object = ResourceManager.GetObject(EmbeddedResources.GetString(106738), resourceCulture)
   Return CType(obj, System.Drawing.Bitmap)
  End Get
 End Property
 
 '<summary>
 '  Looks up a localized resource of type System.Drawing.Bitmap.
 '</summary>
 Friend ReadOnly Property IdentifySegment() As System.Drawing.Bitmap
  Get
   Dim obj As Object = ResourceManager.GetObject(EmbeddedResources.GetString(106765), resourceCulture)
   Return CType(obj, System.Drawing.Bitmap)
  End Get
 End Property
 
 '<summary>
 '  Looks up a localized resource of type System.Drawing.Bitmap.
 '</summary>
 Friend ReadOnly Property import3() As System.Drawing.Bitmap
  Get
   Dim obj As Object = ResourceManager.GetObject(EmbeddedResources.GetString(106796), resourceCulture)
   Return CType(obj, System.Drawing.Bitmap)
  End Get
 End Property
 
 '<summary>
 '  Looks up a localized resource of type System.Drawing.Bitmap.
 '</summary>
 Friend ReadOnly Property insert_Vertex2() As System.Drawing.Bitmap
  Get
   Dim obj As Object = ResourceManager.GetObject(EmbeddedResources.GetString(106811), resourceCulture)
   Return CType(obj, System.Drawing.Bitmap)
  End Get
 End Property
 
 '<summary>
 '  Looks up a localized resource of type System.Drawing.Bitmap.
 '</summary>
 Friend ReadOnly Property intersect2() As System.Drawing.Bitmap
  Get
   Dim obj As Object = ResourceManager.GetObject(EmbeddedResources.GetString(106840), resourceCulture)
   Return CType(obj, System.Drawing.Bitmap)
  End Get
 End Property
 
 '<summary>
 '  Looks up a localized resource of type System.Drawing.Bitmap.
 '</summary>
 Friend ReadOnly Property logo16() As System.Drawing.Bitmap
  Get
   Dim obj As Object = ResourceManager.GetObject(EmbeddedResources.GetString(106861), resourceCulture)
   Return CType(obj, System.Drawing.Bitmap)
  End Get
 End Property
 
 '<summary>
 '  Looks up a localized resource of type System.Drawing.Bitmap.
 '</summary>
 Friend ReadOnly Property merge_polygons1() As System.Drawing.Bitmap
  Get
   Dim obj As Object = ResourceManager.GetObject(EmbeddedResources.GetString(106874), resourceCulture)
   Return CType(obj, System.Drawing.Bitmap)
  End Get
 End Property
 
 '<summary>
 '  Looks up a localized resource of type System.Drawing.Bitmap.
 '</summary>
 Friend ReadOnly Property moveShapes2() As System.Drawing.Bitmap
  Get
   Dim obj As Object = ResourceManager.GetObject(EmbeddedResources.GetString(106905), resourceCulture)
   Return CType(obj, System.Drawing.Bitmap)
  End Get
 End Property
 
 '<summary>
 '  Looks up a localized resource of type System.Drawing.Bitmap.
 '</summary>
 Friend ReadOnly Property moveSharedNode1() As System.Drawing.Bitmap
  Get
   Dim obj As Object = ResourceManager.GetObject(EmbeddedResources.GetString(106928), resourceCulture)
   Return CType(obj, System.Drawing.Bitmap)
  End Get
 End Property
 
 '<summary>
 '  Looks up a localized resource of type System.Drawing.Bitmap.
 '</summary>
 Friend ReadOnly Property nodes1() As System.Drawing.Bitmap
  Get
   Dim obj As Object = ResourceManager.GetObject(EmbeddedResources.GetString(106959), resourceCulture)
   Return CType(obj, System.Drawing.Bitmap)
  End Get
 End Property
 
 '<summary>
 '  Looks up a localized resource of type System.Drawing.Bitmap.
 '</summary>
 Friend ReadOnly Property notenabled() As System.Drawing.Bitmap
  Get
   Dim obj As Object = ResourceManager.GetObject(EmbeddedResources.GetString(106972), resourceCulture)
   Return CType(obj, System.Drawing.Bitmap)
  End Get
 End Property
 
 '<summary>
 '  Looks up a localized resource of type System.Drawing.Bitmap.
 '</summary>
 Friend ReadOnly Property offset_multi() As System.Drawing.Bitmap
  Get
   Dim obj As Object = ResourceManager.GetObject(EmbeddedResources.GetString(106993), resourceCulture)
   Return CType(obj, System.Drawing.Bitmap)
  End Get
 End Property
 
 '<summary>
 '  Looks up a localized resource of type System.Drawing.Bitmap.
 '</summary>
 Friend ReadOnly Property offset_multi1() As System.Drawing.Bitmap
  Get
   Dim obj As Object = ResourceManager.GetObject(EmbeddedResources.GetString(107018), resourceCulture)
   Return CType(obj, System.Drawing.Bitmap)
  End Get
 End Property
 
 '<summary>
 '  Looks up a localized resource of type System.Drawing.Bitmap.
 '</summary>
 Friend ReadOnly Property offset_single1() As System.Drawing.Bitmap
  Get
   Dim obj As Object = ResourceManager.GetObject(EmbeddedResources.GetString(107045), resourceCulture)
   Return CType(obj, System.Drawing.Bitmap)
  End Get
 End Property
 
 '<summary>
 '  Looks up a localized resource of type System.Drawing.Bitmap.
 '</summary>
 Friend ReadOnly Property Ok() As System.Drawing.Bitmap
  Get
   Dim obj As Object = ResourceManager.GetObject(EmbeddedResources.GetString(107074), resourceCulture)
   Return CType(obj, System.Drawing.Bitmap)
  End Get
 End Property
 
 '<summary>
 '  Looks up a localized resource of type System.Byte[].
 '</summary>
 Friend ReadOnly Property Pan() As Byte()
  Get
   ' The value is raw bytes rather than a Bitmap. The same Nothing and InvalidCastException rules
   ' as CROSS02 apply.
   Dim obj As Object = ResourceManager.GetObject(EmbeddedResources.GetString(107079), resourceCulture)
   Return CType(obj, Byte())
  End Get
 End Property
 
 '<summary>
 '  Looks up a localized resource of type System.Drawing.Bitmap.
 '</summary>
 Friend ReadOnly Property pg_square() As System.Drawing.Bitmap
  Get
   Dim obj As Object = ResourceManager.GetObject(EmbeddedResources.GetString(107086), resourceCulture)
   Return CType(obj, System.Drawing.Bitmap)
  End Get
 End Property
 
 '<summary>
 '  Looks up a localized resource of type System.Drawing.Bitmap.
 '</summary>
 Friend ReadOnly Property PgChar1() As System.Drawing.Bitmap
  Get
   Dim obj As Object = ResourceManager.GetObject(EmbeddedResources.GetString(107105), resourceCulture)
   Return CType(obj, System.Drawing.Bitmap)
  End Get
 End Property
 
 '<summary>
 '  Looks up a localized resource of type System.Drawing.Bitmap.
 '</summary>
 Friend ReadOnly Property PlChar1() As System.Drawing.Bitmap
  Get
   Dim obj As Object = ResourceManager.GetObject(EmbeddedResources.GetString(107120), resourceCulture)
   Return CType(obj, System.Drawing.Bitmap)
  End Get
 End Property
 
 '<summary>
 '  Looks up a localized resource of type System.Drawing.Bitmap.
 '</summary>
 Friend ReadOnly Property point_att() As System.Drawing.Bitmap
  Get
   Dim obj As Object = ResourceManager.GetObject(EmbeddedResources.GetString(107135), resourceCulture)
   Return CType(obj, System.Drawing.Bitmap)
  End Get
 End Property
 
 '<summary>
 '  Looks up a localized resource of type System.Drawing.Bitmap.
 '</summary>
 Friend ReadOnly Property point_distance_g1() As System.Drawing.Bitmap
  Get
   Dim obj As Object = ResourceManager.GetObject(EmbeddedResources.GetString(107154), resourceCulture)
   Return CType(obj, System.Drawing.Bitmap)
  End Get
 End Property
 
 '<summary>
 '  Looks up a localized resource of type System.Drawing.Bitmap.
 '</summary>
 Friend ReadOnly Property polygon_att() As System.Drawing.Bitmap
  Get
   Dim obj As Object = ResourceManager.GetObject(EmbeddedResources.GetString(107189), resourceCulture)
   Return CType(obj, System.Drawing.Bitmap)
  End Get
 End Property
 
 '<summary>
 '  Looks up a localized resource of type System.Drawing.Bitmap.
 '</summary>
 Friend ReadOnly Property polygon_reshape1() As System.Drawing.Bitmap
  Get
   Dim obj As Object = ResourceManager.GetObject(EmbeddedResources.GetString(107212), resourceCulture)
   Return CType(obj, System.Drawing.Bitmap)
  End Get
 End Property
 
 '<summary>
 '  Looks up a localized resource of type System.Drawing.Bitmap.
 '</summary>
 Friend ReadOnly Property polyline_att() As System.Drawing.Bitmap
  Get
   Dim obj As Object = ResourceManager.GetObject(EmbeddedResources.GetString(107245), resourceCulture)
   Return CType(obj, System.Drawing.Bitmap)
  End Get
 End Property
 
 '<summary>
 '  Looks up a localized resource of type System.Drawing.Bitmap.
 '</summary>
 Friend ReadOnly Property polyline_reshape1() As System.Drawing.Bitmap
  Get
   Dim obj As Object = ResourceManager.GetObject(EmbeddedResources.GetString(107270), resourceCulture)
   Return CType(obj, System.Drawing.Bitmap)
  End Get
 End Property
 
 '<summary>
 '  Looks up a localized resource of type System.Drawing.Bitmap.
 '</summary>
 Friend ReadOnly Property quick_delete1() As System.Drawing.Bitmap
  Get
   Dim obj As Object = ResourceManager.GetObject(EmbeddedResources.GetString(107305), resourceCulture)
   Return CType(obj, System.Drawing.Bitmap)
  End Get
 End Property
 
 '<summary>
 '  Looks up a localized resource of type System.Drawing.Bitmap.
 '</summary>
 Friend ReadOnly Property random_pnt_in_pg() As System.Drawing.Bitmap
  Get
   Dim obj As Object = ResourceManager.GetObject(EmbeddedResources.GetString(107332), resourceCulture)
   Return CType(obj, System.Drawing.Bitmap)
  End Get
 End Property
 
 '<summary>
 '  Looks up a localized resource of type System.Drawing.Bitmap.
 '</summary>
 Friend ReadOnly Property random_pnt_on_pl() As System.Drawing.Bitmap
  Get
   Dim obj As Object = ResourceManager.GetObject(EmbeddedResources.GetString(107365), resourceCulture)
   Return CType(obj, System.Drawing.Bitmap)
  End Get
 End Property
 
 '<summary>
 '  Looks up a localized resource of type System.Drawing.Bitmap.
 '</summary>
 Friend ReadOnly Property rect1() As System.Drawing.Bitmap
  Get
   Dim obj As Object = ResourceManager.GetObject(EmbeddedResources.GetString(107398), resourceCulture)
   Return CType(obj, System.Drawing.Bitmap)
  End Get
 End Property
 
 '<summary>
 '  Looks up a localized resource of type System.Drawing.Bitmap.
 '</summary>
 Friend ReadOnly Property remove_redundant_nodes1() As System.Drawing.Bitmap
  Get
   Dim obj As Object = ResourceManager.GetObject(EmbeddedResources.GetString(107409), resourceCulture)
   Return CType(obj, System.Drawing.Bitmap)
  End Get
 End Property
 
 '<summary>
 '  Looks up a localized resource of type System.Drawing.Bitmap.
 '</summary>
 Friend ReadOnly Property removeDupPolylines1() As System.Drawing.Bitmap
  Get
   Dim obj As Object = ResourceManager.GetObject(EmbeddedResources.GetString(107456), resourceCulture)
   Return CType(obj, System.Drawing.Bitmap)
  End Get
 End Property
 
 '<summary>
 '  Looks up a localized resource of type System.Drawing.Bitmap.
 '</summary>
 Friend ReadOnly Property removePseudo() As System.Drawing.Bitmap
  Get
   Dim obj As Object = ResourceManager.GetObject(EmbeddedResources.GetString(107495), resourceCulture)
   Return CType(obj, System.Drawing.Bitmap)
  End Get
 End Property
 
 '<summary>
 '  Looks up a localized resource of type System.Drawing.Bitmap.
 '</summary>
 Friend ReadOnly Property reset1() As System.Drawing.Bitmap
  Get
   Dim obj As Object = ResourceManager.GetObject(EmbeddedResources.GetString(107520), resourceCulture)
   Return CType(obj, System.Drawing.Bitmap)
  End Get
 End Property
 
 '<summary>
 '  Looks up a localized resource of type System.Byte[].
 '</summary>
 Friend ReadOnly Property sel_new1() As Byte()
  Get
   ' The value is raw bytes rather than a Bitmap. The same Nothing and InvalidCastException rules
   ' as CROSS02 apply.
   Dim obj As Object = ResourceManager.GetObject(EmbeddedResources.GetString(107533), resourceCulture)
   Return CType(obj, Byte())
  End Get
 End Property
 
 '<summary>
 '  Looks up a localized resource of type System.Drawing.Bitmap.
 '</summary>
 Friend ReadOnly Property select_by_circle() As System.Drawing.Bitmap
  Get
   Dim obj As Object = ResourceManager.GetObject(EmbeddedResources.GetString(107550), resourceCulture)
   Return CType(obj, System.Drawing.Bitmap)
  End Get
 End Property
 
 '<summary>
 '  Looks up a localized resource of type System.Drawing.Bitmap.
 '</summary>
 Friend ReadOnly Property select_by_line() As System.Drawing.Bitmap
  Get
   Dim obj As Object = ResourceManager.GetObject(EmbeddedResources.GetString(107583), resourceCulture)
   Return CType(obj, System.Drawing.Bitmap)
  End Get
 End Property
 
 '<summary>
 '  Looks up a localized resource of type System.Drawing.Bitmap.
 '</summary>
 Friend ReadOnly Property select_by_polygon() As System.Drawing.Bitmap
  Get
   Dim obj As Object = ResourceManager.GetObject(EmbeddedResources.GetString(107612), resourceCulture)
   Return CType(obj, System.Drawing.Bitmap)
  End Get
 End Property
 
 '<summary>
 '  Looks up a localized resource of type System.Drawing.Bitmap.
 '</summary>
 Friend ReadOnly Property select_by_rect() As System.Drawing.Bitmap
  Get
   Dim obj As Object = ResourceManager.GetObject(EmbeddedResources.GetString(107647), resourceCulture)
   Return CType(obj, System.Drawing.Bitmap)
  End Get
 End Property
 
 '<summary>
 '  Looks up a localized resource of type System.Drawing.Bitmap.
 '</summary>
 Friend ReadOnly Property select_inverse() As System.Drawing.Bitmap
  Get
   Dim obj As Object = ResourceManager.GetObject(EmbeddedResources.GetString(107676), resourceCulture)
   Return CType(obj, System.Drawing.Bitmap)
  End Get
 End Property
 
 '<summary>
 '  Looks up a localized resource of type System.Byte[].
 '</summary>
 Friend ReadOnly Property Select_Rect_ET() As Byte()
  Get
   ' The value is raw bytes rather than a Bitmap. The same Nothing and InvalidCastException rules
   ' as CROSS02 apply.
   Dim obj As Object = ResourceManager.GetObject(EmbeddedResources.GetString(107705), resourceCulture)
   Return CType(obj, Byte())
  End Get
 End Property
 
 '<summary>
 '  Looks up a localized resource of type System.Drawing.Bitmap.
 '</summary>
 Friend ReadOnly Property split_all_vertices() As System.Drawing.Bitmap
  Get
   Dim obj As Object = ResourceManager.GetObject(EmbeddedResources.GetString(107734), resourceCulture)
   Return CType(obj, System.Drawing.Bitmap)
  End Get
 End Property
 
 '<summary>
 '  Looks up a localized resource of type System.Drawing.Bitmap.
 '</summary>
 Friend ReadOnly Property split_distance() As System.Drawing.Bitmap
  Get
   Dim obj As Object = ResourceManager.GetObject(EmbeddedResources.GetString(107771), resourceCulture)
   Return CType(obj, System.Drawing.Bitmap)
  End Get
 End Property
 
 '<summary>
 '  Looks up a localized resource of type System.Drawing.Bitmap.
 '</summary>
 Friend ReadOnly Property split_equal_interval() As System.Drawing.Bitmap
  Get
   Dim obj As Object = ResourceManager.GetObject(EmbeddedResources.GetString(107800), resourceCulture)
   Return CType(obj, System.Drawing.Bitmap)
  End Get
 End Property
 
 '<summary>
 '  Looks up a localized resource of type System.Drawing.Bitmap.
 '</summary>
 Friend ReadOnly Property split_middle() As System.Drawing.Bitmap
  Get
   Dim obj As Object = ResourceManager.GetObject(EmbeddedResources.GetString(107841), resourceCulture)
   Return CType(obj, System.Drawing.Bitmap)
  End Get
 End Property
 
 '<summary>
 '  Looks up a localized resource of type System.Drawing.Bitmap.
 '</summary>
 Friend ReadOnly Property split_point() As System.Drawing.Bitmap
  Get
   Dim obj As Object = ResourceManager.GetObject(EmbeddedResources.GetString(107866), resourceCulture)
   Return CType(obj, System.Drawing.Bitmap)
  End Get
 End Property
 
 '<summary>
 '  Looks up a localized resource of type System.Drawing.Bitmap.
 '</summary>
 Friend ReadOnly Property split_vertex() As System.Drawing.Bitmap
  Get
   Dim obj As Object = ResourceManager.GetObject(EmbeddedResources.GetString(107889), resourceCulture)
   Return CType(obj, System.Drawing.Bitmap)
  End Get
 End Property
 
 '<summary>
 '  Looks up a localized resource of type System.Drawing.Bitmap.
 '</summary>
 Friend ReadOnly Property tSpline7() As System.Drawing.Bitmap
  Get
   Dim obj As Object = ResourceManager.GetObject(EmbeddedResources.GetString(107914), resourceCulture)
   Return CType(obj, System.Drawing.Bitmap)
  End Get
 End Property
 
 '<summary>
 '  Looks up a localized resource of type System.Drawing.Bitmap.
 '</summary>
 Friend ReadOnly Property up() As System.Drawing.Bitmap
  Get
   Dim obj As Object = ResourceManager.GetObject(EmbeddedResources.GetString(107931), resourceCulture)
   Return CType(obj, System.Drawing.Bitmap)
  End Get
 End Property
 
 '<summary>
 '  Looks up a localized resource of type System.Drawing.Bitmap.
 '</summary>
 Friend ReadOnly Property up_checked() As System.Drawing.Bitmap
  Get
   Dim obj As Object = ResourceManager.GetObject(EmbeddedResources.GetString(107936), resourceCulture)
   Return CType(obj, System.Drawing.Bitmap)
  End Get
 End Property
 
 '<summary>
 '  Looks up a localized resource of type System.Drawing.Bitmap.
 '</summary>
 Friend ReadOnly Property vert_g() As System.Drawing.Bitmap
  Get
   Dim obj As Object = ResourceManager.GetObject(EmbeddedResources.GetString(107957), resourceCulture)
   Return CType(obj, System.Drawing.Bitmap)
  End Get
 End Property
 
 '<summary>
 '  Looks up a localized resource of type System.Byte[].
 '</summary>
 Friend ReadOnly Property VertexEdit() As Byte()
  Get
   ' The value is raw bytes rather than a Bitmap. The same Nothing and InvalidCastException rules
   ' as CROSS02 apply.
   Dim obj As Object = ResourceManager.GetObject(EmbeddedResources.GetString(107970), resourceCulture)
   Return CType(obj, Byte())
  End Get
 End Property
 
 '<summary>
 '  Looks up a localized resource of type System.Drawing.Bitmap.
 '</summary>
 Friend ReadOnly Property zoom_to_traverse() As System.Drawing.Bitmap
  Get
   Dim obj As Object = ResourceManager.GetObject(EmbeddedResources.GetString(107991), resourceCulture)
   Return CType(obj, System.Drawing.Bitmap)
  End Get
 End Property
 
 '<summary>
 '  Looks up a localized resource of type System.Byte[].
 '</summary>
 Friend ReadOnly Property Zoomin() As Byte()
  Get
   ' The value is raw bytes rather than a Bitmap. The same Nothing and InvalidCastException rules
   ' as CROSS02 apply.
   Dim obj As Object = ResourceManager.GetObject(EmbeddedResources.GetString(108024), resourceCulture)
   Return CType(obj, Byte())
  End Get
 End Property
 
 '<summary>
 '  Looks up a localized resource of type System.Byte[].
 '</summary>
 Friend ReadOnly Property Zoomout() As Byte()
  Get
   ' The value is raw bytes rather than a Bitmap. The same Nothing and InvalidCastException rules
   ' as CROSS02 apply.
   Dim obj As Object = ResourceManager.GetObject(EmbeddedResources.GetString(108037), resourceCulture)
   Return CType(obj, Byte())
  End Get
 End Property
 
End Module
End Namespace
