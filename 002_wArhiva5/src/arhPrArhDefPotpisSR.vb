Option Strict Off
Option Explicit On

Imports System.ComponentModel

''' <summary>
''' Typed wrapper over the embedded arhPrArhDefPotpisSR.rpt. It has the same section and parameter
''' layout as arhPrArhDefPotpis, and every member reads by position.
''' </summary>
Public Class arhPrArhDefPotpisSR
    Inherits CrystalDecisions.CrystalReports.Engine.ReportClass
    
    ''' <summary>
    ''' Any assigned value is dropped, so this class always loads the resource named here. Keep this
    ''' string in step with the .rpt file name.
    ''' </summary>
    Public Overrides Property ResourceName() As String
        Get
            Return "arhPrArhDefPotpisSR.rpt"
        End Get
        Set(ByVal value As String)
            '''''''''' Do nothing '''''''''''
        End Set
    End Property
    
    ''' <summary>
    ''' Not shown in the property grid and not written by the designer, since it is read from the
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
    ''' Section6 maps to index 2, not to the sixth section. Rely on the index when matching the
    ''' layout.
    ''' </summary>
    <Browsable(false),  _
     DesignerSerializationVisibility(System.ComponentModel.DesignerSerializationVisibility.Hidden)>  _
    Public ReadOnly Property Section6() As CrystalDecisions.CrystalReports.Engine.Section
        Get
            Return Me.ReportDefinition.Sections(2)
        End Get
    End Property
    
    ''' <summary>
    ''' The group header must be the fourth section (index 3). Inserting or removing an earlier
    ''' section shifts every index from here on.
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
    ''' Parameter lookups use indexes 0 to 3 in .rpt definition order. If that order changes, these
    ''' properties return the wrong fields without any error.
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
''' The toolbox icon is the "report.bmp" resource beside the ExportOptions type.
''' </summary>
<ToolboxBitmapAttribute(GetType(CrystalDecisions.Shared.ExportOptions), "report.bmp")>  _
Public Class CachedarhPrArhDefPotpisSR
    Inherits Component
    Implements CrystalDecisions.ReportSource.ICachedReport
    
    ''' <summary>
    ''' Always True. Assignments have no effect, so caching cannot be disabled per instance.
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
    ''' Always False, and the setter is ignored, so logon sharing cannot be enabled.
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
    ''' Pinned to the library default timeout. Assigned values are dropped.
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
    ''' Each call creates a new report, and it gets this component's Site.
    ''' </summary>
    Public Overridable Function CreateReport() As CrystalDecisions.CrystalReports.Engine.ReportDocument Implements CrystalDecisions.ReportSource.ICachedReport.CreateReport
        Dim rpt As arhPrArhDefPotpisSR = New arhPrArhDefPotpisSR
        rpt.Site = Me.Site
        Return rpt
    End Function
    
    ''' <summary>
    ''' The request is ignored, so the result is the same for every request.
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
