Namespace Reporting
''' <summary>
''' The program's tooltip switch and the helpers that set a control's tooltip text.
''' </summary>
Module ToolTipHelper

    ''' <summary>
    ''' Tooltips are shown while this is set (the default).
    ''' </summary>
    Public Active As Boolean = True

    ''' <summary>
    ''' True while a menu strip is open.
    ''' </summary>
    Public MenuActive As Boolean

    ''' <summary>
    ''' True while the report window copies within the program rather than to the clipboard.
    ''' </summary>
    Public InternalClipboard As Boolean

    Public Sub SetToolTip(ByVal tip As ToolTip, ByVal target As Control, ByVal text As String)
        tip.SetToolTip(target, text)
        tip.Active = Active
    End Sub

    Public Sub AddToolTip(ByVal tip As ToolTip, ByVal target As Control, ByVal text As String)
        SetToolTip(tip, target, text)
    End Sub

    Public Sub AttachToolTip(ByVal tip As ToolTip, ByVal target As Control, ByVal text As String)
        SetToolTip(tip, target, text)
    End Sub

    Public Sub SetTip(ByVal tip As ToolTip, ByVal target As Control, ByVal text As String)
        SetToolTip(tip, target, text)
    End Sub

    ''' <summary>
    ''' Drops the tooltips a window had and turns its tooltip on or off with the switch.
    ''' </summary>
    Public Sub ResetToolTip(ByVal tip As ToolTip, ByVal frm As Form)
        tip.RemoveAll()
        tip.Active = Active
    End Sub

    ''' <summary>
    ''' Turns a window's tooltip on or off with the switch.
    ''' </summary>
    Public Sub ApplyToolTips(ByVal tip As ToolTip, ByVal frm As Form)
        tip.Active = Active
    End Sub

    Public Sub Panel_SetToolTips(ByVal tip As ToolTip, ByVal frm As Form)
        ApplyToolTips(tip, frm)
    End Sub

End Module
End Namespace
