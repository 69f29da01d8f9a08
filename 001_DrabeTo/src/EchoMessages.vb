''' <summary>
''' Texts of the dive pages and the live measurements, kept in the hidden table (aaa.ado).
''' </summary>
Friend NotInheritable Class EchoMessages
    Friend Shared Function INFO() As String
        Return aaa.ado.Text3000()
    End Function
    Friend Shared Function CLOSE() As String
        Return aaa.ado.Text3001()
    End Function
    Friend Shared Function PRELIVEMEAS() As String
        Return aaa.ado.Text3002()
    End Function
    Friend Shared Function TIMEFORMAT_LONG() As String
        Return aaa.ado.Text3003()
    End Function
    Friend Shared Function TIMEFORMAT_LONG_ms() As String
        Return aaa.ado.Text3004()
    End Function
    Friend Shared Function TIMEFORMAT_MILLISECONDS() As String
        Return aaa.ado.Text3005()
    End Function
    Friend Shared Function SPACE() As String
        Return aaa.ado.Text3006()
    End Function
    Friend Shared Function COLON() As String
        Return aaa.ado.Text3007()
    End Function
    Friend Shared Function CHAR_DOT() As String
        Return aaa.ado.Text3008()
    End Function
    Friend Shared Function CHARDOTDECIMALSEPARATOR() As String
        Return aaa.ado.Text3009()
    End Function
    Friend Shared Function LiveMeasurements_DifferencialPressure() As String
        Return aaa.ado.Text3010()
    End Function
    Friend Shared Function LiveMeasurements_Depth() As String
        Return aaa.ado.Text3011()
    End Function
    Friend Shared Function LiveMeasurements_Speed() As String
        Return aaa.ado.Text3012()
    End Function
    Friend Shared Function LiveMeasurements_Temperature() As String
        Return aaa.ado.Text3013()
    End Function
    Friend Shared Function LiveMeasurements_EAD() As String
        Return aaa.ado.Text3014()
    End Function
    Friend Shared Function LiveMeasurements_PPO2() As String
        Return aaa.ado.Text3015()
    End Function
    Friend Shared Function LiveMeasurements_Color() As String
        Return aaa.ado.Text3016()
    End Function
End Class

''' <summary>
''' The text shown where a value is not available, kept in the hidden table (aaa.ado).
''' </summary>
Friend NotInheritable Class ShA
    Friend Shared Function NA() As String
        Return aaa.ado.Text3017()
    End Function
End Class
