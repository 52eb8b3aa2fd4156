''' <summary>
''' What the screens share: the encoder's parameter table (filled by ctlEncoder, printed by the
''' diagnostic report), the two help windows and the line break of the splash texts.
''' </summary>
Public Module ZappyCommon
    Public Const CRLF As String = vbCrLf
    Public cmdTable As New clsCommandList
    Public helpenc As New HelpEncoder
    Public helpdiag As New HelpDiagnostics
End Module
