''' <summary>
''' Holds UInteger command identifiers as constants; the private constructor keeps the class from
''' being instantiated, so the values are reached only through the type name.
''' </summary>
Friend Class PkgCmdID
    Public Const CMDID_RUN_QDV_MACRO As UInteger = &H100

    Public Const CMDID_SAVE_COMPILE_MACRO_TO_QDV As UInteger = &H101

    Public Const CMDID_SAVE_MACRO_TO_QDV As UInteger = &H102

    Public Const CMDID_SHOW_QDV_API As UInteger = &H103

    Public Const CMDID_SHOW_SPREADSHEETGEAR_API As UInteger = &H104

    Public Const ID_QdvTopLevelMenu As UInteger = &H1013

    Private Sub New()
    End Sub
End Class
