' Holders of texts the code names by short accessors, kept in the hidden table (aaa.ado).

Namespace Global.TextResources
    ''' <summary>
    ''' Global.TextResources places StringTable in a root namespace named TextResources, whatever
    ''' the project's root namespace is.
    ''' </summary>
    Public Class StringTable
        Public Shared Function RegisteredName() As String
            Return aaa.ado.Text5000()
        End Function
        Public Shared Function AnimatedPropertyPath() As String
            Return aaa.ado.Text5001()
        End Function
    End Class
End Namespace

Public Module C_ML
    ''' <summary>
    ''' As a module member, CLB_CAD can be used without the module name, and its getter calls
    ''' aaa.ado again on every read.
    ''' </summary>
    Public ReadOnly Property CLB_CAD As String
        Get
            Return aaa.ado.Text5002()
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
