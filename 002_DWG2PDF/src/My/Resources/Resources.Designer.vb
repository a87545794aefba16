Option Strict On
Option Explicit On


Namespace My.Resources
    
    '''<summary>
    '''  A strongly-typed resource class, for looking up localized strings, etc.
    '''</summary>
    <Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Resources.Tools.StronglyTypedResourceBuilder", "4.0.0.0"), _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), _
     Global.Microsoft.VisualBasic.HideModuleNameAttribute()> _
    Public Module Resources

        Private resourceMan As Global.System.Resources.ResourceManager

        Private resourceCulture As Global.System.Globalization.CultureInfo

        '''<summary>
        '''  Returns the cached ResourceManager instance used by this class.
        '''</summary>
        <Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Advanced)> _
        Public ReadOnly Property ResourceManager() As Global.System.Resources.ResourceManager
            Get
                If Object.ReferenceEquals(resourceMan, Nothing) Then
                    Dim temp As Global.System.Resources.ResourceManager = New Global.System.Resources.ResourceManager("DWG2PDF.Resources", GetType(Resources).Assembly)
                    resourceMan = temp
                End If
                Return resourceMan
            End Get
        End Property

        '''<summary>
        '''  Overrides the current thread's CurrentUICulture property for all
        '''  resource lookups using this strongly typed resource class.
        '''</summary>
        <Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Advanced)> _
        Public Property Culture() As Global.System.Globalization.CultureInfo
            Get
                Return resourceCulture
            End Get
            Set(ByVal value As Global.System.Globalization.CultureInfo)
                resourceCulture = value
            End Set
        End Property

        Public ReadOnly Property bg_01() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("bg_01", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property

        Public ReadOnly Property bg_02() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("bg_02", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property

        Public ReadOnly Property buy() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("buy", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property

        Public ReadOnly Property buy2() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("buy2", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property

        Public ReadOnly Property cancel1() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("cancel1", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property

        Public ReadOnly Property cancel2() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("cancel2", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property

        Public ReadOnly Property close() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("close", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property

        Public ReadOnly Property close1() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("close1", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property

        Public ReadOnly Property dwg2pdfHead() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("dwg2pdfHead", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property

        Public ReadOnly Property dwg2pdfMain() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("dwg2pdfMain", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property

        Public ReadOnly Property DWG批转PDF工具() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("DWG批转PDF工具", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property

        Public ReadOnly Property DWG批转PDF工具02() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("DWG批转PDF工具02", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property

        Public ReadOnly Property guanzhu_icon() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("guanzhu_icon", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property

        Public ReadOnly Property icon01() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("icon01", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property

        Public ReadOnly Property icon01_hov() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("icon01_hov", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property

        Public ReadOnly Property icon01_hov1() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("icon01_hov1", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property

        Public ReadOnly Property icon011() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("icon011", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property

        Public ReadOnly Property icon02() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("icon02", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property

        Public ReadOnly Property icon02_hov() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("icon02_hov", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property

        Public ReadOnly Property icon02_hov1() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("icon02_hov1", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property

        Public ReadOnly Property icon021() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("icon021", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property

        Public ReadOnly Property icon03() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("icon03", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property

        Public ReadOnly Property icon03_hov() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("icon03_hov", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property

        Public ReadOnly Property icon03_hov1() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("icon03_hov1", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property

        Public ReadOnly Property icon031() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("icon031", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property

        Public ReadOnly Property icon04() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("icon04", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property

        Public ReadOnly Property icon04_hov() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("icon04_hov", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property

        Public ReadOnly Property icon04_hov1() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("icon04_hov1", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property

        Public ReadOnly Property icon041() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("icon041", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property

        Public ReadOnly Property login_closed() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("login_closed", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property

        Public ReadOnly Property login_closed_hov() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("login_closed_hov", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property

        Public ReadOnly Property question() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("question", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property

        Public ReadOnly Property question_hov() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("question_hov", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property

        Public ReadOnly Property weibo_icon01() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("weibo_icon01", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property

        Public ReadOnly Property weibo_icon02() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("weibo_icon02", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property

        Public ReadOnly Property x() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("x", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property

        Public ReadOnly Property yindao1() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("yindao1", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property

        Public ReadOnly Property yindao2() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("yindao2", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property

        Public ReadOnly Property yindao3() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("yindao3", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
    End Module
End Namespace
