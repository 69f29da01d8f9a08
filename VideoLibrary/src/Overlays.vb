Namespace VideoLibrary
''' <summary>
''' Text shown over a camera picture: either the basic lines (TxtOSD) or, when
''' AdvancedTxtOSDEnabled, the freely placed items of AdvancedTxtOSD.
''' </summary>
Public Class Overlays
    ''' <summary>
    ''' Chooses which of the two sets applies. Both sets stay filled, so switching between them
    ''' keeps the contents of each.
    ''' </summary>
    Public Property AdvancedTxtOSDEnabled As Boolean
    Public Property AdvancedTxtOSD As New List(Of AdvancedTxt)
    Public Property TxtOSD As New BasicTxt

    ''' <summary>
    ''' One placed text. Changing any value marks it Modified until the device has applied it.
    ''' Position bit 0 counts XOffset from the right, bit 1 YOffset from the bottom; offsets are 0-100.
    ''' </summary>
    Public Class AdvancedTxt
        ''' <summary>
        ''' A new item has empty text, Position 0, offsets 0 and font size 16. Its Modified flag
        ''' starts False, because only the setters raise it.
        ''' </summary>
        Private _text As String = String.Empty
        Private _position As Integer
        Private _xOffset As Integer
        Private _yOffset As Integer
        Private _type As VideoOSDType
        Private _fontsize As Integer = 16

        ''' <summary>
        ''' Every setter below raises this through the backing field _Modified, even when the new
        ''' value equals the old one. Only ChangeStatus(False) clears it.
        ''' </summary>
        Public ReadOnly Property Modified As Boolean

        ''' <summary>
        ''' This is the only way to clear the flag. Passing True marks the item for reapplying
        ''' without changing any value.
        ''' </summary>
        Public Sub ChangeStatus(modified As Boolean)
            _Modified = modified
        End Sub

        Public Property Text As String
            Get
                Return _text
            End Get
            Set(value As String)
                _text = value
                _Modified = True
            End Set
        End Property

        ''' <summary>
        ''' With Position 3 both bits are set, so XOffset 10 and YOffset 5 are measured from the
        ''' right and bottom edges. With Position 1 only XOffset counts from the right, and YOffset
        ''' still counts from the top.
        ''' </summary>
        Public Property Position As Integer
            Get
                Return _position
            End Get
            Set(value As Integer)
                _position = value
                _Modified = True
            End Set
        End Property

        Public Property XOffset As Integer
            Get
                Return _xOffset
            End Get
            Set(value As Integer)
                _xOffset = value
                _Modified = True
            End Set
        End Property

        Public Property YOffset As Integer
            Get
                Return _yOffset
            End Get
            Set(value As Integer)
                _yOffset = value
                _Modified = True
            End Set
        End Property

        Public Property Type As VideoOSDType
            Get
                Return _type
            End Get
            Set(value As VideoOSDType)
                _type = value
                _Modified = True
            End Set
        End Property

        Public Property Fontsize As Integer
            Get
                Return _fontsize
            End Get
            Set(value As Integer)
                _fontsize = value
                _Modified = True
            End Set
        End Property
    End Class

    ''' <summary>
    ''' The basic overlay lines. Two instances are Equal when every line and switch is the same.
    ''' </summary>
    Public Class BasicTxt
        Public Property DateTextEnabled As Boolean
        Public Property CompanyTextEnabled As Boolean
        Public Property DiverTextEnabled As Boolean
        Public Property Sensor1ValEnabled As Boolean
        Public Property Sensor2ValEnabled As Boolean
        Public Property GasValEnabled As Boolean
        Public Property PositionTextEnabled As Boolean
        Public Property ThicknessValEnabled As Boolean
        Public Property CompanyText As String = String.Empty
        Public Property DiverText As String = String.Empty
        Public Property Sensor1Val As String = String.Empty
        Public Property Sensor2Val As String = String.Empty
        Public Property GasVal As String = String.Empty
        Public Property PositionText As String = String.Empty
        Public Property ThicknessVal As String = String.Empty
        Public Property CustomText As String = String.Empty

        ''' <summary>
        ''' MemberwiseClone makes a shallow copy, but every field is a Boolean or a String and
        ''' strings are immutable. The copy can therefore be edited without touching the original.
        ''' </summary>
        Public Function Clone() As BasicTxt
            Return CType(MemberwiseClone(), BasicTxt)
        End Function

        ''' <summary>
        ''' All eight switches and all eight texts must match. Nothing, or an object of another
        ''' type, gives False. VB string = treats Nothing and an empty string as equal.
        ''' </summary>
        Public Overrides Function Equals(obj As Object) As Boolean
            Dim other = TryCast(obj, BasicTxt)
            Return other IsNot Nothing AndAlso
                DateTextEnabled = other.DateTextEnabled AndAlso CompanyTextEnabled = other.CompanyTextEnabled AndAlso
                DiverTextEnabled = other.DiverTextEnabled AndAlso Sensor1ValEnabled = other.Sensor1ValEnabled AndAlso
                Sensor2ValEnabled = other.Sensor2ValEnabled AndAlso GasValEnabled = other.GasValEnabled AndAlso
                PositionTextEnabled = other.PositionTextEnabled AndAlso ThicknessValEnabled = other.ThicknessValEnabled AndAlso
                CompanyText = other.CompanyText AndAlso DiverText = other.DiverText AndAlso Sensor1Val = other.Sensor1Val AndAlso
                Sensor2Val = other.Sensor2Val AndAlso GasVal = other.GasVal AndAlso PositionText = other.PositionText AndAlso
                ThicknessVal = other.ThicknessVal AndAlso CustomText = other.CustomText
        End Function

        ''' <summary>
        ''' Only CompanyText, DiverText and CustomText feed the hash, which still keeps equal
        ''' instances on equal hashes. Instances that differ only in their switches or other texts
        ''' collide, and so do "A","B","" and "","AB","".
        ''' </summary>
        Public Overrides Function GetHashCode() As Integer
            Return (CompanyText & DiverText & CustomText).GetHashCode()
        End Function
    End Class

    ''' <summary>
    ''' An image overlay; no device here draws one.
    ''' </summary>
    Public Class Image
    End Class
End Class
End Namespace
