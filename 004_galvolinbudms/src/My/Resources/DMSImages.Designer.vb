Option Strict On
Option Explicit On

Namespace My.Resources
    
    '''<summary>
    '''  A strongly-typed resource class, for looking up localized strings, etc.
    '''</summary>
    <Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Resources.Tools.StronglyTypedResourceBuilder", "15.0.0.0"),  _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute()>  _
    Friend Class DMSImages
        
        Private Shared resourceMan As Global.System.Resources.ResourceManager
        
        Private Shared resourceCulture As Global.System.Globalization.CultureInfo
        
        Friend Sub New()
            MyBase.New
        End Sub
        
        '''<summary>
        '''  Returns the cached ResourceManager instance used by this class.
        '''</summary>
        <Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Friend Shared ReadOnly Property ResourceManager() As Global.System.Resources.ResourceManager
            Get
                If Object.ReferenceEquals(resourceMan, Nothing) Then
                    Dim temp As Global.System.Resources.ResourceManager = New Global.System.Resources.ResourceManager("galvolin.bu.dms.DMSImages", GetType(DMSImages).Assembly)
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
        Friend Shared Property Culture() As Global.System.Globalization.CultureInfo
            Get
                Return resourceCulture
            End Get
            Set
                resourceCulture = value
            End Set
        End Property
        
        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Icon similar to (Icon).
        '''</summary>
        Friend Shared ReadOnly Property BLITZ() As System.Drawing.Icon
            Get
                Dim obj As Object = ResourceManager.GetObject("BLITZ", resourceCulture)
                Return CType(obj,System.Drawing.Icon)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend Shared ReadOnly Property DMS_1() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("DMS_1", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Icon similar to (Icon).
        '''</summary>
        Friend Shared ReadOnly Property DMS_10() As System.Drawing.Icon
            Get
                Dim obj As Object = ResourceManager.GetObject("DMS_10", resourceCulture)
                Return CType(obj,System.Drawing.Icon)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend Shared ReadOnly Property DMS_100() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("DMS_100", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend Shared ReadOnly Property DMS_101() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("DMS_101", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend Shared ReadOnly Property DMS_102() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("DMS_102", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend Shared ReadOnly Property DMS_103() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("DMS_103", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend Shared ReadOnly Property DMS_104() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("DMS_104", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend Shared ReadOnly Property DMS_105() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("DMS_105", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend Shared ReadOnly Property DMS_106() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("DMS_106", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend Shared ReadOnly Property DMS_107() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("DMS_107", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend Shared ReadOnly Property DMS_108() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("DMS_108", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend Shared ReadOnly Property DMS_109() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("DMS_109", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend Shared ReadOnly Property DMS_11() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("DMS_11", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend Shared ReadOnly Property DMS_110() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("DMS_110", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend Shared ReadOnly Property DMS_111() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("DMS_111", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend Shared ReadOnly Property DMS_112() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("DMS_112", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend Shared ReadOnly Property DMS_113() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("DMS_113", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend Shared ReadOnly Property DMS_114() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("DMS_114", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend Shared ReadOnly Property DMS_115() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("DMS_115", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend Shared ReadOnly Property DMS_116() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("DMS_116", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend Shared ReadOnly Property DMS_117() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("DMS_117", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend Shared ReadOnly Property DMS_118() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("DMS_118", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend Shared ReadOnly Property DMS_119() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("DMS_119", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend Shared ReadOnly Property DMS_12() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("DMS_12", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend Shared ReadOnly Property DMS_120() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("DMS_120", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend Shared ReadOnly Property DMS_121() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("DMS_121", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend Shared ReadOnly Property DMS_122() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("DMS_122", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend Shared ReadOnly Property DMS_123() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("DMS_123", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend Shared ReadOnly Property DMS_124() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("DMS_124", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend Shared ReadOnly Property DMS_125() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("DMS_125", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend Shared ReadOnly Property DMS_126() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("DMS_126", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend Shared ReadOnly Property DMS_127() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("DMS_127", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend Shared ReadOnly Property DMS_128() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("DMS_128", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend Shared ReadOnly Property DMS_129() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("DMS_129", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend Shared ReadOnly Property DMS_13() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("DMS_13", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend Shared ReadOnly Property DMS_130() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("DMS_130", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend Shared ReadOnly Property DMS_131() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("DMS_131", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend Shared ReadOnly Property DMS_132() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("DMS_132", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend Shared ReadOnly Property DMS_133() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("DMS_133", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Icon similar to (Symbol).
        '''</summary>
        Friend Shared ReadOnly Property DMS_134() As System.Drawing.Icon
            Get
                Dim obj As Object = ResourceManager.GetObject("DMS_134", resourceCulture)
                Return CType(obj,System.Drawing.Icon)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Icon similar to (Symbol).
        '''</summary>
        Friend Shared ReadOnly Property DMS_135() As System.Drawing.Icon
            Get
                Dim obj As Object = ResourceManager.GetObject("DMS_135", resourceCulture)
                Return CType(obj,System.Drawing.Icon)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Icon similar to (Icon).
        '''</summary>
        Friend Shared ReadOnly Property DMS_136() As System.Drawing.Icon
            Get
                Dim obj As Object = ResourceManager.GetObject("DMS_136", resourceCulture)
                Return CType(obj,System.Drawing.Icon)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend Shared ReadOnly Property DMS_137() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("DMS_137", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend Shared ReadOnly Property DMS_138() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("DMS_138", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend Shared ReadOnly Property DMS_139() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("DMS_139", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend Shared ReadOnly Property DMS_14() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("DMS_14", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend Shared ReadOnly Property DMS_140() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("DMS_140", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend Shared ReadOnly Property DMS_141() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("DMS_141", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend Shared ReadOnly Property DMS_142() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("DMS_142", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend Shared ReadOnly Property DMS_15() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("DMS_15", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend Shared ReadOnly Property DMS_16() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("DMS_16", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend Shared ReadOnly Property DMS_17() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("DMS_17", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend Shared ReadOnly Property DMS_18() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("DMS_18", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Icon similar to (Icon).
        '''</summary>
        Friend Shared ReadOnly Property DMS_19() As System.Drawing.Icon
            Get
                Dim obj As Object = ResourceManager.GetObject("DMS_19", resourceCulture)
                Return CType(obj,System.Drawing.Icon)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend Shared ReadOnly Property DMS_2() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("DMS_2", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Icon similar to (Icon).
        '''</summary>
        Friend Shared ReadOnly Property DMS_20() As System.Drawing.Icon
            Get
                Dim obj As Object = ResourceManager.GetObject("DMS_20", resourceCulture)
                Return CType(obj,System.Drawing.Icon)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend Shared ReadOnly Property DMS_21() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("DMS_21", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend Shared ReadOnly Property DMS_22() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("DMS_22", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend Shared ReadOnly Property DMS_23() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("DMS_23", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend Shared ReadOnly Property DMS_24() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("DMS_24", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend Shared ReadOnly Property DMS_25() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("DMS_25", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend Shared ReadOnly Property DMS_26() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("DMS_26", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend Shared ReadOnly Property DMS_27() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("DMS_27", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend Shared ReadOnly Property DMS_28() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("DMS_28", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend Shared ReadOnly Property DMS_29() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("DMS_29", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend Shared ReadOnly Property DMS_3() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("DMS_3", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend Shared ReadOnly Property DMS_30() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("DMS_30", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend Shared ReadOnly Property DMS_31() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("DMS_31", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend Shared ReadOnly Property DMS_32() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("DMS_32", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend Shared ReadOnly Property DMS_33() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("DMS_33", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend Shared ReadOnly Property DMS_34() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("DMS_34", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend Shared ReadOnly Property DMS_35() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("DMS_35", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend Shared ReadOnly Property DMS_36() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("DMS_36", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend Shared ReadOnly Property DMS_37() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("DMS_37", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend Shared ReadOnly Property DMS_38() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("DMS_38", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend Shared ReadOnly Property DMS_39() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("DMS_39", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend Shared ReadOnly Property DMS_4() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("DMS_4", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend Shared ReadOnly Property DMS_40() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("DMS_40", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend Shared ReadOnly Property DMS_41() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("DMS_41", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend Shared ReadOnly Property DMS_42() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("DMS_42", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend Shared ReadOnly Property DMS_43() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("DMS_43", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend Shared ReadOnly Property DMS_44() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("DMS_44", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend Shared ReadOnly Property DMS_45() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("DMS_45", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Icon similar to (Symbol).
        '''</summary>
        Friend Shared ReadOnly Property DMS_46() As System.Drawing.Icon
            Get
                Dim obj As Object = ResourceManager.GetObject("DMS_46", resourceCulture)
                Return CType(obj,System.Drawing.Icon)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend Shared ReadOnly Property DMS_47() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("DMS_47", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend Shared ReadOnly Property DMS_48() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("DMS_48", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend Shared ReadOnly Property DMS_49() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("DMS_49", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend Shared ReadOnly Property DMS_5() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("DMS_5", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend Shared ReadOnly Property DMS_50() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("DMS_50", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend Shared ReadOnly Property DMS_51() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("DMS_51", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend Shared ReadOnly Property DMS_52() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("DMS_52", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend Shared ReadOnly Property DMS_53() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("DMS_53", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend Shared ReadOnly Property DMS_54() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("DMS_54", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend Shared ReadOnly Property DMS_55() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("DMS_55", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend Shared ReadOnly Property DMS_56() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("DMS_56", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend Shared ReadOnly Property DMS_57() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("DMS_57", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend Shared ReadOnly Property DMS_58() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("DMS_58", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend Shared ReadOnly Property DMS_59() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("DMS_59", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend Shared ReadOnly Property DMS_6() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("DMS_6", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend Shared ReadOnly Property DMS_60() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("DMS_60", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend Shared ReadOnly Property DMS_61() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("DMS_61", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend Shared ReadOnly Property DMS_62() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("DMS_62", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend Shared ReadOnly Property DMS_63() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("DMS_63", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend Shared ReadOnly Property DMS_64() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("DMS_64", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend Shared ReadOnly Property DMS_65() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("DMS_65", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend Shared ReadOnly Property DMS_66() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("DMS_66", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend Shared ReadOnly Property DMS_67() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("DMS_67", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend Shared ReadOnly Property DMS_68() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("DMS_68", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend Shared ReadOnly Property DMS_69() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("DMS_69", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend Shared ReadOnly Property DMS_7() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("DMS_7", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend Shared ReadOnly Property DMS_70() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("DMS_70", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend Shared ReadOnly Property DMS_71() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("DMS_71", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend Shared ReadOnly Property DMS_72() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("DMS_72", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend Shared ReadOnly Property DMS_73() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("DMS_73", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend Shared ReadOnly Property DMS_74() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("DMS_74", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend Shared ReadOnly Property DMS_75() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("DMS_75", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend Shared ReadOnly Property DMS_76() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("DMS_76", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend Shared ReadOnly Property DMS_77() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("DMS_77", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend Shared ReadOnly Property DMS_78() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("DMS_78", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend Shared ReadOnly Property DMS_79() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("DMS_79", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend Shared ReadOnly Property DMS_8() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("DMS_8", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend Shared ReadOnly Property DMS_80() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("DMS_80", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend Shared ReadOnly Property DMS_81() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("DMS_81", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend Shared ReadOnly Property DMS_82() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("DMS_82", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend Shared ReadOnly Property DMS_83() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("DMS_83", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend Shared ReadOnly Property DMS_84() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("DMS_84", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend Shared ReadOnly Property DMS_85() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("DMS_85", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend Shared ReadOnly Property DMS_86() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("DMS_86", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend Shared ReadOnly Property DMS_87() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("DMS_87", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend Shared ReadOnly Property DMS_88() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("DMS_88", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend Shared ReadOnly Property DMS_89() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("DMS_89", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend Shared ReadOnly Property DMS_9() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("DMS_9", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend Shared ReadOnly Property DMS_90() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("DMS_90", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend Shared ReadOnly Property DMS_91() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("DMS_91", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend Shared ReadOnly Property DMS_92() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("DMS_92", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend Shared ReadOnly Property DMS_93() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("DMS_93", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend Shared ReadOnly Property DMS_94() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("DMS_94", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend Shared ReadOnly Property DMS_95() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("DMS_95", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend Shared ReadOnly Property DMS_96() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("DMS_96", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend Shared ReadOnly Property DMS_97() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("DMS_97", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend Shared ReadOnly Property DMS_98() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("DMS_98", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend Shared ReadOnly Property DMS_99() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("DMS_99", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Icon similar to (Icon).
        '''</summary>
        Friend Shared ReadOnly Property EAkteRot32x32() As System.Drawing.Icon
            Get
                Dim obj As Object = ResourceManager.GetObject("EAkteRot32x32", resourceCulture)
                Return CType(obj,System.Drawing.Icon)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend Shared ReadOnly Property InOut() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("InOut", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend Shared ReadOnly Property Speicherformat() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("Speicherformat", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to an HTML page template with a title and a body placeholder.
        '''</summary>
        Friend Shared ReadOnly Property stylesheet() As String
            Get
                Return ResourceManager.GetString("stylesheet", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend Shared ReadOnly Property Versandweg() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("Versandweg", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
    End Class
End Namespace
