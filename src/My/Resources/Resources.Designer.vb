Option Strict On
Option Explicit On

Imports System

Namespace My.Resources

    '''<summary>
    '''  A strongly-typed resource class, for looking up localized strings, etc.
    '''</summary>
    <Global.System.Diagnostics.DebuggerNonUserCodeAttribute()> _
    Friend Module Resources

        Private resourceMan As Global.System.Resources.ResourceManager

        Private resourceCulture As Global.System.Globalization.CultureInfo

        '''<summary>
        '''  Returns the cached ResourceManager instance used by this class.
        '''</summary>
        <Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Advanced)> _
        Friend ReadOnly Property ResourceManager() As Global.System.Resources.ResourceManager
            Get
                If Object.ReferenceEquals(resourceMan, Nothing) Then
                    Dim temp As Global.System.Resources.ResourceManager = New Global.System.Resources.ResourceManager("mobserver.Resources", GetType(Resources).Assembly)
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
        Friend Property Culture() As Global.System.Globalization.CultureInfo
            Get
                Return resourceCulture
            End Get
            Set(ByVal value As Global.System.Globalization.CultureInfo)
                resourceCulture = value
            End Set
        End Property
    End Module

    '''<summary>
    '''  A strongly-typed resource class, for looking up localized strings, etc.
    '''</summary>
    <Global.System.Diagnostics.DebuggerNonUserCodeAttribute()> _
    Friend Class textCZ

        Private Shared resourceMan As Global.System.Resources.ResourceManager

        Private Shared resourceCulture As Global.System.Globalization.CultureInfo

        <Global.System.Diagnostics.CodeAnalysis.SuppressMessageAttribute("Microsoft.Performance", "CA1811:AvoidUncalledPrivateCode")> _
        Friend Sub New()
            MyBase.New
        End Sub

        '''<summary>
        '''  Returns the cached ResourceManager instance used by this class.
        '''</summary>
        <Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Advanced)> _
        Friend Shared ReadOnly Property ResourceManager() As Global.System.Resources.ResourceManager
            Get
                If Object.ReferenceEquals(resourceMan, Nothing) Then
                    Dim temp As Global.System.Resources.ResourceManager = New Global.System.Resources.ResourceManager("mobserver.textCZ", GetType(textCZ).Assembly)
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

        Friend Shared ReadOnly Property admindisconnected() As String
            Get
                Return ResourceManager.GetString("admindisconnected", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property commonanalytics1() As String
            Get
                Return ResourceManager.GetString("commonanalytics1", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property commonanalytics10() As String
            Get
                Return ResourceManager.GetString("commonanalytics10", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property commonanalytics11() As String
            Get
                Return ResourceManager.GetString("commonanalytics11", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property commonanalytics12() As String
            Get
                Return ResourceManager.GetString("commonanalytics12", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property commonanalytics2() As String
            Get
                Return ResourceManager.GetString("commonanalytics2", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property commonanalytics3() As String
            Get
                Return ResourceManager.GetString("commonanalytics3", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property commonanalytics4() As String
            Get
                Return ResourceManager.GetString("commonanalytics4", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property commonanalytics5() As String
            Get
                Return ResourceManager.GetString("commonanalytics5", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property commonanalytics6() As String
            Get
                Return ResourceManager.GetString("commonanalytics6", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property commonanalytics7() As String
            Get
                Return ResourceManager.GetString("commonanalytics7", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property commonanalytics8() As String
            Get
                Return ResourceManager.GetString("commonanalytics8", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property commonanalytics9() As String
            Get
                Return ResourceManager.GetString("commonanalytics9", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property commond() As String
            Get
                Return ResourceManager.GetString("commond", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property commondevice() As String
            Get
                Return ResourceManager.GetString("commondevice", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property commondeviceloss() As String
            Get
                Return ResourceManager.GetString("commondeviceloss", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property commonelement() As String
            Get
                Return ResourceManager.GetString("commonelement", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property commoninput() As String
            Get
                Return ResourceManager.GetString("commoninput", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property commonlicenseplate1() As String
            Get
                Return ResourceManager.GetString("commonlicenseplate1", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property commonlicenseplate2() As String
            Get
                Return ResourceManager.GetString("commonlicenseplate2", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property commonlicenseplate3() As String
            Get
                Return ResourceManager.GetString("commonlicenseplate3", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property commonlicenseplate4() As String
            Get
                Return ResourceManager.GetString("commonlicenseplate4", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property commonlicenseplate5() As String
            Get
                Return ResourceManager.GetString("commonlicenseplate5", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property commonmotiondetection() As String
            Get
                Return ResourceManager.GetString("commonmotiondetection", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property commonobject() As String
            Get
                Return ResourceManager.GetString("commonobject", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property commons() As String
            Get
                Return ResourceManager.GetString("commons", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property commonserver() As String
            Get
                Return ResourceManager.GetString("commonserver", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property commonserver1() As String
            Get
                Return ResourceManager.GetString("commonserver1", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property commonservernotconnected() As String
            Get
                Return ResourceManager.GetString("commonservernotconnected", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property commonspecial1() As String
            Get
                Return ResourceManager.GetString("commonspecial1", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property commontimesource() As String
            Get
                Return ResourceManager.GetString("commontimesource", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property demotext() As String
            Get
                Return ResourceManager.GetString("demotext", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property liveviewernoserver() As String
            Get
                Return ResourceManager.GetString("liveviewernoserver", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property liveviewnodevice() As String
            Get
                Return ResourceManager.GetString("liveviewnodevice", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property liveviewservernotconnected() As String
            Get
                Return ResourceManager.GetString("liveviewservernotconnected", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property liveviewwaiting() As String
            Get
                Return ResourceManager.GetString("liveviewwaiting", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property loginpanelenter() As String
            Get
                Return ResourceManager.GetString("loginpanelenter", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property loginpanelinfo() As String
            Get
                Return ResourceManager.GetString("loginpanelinfo", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property loginpanelpassword() As String
            Get
                Return ResourceManager.GetString("loginpanelpassword", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property loginpanelresult() As String
            Get
                Return ResourceManager.GetString("loginpanelresult", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property loginpanelserver() As String
            Get
                Return ResourceManager.GetString("loginpanelserver", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property loginpanelusername() As String
            Get
                Return ResourceManager.GetString("loginpanelusername", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property loginresultbadaccess() As String
            Get
                Return ResourceManager.GetString("loginresultbadaccess", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property loginresultbadaccessinfo() As String
            Get
                Return ResourceManager.GetString("loginresultbadaccessinfo", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property loginresultbadlicense() As String
            Get
                Return ResourceManager.GetString("loginresultbadlicense", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property loginresultbadlogin() As String
            Get
                Return ResourceManager.GetString("loginresultbadlogin", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property loginresultbadnumber() As String
            Get
                Return ResourceManager.GetString("loginresultbadnumber", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property loginresultbadversion() As String
            Get
                Return ResourceManager.GetString("loginresultbadversion", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property loginresultbadversioninfo() As String
            Get
                Return ResourceManager.GetString("loginresultbadversioninfo", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property loginservernotfound() As String
            Get
                Return ResourceManager.GetString("loginservernotfound", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property loginservernotresponding() As String
            Get
                Return ResourceManager.GetString("loginservernotresponding", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property menuitemclose() As String
            Get
                Return ResourceManager.GetString("menuitemclose", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property menuitemfull() As String
            Get
                Return ResourceManager.GetString("menuitemfull", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property menuitemlist() As String
            Get
                Return ResourceManager.GetString("menuitemlist", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property menuitemlive() As String
            Get
                Return ResourceManager.GetString("menuitemlive", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property menuitemrecord() As String
            Get
                Return ResourceManager.GetString("menuitemrecord", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property menuitemsetup() As String
            Get
                Return ResourceManager.GetString("menuitemsetup", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property messageclose() As String
            Get
                Return ResourceManager.GetString("messageclose", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property messageloadingevents() As String
            Get
                Return ResourceManager.GetString("messageloadingevents", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property messageloadingoverview() As String
            Get
                Return ResourceManager.GetString("messageloadingoverview", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property messagenodata() As String
            Get
                Return ResourceManager.GetString("messagenodata", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property messagenosnapshot() As String
            Get
                Return ResourceManager.GetString("messagenosnapshot", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property messagesnapshoterror() As String
            Get
                Return ResourceManager.GetString("messagesnapshoterror", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property messagesnapshotsaved() As String
            Get
                Return ResourceManager.GetString("messagesnapshotsaved", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property recordmoveback() As String
            Get
                Return ResourceManager.GetString("recordmoveback", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property recordmoveoverview() As String
            Get
                Return ResourceManager.GetString("recordmoveoverview", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property setupapply() As String
            Get
                Return ResourceManager.GetString("setupapply", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property setuppathssnapshots() As String
            Get
                Return ResourceManager.GetString("setuppathssnapshots", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property setuptabpaths() As String
            Get
                Return ResourceManager.GetString("setuptabpaths", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property setuptabvideo() As String
            Get
                Return ResourceManager.GetString("setuptabvideo", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property setupvideoaspectratio() As String
            Get
                Return ResourceManager.GetString("setupvideoaspectratio", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property setupvideoforcedigitalzoom() As String
            Get
                Return ResourceManager.GetString("setupvideoforcedigitalzoom", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property setupvideoframerate() As String
            Get
                Return ResourceManager.GetString("setupvideoframerate", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property setupvideoframeratecustom() As String
            Get
                Return ResourceManager.GetString("setupvideoframeratecustom", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property setupvideoframeratesecondary() As String
            Get
                Return ResourceManager.GetString("setupvideoframeratesecondary", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property setupvideorendering() As String
            Get
                Return ResourceManager.GetString("setupvideorendering", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property setupvideoupsampling() As String
            Get
                Return ResourceManager.GetString("setupvideoupsampling", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property treeviewloading() As String
            Get
                Return ResourceManager.GetString("treeviewloading", resourceCulture)
            End Get
        End Property
    End Class

    '''<summary>
    '''  A strongly-typed resource class, for looking up localized strings, etc.
    '''</summary>
    <Global.System.Diagnostics.DebuggerNonUserCodeAttribute()> _
    Friend Class textEN

        Private Shared resourceMan As Global.System.Resources.ResourceManager

        Private Shared resourceCulture As Global.System.Globalization.CultureInfo

        <Global.System.Diagnostics.CodeAnalysis.SuppressMessageAttribute("Microsoft.Performance", "CA1811:AvoidUncalledPrivateCode")> _
        Friend Sub New()
            MyBase.New
        End Sub

        '''<summary>
        '''  Returns the cached ResourceManager instance used by this class.
        '''</summary>
        <Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Advanced)> _
        Friend Shared ReadOnly Property ResourceManager() As Global.System.Resources.ResourceManager
            Get
                If Object.ReferenceEquals(resourceMan, Nothing) Then
                    Dim temp As Global.System.Resources.ResourceManager = New Global.System.Resources.ResourceManager("mobserver.textEN", GetType(textEN).Assembly)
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

        Friend Shared ReadOnly Property admindisconnected() As String
            Get
                Return ResourceManager.GetString("admindisconnected", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property commonanalytics1() As String
            Get
                Return ResourceManager.GetString("commonanalytics1", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property commonanalytics10() As String
            Get
                Return ResourceManager.GetString("commonanalytics10", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property commonanalytics11() As String
            Get
                Return ResourceManager.GetString("commonanalytics11", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property commonanalytics12() As String
            Get
                Return ResourceManager.GetString("commonanalytics12", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property commonanalytics2() As String
            Get
                Return ResourceManager.GetString("commonanalytics2", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property commonanalytics3() As String
            Get
                Return ResourceManager.GetString("commonanalytics3", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property commonanalytics4() As String
            Get
                Return ResourceManager.GetString("commonanalytics4", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property commonanalytics5() As String
            Get
                Return ResourceManager.GetString("commonanalytics5", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property commonanalytics6() As String
            Get
                Return ResourceManager.GetString("commonanalytics6", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property commonanalytics7() As String
            Get
                Return ResourceManager.GetString("commonanalytics7", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property commonanalytics8() As String
            Get
                Return ResourceManager.GetString("commonanalytics8", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property commonanalytics9() As String
            Get
                Return ResourceManager.GetString("commonanalytics9", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property commond() As String
            Get
                Return ResourceManager.GetString("commond", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property commondevice() As String
            Get
                Return ResourceManager.GetString("commondevice", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property commondeviceloss() As String
            Get
                Return ResourceManager.GetString("commondeviceloss", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property commonelement() As String
            Get
                Return ResourceManager.GetString("commonelement", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property commoninput() As String
            Get
                Return ResourceManager.GetString("commoninput", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property commonlicenseplate1() As String
            Get
                Return ResourceManager.GetString("commonlicenseplate1", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property commonlicenseplate2() As String
            Get
                Return ResourceManager.GetString("commonlicenseplate2", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property commonlicenseplate3() As String
            Get
                Return ResourceManager.GetString("commonlicenseplate3", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property commonlicenseplate4() As String
            Get
                Return ResourceManager.GetString("commonlicenseplate4", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property commonlicenseplate5() As String
            Get
                Return ResourceManager.GetString("commonlicenseplate5", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property commonmotiondetection() As String
            Get
                Return ResourceManager.GetString("commonmotiondetection", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property commonobject() As String
            Get
                Return ResourceManager.GetString("commonobject", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property commons() As String
            Get
                Return ResourceManager.GetString("commons", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property commonserver() As String
            Get
                Return ResourceManager.GetString("commonserver", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property commonserver1() As String
            Get
                Return ResourceManager.GetString("commonserver1", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property commonservernotconnected() As String
            Get
                Return ResourceManager.GetString("commonservernotconnected", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property commonspecial1() As String
            Get
                Return ResourceManager.GetString("commonspecial1", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property commontimesource() As String
            Get
                Return ResourceManager.GetString("commontimesource", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property demotext() As String
            Get
                Return ResourceManager.GetString("demotext", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property liveviewernoserver() As String
            Get
                Return ResourceManager.GetString("liveviewernoserver", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property liveviewnodevice() As String
            Get
                Return ResourceManager.GetString("liveviewnodevice", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property liveviewservernotconnected() As String
            Get
                Return ResourceManager.GetString("liveviewservernotconnected", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property liveviewwaiting() As String
            Get
                Return ResourceManager.GetString("liveviewwaiting", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property loginpanelenter() As String
            Get
                Return ResourceManager.GetString("loginpanelenter", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property loginpanelinfo() As String
            Get
                Return ResourceManager.GetString("loginpanelinfo", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property loginpanelpassword() As String
            Get
                Return ResourceManager.GetString("loginpanelpassword", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property loginpanelresult() As String
            Get
                Return ResourceManager.GetString("loginpanelresult", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property loginpanelserver() As String
            Get
                Return ResourceManager.GetString("loginpanelserver", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property loginpanelusername() As String
            Get
                Return ResourceManager.GetString("loginpanelusername", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property loginresultbadaccess() As String
            Get
                Return ResourceManager.GetString("loginresultbadaccess", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property loginresultbadaccessinfo() As String
            Get
                Return ResourceManager.GetString("loginresultbadaccessinfo", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property loginresultbadlicense() As String
            Get
                Return ResourceManager.GetString("loginresultbadlicense", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property loginresultbadlogin() As String
            Get
                Return ResourceManager.GetString("loginresultbadlogin", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property loginresultbadnumber() As String
            Get
                Return ResourceManager.GetString("loginresultbadnumber", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property loginresultbadversion() As String
            Get
                Return ResourceManager.GetString("loginresultbadversion", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property loginresultbadversioninfo() As String
            Get
                Return ResourceManager.GetString("loginresultbadversioninfo", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property loginservernotfound() As String
            Get
                Return ResourceManager.GetString("loginservernotfound", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property loginservernotresponding() As String
            Get
                Return ResourceManager.GetString("loginservernotresponding", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property menuitemclose() As String
            Get
                Return ResourceManager.GetString("menuitemclose", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property menuitemfull() As String
            Get
                Return ResourceManager.GetString("menuitemfull", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property menuitemlist() As String
            Get
                Return ResourceManager.GetString("menuitemlist", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property menuitemlive() As String
            Get
                Return ResourceManager.GetString("menuitemlive", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property menuitemrecord() As String
            Get
                Return ResourceManager.GetString("menuitemrecord", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property menuitemsetup() As String
            Get
                Return ResourceManager.GetString("menuitemsetup", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property messageclose() As String
            Get
                Return ResourceManager.GetString("messageclose", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property messageloadingevents() As String
            Get
                Return ResourceManager.GetString("messageloadingevents", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property messageloadingoverview() As String
            Get
                Return ResourceManager.GetString("messageloadingoverview", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property messagenodata() As String
            Get
                Return ResourceManager.GetString("messagenodata", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property messagenosnapshot() As String
            Get
                Return ResourceManager.GetString("messagenosnapshot", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property messagesnapshoterror() As String
            Get
                Return ResourceManager.GetString("messagesnapshoterror", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property messagesnapshotsaved() As String
            Get
                Return ResourceManager.GetString("messagesnapshotsaved", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property recordmoveback() As String
            Get
                Return ResourceManager.GetString("recordmoveback", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property recordmoveoverview() As String
            Get
                Return ResourceManager.GetString("recordmoveoverview", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property setupapply() As String
            Get
                Return ResourceManager.GetString("setupapply", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property setuppathssnapshots() As String
            Get
                Return ResourceManager.GetString("setuppathssnapshots", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property setuptabpaths() As String
            Get
                Return ResourceManager.GetString("setuptabpaths", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property setuptabvideo() As String
            Get
                Return ResourceManager.GetString("setuptabvideo", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property setupvideoaspectratio() As String
            Get
                Return ResourceManager.GetString("setupvideoaspectratio", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property setupvideoforcedigitalzoom() As String
            Get
                Return ResourceManager.GetString("setupvideoforcedigitalzoom", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property setupvideoframerate() As String
            Get
                Return ResourceManager.GetString("setupvideoframerate", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property setupvideoframeratecustom() As String
            Get
                Return ResourceManager.GetString("setupvideoframeratecustom", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property setupvideoframeratesecondary() As String
            Get
                Return ResourceManager.GetString("setupvideoframeratesecondary", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property setupvideorendering() As String
            Get
                Return ResourceManager.GetString("setupvideorendering", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property setupvideoupsampling() As String
            Get
                Return ResourceManager.GetString("setupvideoupsampling", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property treeviewloading() As String
            Get
                Return ResourceManager.GetString("treeviewloading", resourceCulture)
            End Get
        End Property
    End Class
End Namespace
