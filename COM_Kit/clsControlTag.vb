Namespace TagInformation

    ''' <summary>Information a control carries in its Tag: whether online help is offered for it.</summary>
    Public Class clsControlTag
        Public Property UseOnlineHelp As Boolean = True
    End Class

End Namespace
