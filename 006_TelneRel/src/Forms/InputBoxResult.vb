Namespace Forms
    ''' <summary>
    ''' A default instance has ReturnCode = DialogResult.None and Text = Nothing.
    ''' </summary>
    Public Structure InputBoxResult
        Public ReturnCode As DialogResult
        Public Text As String
    End Structure
End Namespace
