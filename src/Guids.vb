''' <summary>
''' Holds the package and command-set identifiers as string constants, plus a parsed Guid for the
''' command set; the private constructor prevents creating instances.
''' </summary>
Class Guids
    Public Const guidQDV_MacrosVsPackagePkgString As String = "c2bf383f-cb8c-4ca7-865d-e1500ee868a7"
    Public Const guidQDV_MacrosVsPackageCmdSetString As String = "d0bd45f6-774b-49d7-be2d-25a197584bd9"
    Public Shared ReadOnly guidQDV_MacrosVsPackageCmdSet As New Guid(guidQDV_MacrosVsPackageCmdSetString)

    Private Sub New()
    End Sub
End Class
