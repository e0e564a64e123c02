' Stand-in for the maker's MySessionTools and MyExtensionsTools libraries, which cannot be had: only the members the control calls.

Namespace MySessionTools

    Public Class SessionManager
        ''' <summary> The default year kept in the ASP.NET session. </summary>
        Public Shared Property Default_Year() As Integer
            Get
                Return CInt(If(Web.HttpContext.Current.Session("Default_Year"), 0))
            End Get
            Set(ByVal value As Integer)
                Web.HttpContext.Current.Session("Default_Year") = value
            End Set
        End Property
    End Class

End Namespace

Namespace MyExtensionsTools

    Public Module ExtenNum
        ''' <summary> The text's integer value, 0 where it is no number. </summary>
        Public Function ToMyInteger(ByVal text As String) As Integer
            Dim value As Integer
            Integer.TryParse(text, value)
            Return value
        End Function
    End Module

End Namespace
