Imports System.Globalization

' The language providers Config.Language switches between. Each reads the same My.Resources keys as
' LanguageStringsDE, in its own culture; a culture without its own .resx falls back to the neutral texts.

''' <summary>
''' English, the default language.
''' </summary>
Public Class LanguageStrings
    Inherits LanguageStringsDE

    Public Sub New()
        My.Resources.Culture = New CultureInfo("en")
    End Sub
End Class

Public Class LanguageStringsFR
    Inherits LanguageStringsDE

    Public Sub New()
        My.Resources.Culture = New CultureInfo("fr")
    End Sub
End Class

Public Class LanguageStringsES
    Inherits LanguageStringsDE

    Public Sub New()
        My.Resources.Culture = New CultureInfo("es")
    End Sub
End Class

Public Class LanguageStringsNO
    Inherits LanguageStringsDE

    Public Sub New()
        My.Resources.Culture = New CultureInfo("nb")
    End Sub
End Class
