Option Strict On
Option Explicit On

Namespace My.Resources

    '''<summary>
    '''  A strongly-typed resource class, for looking up localized strings, etc.
    '''</summary>
    <Global.System.Diagnostics.DebuggerNonUserCodeAttribute()> _
    Friend Class Res_7_Segment

        Private Shared resourceMan As Global.System.Resources.ResourceManager

        Private Shared resourceCulture As Global.System.Globalization.CultureInfo

        Friend Sub New()
        End Sub

        '''<summary>
        '''  Returns the cached ResourceManager instance used by this class.
        '''</summary>
        <Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Advanced)> _
        Friend Shared ReadOnly Property ResourceManager() As Global.System.Resources.ResourceManager
            Get
                If Object.ReferenceEquals(resourceMan, Nothing) Then
                    Dim temp As Global.System.Resources.ResourceManager = New Global.System.Resources.ResourceManager("ADP600.Res_7_Segment", GetType(Res_7_Segment).Assembly)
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
        Friend Shared Property Culture() As Global.System.Globalization.CultureInfo
            Get
                Return resourceCulture
            End Get
            Set(ByVal value As Global.System.Globalization.CultureInfo)
                resourceCulture = value
            End Set
        End Property

        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend Shared ReadOnly Property bm_7seglarge_00_00() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("bm_7seglarge_00_00", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend Shared ReadOnly Property bm_7seglarge_00_01() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("bm_7seglarge_00_01", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend Shared ReadOnly Property bm_7seglarge_00_02() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("bm_7seglarge_00_02", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend Shared ReadOnly Property bm_7seglarge_00_03() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("bm_7seglarge_00_03", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend Shared ReadOnly Property bm_7seglarge_00_04() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("bm_7seglarge_00_04", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend Shared ReadOnly Property bm_7seglarge_00_05() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("bm_7seglarge_00_05", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend Shared ReadOnly Property bm_7seglarge_00_06() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("bm_7seglarge_00_06", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend Shared ReadOnly Property bm_7seglarge_00_07() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("bm_7seglarge_00_07", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend Shared ReadOnly Property bm_7seglarge_00_08() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("bm_7seglarge_00_08", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend Shared ReadOnly Property bm_7seglarge_00_09() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("bm_7seglarge_00_09", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend Shared ReadOnly Property bm_7seglarge_00_10() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("bm_7seglarge_00_10", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend Shared ReadOnly Property bm_7seglarge_00_11() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("bm_7seglarge_00_11", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend Shared ReadOnly Property bm_7seglarge_00_dot() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("bm_7seglarge_00_dot", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend Shared ReadOnly Property bm_7seglarge_01_00() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("bm_7seglarge_01_00", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend Shared ReadOnly Property bm_7seglarge_01_01() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("bm_7seglarge_01_01", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend Shared ReadOnly Property bm_7seglarge_01_02() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("bm_7seglarge_01_02", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend Shared ReadOnly Property bm_7seglarge_01_03() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("bm_7seglarge_01_03", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend Shared ReadOnly Property bm_7seglarge_01_04() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("bm_7seglarge_01_04", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend Shared ReadOnly Property bm_7seglarge_01_05() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("bm_7seglarge_01_05", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend Shared ReadOnly Property bm_7seglarge_01_06() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("bm_7seglarge_01_06", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend Shared ReadOnly Property bm_7seglarge_01_07() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("bm_7seglarge_01_07", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend Shared ReadOnly Property bm_7seglarge_01_08() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("bm_7seglarge_01_08", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend Shared ReadOnly Property bm_7seglarge_01_09() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("bm_7seglarge_01_09", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend Shared ReadOnly Property bm_7seglarge_01_10() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("bm_7seglarge_01_10", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend Shared ReadOnly Property bm_7seglarge_01_11() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("bm_7seglarge_01_11", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend Shared ReadOnly Property bm_7seglarge_01_dot() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("bm_7seglarge_01_dot", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend Shared ReadOnly Property bm_7seglarge_02_00() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("bm_7seglarge_02_00", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend Shared ReadOnly Property bm_7seglarge_02_01() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("bm_7seglarge_02_01", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend Shared ReadOnly Property bm_7seglarge_02_02() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("bm_7seglarge_02_02", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend Shared ReadOnly Property bm_7seglarge_02_03() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("bm_7seglarge_02_03", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend Shared ReadOnly Property bm_7seglarge_02_04() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("bm_7seglarge_02_04", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend Shared ReadOnly Property bm_7seglarge_02_05() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("bm_7seglarge_02_05", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend Shared ReadOnly Property bm_7seglarge_02_06() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("bm_7seglarge_02_06", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend Shared ReadOnly Property bm_7seglarge_02_07() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("bm_7seglarge_02_07", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend Shared ReadOnly Property bm_7seglarge_02_08() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("bm_7seglarge_02_08", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend Shared ReadOnly Property bm_7seglarge_02_09() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("bm_7seglarge_02_09", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend Shared ReadOnly Property bm_7seglarge_02_10() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("bm_7seglarge_02_10", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend Shared ReadOnly Property bm_7seglarge_02_11() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("bm_7seglarge_02_11", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend Shared ReadOnly Property bm_7seglarge_02_dot() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("bm_7seglarge_02_dot", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend Shared ReadOnly Property bm_7seglarge_03_00() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("bm_7seglarge_03_00", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend Shared ReadOnly Property bm_7seglarge_03_01() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("bm_7seglarge_03_01", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend Shared ReadOnly Property bm_7seglarge_03_02() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("bm_7seglarge_03_02", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend Shared ReadOnly Property bm_7seglarge_03_03() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("bm_7seglarge_03_03", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend Shared ReadOnly Property bm_7seglarge_03_04() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("bm_7seglarge_03_04", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend Shared ReadOnly Property bm_7seglarge_03_05() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("bm_7seglarge_03_05", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend Shared ReadOnly Property bm_7seglarge_03_06() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("bm_7seglarge_03_06", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend Shared ReadOnly Property bm_7seglarge_03_07() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("bm_7seglarge_03_07", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend Shared ReadOnly Property bm_7seglarge_03_08() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("bm_7seglarge_03_08", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend Shared ReadOnly Property bm_7seglarge_03_09() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("bm_7seglarge_03_09", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend Shared ReadOnly Property bm_7seglarge_03_10() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("bm_7seglarge_03_10", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend Shared ReadOnly Property bm_7seglarge_03_11() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("bm_7seglarge_03_11", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend Shared ReadOnly Property bm_7seglarge_03_dot() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("bm_7seglarge_03_dot", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend Shared ReadOnly Property bm_7segsmall_00_00() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("bm_7segsmall_00_00", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend Shared ReadOnly Property bm_7segsmall_00_01() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("bm_7segsmall_00_01", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend Shared ReadOnly Property bm_7segsmall_00_02() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("bm_7segsmall_00_02", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend Shared ReadOnly Property bm_7segsmall_00_03() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("bm_7segsmall_00_03", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend Shared ReadOnly Property bm_7segsmall_00_04() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("bm_7segsmall_00_04", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend Shared ReadOnly Property bm_7segsmall_00_05() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("bm_7segsmall_00_05", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend Shared ReadOnly Property bm_7segsmall_00_06() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("bm_7segsmall_00_06", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend Shared ReadOnly Property bm_7segsmall_00_07() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("bm_7segsmall_00_07", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend Shared ReadOnly Property bm_7segsmall_00_08() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("bm_7segsmall_00_08", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend Shared ReadOnly Property bm_7segsmall_00_09() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("bm_7segsmall_00_09", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend Shared ReadOnly Property bm_7segsmall_00_10() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("bm_7segsmall_00_10", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend Shared ReadOnly Property bm_7segsmall_00_11() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("bm_7segsmall_00_11", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend Shared ReadOnly Property bm_7segsmall_00_dot() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("bm_7segsmall_00_dot", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend Shared ReadOnly Property bm_7segsmall_01_00() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("bm_7segsmall_01_00", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend Shared ReadOnly Property bm_7segsmall_01_01() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("bm_7segsmall_01_01", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend Shared ReadOnly Property bm_7segsmall_01_02() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("bm_7segsmall_01_02", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend Shared ReadOnly Property bm_7segsmall_01_03() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("bm_7segsmall_01_03", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend Shared ReadOnly Property bm_7segsmall_01_04() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("bm_7segsmall_01_04", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend Shared ReadOnly Property bm_7segsmall_01_05() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("bm_7segsmall_01_05", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend Shared ReadOnly Property bm_7segsmall_01_06() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("bm_7segsmall_01_06", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend Shared ReadOnly Property bm_7segsmall_01_07() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("bm_7segsmall_01_07", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend Shared ReadOnly Property bm_7segsmall_01_08() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("bm_7segsmall_01_08", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend Shared ReadOnly Property bm_7segsmall_01_09() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("bm_7segsmall_01_09", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend Shared ReadOnly Property bm_7segsmall_01_10() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("bm_7segsmall_01_10", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend Shared ReadOnly Property bm_7segsmall_01_11() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("bm_7segsmall_01_11", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend Shared ReadOnly Property bm_7segsmall_01_dot() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("bm_7segsmall_01_dot", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend Shared ReadOnly Property bm_7segsmall_02_00() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("bm_7segsmall_02_00", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend Shared ReadOnly Property bm_7segsmall_02_01() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("bm_7segsmall_02_01", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend Shared ReadOnly Property bm_7segsmall_02_02() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("bm_7segsmall_02_02", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend Shared ReadOnly Property bm_7segsmall_02_03() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("bm_7segsmall_02_03", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend Shared ReadOnly Property bm_7segsmall_02_04() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("bm_7segsmall_02_04", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend Shared ReadOnly Property bm_7segsmall_02_05() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("bm_7segsmall_02_05", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend Shared ReadOnly Property bm_7segsmall_02_06() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("bm_7segsmall_02_06", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend Shared ReadOnly Property bm_7segsmall_02_07() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("bm_7segsmall_02_07", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend Shared ReadOnly Property bm_7segsmall_02_08() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("bm_7segsmall_02_08", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend Shared ReadOnly Property bm_7segsmall_02_09() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("bm_7segsmall_02_09", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend Shared ReadOnly Property bm_7segsmall_02_10() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("bm_7segsmall_02_10", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend Shared ReadOnly Property bm_7segsmall_02_11() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("bm_7segsmall_02_11", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend Shared ReadOnly Property bm_7segsmall_02_dot() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("bm_7segsmall_02_dot", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend Shared ReadOnly Property bm_7segsmall_03_00() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("bm_7segsmall_03_00", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend Shared ReadOnly Property bm_7segsmall_03_01() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("bm_7segsmall_03_01", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend Shared ReadOnly Property bm_7segsmall_03_02() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("bm_7segsmall_03_02", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend Shared ReadOnly Property bm_7segsmall_03_03() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("bm_7segsmall_03_03", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend Shared ReadOnly Property bm_7segsmall_03_04() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("bm_7segsmall_03_04", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend Shared ReadOnly Property bm_7segsmall_03_05() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("bm_7segsmall_03_05", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend Shared ReadOnly Property bm_7segsmall_03_06() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("bm_7segsmall_03_06", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend Shared ReadOnly Property bm_7segsmall_03_07() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("bm_7segsmall_03_07", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend Shared ReadOnly Property bm_7segsmall_03_08() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("bm_7segsmall_03_08", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend Shared ReadOnly Property bm_7segsmall_03_09() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("bm_7segsmall_03_09", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend Shared ReadOnly Property bm_7segsmall_03_10() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("bm_7segsmall_03_10", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend Shared ReadOnly Property bm_7segsmall_03_11() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("bm_7segsmall_03_11", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend Shared ReadOnly Property bm_7segsmall_03_dot() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("bm_7segsmall_03_dot", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend Shared ReadOnly Property bm_7segsmall_04_00() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("bm_7segsmall_04_00", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend Shared ReadOnly Property bm_7segsmall_04_01() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("bm_7segsmall_04_01", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend Shared ReadOnly Property bm_7segsmall_04_02() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("bm_7segsmall_04_02", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend Shared ReadOnly Property bm_7segsmall_04_03() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("bm_7segsmall_04_03", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend Shared ReadOnly Property bm_7segsmall_04_04() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("bm_7segsmall_04_04", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend Shared ReadOnly Property bm_7segsmall_04_05() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("bm_7segsmall_04_05", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend Shared ReadOnly Property bm_7segsmall_04_06() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("bm_7segsmall_04_06", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend Shared ReadOnly Property bm_7segsmall_04_07() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("bm_7segsmall_04_07", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend Shared ReadOnly Property bm_7segsmall_04_08() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("bm_7segsmall_04_08", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend Shared ReadOnly Property bm_7segsmall_04_09() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("bm_7segsmall_04_09", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend Shared ReadOnly Property bm_7segsmall_04_10() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("bm_7segsmall_04_10", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend Shared ReadOnly Property bm_7segsmall_04_11() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("bm_7segsmall_04_11", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend Shared ReadOnly Property bm_7segsmall_04_dot() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("bm_7segsmall_04_dot", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend Shared ReadOnly Property bm_7segsmall_05_00() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("bm_7segsmall_05_00", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend Shared ReadOnly Property bm_7segsmall_05_01() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("bm_7segsmall_05_01", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend Shared ReadOnly Property bm_7segsmall_05_02() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("bm_7segsmall_05_02", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend Shared ReadOnly Property bm_7segsmall_05_03() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("bm_7segsmall_05_03", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend Shared ReadOnly Property bm_7segsmall_05_04() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("bm_7segsmall_05_04", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend Shared ReadOnly Property bm_7segsmall_05_05() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("bm_7segsmall_05_05", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend Shared ReadOnly Property bm_7segsmall_05_06() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("bm_7segsmall_05_06", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend Shared ReadOnly Property bm_7segsmall_05_07() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("bm_7segsmall_05_07", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend Shared ReadOnly Property bm_7segsmall_05_08() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("bm_7segsmall_05_08", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend Shared ReadOnly Property bm_7segsmall_05_09() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("bm_7segsmall_05_09", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend Shared ReadOnly Property bm_7segsmall_05_10() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("bm_7segsmall_05_10", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend Shared ReadOnly Property bm_7segsmall_05_11() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("bm_7segsmall_05_11", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend Shared ReadOnly Property bm_7segsmall_05_dot() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("bm_7segsmall_05_dot", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend Shared ReadOnly Property bm_7segsmall_06_00() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("bm_7segsmall_06_00", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend Shared ReadOnly Property bm_7segsmall_06_01() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("bm_7segsmall_06_01", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend Shared ReadOnly Property bm_7segsmall_06_02() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("bm_7segsmall_06_02", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend Shared ReadOnly Property bm_7segsmall_06_03() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("bm_7segsmall_06_03", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend Shared ReadOnly Property bm_7segsmall_06_04() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("bm_7segsmall_06_04", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend Shared ReadOnly Property bm_7segsmall_06_05() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("bm_7segsmall_06_05", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend Shared ReadOnly Property bm_7segsmall_06_06() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("bm_7segsmall_06_06", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend Shared ReadOnly Property bm_7segsmall_06_07() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("bm_7segsmall_06_07", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend Shared ReadOnly Property bm_7segsmall_06_08() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("bm_7segsmall_06_08", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend Shared ReadOnly Property bm_7segsmall_06_09() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("bm_7segsmall_06_09", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend Shared ReadOnly Property bm_7segsmall_06_10() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("bm_7segsmall_06_10", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend Shared ReadOnly Property bm_7segsmall_06_11() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("bm_7segsmall_06_11", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend Shared ReadOnly Property bm_7segsmall_06_dot() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("bm_7segsmall_06_dot", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend Shared ReadOnly Property bm_7segsmall_07_00() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("bm_7segsmall_07_00", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend Shared ReadOnly Property bm_7segsmall_07_01() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("bm_7segsmall_07_01", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend Shared ReadOnly Property bm_7segsmall_07_02() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("bm_7segsmall_07_02", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend Shared ReadOnly Property bm_7segsmall_07_03() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("bm_7segsmall_07_03", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend Shared ReadOnly Property bm_7segsmall_07_04() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("bm_7segsmall_07_04", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend Shared ReadOnly Property bm_7segsmall_07_05() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("bm_7segsmall_07_05", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend Shared ReadOnly Property bm_7segsmall_07_06() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("bm_7segsmall_07_06", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend Shared ReadOnly Property bm_7segsmall_07_07() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("bm_7segsmall_07_07", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend Shared ReadOnly Property bm_7segsmall_07_08() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("bm_7segsmall_07_08", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend Shared ReadOnly Property bm_7segsmall_07_09() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("bm_7segsmall_07_09", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend Shared ReadOnly Property bm_7segsmall_07_10() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("bm_7segsmall_07_10", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend Shared ReadOnly Property bm_7segsmall_07_11() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("bm_7segsmall_07_11", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend Shared ReadOnly Property bm_7segsmall_07_dot() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("bm_7segsmall_07_dot", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property
    End Class
End Namespace
