Option Strict On
Option Explicit On

Imports System

Namespace My.Resources
    
    '''<summary>
    '''  A strongly-typed resource class, for looking up localized strings, etc.
    '''</summary>
    <Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Resources.Tools.StronglyTypedResourceBuilder", "4.0.0.0"),  _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
     Global.System.Runtime.CompilerServices.CompilerGeneratedAttribute(),  _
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
                    Dim temp As Global.System.Resources.ResourceManager = New Global.System.Resources.ResourceManager("TalroTia.Resources", GetType(Resources).Assembly)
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
        '''  Looks up a localized resource of type System.Byte[].
        '''</summary>
        Friend ReadOnly Property Cursors_Eraser() As Byte()
            Get
                Dim obj As Object = ResourceManager.GetObject("Cursors_Eraser", resourceCulture)
                Return CType(obj,Byte())
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized resource of type System.Byte[].
        '''</summary>
        Friend ReadOnly Property Cursors_Eraser_Anim() As Byte()
            Get
                Dim obj As Object = ResourceManager.GetObject("Cursors_Eraser_Anim", resourceCulture)
                Return CType(obj,Byte())
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized resource of type System.Byte[].
        '''</summary>
        Friend ReadOnly Property Cursors_Hand_Pencil() As Byte()
            Get
                Dim obj As Object = ResourceManager.GetObject("Cursors_Hand_Pencil", resourceCulture)
                Return CType(obj,Byte())
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized resource of type System.Byte[].
        '''</summary>
        Friend ReadOnly Property Cursors_Hand_RouteTest() As Byte()
            Get
                Dim obj As Object = ResourceManager.GetObject("Cursors_Hand_RouteTest", resourceCulture)
                Return CType(obj,Byte())
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized resource of type System.Byte[].
        '''</summary>
        Friend ReadOnly Property Cursors_Hand_StreetSign() As Byte()
            Get
                Dim obj As Object = ResourceManager.GetObject("Cursors_Hand_StreetSign", resourceCulture)
                Return CType(obj,Byte())
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized resource of type System.Byte[].
        '''</summary>
        Friend ReadOnly Property Cursors_Move() As Byte()
            Get
                Dim obj As Object = ResourceManager.GetObject("Cursors_Move", resourceCulture)
                Return CType(obj,Byte())
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized resource of type System.Byte[].
        '''</summary>
        Friend ReadOnly Property Cursors_MoveSelection() As Byte()
            Get
                Dim obj As Object = ResourceManager.GetObject("Cursors_MoveSelection", resourceCulture)
                Return CType(obj,Byte())
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized resource of type System.Byte[].
        '''</summary>
        Friend ReadOnly Property Cursors_Pan() As Byte()
            Get
                Dim obj As Object = ResourceManager.GetObject("Cursors_Pan", resourceCulture)
                Return CType(obj,Byte())
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized resource of type System.Byte[].
        '''</summary>
        Friend ReadOnly Property Cursors_Pencil() As Byte()
            Get
                Dim obj As Object = ResourceManager.GetObject("Cursors_Pencil", resourceCulture)
                Return CType(obj,Byte())
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized resource of type System.Byte[].
        '''</summary>
        Friend ReadOnly Property Cursors_Pencil_Crosshair() As Byte()
            Get
                Dim obj As Object = ResourceManager.GetObject("Cursors_Pencil_Crosshair", resourceCulture)
                Return CType(obj,Byte())
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized resource of type System.Byte[].
        '''</summary>
        Friend ReadOnly Property Cursors_Pencil_Target() As Byte()
            Get
                Dim obj As Object = ResourceManager.GetObject("Cursors_Pencil_Target", resourceCulture)
                Return CType(obj,Byte())
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized resource of type System.Byte[].
        '''</summary>
        Friend ReadOnly Property Cursors_Pencil_Target_Anim() As Byte()
            Get
                Dim obj As Object = ResourceManager.GetObject("Cursors_Pencil_Target_Anim", resourceCulture)
                Return CType(obj,Byte())
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized resource of type System.Byte[].
        '''</summary>
        Friend ReadOnly Property Cursors_Pencil_Target_Anim_2() As Byte()
            Get
                Dim obj As Object = ResourceManager.GetObject("Cursors_Pencil_Target_Anim_2", resourceCulture)
                Return CType(obj,Byte())
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized resource of type System.Byte[].
        '''</summary>
        Friend ReadOnly Property Cursors_Pushpin() As Byte()
            Get
                Dim obj As Object = ResourceManager.GetObject("Cursors_Pushpin", resourceCulture)
                Return CType(obj,Byte())
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized resource of type System.Byte[].
        '''</summary>
        Friend ReadOnly Property Cursors_Pushpin_Target_Anim() As Byte()
            Get
                Dim obj As Object = ResourceManager.GetObject("Cursors_Pushpin_Target_Anim", resourceCulture)
                Return CType(obj,Byte())
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized resource of type System.Byte[].
        '''</summary>
        Friend ReadOnly Property Cursors_RectangleSelect() As Byte()
            Get
                Dim obj As Object = ResourceManager.GetObject("Cursors_RectangleSelect", resourceCulture)
                Return CType(obj,Byte())
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized resource of type System.Byte[].
        '''</summary>
        Friend ReadOnly Property Cursors_RouteTest() As Byte()
            Get
                Dim obj As Object = ResourceManager.GetObject("Cursors_RouteTest", resourceCulture)
                Return CType(obj,Byte())
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized resource of type System.Byte[].
        '''</summary>
        Friend ReadOnly Property Cursors_Star_Finger() As Byte()
            Get
                Dim obj As Object = ResourceManager.GetObject("Cursors_Star_Finger", resourceCulture)
                Return CType(obj,Byte())
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized resource of type System.Byte[].
        '''</summary>
        Friend ReadOnly Property Cursors_Star_Pointer() As Byte()
            Get
                Dim obj As Object = ResourceManager.GetObject("Cursors_Star_Pointer", resourceCulture)
                Return CType(obj,Byte())
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized resource of type System.Byte[].
        '''</summary>
        Friend ReadOnly Property Cursors_StreetSign() As Byte()
            Get
                Dim obj As Object = ResourceManager.GetObject("Cursors_StreetSign", resourceCulture)
                Return CType(obj,Byte())
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized resource of type System.Byte[].
        '''</summary>
        Friend ReadOnly Property Cursors_Zoom() As Byte()
            Get
                Dim obj As Object = ResourceManager.GetObject("Cursors_Zoom", resourceCulture)
                Return CType(obj,Byte())
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized resource of type System.Byte[].
        '''</summary>
        Friend ReadOnly Property Cursors_ZoomIn() As Byte()
            Get
                Dim obj As Object = ResourceManager.GetObject("Cursors_ZoomIn", resourceCulture)
                Return CType(obj,Byte())
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized resource of type System.Byte[].
        '''</summary>
        Friend ReadOnly Property Cursors_ZoomOut() As Byte()
            Get
                Dim obj As Object = ResourceManager.GetObject("Cursors_ZoomOut", resourceCulture)
                Return CType(obj,Byte())
            End Get
        End Property
    End Module
End Namespace
