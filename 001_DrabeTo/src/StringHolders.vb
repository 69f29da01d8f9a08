' Holders of texts the code names by short accessors. Property and dependency-property names are
' taken from the members they name; display texts come from My.Resources.

Namespace Global.TextResources
    Public Class StringTable
        ''' <summary>Name under which AxPage registers its CanAnimate dependency property.</summary>
        Public Shared Function RegisteredName() As String
            Return NameOf(Global.DrabeTo.AxPage.CanAnimate)
        End Function
        ''' <summary>Property animated when a page fades in.</summary>
        Public Shared Function AnimatedPropertyPath() As String
            Return NameOf(System.Windows.UIElement.Opacity)
        End Function
    End Class
End Namespace

Public Module C_ML
    ''' <summary>Progress text of a copy: {0} the item copied, {1} the item count.</summary>
    Public ReadOnly Property CLB_CAD As String
        Get
            Return My.Resources.CLB_CAD
        End Get
    End Property
End Module

Public Module CONSTANT
    Public Const EMPTY_STRING As String = ""
    Public Const NUMBER_ZERO As String = "0"
    Public Const NUMBER_ZERO_WITH_DOT As String = ".0"
    Public Const DOT As String = "."
    Public Const COLON As String = ":"
End Module
