' Plain stand-in for Crystal Reports (CrystalDecisions.Shared), which can't be had here: only the
' types and members the archive's files and its report window use, under the real library's names.
Namespace CrystalDecisions.Shared

    Public MustInherit Class ParameterValue
    End Class

    Public Class ParameterDiscreteValue
        Inherits ParameterValue
        Public Property Value As Object
    End Class

    ' Add, Clear, Count and Item come from the collection base.
    Public Class ParameterValues
        Inherits System.Collections.ObjectModel.Collection(Of ParameterValue)
    End Class

    ' Type only: the typed reports hand their parameter definitions back as this.
    Public Interface IParameterField
    End Interface

    Public Enum SortDirection
        AscendingOrder
        DescendingOrder
    End Enum

    Public Enum PaperOrientation
        DefaultPaperOrientation
        Portrait
        Landscape
    End Enum

    ' Every format writes the same tab-separated text (see ReportDocument.ExportToDisk).
    Public Enum ExportFormatType
        Excel = 4
    End Enum

    ' Type only (anchor of the Cached* classes' toolbox attribute).
    Public Class ExportOptions
    End Class

    ' Type only (parameter of ICachedReport.GetCustomizedCacheKey).
    Public Class RequestContext
    End Class

End Namespace

Namespace CrystalDecisions.ReportSource

    Public Interface ICachedReport
        Property IsCacheable As Boolean
        Property ShareDBLogonInfo As Boolean
        Property CacheTimeOut As TimeSpan
        Function CreateReport() As CrystalDecisions.CrystalReports.Engine.ReportDocument
        Function GetCustomizedCacheKey(request As CrystalDecisions.Shared.RequestContext) As String
    End Interface

    Public Class CachedReportConstants
        ' Nothing caches reports here; the span is only handed back by the Cached* classes.
        Public Shared ReadOnly DEFAULT_TIMEOUT As TimeSpan = TimeSpan.FromMinutes(10)
    End Class

End Namespace
