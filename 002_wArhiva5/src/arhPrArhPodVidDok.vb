Option Strict Off
Option Explicit On

Imports System.ComponentModel

''' <summary>
''' Typed wrapper over the embedded arhPrArhPodVidDok.rpt. This layout has seven sections and no
''' group sections, so its indexes differ from the signature reports.
''' </summary>
Public Class arhPrArhPodVidDok
    Inherits CrystalDecisions.CrystalReports.Engine.ReportClass
    
    ''' <summary>
    ''' The setter ignores its value, so the loaded resource is fixed to this name. It must match
    ''' the .rpt file exactly.
    ''' </summary>
    Public Overrides Property ResourceName() As String
        Get
            Return "arhPrArhPodVidDok.rpt"
        End Get
        Set(ByVal value As String)
            '''''''''' Do nothing '''''''''''
        End Set
    End Property
    
    ''' <summary>
    ''' Hidden from the property grid and from designer serialization, because it is read from the
    ''' loaded report.
    ''' </summary>
    <Browsable(false),  _
     DesignerSerializationVisibility(System.ComponentModel.DesignerSerializationVisibility.Hidden)>  _
    Public ReadOnly Property Section1() As CrystalDecisions.CrystalReports.Engine.Section
        Get
            Return Me.ReportDefinition.Sections(0)
        End Get
    End Property
    
    <Browsable(false),  _
     DesignerSerializationVisibility(System.ComponentModel.DesignerSerializationVisibility.Hidden)>  _
    Public ReadOnly Property Section2() As CrystalDecisions.CrystalReports.Engine.Section
        Get
            Return Me.ReportDefinition.Sections(1)
        End Get
    End Property
    
    ''' <summary>
    ''' Section6 is at index 2, ahead of Section3. The names do not give positions.
    ''' </summary>
    <Browsable(false),  _
     DesignerSerializationVisibility(System.ComponentModel.DesignerSerializationVisibility.Hidden)>  _
    Public ReadOnly Property Section6() As CrystalDecisions.CrystalReports.Engine.Section
        Get
            Return Me.ReportDefinition.Sections(2)
        End Get
    End Property
    
    <Browsable(false),  _
     DesignerSerializationVisibility(System.ComponentModel.DesignerSerializationVisibility.Hidden)>  _
    Public ReadOnly Property Section3() As CrystalDecisions.CrystalReports.Engine.Section
        Get
            Return Me.ReportDefinition.Sections(3)
        End Get
    End Property
    
    ''' <summary>
    ''' Section7 is at index 4, between Section3 and Section4. A section added or removed before it
    ''' shifts this and the later indexes.
    ''' </summary>
    <Browsable(false),  _
     DesignerSerializationVisibility(System.ComponentModel.DesignerSerializationVisibility.Hidden)>  _
    Public ReadOnly Property Section7() As CrystalDecisions.CrystalReports.Engine.Section
        Get
            Return Me.ReportDefinition.Sections(4)
        End Get
    End Property
    
    <Browsable(false),  _
     DesignerSerializationVisibility(System.ComponentModel.DesignerSerializationVisibility.Hidden)>  _
    Public ReadOnly Property Section4() As CrystalDecisions.CrystalReports.Engine.Section
        Get
            Return Me.ReportDefinition.Sections(5)
        End Get
    End Property
    
    <Browsable(false),  _
     DesignerSerializationVisibility(System.ComponentModel.DesignerSerializationVisibility.Hidden)>  _
    Public ReadOnly Property Section5() As CrystalDecisions.CrystalReports.Engine.Section
        Get
            Return Me.ReportDefinition.Sections(6)
        End Get
    End Property
    
    ''' <summary>
    ''' Parameters are taken by index 0 to 3 in .rpt definition order. Reordering them in the layout
    ''' changes what each property returns.
    ''' </summary>
    <Browsable(false),  _
     DesignerSerializationVisibility(System.ComponentModel.DesignerSerializationVisibility.Hidden)>  _
    Public ReadOnly Property Parameter_IMEPRET() As CrystalDecisions.Shared.IParameterField
        Get
            Return Me.DataDefinition.ParameterFields(0)
        End Get
    End Property
    
    <Browsable(false),  _
     DesignerSerializationVisibility(System.ComponentModel.DesignerSerializationVisibility.Hidden)>  _
    Public ReadOnly Property Parameter_ADRESA() As CrystalDecisions.Shared.IParameterField
        Get
            Return Me.DataDefinition.ParameterFields(1)
        End Get
    End Property
    
    <Browsable(false),  _
     DesignerSerializationVisibility(System.ComponentModel.DesignerSerializationVisibility.Hidden)>  _
    Public ReadOnly Property Parameter_SMESTO() As CrystalDecisions.Shared.IParameterField
        Get
            Return Me.DataDefinition.ParameterFields(2)
        End Get
    End Property
    
    <Browsable(false),  _
     DesignerSerializationVisibility(System.ComponentModel.DesignerSerializationVisibility.Hidden)>  _
    Public ReadOnly Property Parameter_altboja() As CrystalDecisions.Shared.IParameterField
        Get
            Return Me.DataDefinition.ParameterFields(3)
        End Get
    End Property
    
End Class

''' <summary>
''' The toolbox icon is the "report.bmp" resource next to the ExportOptions type.
''' </summary>
<ToolboxBitmapAttribute(GetType(CrystalDecisions.Shared.ExportOptions), "report.bmp")>  _
Public Class CachedarhPrArhPodVidDok
    Inherits Component
    Implements CrystalDecisions.ReportSource.ICachedReport
    
    ''' <summary>
    ''' Always True, with the setter ignored, so caching is always on.
    ''' </summary>
    Public Overridable Property IsCacheable() As Boolean Implements CrystalDecisions.ReportSource.ICachedReport.IsCacheable
        Get
            Return true
        End Get
        Set
            '''''''''' Do nothing '''''''''''
        End Set
    End Property
    
    ''' <summary>
    ''' Always False. Assignments are ignored, so logon sharing stays off.
    ''' </summary>
    Public Overridable Property ShareDBLogonInfo() As Boolean Implements CrystalDecisions.ReportSource.ICachedReport.ShareDBLogonInfo
        Get
            Return false
        End Get
        Set
            '''''''''' Do nothing '''''''''''
        End Set
    End Property
    
    ''' <summary>
    ''' Always the library default timeout, whatever is assigned.
    ''' </summary>
    Public Overridable Property CacheTimeOut() As System.TimeSpan Implements CrystalDecisions.ReportSource.ICachedReport.CacheTimeOut
        Get
            Return CrystalDecisions.ReportSource.CachedReportConstants.DEFAULT_TIMEOUT
        End Get
        Set
            '''''''''' Do nothing '''''''''''
        End Set
    End Property
    
    ''' <summary>
    ''' A new report is made on every call and given this component's Site.
    ''' </summary>
    Public Overridable Function CreateReport() As CrystalDecisions.CrystalReports.Engine.ReportDocument Implements CrystalDecisions.ReportSource.ICachedReport.CreateReport
        Dim rpt As arhPrArhPodVidDok = New arhPrArhPodVidDok
        rpt.Site = Me.Site
        Return rpt
    End Function
    
    ''' <summary>
    ''' The request is never read, so every request gets the same key.
    ''' </summary>
    Public Overridable Function GetCustomizedCacheKey(request As CrystalDecisions.Shared.RequestContext) As String Implements CrystalDecisions.ReportSource.ICachedReport.GetCustomizedCacheKey
        Dim key As String = nothing
        
        '''''''''''''''''''''''''''''''''''''''''''''
        '  Optional:
        '  The default cache key is based on the following
        '  RequestContext properties:
        '       1. Report Name.
        '       2. Locale Identifier.
        '       3. Page Number.
        '       4. Records per page
        '       5. Parameter field values.  
        '       6. Formula Fields
        '       6. Database login credentials.
        '          - Specified through SetLogonInfo API 
        '       7. Server (Database Name) to which the report will 
        '          connect.
        '          -  Specified through SetDatabaseLogon API.
        '  This method is called by the Cache Server in order to allow 
        '  users to customize the cache key, based upon the information
        '  contained within the request. This feature is usually used 
        '  when you aren't using all of the parameter fields, or other
        '  unique reporting criteria.  This function lets you choose
        '  those pieces of critieria which make a Cached Report unique.
        '  This will greatly improve the effeciency of your Cache
        '  Server(s), because it lets you specify what is and is not 
        '  relevant to the Cached Report.  Returning Nothing tells
        '  the Cache Server to use the default Cache Key.
        '''''''''''''''''''''''''''''''''''''''''''''
        Return key
    End Function
End Class
