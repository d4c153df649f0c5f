Option Strict On
Option Explicit On

Imports System

Namespace My.Resources
    
    '''<summary>
    '''  A strongly-typed resource class, for looking up localized strings, etc.
    '''</summary>
    <Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Resources.Tools.StronglyTypedResourceBuilder", "15.0.0.0"),  _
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
                    Dim temp As Global.System.Resources.ResourceManager = New Global.System.Resources.ResourceManager("Card.Resources", GetType(Resources).Assembly)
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
        '''  Busca un recurso adaptado de tipo System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property Back1() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("Back1", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        '''<summary>
        '''  Busca una cadena traducida.
        '''</summary>
        Friend ReadOnly Property cvs() As String
            Get
                Return ResourceManager.GetString("cvs", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Busca un recurso localizado de tipo System.IO.UnmanagedMemoryStream.
        '''</summary>
        Friend ReadOnly Property DM_CGS_03() As System.IO.UnmanagedMemoryStream
            Get
                Return ResourceManager.GetStream("DM_CGS_03", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Busca un recurso localizado de tipo System.IO.UnmanagedMemoryStream.
        '''</summary>
        Friend ReadOnly Property DM_CGS_06() As System.IO.UnmanagedMemoryStream
            Get
                Return ResourceManager.GetStream("DM_CGS_06", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Busca un recurso localizado de tipo System.IO.UnmanagedMemoryStream.
        '''</summary>
        Friend ReadOnly Property DM_CGS_07() As System.IO.UnmanagedMemoryStream
            Get
                Return ResourceManager.GetStream("DM_CGS_07", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Busca un recurso localizado de tipo System.IO.UnmanagedMemoryStream.
        '''</summary>
        Friend ReadOnly Property DM_CGS_11() As System.IO.UnmanagedMemoryStream
            Get
                Return ResourceManager.GetStream("DM_CGS_11", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Busca un recurso localizado de tipo System.IO.UnmanagedMemoryStream.
        '''</summary>
        Friend ReadOnly Property DM_CGS_12() As System.IO.UnmanagedMemoryStream
            Get
                Return ResourceManager.GetStream("DM_CGS_12", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Busca un recurso localizado de tipo System.IO.UnmanagedMemoryStream.
        '''</summary>
        Friend ReadOnly Property DM_CGS_13() As System.IO.UnmanagedMemoryStream
            Get
                Return ResourceManager.GetStream("DM_CGS_13", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Busca un recurso localizado de tipo System.IO.UnmanagedMemoryStream.
        '''</summary>
        Friend ReadOnly Property DM_CGS_21() As System.IO.UnmanagedMemoryStream
            Get
                Return ResourceManager.GetStream("DM_CGS_21", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Busca un recurso localizado de tipo System.IO.UnmanagedMemoryStream.
        '''</summary>
        Friend ReadOnly Property DM_CGS_25() As System.IO.UnmanagedMemoryStream
            Get
                Return ResourceManager.GetStream("DM_CGS_25", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Busca un recurso localizado de tipo System.IO.UnmanagedMemoryStream.
        '''</summary>
        Friend ReadOnly Property DM_CGS_26() As System.IO.UnmanagedMemoryStream
            Get
                Return ResourceManager.GetStream("DM_CGS_26", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Busca un recurso localizado de tipo System.IO.UnmanagedMemoryStream.
        '''</summary>
        Friend ReadOnly Property DM_CGS_28() As System.IO.UnmanagedMemoryStream
            Get
                Return ResourceManager.GetStream("DM_CGS_28", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Busca un recurso localizado de tipo System.IO.UnmanagedMemoryStream.
        '''</summary>
        Friend ReadOnly Property DM_CGS_33() As System.IO.UnmanagedMemoryStream
            Get
                Return ResourceManager.GetStream("DM_CGS_33", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Busca un recurso localizado de tipo System.IO.UnmanagedMemoryStream.
        '''</summary>
        Friend ReadOnly Property DM_CGS_34() As System.IO.UnmanagedMemoryStream
            Get
                Return ResourceManager.GetStream("DM_CGS_34", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Busca un recurso localizado de tipo System.IO.UnmanagedMemoryStream.
        '''</summary>
        Friend ReadOnly Property DM_CGS_35() As System.IO.UnmanagedMemoryStream
            Get
                Return ResourceManager.GetStream("DM_CGS_35", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Busca un recurso localizado de tipo System.IO.UnmanagedMemoryStream.
        '''</summary>
        Friend ReadOnly Property DM_CGS_40() As System.IO.UnmanagedMemoryStream
            Get
                Return ResourceManager.GetStream("DM_CGS_40", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Busca un recurso localizado de tipo System.IO.UnmanagedMemoryStream.
        '''</summary>
        Friend ReadOnly Property DM_CGS_45() As System.IO.UnmanagedMemoryStream
            Get
                Return ResourceManager.GetStream("DM_CGS_45", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Busca un recurso adaptado de tipo System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property Jack() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("Jack", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        '''<summary>
        '''  Busca un recurso adaptado de tipo System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property Joker() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("Joker", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        '''<summary>
        '''  Busca un recurso adaptado de tipo System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property King() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("King", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        '''<summary>
        '''  Busca un recurso adaptado de tipo System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property Queen() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("Queen", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
    End Module
End Namespace
