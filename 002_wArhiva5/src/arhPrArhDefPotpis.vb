Option Strict Off
Option Explicit On

Imports System.ComponentModel

''' <summary>
''' Typed wrapper over the embedded arhPrArhDefPotpis.rpt layout. Every property below reads the
''' loaded definition by position, so it stays correct only while the .rpt keeps the same section
''' and parameter order.
''' </summary>
Public Class arhPrArhDefPotpis
    Inherits CrystalDecisions.CrystalReports.Engine.ReportClass
    
    ''' <summary>
    ''' The setter discards any value, so this class can only ever load the resource named here.
    ''' Renaming the .rpt file means changing this string too.
    ''' </summary>
    Public Overrides Property ResourceName() As String
        Get
            Return "arhPrArhDefPotpis.rpt"
        End Get
        Set(ByVal value As String)
            '''''''''' Do nothing '''''''''''
        End Set
    End Property
    
    ''' <summary>
    ''' Hidden from the property grid and never serialized by the designer, because the section
    ''' comes from the loaded report rather than from stored state.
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
    ''' Property names do not follow positions: Section6 is the third section (index 2). Match by
    ''' index, not by name, when comparing with the layout.
    ''' </summary>
    <Browsable(false),  _
     DesignerSerializationVisibility(System.ComponentModel.DesignerSerializationVisibility.Hidden)>  _
    Public ReadOnly Property Section6() As CrystalDecisions.CrystalReports.Engine.Section
        Get
            Return Me.ReportDefinition.Sections(2)
        End Get
    End Property
    
    ''' <summary>
    ''' Index 3 must be the group header. Adding or removing a section before it in the .rpt shifts
    ''' this index and every later one.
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
    ''' Parameters are read by index 0 to 3, in the order they are defined in the .rpt. A reordered
    ''' or inserted parameter would make these properties return the wrong field.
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
''' The toolbox icon is the "report.bmp" resource looked up beside the ExportOptions type.
''' </summary>
<ToolboxBitmapAttribute(GetType(CrystalDecisions.Shared.ExportOptions), "report.bmp")>  _
Public Class CachedarhPrArhDefPotpis
    Inherits Component
    Implements CrystalDecisions.ReportSource.ICachedReport
    
    ''' <summary>
    ''' Always True, and assignments are ignored, so callers cannot turn caching off for one
    ''' instance.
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
    ''' Always False. The setter ignores assignments, so database logon sharing cannot be switched
    ''' on from outside.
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
    ''' Fixed to the library default timeout. Assignments are ignored.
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
    ''' Returns a new report on each call. Copying Site keeps it in the same container as this
    ''' component, if it has one.
    ''' </summary>
    Public Overridable Function CreateReport() As CrystalDecisions.CrystalReports.Engine.ReportDocument Implements CrystalDecisions.ReportSource.ICachedReport.CreateReport
        Dim rpt As arhPrArhDefPotpis = New arhPrArhDefPotpis
        rpt.Site = Me.Site
        Return rpt
    End Function
    
    ''' <summary>
    ''' The request argument is never read, so every call gives the same result.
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
