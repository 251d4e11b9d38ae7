Namespace Reporting
Module Tutorials

    ''' <summary>
    ''' Opens the tutorial help topic.
    ''' </summary>
    Public Sub ShowTutorial()
        MenuSetup.OpenHelpTopic(MenuSetup.HelpTopic.Tutorial)
    End Sub

End Module
End Namespace
