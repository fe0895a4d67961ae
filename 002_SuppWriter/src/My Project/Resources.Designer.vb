Option Strict On
Option Explicit On

Namespace My.Resources

    '''<summary>
    '''  A strongly-typed resource class, for looking up localized strings, etc.
    '''</summary>
    <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),
     Global.System.Runtime.CompilerServices.CompilerGeneratedAttribute(),
     Global.Microsoft.VisualBasic.HideModuleNameAttribute()>
    Friend Module Resources

        Private resourceMan As Global.System.Resources.ResourceManager

        Private resourceCulture As Global.System.Globalization.CultureInfo

        '''<summary>
        '''  Returns the cached ResourceManager instance used by this class.
        '''</summary>
        <Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Advanced)>
        Friend ReadOnly Property ResourceManager() As Global.System.Resources.ResourceManager
            Get
                If Object.ReferenceEquals(resourceMan, Nothing) Then
                    Dim temp As Global.System.Resources.ResourceManager = New Global.System.Resources.ResourceManager("SuppWriter.Resources", GetType(Resources).Assembly)
                    resourceMan = temp
                End If
                Return resourceMan
            End Get
        End Property

        '''<summary>
        '''  Overrides the current thread's CurrentUICulture property for all
        '''  resource lookups using this strongly typed resource class.
        '''</summary>
        <Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Advanced)>
        Friend Property Culture() As Global.System.Globalization.CultureInfo
            Get
                Return resourceCulture
            End Get
            Set(ByVal value As Global.System.Globalization.CultureInfo)
                resourceCulture = value
            End Set
        End Property

        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Icon.
        '''</summary>
        Friend ReadOnly Property clip_image() As System.Drawing.Icon
            Get
                Dim obj As Object = ResourceManager.GetObject("clip_image", resourceCulture)
                Return CType(obj, System.Drawing.Icon)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Icon.
        '''</summary>
        Friend ReadOnly Property clip_image_del() As System.Drawing.Icon
            Get
                Dim obj As Object = ResourceManager.GetObject("clip_image_del", resourceCulture)
                Return CType(obj, System.Drawing.Icon)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property setup_navy() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("setup_navy", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        '''<summary>
        '''  The template groups and templates (DataSet XML, tables DOC_GROUP and DOC_INFO).
        '''</summary>
        Friend ReadOnly Property tmpdocinfo() As String
            Get
                Return ResourceManager.GetString("tmpdocinfo", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Each template's text for the template search (DataSet XML, table TABLE_DOC_SEARCH).
        '''</summary>
        Friend ReadOnly Property tmpdoctext() As String
            Get
                Return ResourceManager.GetString("tmpdoctext", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  The NG words added by the version 4.1 update (DataSet XML); none is shipped.
        '''</summary>
        Friend ReadOnly Property v4_1NGWords() As String
            Get
                Return ResourceManager.GetString("v4_1NGWords", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  The NG words added by the version 4.1 update (DataSet XML); none is shipped.
        '''</summary>
        Friend ReadOnly Property v4_1NGWords_N() As String
            Get
                Return ResourceManager.GetString("v4_1NGWords_N", resourceCulture)
            End Get
        End Property
    End Module
End Namespace
