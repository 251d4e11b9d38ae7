' Declares the status codes used by ReportOptions.Status and a two-value toggle.
Namespace Reporting
Partial Module Edition

    Public Enum StatusCode
        ''' <summary>
        ''' Because Unknown is 0, it is the value of any Status that was never set.
        ''' </summary>
        Unknown = 0
        Busy = 2
        Corrupt = -101
        Invalid = -100
        TimedOut = -99
        Pending = 8
        Waiting = 9
        Failed = 10
        Retrying = 11
        Cancelled = -98
        Skipped = -97
        Ok = 1
    End Enum


    Public Enum ToggleState
        Disabled = 0
        Enabled = 1
    End Enum


End Module
End Namespace
