''' <summary>
''' Texts of the dive pages and the live measurements, kept in the hidden table (aaa.ado).
''' </summary>
Friend NotInheritable Class EchoMessages
    ''' <summary>
    ''' Each accessor below reads its text from aaa.ado again on every call and keeps no copy. The
    ''' readers run from Text4000 to Text4016 in the same order as the functions are declared.
    ''' </summary>
    Friend Shared Function INFO() As String
        Return aaa.ado.Text4000()
    End Function
    Friend Shared Function CLOSE() As String
        Return aaa.ado.Text4001()
    End Function
    Friend Shared Function PRELIVEMEAS() As String
        Return aaa.ado.Text4002()
    End Function
    ''' <summary>
    ''' The three time format texts use the consecutive readers Text4003 to Text4005. Renumbering
    ''' one reader without the others would change which text each name returns.
    ''' </summary>
    Friend Shared Function TIMEFORMAT_LONG() As String
        Return aaa.ado.Text4003()
    End Function
    Friend Shared Function TIMEFORMAT_LONG_ms() As String
        Return aaa.ado.Text4004()
    End Function
    Friend Shared Function TIMEFORMAT_MILLISECONDS() As String
        Return aaa.ado.Text4005()
    End Function
    ''' <summary>
    ''' Even the space, colon and dot come from the table rather than from literals, so any text
    ''' built from them depends on the table.
    ''' </summary>
    Friend Shared Function SPACE() As String
        Return aaa.ado.Text4006()
    End Function
    Friend Shared Function COLON() As String
        Return aaa.ado.Text4007()
    End Function
    Friend Shared Function CHAR_DOT() As String
        Return aaa.ado.Text4008()
    End Function
    Friend Shared Function CHARDOTDECIMALSEPARATOR() As String
        Return aaa.ado.Text4009()
    End Function
    ''' <summary>
    ''' The LiveMeasurements_ labels take the remaining readers, Text4010 to Text4016.
    ''' </summary>
    Friend Shared Function LiveMeasurements_DifferencialPressure() As String
        Return aaa.ado.Text4010()
    End Function
    Friend Shared Function LiveMeasurements_Depth() As String
        Return aaa.ado.Text4011()
    End Function
    Friend Shared Function LiveMeasurements_Speed() As String
        Return aaa.ado.Text4012()
    End Function
    Friend Shared Function LiveMeasurements_Temperature() As String
        Return aaa.ado.Text4013()
    End Function
    Friend Shared Function LiveMeasurements_EAD() As String
        Return aaa.ado.Text4014()
    End Function
    Friend Shared Function LiveMeasurements_PPO2() As String
        Return aaa.ado.Text4015()
    End Function
    Friend Shared Function LiveMeasurements_Color() As String
        Return aaa.ado.Text4016()
    End Function
End Class

''' <summary>
''' The text shown where a value is not available, kept in the hidden table (aaa.ado).
''' </summary>
Friend NotInheritable Class ShA
    ''' <summary>
    ''' ShA continues the same numbering with Text4017, the reader right after the last one
    ''' EchoMessages uses.
    ''' </summary>
    Friend Shared Function NA() As String
        Return aaa.ado.Text4017()
    End Function
End Class
