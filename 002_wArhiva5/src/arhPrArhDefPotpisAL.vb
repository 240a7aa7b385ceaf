Option Strict Off
Option Explicit On

Imports System.ComponentModel

''' <summary>
''' Typed wrapper over the embedded arhPrArhDefPotpisAL.rpt. It has the same section and parameter
''' layout as arhPrArhDefPotpis, and all members read that layout by position.
''' </summary>
Public Class arhPrArhDefPotpisAL
    Inherits CrystalDecisions.CrystalReports.Engine.ReportClass
    
    ''' <summary>
    ''' The setter ignores its value, so the resource name cannot be redirected. It must match the
    ''' embedded .rpt file name exactly.
    ''' </summary>
    Public Overrides Property ResourceName() As String
        Get
            Return "arhPrArhDefPotpisAL.rpt"
        End Get
        Set(ByVal value As String)
            '''''''''' Do nothing '''''''''''
        End Set
    End Property
    
    ''' <summary>
    ''' Kept out of the designer and its serialization, because the value lives in the loaded report
    ''' definition.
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
    ''' Section6 is at index 2, between Section2 and the group header. The numbers in the names are
    ''' not positions.
    ''' </summary>
    <Browsable(false),  _
     DesignerSerializationVisibility(System.ComponentModel.DesignerSerializationVisibility.Hidden)>  _
    Public ReadOnly Property Section6() As CrystalDecisions.CrystalReports.Engine.Section
        Get
            Return Me.ReportDefinition.Sections(2)
        End Get
    End Property
    
    ''' <summary>
    ''' Index 3 must stay the group header. Any section added or removed earlier in the .rpt moves
    ''' this and all later indexes.
    ''' </summary>
    <Browsable(false),  _
     DesignerSerializationVisibility(System.ComponentModel.DesignerSerializationVisibility.Hidden)>  _
    Public ReadOnly Property GroupHeaderSection1() As CrystalDecisions.CrystalReports.Engine.Section
        Get
            Return Me.ReportDefinition.Sections(3)
        End Get
    End Property
    
    <Browsable(false),  _
     DesignerSerializationVisibility(System.ComponentModel.DesignerSerializationVisibility.Hidden)>  _
    Public ReadOnly Property Section3() As CrystalDecisions.CrystalReports.Engine.Section
        Get
            Return Me.ReportDefinition.Sections(4)
        End Get
    End Property
    
    <Browsable(false),  _
     DesignerSerializationVisibility(System.ComponentModel.DesignerSerializationVisibility.Hidden)>  _
    Public ReadOnly Property GroupFooterSection1() As CrystalDecisions.CrystalReports.Engine.Section
        Get
            Return Me.ReportDefinition.Sections(5)
        End Get
    End Property
    
    <Browsable(false),  _
     DesignerSerializationVisibility(System.ComponentModel.DesignerSerializationVisibility.Hidden)>  _
    Public ReadOnly Property Section4() As CrystalDecisions.CrystalReports.Engine.Section
        Get
            Return Me.ReportDefinition.Sections(6)
        End Get
    End Property
    
    <Browsable(false),  _
     DesignerSerializationVisibility(System.ComponentModel.DesignerSerializationVisibility.Hidden)>  _
    Public ReadOnly Property Section5() As CrystalDecisions.CrystalReports.Engine.Section
        Get
            Return Me.ReportDefinition.Sections(7)
        End Get
    End Property
    
    ''' <summary>
    ''' The four parameters are fetched by index 0 to 3 in .rpt definition order. Reordering them in
    ''' the layout silently swaps what these properties return.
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
''' The toolbox icon comes from the "report.bmp" resource next to the ExportOptions type.
''' </summary>
<ToolboxBitmapAttribute(GetType(CrystalDecisions.Shared.ExportOptions), "report.bmp")>  _
Public Class CachedarhPrArhDefPotpisAL
    Inherits Component
    Implements CrystalDecisions.ReportSource.ICachedReport
    
    ''' <summary>
    ''' Always True, and the setter does nothing, so this report is always offered to the cache.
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
    ''' Always False, and assignments are ignored, so logon sharing stays off.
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
    ''' A fresh report is built on every call. Site is copied so the report sits in the same
    ''' container as this component.
    ''' </summary>
    Public Overridable Function CreateReport() As CrystalDecisions.CrystalReports.Engine.ReportDocument Implements CrystalDecisions.ReportSource.ICachedReport.CreateReport
        Dim rpt As arhPrArhDefPotpisAL = New arhPrArhDefPotpisAL
        rpt.Site = Me.Site
        Return rpt
    End Function
    
    ''' <summary>
    ''' The request is not inspected, so the key never varies by request.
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
