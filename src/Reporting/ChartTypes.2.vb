Namespace Reporting
Partial Module ChartTypes

    ''' <summary>
    ''' Where a control chart's subgroups come from (QcParmsType.SubgroupType): 0 from a subgroup
    ''' column, so their sizes vary; any other value is a fixed size.
    ''' </summary>
    Public Enum QCSubgroupType
        Variable = 0
    End Enum

    ''' <summary>
    ''' Report screens that the analysis-of-covariance report widens for the slope and curvature
    ''' tests. Their procedure numbers are not in this program's procedure table, so the values lie
    ''' outside it and no procedure of that report matches them.
    ''' </summary>
    Public Enum ScrType
        RegOneRsp_SlopeTest = 1001
        RegOneRsp_CurvilinTest = 1002
    End Enum

End Module
End Namespace
