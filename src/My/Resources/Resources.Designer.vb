Option Compare Text
Option Strict On
Option Explicit On

Namespace My.Resources
    
    '''<summary>
    '''  A strongly-typed resource class, for looking up localized strings, etc.
    '''</summary>
    <Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Resources.Tools.StronglyTypedResourceBuilder", "4.0.0.0"),  _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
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
                    Dim temp As Global.System.Resources.ResourceManager = New Global.System.Resources.ResourceManager("TallaTec.Resources", GetType(Resources).Assembly)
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
        
        Friend ReadOnly Property _1_back() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("_1_back", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property _10_end() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("_10_end", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property _2_next() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("_2_next", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property _3_up() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("_3_up", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property _4_down() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("_4_down", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property _5_double_back() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("_5_double_back", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property _6_double_nex() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("_6_double_nex", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property _7_double_down() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("_7_double_down", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property _8_double_up() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("_8_double_up", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property _9_first() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("_9_first", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property eyeICON() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("eyeICON", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property icon() As System.Drawing.Icon
            Get
                Dim obj As Object = ResourceManager.GetObject("icon", resourceCulture)
                Return CType(obj,System.Drawing.Icon)
            End Get
        End Property
        
        Friend ReadOnly Property RmSta_Blocked() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("RmSta_Blocked", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property RmSta_Clean() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("RmSta_Clean", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property RmSta_Connecting() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("RmSta_Connecting", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property RmSta_Dirty() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("RmSta_Dirty", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property RmSta_Disability() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("RmSta_Disability", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property RmSta_Discrepancy() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("RmSta_Discrepancy", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property RmSta_DueOut() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("RmSta_DueOut", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property RmSta_ExpectedArrival() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("RmSta_ExpectedArrival", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property RmSta_ExtraBed() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("RmSta_ExtraBed", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property RmSta_Inspected() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("RmSta_Inspected", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property RmSta_NoLuggage() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("RmSta_NoLuggage", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property RmSta_NonSmoking() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("RmSta_NonSmoking", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property RmSta_NotInspected() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("RmSta_NotInspected", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property RmSta_SleepOut() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("RmSta_SleepOut", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property RmSta_Smoking() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("RmSta_Smoking", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
    End Module
End Namespace
