' Stand-in for the maker's utility library SCLib4, which is not served: only the members that
' GarroLor and App.Geometry call, written from those callers.
Namespace SCLib4

    Public Module SCLib4

        ''' <summary>
        ''' Returns the text with every half-width and full-width space taken out, so that a padded
        ''' symbol or label can be compared and joined; Nothing gives "".
        ''' </summary>
        Public Function RemoveSpaces(ByVal text As String) As String
            If text Is Nothing Then Return ""
            Return text.Replace(" ", "").Replace(ChrW(&H3000), "")
        End Function

    End Module

End Namespace
