Option Strict On
Option Explicit On


Namespace My.Resources
    
    <Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Resources.Tools.StronglyTypedResourceBuilder", "4.0.0.0"),  _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
     Global.System.Runtime.CompilerServices.CompilerGeneratedAttribute()>  _
    Friend Class Strings
        
        Private Shared resourceMan As Global.System.Resources.ResourceManager
        
        Private Shared resourceCulture As Global.System.Globalization.CultureInfo
        
        <Global.System.Diagnostics.CodeAnalysis.SuppressMessageAttribute("Microsoft.Performance", "CA1811:AvoidUncalledPrivateCode")>  _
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
                    Dim temp As Global.System.Resources.ResourceManager = New Global.System.Resources.ResourceManager("In_Port.Strings", GetType(Strings).Assembly)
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
        '''  Looks up a localized string similar to A0 Direction:
        '''First setting done.
        '''Move to A180 and Save.
        '''
        '''.
        '''</summary>
        Friend Shared ReadOnly Property A0done1() As String
            Get
                Return ResourceManager.GetString("A0done1", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Direction A0 to be used for all W-E readings. This tilt setup stored.
        '''.
        '''</summary>
        Friend Shared ReadOnly Property A0DoneHz() As String
            Get
                Return ResourceManager.GetString("A0DoneHz", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to All boreholes done. .
        '''</summary>
        Friend Shared ReadOnly Property Alldone() As String
            Get
                Return ResourceManager.GetString("Alldone", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Go back and choose another option. .
        '''</summary>
        Friend Shared ReadOnly Property Allholesdone() As String
            Get
                Return ResourceManager.GetString("Allholesdone", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to No boreholes downloaded. .
        '''</summary>
        Friend Shared ReadOnly Property Allordownloaded() As String
            Get
                Return ResourceManager.GetString("Allordownloaded", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to No boreholes need tilt setting up.
        '''First set up another site.
        '''.
        '''</summary>
        Friend Shared ReadOnly Property Allornew() As String
            Get
                Return ResourceManager.GetString("Allornew", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Set aplug to &apos;Plug Gauge Mode&apos; before continuing.
        '''.
        '''</summary>
        Friend Shared ReadOnly Property APlug() As String
            Get
                Return ResourceManager.GetString("APlug", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Please do all reading set-ups starting at Borehole A, before doing Borehole B.
        '''.
        '''</summary>
        Friend Shared ReadOnly Property Bhnotdone() As String
            Get
                Return ResourceManager.GetString("Bhnotdone", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Data in borehole downloaded. Go on to next borehole or download all read boreholes to pc prior to setting up tilt.
        '''.
        '''</summary>
        Friend Shared ReadOnly Property Bholedone() As String
            Get
                Return ResourceManager.GetString("Bholedone", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Next, set up tilt direction in each borehole. Choose one borehole at a time.
        '''.
        '''</summary>
        Friend Shared ReadOnly Property BHolesetup() As String
            Get
                Return ResourceManager.GetString("BHolesetup", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Set bplug to &apos;Plug Gauge Mode&apos; before continuing.
        '''.
        '''</summary>
        Friend Shared ReadOnly Property BPlug() As String
            Get
                Return ResourceManager.GetString("BPlug", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to The date of calibration used to take these readings was .
        '''</summary>
        Friend Shared ReadOnly Property Caldate() As String
            Get
                Return ResourceManager.GetString("Caldate", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Checksum error on initial setting. Try again or contact SYRAVIA.
        '''.
        '''</summary>
        Friend Shared ReadOnly Property Checksum() As String
            Get
                Return ResourceManager.GetString("Checksum", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Before continuing choose an individual borehole .
        '''</summary>
        Friend Shared ReadOnly Property Choosehole() As String
            Get
                Return ResourceManager.GetString("Choosehole", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Set aplug and bplug to continuous reading mode before setting tilt.
        '''.
        '''</summary>
        Friend Shared ReadOnly Property Choosemode() As String
            Get
                Return ResourceManager.GetString("Choosemode", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Choose which borehole to delete.
        '''.
        '''</summary>
        Friend Shared ReadOnly Property Delchoose() As String
            Get
                Return ResourceManager.GetString("Delchoose", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Deletion done: borehole no 
        '''</summary>
        Friend Shared ReadOnly Property Deldone1() As String
            Get
                Return ResourceManager.GetString("Deldone1", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Deletion done - whole site .
        '''</summary>
        Friend Shared ReadOnly Property Deldone2() As String
            Get
                Return ResourceManager.GetString("Deldone2", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Deleted.
        '''.
        '''</summary>
        Friend Shared ReadOnly Property Deleted() As String
            Get
                Return ResourceManager.GetString("Deleted", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Delete this site completely ?.
        '''</summary>
        Friend Shared ReadOnly Property Delquestion() As String
            Get
                Return ResourceManager.GetString("Delquestion", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Are you sure you want to delete borehole no .
        '''</summary>
        Friend Shared ReadOnly Property Delsure1() As String
            Get
                Return ResourceManager.GetString("Delsure1", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Are you sure you want to delete site .
        '''</summary>
        Friend Shared ReadOnly Property Delsure2() As String
            Get
                Return ResourceManager.GetString("Delsure2", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Borehole List:
        '''.
        '''</summary>
        Friend Shared ReadOnly Property Details() As String
            Get
                Return ResourceManager.GetString("Details", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Difference between A180 and A0 readings:
        '''.
        '''</summary>
        Friend Shared ReadOnly Property Differ() As String
            Get
                Return ResourceManager.GetString("Differ", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Download Cals to Device.
        '''Download Site Details to Device.
        '''Download Borehole Details to Device.
        '''.
        '''</summary>
        Friend Shared ReadOnly Property DLdone() As String
            Get
                Return ResourceManager.GetString("DLdone", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Download to PC done.
        '''.
        '''</summary>
        Friend Shared ReadOnly Property Dloaded() As String
            Get
                Return ResourceManager.GetString("Dloaded", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Face Reading A0:.
        '''</summary>
        Friend Shared ReadOnly Property Faceerror() As String
            Get
                Return ResourceManager.GetString("Faceerror", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Unecessary fields removed.
        '''</summary>
        Friend Shared ReadOnly Property Flds() As String
            Get
                Return ResourceManager.GetString("Flds", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Holes setup for .
        '''</summary>
        Friend Shared ReadOnly Property Holesdone() As String
            Get
                Return ResourceManager.GetString("Holesdone", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Process interrupted. Setup ended.
        '''.
        '''</summary>
        Friend Shared ReadOnly Property Interrupted1() As String
            Get
                Return ResourceManager.GetString("Interrupted1", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Data failed integrity test. Go back to stage one.
        '''.
        '''</summary>
        Friend Shared ReadOnly Property Interrupted2() As String
            Get
                Return ResourceManager.GetString("Interrupted2", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Process interrupted. If this is not intentional: contact SYRAVIA quoting the error:.
        '''</summary>
        Friend Shared ReadOnly Property Interrupted3() As String
            Get
                Return ResourceManager.GetString("Interrupted3", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Make sure you want to re-take readings at this depth. If not, abort process and use the &apos;view depths surveyed&apos; button on the last screen..
        '''</summary>
        Friend Shared ReadOnly Property Makesure() As String
            Get
                Return ResourceManager.GetString("Makesure", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to New borehole details must now be entered..
        '''</summary>
        Friend Shared ReadOnly Property Newsite() As String
            Get
                Return ResourceManager.GetString("Newsite", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to No calibrations held for this probe. Turn on tilt and try again. If problem persists, contact SYRAVIA quoting the error:.
        '''</summary>
        Friend Shared ReadOnly Property Nocals() As String
            Get
                Return ResourceManager.GetString("Nocals", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to No data stored for this borehole. Set up all boreholes before linking..
        '''</summary>
        Friend Shared ReadOnly Property Nodata() As String
            Get
                Return ResourceManager.GetString("Nodata", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to No boreholes set up for this site. Return to previous page..
        '''</summary>
        Friend Shared ReadOnly Property Noholes() As String
            Get
                Return ResourceManager.GetString("Noholes", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to No probe switched on or tilt turned off. Switch a probe on or off and try again. If problem persists, contact SYRAVIA..
        '''</summary>
        Friend Shared ReadOnly Property Noprobe() As String
            Get
                Return ResourceManager.GetString("Noprobe", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to No sites on record..
        '''</summary>
        Friend Shared ReadOnly Property Nosite() As String
            Get
                Return ResourceManager.GetString("Nosite", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Reading probe a0 not stable. Insert Reference Probe and try again : contact SYRAVIA quoting this error:.
        '''</summary>
        Friend Shared ReadOnly Property Notstable() As String
            Get
                Return ResourceManager.GetString("Notstable", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Probe Number not recognised. Check probe connections and try again. 
        '''</summary>
        Friend Shared ReadOnly Property Probeerr() As String
            Get
                Return ResourceManager.GetString("Probeerr", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Site gone .
        '''</summary>
        Friend Shared ReadOnly Property Sitegone() As String
            Get
                Return ResourceManager.GetString("Sitegone", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Are you sure?
        '''.
        '''</summary>
        Friend Shared ReadOnly Property Sure() As String
            Get
                Return ResourceManager.GetString("Sure", resourceCulture)
            End Get
        End Property
    End Class
End Namespace
