''' <summary>
''' The texts and property names of the files page, kept in the hidden table (aaa.ado). Nested,
''' so that Strings keeps its usual meaning in the other files.
''' </summary>
Partial Public Class ProjectPage_Files_ViewModel
    ''' <summary>
    ''' Private and nested, so only ProjectPage_Files_ViewModel can reach these functions. The class
    ''' holds no fields, so each call goes to aaa.ado again and nothing is cached here.
    ''' </summary>
    Private NotInheritable Class Strings
        ''' <summary>
        ''' Every function is a one-line pass-through. The function's name is what the view model
        ''' asks for, and a numbered member of aaa.ado supplies the text. The numbers follow the
        ''' order of the functions, starting at 1126.
        ''' </summary>
        Friend Shared Function Char_Blank() As String
            Return aaa.ado.Text1126()
        End Function
        Friend Shared Function Char_Underline() As String
            Return aaa.ado.Text1127()
        End Function
        Friend Shared Function Exportable() As String
            Return aaa.ado.Text1128()
        End Function
        ''' <summary>
        ''' The 1part and 2part functions are two separate lookups, here Text1129 and Text1130.
        ''' Renumbering one of a pair without the other would pair the wrong texts.
        ''' </summary>
        Friend Shared Function FileArguments_XCopy_1part() As String
            Return aaa.ado.Text1129()
        End Function
        Friend Shared Function FileArguments_XCopy_2part() As String
            Return aaa.ado.Text1130()
        End Function
        Friend Shared Function FileFolderTree() As String
            Return aaa.ado.Text1131()
        End Function
        Friend Shared Function FileName_Explorer() As String
            Return aaa.ado.Text1132()
        End Function
        Friend Shared Function FileName_XCopy() As String
            Return aaa.ado.Text1133()
        End Function
        Friend Shared Function IsActionPossibleCommand() As String
            Return aaa.ado.Text1134()
        End Function
        Friend Shared Function NotAllowedCreateLogicaleName() As String
            Return aaa.ado.Text1135()
        End Function
        Friend Shared Function Page_OnlyFiles_ChoosePath_1part() As String
            Return aaa.ado.Text1136()
        End Function
        Friend Shared Function Page_OnlyFiles_ChoosePath_2part() As String
            Return aaa.ado.Text1137()
        End Function
        Friend Shared Function Page_OnlyFiles_CopyFileFilter() As String
            Return aaa.ado.Text1138()
        End Function
        Friend Shared Function Page_OnlyFiles_DeleteMessage_1part() As String
            Return aaa.ado.Text1139()
        End Function
        Friend Shared Function Page_OnlyFiles_DeleteMessage_2part() As String
            Return aaa.ado.Text1140()
        End Function
        Friend Shared Function Page_OnlyFiles_FileExistsAlreadyMsg() As String
            Return aaa.ado.Text1141()
        End Function
        Friend Shared Function Page_OnlyFiles_InputText() As String
            Return aaa.ado.Text1142()
        End Function
        Friend Shared Function ProjectExportExtension() As String
            Return aaa.ado.Text1143()
        End Function
        ''' <summary>
        ''' This is the last of nineteen functions, Text1126 through Text1144, with one member each.
        ''' None takes an argument, so a new entry needs both a new function here and its own member
        ''' on aaa.ado.
        ''' </summary>
        Friend Shared Function Selecteditem() As String
            Return aaa.ado.Text1144()
        End Function
    End Class
End Class
