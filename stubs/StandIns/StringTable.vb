' Stand-in for the add-in's hidden string table (Localization.StringTable), which is not in the
' repository. Each entry returns a neutral placeholder, its own name, never the hidden text and
' never an empty string.
Namespace Localization
    Public Class StringTable

        Public Shared Function LoadString17() As String
            Return NameOf(LoadString17)
        End Function

        Public Shared Function LoadString18() As String
            Return NameOf(LoadString18)
        End Function

        Public Shared Function LoadString19() As String
            Return NameOf(LoadString19)
        End Function

        Public Shared Function LoadString37() As String
            Return NameOf(LoadString37)
        End Function

        Public Shared Function LoadString38() As String
            Return NameOf(LoadString38)
        End Function

        Public Shared Function LoadString40() As String
            Return NameOf(LoadString40)
        End Function

        Public Shared Function LoadString41() As String
            Return NameOf(LoadString41)
        End Function

        Public Shared Function LoadString206() As String
            Return NameOf(LoadString206)
        End Function

        Public Shared Function LoadString207() As String
            Return NameOf(LoadString207)
        End Function

        Public Shared Function LoadString208() As String
            Return NameOf(LoadString208)
        End Function

        Public Shared Function LoadString209() As String
            Return NameOf(LoadString209)
        End Function

        Public Shared Function LoadString210() As String
            Return NameOf(LoadString210)
        End Function

        Public Shared Function LoadString211() As String
            Return NameOf(LoadString211)
        End Function

        Public Shared Function LoadString212() As String
            Return NameOf(LoadString212)
        End Function

        Public Shared Function LoadString213() As String
            Return NameOf(LoadString213)
        End Function

        Public Shared Function LoadString214() As String
            Return NameOf(LoadString214)
        End Function

        Public Shared Function LoadString215() As String
            Return NameOf(LoadString215)
        End Function

        Public Shared Function LoadString216() As String
            Return NameOf(LoadString216)
        End Function

        Public Shared Function LoadString217() As String
            Return NameOf(LoadString217)
        End Function

        Public Shared Function LoadString218() As String
            Return NameOf(LoadString218)
        End Function

        Public Shared Function LoadString219() As String
            Return NameOf(LoadString219)
        End Function

        Public Shared Function LoadString220() As String
            Return NameOf(LoadString220)
        End Function

        Public Shared Function LoadString221() As String
            Return NameOf(LoadString221)
        End Function

        Public Shared Function LoadString222() As String
            Return NameOf(LoadString222)
        End Function

        Public Shared Function LoadString223() As String
            Return NameOf(LoadString223)
        End Function

        Public Shared Function LoadString224() As String
            Return NameOf(LoadString224)
        End Function

        Public Shared Function LoadString225() As String
            Return NameOf(LoadString225)
        End Function

        Public Shared Function LoadString226() As String
            Return NameOf(LoadString226)
        End Function

        Public Shared Function LoadString227() As String
            Return NameOf(LoadString227)
        End Function

        Public Shared Function LoadString228() As String
            Return NameOf(LoadString228)
        End Function

        Public Shared Function LoadString229() As String
            Return NameOf(LoadString229)
        End Function

        Public Shared Function LoadString230() As String
            Return NameOf(LoadString230)
        End Function

        Public Shared Function LoadString231() As String
            Return NameOf(LoadString231)
        End Function

        Public Shared Function LoadString232() As String
            Return NameOf(LoadString232)
        End Function

        Public Shared Function LoadString233() As String
            Return NameOf(LoadString233)
        End Function

        Public Shared Function LoadString234() As String
            Return NameOf(LoadString234)
        End Function

        Public Shared Function LoadString235() As String
            Return NameOf(LoadString235)
        End Function

        Public Shared Function LoadString236() As String
            Return NameOf(LoadString236)
        End Function

        Public Shared Function LoadString237() As String
            Return NameOf(LoadString237)
        End Function

        Public Shared Function LoadString238() As String
            Return NameOf(LoadString238)
        End Function

        Public Shared Function LoadString239() As String
            Return NameOf(LoadString239)
        End Function

        Public Shared Function LoadString240() As String
            Return NameOf(LoadString240)
        End Function

        Public Shared Function LoadString241() As String
            Return NameOf(LoadString241)
        End Function

        Public Shared Function LoadString242() As String
            Return NameOf(LoadString242)
        End Function

        Public Shared Function LoadString243() As String
            Return NameOf(LoadString243)
        End Function

        Public Shared Function LoadString244() As String
            Return NameOf(LoadString244)
        End Function

        Public Shared Function LoadString245() As String
            Return NameOf(LoadString245)
        End Function

        Public Shared Function LoadString246() As String
            Return NameOf(LoadString246)
        End Function

        Public Shared Function LoadString247() As String
            Return NameOf(LoadString247)
        End Function
    End Class
End Namespace
