Namespace Language
    Public Module Language
        Public Const original_save_save_replace As String = "The open save has not been saved. Close anyway?"
        ''' <summary>
        ''' Passed as the close prompt's title, not as a button caption.
        ''' </summary>
        Public Const msgbox_yes As String = "Close"
        ''' <summary>
        ''' Used as both text and title of the About box.
        ''' </summary>
        Public Const msgbox_stopsave As String = "Save editor"
    End Module
End Namespace
