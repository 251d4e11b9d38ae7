Imports Reporting

Namespace FENBEFEN
''' <summary>
''' Help, Tips: the tips are a topic of the help system, so ShowTips opens that topic as the
''' Tips page item of the Help menu does.
''' </summary>
Public NotInheritable Class TipsWindow
    Inherits Form

    Friend Sub ShowTips()
        MenuSetup.OpenHelpTopic(MenuSetup.HelpTopic.Tips)
    End Sub

End Class
End Namespace
