''' <summary>
''' Texts of the staff stores, their SQL and their export files, kept in the hidden table (aaa.ado).
''' </summary>
Friend NotInheritable Class SqlStrings
    ''' <summary>
    ''' Each accessor in this class keeps no state and caches nothing, so every call goes straight
    ''' to the matching aaa.ado method and returns whatever that gives at that moment. The indexes
    ''' run from 1095 to 1115, one per member in declaration order. SecuredStrings and gStrings
    ''' below continue the run without a gap.
    ''' </summary>
    Friend Shared Function Q1() As String
        Return aaa.ado.Text1095()
    End Function
    Friend Shared Function Q3() As String
        Return aaa.ado.Text1096()
    End Function
    Friend Shared Function D1() As String
        Return aaa.ado.Text1097()
    End Function
    Friend Shared Function E2() As String
        Return aaa.ado.Text1098()
    End Function
    Friend Shared Function E3() As String
        Return aaa.ado.Text1099()
    End Function
    Friend Shared Function CommandBase() As String
        Return aaa.ado.Text1100()
    End Function
    Friend Shared Function PersonsInfoTable() As String
        Return aaa.ado.Text1101()
    End Function
    Friend Shared Function ExportFileDialogFilter() As String
        Return aaa.ado.Text1102()
    End Function
    ''' <summary>
    ''' FileSystemSeparator reads index 1103, while SecuredStrings.Items.Separator reads 1121. They
    ''' are separate entries, so changing the text behind one leaves the other as it was.
    ''' </summary>
    Friend Shared Function FileSystemSeparator() As String
        Return aaa.ado.Text1103()
    End Function
    Friend Shared Function FolderNameBaseDataDir() As String
        Return aaa.ado.Text1104()
    End Function
    ''' <summary>
    ''' EmployeeXmlFilename (1105) and DataPlotFilename (1113) are separate entries, as are the
    ''' folder names at 1104 and 1108. None of these is built from another here, so each can change
    ''' on its own.
    ''' </summary>
    Friend Shared Function EmployeeXmlFilename() As String
        Return aaa.ado.Text1105()
    End Function
    Friend Shared Function AxEmployeeDocElement() As String
        Return aaa.ado.Text1106()
    End Function
    Friend Shared Function ExportNodeSubfolderBasedDataRoot() As String
        Return aaa.ado.Text1107()
    End Function
    Friend Shared Function DataFolderName() As String
        Return aaa.ado.Text1108()
    End Function
    Friend Shared Function MsgBoxText4() As String
        Return aaa.ado.Text1109()
    End Function
    Friend Shared Function DivesByEmpInitialNode() As String
        Return aaa.ado.Text1110()
    End Function
    Friend Shared Function DivesByEmpSubNode() As String
        Return aaa.ado.Text1111()
    End Function
    Friend Shared Function DivesByEmpNodeName() As String
        Return aaa.ado.Text1112()
    End Function
    Friend Shared Function DataPlotFilename() As String
        Return aaa.ado.Text1113()
    End Function
    Friend Shared Function DataplotsSubNodeName() As String
        Return aaa.ado.Text1114()
    End Function
    Friend Shared Function DataplotsItemName() As String
        Return aaa.ado.Text1115()
    End Function
End Class

''' <summary>
''' Element names of the dive quick references, kept in the hidden table (aaa.ado).
''' </summary>
Friend NotInheritable Class SecuredStrings
    ''' <summary>
    ''' Items is nested, so callers reach these keys through SecuredStrings.Items; the outer class
    ''' declares nothing else. The six keys take indexes 1116 to 1121 in the order they are
    ''' declared.
    ''' </summary>
    Friend NotInheritable Class Items
        Friend Shared Function IdKey() As String
            Return aaa.ado.Text1116()
        End Function
        Friend Shared Function RefNameKey() As String
            Return aaa.ado.Text1117()
        End Function
        Friend Shared Function RefText1Key() As String
            Return aaa.ado.Text1118()
        End Function
        Friend Shared Function RefText2Key() As String
            Return aaa.ado.Text1119()
        End Function
        Friend Shared Function RefTimeStampKey() As String
            Return aaa.ado.Text1120()
        End Function
        Friend Shared Function Separator() As String
            Return aaa.ado.Text1121()
        End Function
    End Class
End Class

''' <summary>
''' Property names the location editor notifies, kept in the hidden table (aaa.ado).
''' </summary>
Friend NotInheritable Class gStrings
    ''' <summary>
    ''' These four accessors take 1122 to 1125, which ends the run that SqlStrings starts at 1095.
    ''' The property name and the three tooltips each read their own entry.
    ''' </summary>
    Friend Shared Function LocationProp_Name_PropertyName() As String
        Return aaa.ado.Text1122()
    End Function
    Friend Shared Function Cmd_ChangePicture_ToolTip() As String
        Return aaa.ado.Text1123()
    End Function
    Friend Shared Function Cmd_DeletePicture_ToolTip() As String
        Return aaa.ado.Text1124()
    End Function
    Friend Shared Function Cmd_RemovePicture_ToolTip() As String
        Return aaa.ado.Text1125()
    End Function
End Class
