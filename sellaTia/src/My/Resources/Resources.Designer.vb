Option Strict On
Option Explicit On

Imports System

Namespace My.Resources
    
    '''<summary>
    '''  A strongly-typed resource class, for looking up localized strings, etc.
    '''</summary>
    <Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Resources.Tools.StronglyTypedResourceBuilder", "16.0.0.0"),  _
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
                    Dim temp As Global.System.Resources.ResourceManager = New Global.System.Resources.ResourceManager("sellaTia.Resources", GetType(Resources).Assembly)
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
        '''  Vyhledá lokalizovaný prostředek typu System.Drawing.Icon, který je podobný (ikona) „desire“.
        '''</summary>
        Friend ReadOnly Property desire() As System.Drawing.Icon
            Get
                Dim obj As Object = ResourceManager.GetObject("desire", resourceCulture)
                Return CType(obj,System.Drawing.Icon)
            End Get
        End Property
        
        '''<summary>
        '''  Vyhledá lokalizovaný prostředek typu System.Drawing.Icon, který je podobný (ikona) „obvebex“.
        '''</summary>
        Friend ReadOnly Property obvebex() As System.Drawing.Icon
            Get
                Dim obj As Object = ResourceManager.GetObject("obvebex", resourceCulture)
                Return CType(obj,System.Drawing.Icon)
            End Get
        End Property
        
        '''<summary>
        '''  Vyhledá lokalizovaný prostředek typu System.Byte[].
        '''</summary>
        Friend ReadOnly Property insert_grid() As Byte()
            Get
                Dim obj As Object = ResourceManager.GetObject("insert_grid", resourceCulture)
                Return CType(obj,Byte())
            End Get
        End Property
        
        '''<summary>
        '''  Vyhledá lokalizovaný prostředek typu System.Byte[].
        '''</summary>
        Friend ReadOnly Property insert_legenda() As Byte()
            Get
                Dim obj As Object = ResourceManager.GetObject("insert_legenda", resourceCulture)
                Return CType(obj,Byte())
            End Get
        End Property
        
        '''<summary>
        '''  Vyhledá lokalizovaný prostředek typu System.Byte[].
        '''</summary>
        Friend ReadOnly Property insert_ole() As Byte()
            Get
                Dim obj As Object = ResourceManager.GetObject("insert_ole", resourceCulture)
                Return CType(obj,Byte())
            End Get
        End Property
        
        '''<summary>
        '''  Vyhledá lokalizovaný prostředek typu System.Byte[].
        '''</summary>
        Friend ReadOnly Property insert_plan() As Byte()
            Get
                Dim obj As Object = ResourceManager.GetObject("insert_plan", resourceCulture)
                Return CType(obj,Byte())
            End Get
        End Property
        
        '''<summary>
        '''  Vyhledá lokalizovaný prostředek typu System.Byte[].
        '''</summary>
        Friend ReadOnly Property insert_text() As Byte()
            Get
                Dim obj As Object = ResourceManager.GetObject("insert_text", resourceCulture)
                Return CType(obj,Byte())
            End Get
        End Property
        
        '''<summary>
        '''  Vyhledá lokalizovaný prostředek typu System.Drawing.Icon, který je podobný (ikona) „patok“.
        '''</summary>
        Friend ReadOnly Property patok() As System.Drawing.Icon
            Get
                Dim obj As Object = ResourceManager.GetObject("patok", resourceCulture)
                Return CType(obj,System.Drawing.Icon)
            End Get
        End Property
        
        '''<summary>
        '''  Vyhledá lokalizovaný prostředek typu System.Drawing.Icon, který je podobný (ikona) „pavouk“.
        '''</summary>
        Friend ReadOnly Property pavouk() As System.Drawing.Icon
            Get
                Dim obj As Object = ResourceManager.GetObject("pavouk", resourceCulture)
                Return CType(obj,System.Drawing.Icon)
            End Get
        End Property
        
        '''<summary>
        '''  Vyhledá lokalizovaný prostředek typu System.Drawing.Icon, který je podobný (Ikona) „unEd“.
        '''</summary>
        Friend ReadOnly Property unEd() As System.Drawing.Icon
            Get
                Dim obj As Object = ResourceManager.GetObject("unEd", resourceCulture)
                Return CType(obj,System.Drawing.Icon)
            End Get
        End Property
        
        '''<summary>
        '''  Vyhledá lokalizovaný prostředek typu System.Byte[].
        '''</summary>
        Friend ReadOnly Property unEdAdd() As Byte()
            Get
                Dim obj As Object = ResourceManager.GetObject("unEdAdd", resourceCulture)
                Return CType(obj,Byte())
            End Get
        End Property
        
        '''<summary>
        '''  Vyhledá lokalizovaný prostředek typu System.Byte[].
        '''</summary>
        Friend ReadOnly Property unEdDelete() As Byte()
            Get
                Dim obj As Object = ResourceManager.GetObject("unEdDelete", resourceCulture)
                Return CType(obj,Byte())
            End Get
        End Property
        
        '''<summary>
        '''  Vyhledá lokalizovaný prostředek typu System.Byte[].
        '''</summary>
        Friend ReadOnly Property unEdEdit() As Byte()
            Get
                Dim obj As Object = ResourceManager.GetObject("unEdEdit", resourceCulture)
                Return CType(obj,Byte())
            End Get
        End Property
        
        '''<summary>
        '''  Vyhledá lokalizovaný prostředek typu System.Byte[].
        '''</summary>
        Friend ReadOnly Property unEdEditCut() As Byte()
            Get
                Dim obj As Object = ResourceManager.GetObject("unEdEditCut", resourceCulture)
                Return CType(obj,Byte())
            End Get
        End Property
        
        '''<summary>
        '''  Vyhledá lokalizovaný prostředek typu System.Byte[].
        '''</summary>
        Friend ReadOnly Property unEdEditExtend() As Byte()
            Get
                Dim obj As Object = ResourceManager.GetObject("unEdEditExtend", resourceCulture)
                Return CType(obj,Byte())
            End Get
        End Property
        
        '''<summary>
        '''  Vyhledá lokalizovaný prostředek typu System.Byte[].
        '''</summary>
        Friend ReadOnly Property unEdEditJoin() As Byte()
            Get
                Dim obj As Object = ResourceManager.GetObject("unEdEditJoin", resourceCulture)
                Return CType(obj,Byte())
            End Get
        End Property
        
        '''<summary>
        '''  Vyhledá lokalizovaný prostředek typu System.Byte[].
        '''</summary>
        Friend ReadOnly Property unEdEditTrim() As Byte()
            Get
                Dim obj As Object = ResourceManager.GetObject("unEdEditTrim", resourceCulture)
                Return CType(obj,Byte())
            End Get
        End Property
        
        '''<summary>
        '''  Vyhledá lokalizovaný prostředek typu System.Byte[].
        '''</summary>
        Friend ReadOnly Property unEdInfoEdit() As Byte()
            Get
                Dim obj As Object = ResourceManager.GetObject("unEdInfoEdit", resourceCulture)
                Return CType(obj,Byte())
            End Get
        End Property
        
        '''<summary>
        '''  Vyhledá lokalizovaný prostředek typu System.Byte[].
        '''</summary>
        Friend ReadOnly Property unEdInfoMeasure() As Byte()
            Get
                Dim obj As Object = ResourceManager.GetObject("unEdInfoMeasure", resourceCulture)
                Return CType(obj,Byte())
            End Get
        End Property
        
        '''<summary>
        '''  Vyhledá lokalizovaný prostředek typu System.Byte[].
        '''</summary>
        Friend ReadOnly Property unEdPan() As Byte()
            Get
                Dim obj As Object = ResourceManager.GetObject("unEdPan", resourceCulture)
                Return CType(obj,Byte())
            End Get
        End Property
        
        '''<summary>
        '''  Vyhledá lokalizovaný prostředek typu System.Byte[].
        '''</summary>
        Friend ReadOnly Property unEdSelect() As Byte()
            Get
                Dim obj As Object = ResourceManager.GetObject("unEdSelect", resourceCulture)
                Return CType(obj,Byte())
            End Get
        End Property
        
        '''<summary>
        '''  Vyhledá lokalizovaný prostředek typu System.Byte[].
        '''</summary>
        Friend ReadOnly Property unEdSelectBetween() As Byte()
            Get
                Dim obj As Object = ResourceManager.GetObject("unEdSelectBetween", resourceCulture)
                Return CType(obj,Byte())
            End Get
        End Property
        
        '''<summary>
        '''  Vyhledá lokalizovaný prostředek typu System.Byte[].
        '''</summary>
        Friend ReadOnly Property unEdSelectByPolygon() As Byte()
            Get
                Dim obj As Object = ResourceManager.GetObject("unEdSelectByPolygon", resourceCulture)
                Return CType(obj,Byte())
            End Get
        End Property
        
        '''<summary>
        '''  Vyhledá lokalizovaný prostředek typu System.Byte[].
        '''</summary>
        Friend ReadOnly Property unEdSelectTree() As Byte()
            Get
                Dim obj As Object = ResourceManager.GetObject("unEdSelectTree", resourceCulture)
                Return CType(obj,Byte())
            End Get
        End Property
        
        '''<summary>
        '''  Vyhledá lokalizovaný prostředek typu System.Byte[].
        '''</summary>
        Friend ReadOnly Property unEdZoomIn() As Byte()
            Get
                Dim obj As Object = ResourceManager.GetObject("unEdZoomIn", resourceCulture)
                Return CType(obj,Byte())
            End Get
        End Property
        
        '''<summary>
        '''  Vyhledá lokalizovaný prostředek typu System.Byte[].
        '''</summary>
        Friend ReadOnly Property unEdZoomOut() As Byte()
            Get
                Dim obj As Object = ResourceManager.GetObject("unEdZoomOut", resourceCulture)
                Return CType(obj,Byte())
            End Get
        End Property
    End Module
End Namespace
