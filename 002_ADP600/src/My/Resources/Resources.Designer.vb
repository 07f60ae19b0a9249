Option Strict On
Option Explicit On

Imports System

Namespace My.Resources
    
    '''<summary>
    '''  A strongly-typed resource class, for looking up localized strings, etc.
    '''</summary>
    <Global.System.Diagnostics.DebuggerNonUserCodeAttribute()>  _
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
                    Dim temp As Global.System.Resources.ResourceManager = New Global.System.Resources.ResourceManager("ADP600.Resources", GetType(Resources).Assembly)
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
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property bm_clock() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("bm_clock", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property bm_contactinfo() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("bm_contactinfo", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property bm_cross() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("bm_cross", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property bm_defaultheaderlogo() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("bm_defaultheaderlogo", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property bm_loggedin() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("bm_loggedin", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property bm_loggedout() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("bm_loggedout", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property bm_msgboxicons() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("bm_msgboxicons", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property bm_networkicons() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("bm_networkicons", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property bm_peltiericon() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("bm_peltiericon", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property bm_peltiericons() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("bm_peltiericons", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property bm_poweruplogo() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("bm_poweruplogo", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property bm_RFIDsymbols() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("bm_RFIDsymbols", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property bm_RFIDsymbolsSmall() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("bm_RFIDsymbolsSmall", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property bm_screenalignment() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("bm_screenalignment", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property bm_serviceauthsymbol() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("bm_serviceauthsymbol", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property bm_signatureindicators() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("bm_signatureindicators", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property bm_smallpling() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("bm_smallpling", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property bm_smallspinnerblack() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("bm_smallspinnerblack", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property bm_smallspinnergrey() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("bm_smallspinnergrey", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property bm_smallspinnerwhite() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("bm_smallspinnerwhite", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property bm_spinnerblank() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("bm_spinnerblank", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property bm_spinnerhourglass() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("bm_spinnerhourglass", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property bm_spinnerprogress() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("bm_spinnerprogress", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property bm_spinnerseach() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("bm_spinnerseach", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property bm_splashadp() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("bm_splashadp", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property bm_splashads() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("bm_splashads", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property bm_standbyicon() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("bm_standbyicon", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property bm_standbylogo() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("bm_standbylogo", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property bm_tick() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("bm_tick", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property bm_usericons() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("bm_usericons", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property bm_warningredonwhite() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("bm_warningredonwhite", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property bm_warningsymbols() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("bm_warningsymbols", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property bm_wiggle0() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("bm_wiggle0", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property bm_wiggle1() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("bm_wiggle1", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property bm_wiggle2() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("bm_wiggle2", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property bm_wiggle3() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("bm_wiggle3", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property buttons_blank() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("buttons_blank", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property menuicons() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("menuicons", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property smallmodeicon() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("smallmodeicon", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
    End Module
End Namespace
